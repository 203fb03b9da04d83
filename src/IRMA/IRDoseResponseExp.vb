' Holds one dose-response experiment at a single exposure time and turns it into analysis input
' and report output. The shared state is a set of per-dose arrays (doses, dead counts and batch
' sizes) indexed together up to iNumDoses, plus the logistic intercept, slope and their
' statistics; nothing in the class fits the model, so those values must be assigned through the
' properties. MakeDoseSuccesArray expands the per-dose counts into one binary observation per
' individual, and WriteDoseSuccesArrayToFile saves those observations as CSV. CalculateLogOfDose
' must run before MakeOutputDataTable and WriteReportFiles, which combine the log doses with the
' model to build a results table, a PNG plot and an XML report.
Imports Qcal.DDSS

Namespace IRMA

    Public Class IRDoseResponseExp

        ''' <summary>
        ''' Count of dose groups that every loop reads from the per-dose arrays. Each array must
        ''' hold at least this many entries, or indexing throws.
        ''' </summary>
        Dim iNumDoses_ As Integer
        Dim iMinutes_ As Integer
        ''' <summary>
        ''' dDose_, iDead_ and iBatch_ are parallel arrays: index i describes one dose group, in
        ''' which iDead_(i) of the iBatch_(i) individuals died at dose dDose_(i).
        ''' </summary>
        Dim dDose_() As Double = Nothing
        Dim dLogDose_() As Double = Nothing
        Dim iDead_() As Integer = Nothing
        Dim iBatch_() As Integer = Nothing
        ''' <summary>
        ''' The model is a logistic curve on natural-log dose, where the fraction dead is exp(a +
        ''' b*x) / (1 + exp(a + b*x)), with a as the intercept and b as the slope.
        ''' </summary>
        Dim dModelIntercept_ As Double
        Dim dModelSlope_ As Double
        Dim dModelInterceptStdError_ As Double
        Dim dModelInterceptZValue_ As Double
        Dim dModelInterceptPval_ As Double
        Dim dModelSlopeStdError_ As Double
        Dim dModelSlopeZValue_ As Double
        Dim dModelSlopePval_ As Double

        ''' <summary>
        ''' Per-individual expansion of the counts, rebuilt from scratch by each call to
        ''' MakeDoseSuccesArray.
        ''' </summary>
        Dim doseSuccesArray_ As strucDoseSuccesArray = Nothing
        Dim dTablOutputDataTable_ As DataTable
        ''' <summary>
        ''' A single chart control is reused across calls, so WriteDoseResponseGraph clears its
        ''' curves and objects before it adds new ones.
        ''' </summary>
        Dim zg1 As New ZedGraph.ZedGraphControl

        ''' <summary>
        ''' Metadata written as attributes of the XML Experiment element. expid and iMinutes_ also
        ''' prefix the report file names, and both dates are captured when the object is
        ''' constructed.
        ''' </summary>
        Dim expid As Integer = 0
        Dim update As Date = Now()
        Dim crdate As Date = Now()
        Dim idperson As Integer = 0
        Dim idsample As Integer = 0
        Dim generation As Integer = 0

        ''' <summary>
        ''' Bare file names, as opposed to the full paths below. WriteReportFiles sets all four, and
        ''' they stay Nothing until that method runs.
        ''' </summary>
        Dim xmlDatasetFileName_ As String
        Dim pngGraphFileName_ As String

        Dim xmlDatasetPath_ As String
        Dim pngGraphPath_ As String

        ReadOnly Property xmlDatasetFileName() As String
            Get
                Return xmlDatasetFileName_
            End Get

        End Property

        ReadOnly Property pngGraphFileName() As String
            Get
                Return pngGraphFileName_
            End Get

        End Property

        Property iNumDoses() As Integer
            Get
                Return iNumDoses_
            End Get
            Set(ByVal Value As Integer)
                iNumDoses_ = Value
            End Set
        End Property

        Property iMinutes() As Integer
            Get
                Return iMinutes_
            End Get
            Set(ByVal Value As Integer)
                iMinutes_ = Value
            End Set
        End Property

        ''' <summary>
        ''' The slope and intercept properties, along with their statistics properties, only store
        ''' values. They must be set before the effective-dose properties, the table or the reports
        ''' are read, because every later result derives from them.
        ''' </summary>
        Property dModelIntercept() As Double
            Get
                Return dModelIntercept_
            End Get
            Set(ByVal Value As Double)
                dModelIntercept_ = Value
            End Set
        End Property
        Property dModelInterceptStdError() As Double
            Get
                Return dModelInterceptStdError_
            End Get
            Set(ByVal Value As Double)
                dModelInterceptStdError_ = Value
            End Set
        End Property
        Property dModelInterceptZValue() As Double
            Get
                Return dModelInterceptZValue_
            End Get
            Set(ByVal Value As Double)
                dModelInterceptZValue_ = Value
            End Set
        End Property
        Property dModelInterceptPval() As Double
            Get
                Return dModelInterceptPval_
            End Get
            Set(ByVal Value As Double)
                dModelInterceptPval_ = Value
            End Set
        End Property


        Property dModelSlope() As Double
            Get
                Return dModelSlope_
            End Get
            Set(ByVal Value As Double)
                dModelSlope_ = Value
            End Set
        End Property

        Property dModelSlopeStdError() As Double
            Get
                Return dModelSlopeStdError_
            End Get
            Set(ByVal Value As Double)
                dModelSlopeStdError_ = Value
            End Set
        End Property
        Property dModelSlopeZValue() As Double
            Get
                Return dModelSlopeZValue_
            End Get
            Set(ByVal Value As Double)
                dModelSlopeZValue_ = Value
            End Set
        End Property

        Property dModelSlopePval() As Double
            Get
                Return dModelSlopePval_
            End Get
            Set(ByVal Value As Double)
                dModelSlopePval_ = Value
            End Set
        End Property


        ''' <summary>
        ''' Log dose at which the model predicts 50% dead, which works out to -a/b. For example,
        ''' with a = -2 and b = 1 this gives 2, a dose of about 7.389.
        ''' </summary>
        ReadOnly Property dEfectiveDose50() As Double
            Get
                Return getPredictedY(dModelIntercept_, dModelSlope_, 0.5)
            End Get

        End Property

        ''' <summary>
        ''' Log dose at which the model predicts 90% dead, which is (ln 9 - a)/b. With a = -2 and b
        ''' = 1 this gives about 4.197.
        ''' </summary>
        ReadOnly Property dEfectiveDose90() As Double
            Get
                Return getPredictedY(dModelIntercept_, dModelSlope_, 0.9)
            End Get

        End Property

        ''' <summary>
        ''' Returns the internal array itself rather than a copy, so any change a caller makes to it
        ''' also alters the values used for the table and the graph.
        ''' </summary>
        ReadOnly Property dLogDose() As Double()
            Get
                Return dLogDose_
            End Get

        End Property

        ReadOnly Property dTablOutputDataTable() As DataTable
            Get
                Return dTablOutputDataTable_
            End Get

        End Property

        Property dDose() As Double()
            Get
                Return dDose_
            End Get
            Set(ByVal Value As Double())
                dDose_ = Value
            End Set
        End Property

        Property iDead() As Integer()
            Get
                Return iDead_
            End Get
            Set(ByVal Value As Integer())
                iDead_ = Value
            End Set
        End Property


        Property iBatch() As Integer()
            Get
                Return iBatch_
            End Get
            Set(ByVal Value As Integer())
                iBatch_ = Value
            End Set
        End Property


        ''' <summary>
        ''' One row per individual: dX holds the dose applied and dY holds 1 if the individual died
        ''' or 0 otherwise. iNumObs is the total number of rows.
        ''' </summary>
        Structure strucDoseSuccesArray

            Dim iNumObs As Integer
            Dim dX() As Double
            Dim dY() As Integer

        End Structure

        ''' <summary>
        ''' The structure is returned by value, but its dX and dY arrays are still shared with the
        ''' internal copy.
        ''' </summary>
        Property doseSuccesArray() As strucDoseSuccesArray
            Get
                Return doseSuccesArray_
            End Get
            Set(ByVal Value As strucDoseSuccesArray)
                doseSuccesArray_ = Value
            End Set
        End Property


        ''' <summary>
        ''' Walks the dose groups in order, so each group owns a contiguous block of rows. For
        ''' example, doses {1,2}, batches {3,2} and dead {1,2} give dX = {1,1,1,2,2} and dY =
        ''' {1,0,0,1,1}. The log parameter plays no part in the result.
        ''' </summary>
        Public Sub MakeDoseSuccesArray(Optional ByRef log As Boolean = False)

            Dim iiDose As Integer
            Dim j As Integer
            Dim k As Integer
            Dim ini As Integer

            ' The total of all batch sizes sets the number of rows; in the example above, 3 + 2 =
            ' 5.
            doseSuccesArray_.iNumObs = 0
            For iiDose = 0 To iNumDoses_ - 1

                doseSuccesArray_.iNumObs = doseSuccesArray_.iNumObs + iBatch_(iiDose)

            Next

            'Redim x
            ReDim doseSuccesArray_.dX(doseSuccesArray_.iNumObs - 1)
            ' ReDim zero-fills both arrays, so every dY starts at 0 and only the dead are then set
            ' to 1. If the batches sum to zero, the upper bound becomes -1 and both arrays are
            ' left empty.
            ReDim doseSuccesArray_.dY(doseSuccesArray_.iNumObs - 1)

            For iiDose = 0 To iNumDoses_ - 1

                ' ini is the first row of the current group, built up as a running sum of the
                ' preceding batch sizes: 0, then 3 in the example.
                If iiDose = 0 Then
                    ini = 0
                Else
                    ini = ini + iBatch_(iiDose - 1)
                End If

                For j = ini To ini + iBatch_(iiDose) - 1
                    doseSuccesArray_.dX(j) = dDose_(iiDose)
                Next

                ' The first iDead_(iiDose) rows of each block are marked as dead. This requires
                ' iDead_ to be no larger than iBatch_ for that group; otherwise the ones overwrite
                ' the next group's rows or run past the end of the array.
                For k = ini To ini + iDead_(iiDose) - 1
                    doseSuccesArray_.dY(k) = 1
                Next

            Next

        End Sub

        Private Sub ReadIRExpRawData()

        End Sub

        ''' <summary>
        ''' Returns the model's percentage dead at log dose dTextX. For example, a = -2, b = 1 and x
        ''' = 2 give exp(0) = 1, so 1/2*100 = 50. The function has no As clause, so its result comes
        ''' back as an Object.
        ''' </summary>
        Function getExpectDependetLogistic(ByVal a As Double, ByVal b As Double, ByVal dTextX As Double)

            Dim dTestExpY As Double

            Dim dTextExpY As Double = Math.Exp(a + b * dTextX)

            dTestExpY = (dTextExpY / (1 + dTextExpY)) * 100

            Return dTestExpY

        End Function


        ''' <summary>
        ''' Inverts the logistic model to find the log dose x at which the fraction dead equals
        ''' dTesty, by solving ln(p/(1-p)) = a + b*x for x. p must lie strictly between 0 and 1, and
        ''' b must be nonzero, or the result is infinite or NaN.
        ''' </summary>
        Function getPredictedY(ByVal a As Double, ByVal b As Double, ByVal dTesty As Double)

            Dim dGetProbFromYtest As Double

            Dim deltaR As Double = dTesty / (1 - dTesty)
            Dim temp As Double = Math.Log(deltaR)

            dGetProbFromYtest = (temp - a) / b

            Return dGetProbFromYtest

        End Function


        ''' <summary>
        ''' Writes one "dose,0or1" line per individual, using the current culture's number
        ''' formatting. Any I/O error is shown in a message box rather than passed to the caller.
        ''' </summary>
        Public Sub WriteDoseSuccesArrayToFile(ByVal path As String)

            Dim i As Integer
            Try
                Dim DSA As New IO.StreamWriter(path)
                For i = 0 To doseSuccesArray_.iNumObs - 1
                    DSA.WriteLine(doseSuccesArray_.dX(i).ToString & "," & doseSuccesArray_.dY(i).ToString)
                Next
                DSA.Close()
            Catch e As Exception
                MsgBox(e.Message, MsgBoxStyle.Critical)
            End Try

        End Sub


        ''' <summary>
        ''' Uses the natural log. A dose of 0 gives -Infinity and a negative dose gives NaN. This
        ''' must run before MakeOutputDataTable and WriteDoseResponseGraph, which read dLogDose_.
        ''' </summary>
        Public Sub CalculateLogOfDose()

            Dim i As Integer
            ' ReDim resizes the array to iNumDoses_ entries, so dDose_ must already hold at least
            ' that many values.
            ReDim dLogDose_(iNumDoses_ - 1)

            For i = 0 To iNumDoses_ - 1
                dLogDose_(i) = Math.Log(dDose_(i))
            Next

        End Sub
        ''' <summary>
        ''' Rebuilds the table from scratch on each call. The table holds one row per dose, then one
        ''' blank separator row, then ten summary rows, each with its label in the IRMA column and
        ''' its value in the Dose column.
        ''' </summary>
        Public Function MakeOutputDataTable() As DataTable

            Dim i As Integer
            Dim rowArri(iNumDoses_ - 1) As DataRow

            dTablOutputDataTable_ = New DataTable()

            dTablOutputDataTable_.Columns.Add("IRMA")
            dTablOutputDataTable_.Columns("IRMA").DataType = GetType(String)
            dTablOutputDataTable_.Columns.Add("Dose")
            dTablOutputDataTable_.Columns("Dose").DataType = GetType(Double)
            dTablOutputDataTable_.Columns.Add("Dead")
            dTablOutputDataTable_.Columns("Dead").DataType = GetType(Integer)
            dTablOutputDataTable_.Columns.Add("Batch")
            dTablOutputDataTable_.Columns("Batch").DataType = GetType(Integer)
            ' Columns D and E keep the default String type, and no value is ever written to them.
            dTablOutputDataTable_.Columns.Add("D")
            dTablOutputDataTable_.Columns.Add("E")
            dTablOutputDataTable_.Columns.Add("logDose")
            dTablOutputDataTable_.Columns("logDose").DataType = GetType(Double)
            dTablOutputDataTable_.Columns.Add("yTest")
            dTablOutputDataTable_.Columns("yTest").DataType = GetType(Double)
            dTablOutputDataTable_.Columns.Add("yAdjusted")
            dTablOutputDataTable_.Columns("yAdjusted").DataType = GetType(Double)

            For i = 0 To iNumDoses_ - 1

                rowArri(i) = dTablOutputDataTable_.NewRow()
                rowArri(i)("Dose") = dDose(i)
                rowArri(i)("Dead") = iDead(i)
                rowArri(i)("Batch") = iBatch(i)
                rowArri(i)("logDose") = dLogDose(i)
                ' The observed percentage dead. VB's / divides as Double, so 3 dead out of 10
                ' gives 30. A batch of 0 gives Infinity, or NaN when none died.
                rowArri(i)("yTest") = iDead(i) / iBatch(i) * 100
                ' The model value at this dose is computed from the natural log of the raw dose,
                ' which is the same number stored in logDose.
                rowArri(i)("yAdjusted") = getYadjustedLogistic(dModelIntercept, dModelSlope, Math.Log(dDose(i)))

                dTablOutputDataTable_.Rows.Add(rowArri(i))

            Next

            ' An empty row separates the per-dose rows from the summary rows.
            Dim rowArrint As DataRow = dTablOutputDataTable_.NewRow()
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- Intercept
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "Intercept"
            rowArrint("Dose") = dModelIntercept
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- Slope
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "Slope"
            rowArrint("Dose") = dModelSlope_
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- LC50
            rowArrint = dTablOutputDataTable_.NewRow()
            ' The LC50 and LC90 rows keep the log-scale values, whereas the XML report writes
            ' exp() of them back on the dose scale.
            rowArrint("IRMA") = "LC50"
            rowArrint("Dose") = dEfectiveDose50
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- LC90
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "LC90"
            rowArrint("Dose") = dEfectiveDose90
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- b0 SE
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "b0 SE"
            rowArrint("Dose") = dModelInterceptStdError_
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- b0 Z val
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "b0 Z val"
            rowArrint("Dose") = dModelInterceptZValue
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- b0 pval
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "b0 pval"
            rowArrint("Dose") = dModelInterceptPval
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- b1 SE
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "b1 SE"
            rowArrint("Dose") = dModelSlopeStdError
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- b1 Z val
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "b1 Z val"
            rowArrint("Dose") = dModelSlopeZValue
            dTablOutputDataTable_.Rows.Add(rowArrint)

            '----- b1 pval
            rowArrint = dTablOutputDataTable_.NewRow()
            rowArrint("IRMA") = "b1 pval"
            rowArrint("Dose") = dModelSlopePval_
            dTablOutputDataTable_.Rows.Add(rowArrint)

            Return dTablOutputDataTable_

        End Function

#Region "Report files"

        ''' <summary>
        ''' Reads xmlDatasetPath_, so it only produces output once WriteReportFiles has set that
        ''' path. The element nesting is ReportStart &gt; Experiment &gt; Time, which holds LC50,
        ''' LC90, Image and then one Details element per dose.
        ''' </summary>
        Private Sub WriteXMLDataset()

            Dim i As Integer

            Dim filePath As String = New String("")
            Dim xmlw As Xml.XmlWriter
            Dim Settings As Xml.XmlWriterSettings
            Dim inTime As Integer = 0

            'Add the Order down the XML
            Settings = New Xml.XmlWriterSettings
            Settings.Indent = True
            Settings.IndentChars = ChrW(9)

            Dim proporcion As Double

            Try
                ' If the writer cannot be created, the user sees a message and nothing is written.
                ' Failures after this point are not caught here and pass up to WriteReportFiles.
                xmlw = Xml.XmlWriter.Create(xmlDatasetPath_, Settings)
                xmlw.WriteStartDocument()
            Catch e As Exception
                MsgBox("Report XML dataset error!", MsgBoxStyle.Critical)
                Exit Sub
            End Try

            xmlw.WriteStartElement("ReportStart")
            xmlw.WriteStartElement("Experiment")
            xmlw.WriteAttributeString("exp", Convert.ToString(expid))
            ' Convert.ToString formats the dates according to the current culture.
            xmlw.WriteAttributeString("update", Convert.ToString(update))
            xmlw.WriteAttributeString("cdate", Convert.ToString(crdate))
            xmlw.WriteAttributeString("idperson", Convert.ToString(idperson))
            xmlw.WriteAttributeString("idsample", Convert.ToString(idsample))
            xmlw.WriteAttributeString("generation", Convert.ToString(generation))

            '=======================================
            ' Escribe Modelo Logistico para iMinutes
            '==========================================

            xmlw.WriteStartElement("Time")
            ' The Time element stays open until all the Details elements have been written, and
            ' the first of the closing calls near the end ends it.
            xmlw.WriteAttributeString("name", CStr(iMinutes))

            xmlw.WriteStartElement("LC50")
            ' Converts the log-scale effective dose back to a dose and rounds it to 3 decimals,
            ' away from zero, so 7.3890561 is written as 7.389.
            xmlw.WriteString(Math.Round(Math.Exp(dEfectiveDose50), 3, MidpointRounding.AwayFromZero))
            xmlw.WriteEndElement()

            xmlw.WriteStartElement("LC90")
            xmlw.WriteString(Math.Round(Math.Exp(dEfectiveDose90), 3, MidpointRounding.AwayFromZero))
            xmlw.WriteEndElement()

            '============================================================


            inTime = iMinutes


            xmlw.WriteStartElement("Image")
            ' Built by the same concatenation as pngGraphPath_, so the report points at the image
            ' that WriteDoseResponseGraph saved.
            xmlw.WriteString(sReportRoute + picturefilepath + pngGraphFileName_)
            xmlw.WriteEndElement()

            '' Datos de concnetracion normal, vs, porcentaje
            For i = 0 To iNumDoses - 1

                xmlw.WriteStartElement("Details")

                xmlw.WriteStartElement("Dosage")
                xmlw.WriteString(dDose(i))
                xmlw.WriteEndElement()

                xmlw.WriteStartElement("Percent")

                ' This is the same observed percentage as the table's yTest column.
                proporcion = (iDead(i) / iBatch(i)) * 100
                xmlw.WriteString(Math.Round(proporcion, 3, MidpointRounding.AwayFromZero))
                xmlw.WriteEndElement()

                xmlw.WriteEndElement() 'Details

            Next

            ' The closing calls must mirror the opening order, or the writer rejects the document
            ' or produces a different nesting.
            xmlw.WriteEndElement()  'time
            xmlw.WriteEndElement() 'Experiment

            xmlw.WriteEndElement() 'ReportStart

            xmlw.WriteEndDocument()
            xmlw.Flush()
            xmlw.Close()


        End Sub

        ''' <summary>
        ''' Lays out the shared chart pane and renders it into a 400x300 bitmap, which it saves as a
        ''' PNG at pngGraphPath_. The method needs dLogDose_ from CalculateLogOfDose.
        ''' </summary>
        Private Sub WriteDoseResponseGraph()

            Dim CurveObj As ZedGraph.LineItem
            Dim CurveObjModel As ZedGraph.LineItem

            Dim pane As ZedGraph.GraphPane = zg1.GraphPane

            Dim daY1(1) As Double
            Dim daY2(1) As Double

            Dim i As Integer = 0

            Dim labels As String() = {"10", "20", "30", "40", "50", "60", "70", "80", "90", "100"}

            '----------------------
            ' Datos
            Dim dataYmodel As ZedGraph.PointPairList
            Dim dataYActual As ZedGraph.PointPairList

            dataYmodel = New ZedGraph.PointPairList
            dataYActual = New ZedGraph.PointPairList

            '----------------------------------------------------------------------------------
            ' Aqui se borra la grafica
            '----------------------------------------------------------------------------------

            Using screen As Graphics = zg1.CreateGraphics()
                screen.Clear(Color.White)
            End Using

            ' Without this clearing, curves and objects from an earlier call would stay on the
            ' reused pane.
            zg1.GraphPane.CurveList.Clear()
            zg1.GraphPane.GraphObjList.Clear()

            '----------------------------------------------------------------------------------
            ' 3) Set the size
            '----------------------------------------------------------------------------------
            Dim rect As System.Drawing.RectangleF
            ' The pane rectangle matches the bitmap's size, so the drawn chart fills the saved
            ' image exactly.
            rect.Height = 300
            rect.Width = 400

            pane.Rect = rect

            Dim oBitmap As Bitmap
            Dim g As Graphics
            oBitmap = New Bitmap(400, 300)
            g = Graphics.FromImage(oBitmap)

            '----------------------------------------------------------------------------------
            ' 4)Set the titles and axis labels
            '----------------------------------------------------------------------------------

            ' Set the titles and axis labels
            pane.Title.Text = "Dosage Reponse"
            pane.XAxis.Title.Text = "Log(Doses)"
            pane.YAxis.Title.Text = "% Dead"
            pane.YAxis.Scale.TextLabels = labels

            pane.XAxis.Type = ZedGraph.AxisType.Linear
            pane.YAxis.Type = ZedGraph.AxisType.Linear

            '----------------------------------------------------------------------------------
            ' 5)Set the Min and Max Scales
            pane.XAxis.Scale.Min = dLogDose(0)
            pane.XAxis.Scale.Max = dLogDose(dLogDose.Length - 1)
            pane.YAxis.Scale.Min = 0
            pane.YAxis.Scale.Max = 100

            '----------------------------------------------------------------------------------
            ' 6)Show the legend
            '----------------------------------------------------------------------------------
            pane.Legend.IsVisible = True
            pane.Legend.Position = ZedGraph.LegendPos.TopCenter


            '----------------------------------------------------------------------------------
            ' 7) Show Grids
            '----------------------------------------------------------------------------------
            pane.XAxis.MajorGrid.IsVisible = True
            pane.YAxis.MajorGrid.IsVisible = True


            pane.Fill = New ZedGraph.Fill(Color.Gold, Color.FromArgb(255, 255, 225), 45.0F)
            pane.Chart.Fill = New ZedGraph.Fill(Color.Goldenrod, Color.FromArgb(220, 220, 255), 45.0F)
            pane.Chart.Border = New ZedGraph.Border(True, Color.White, 1.0F)


            ' Uses the same percentage formula as the table, and the model value is taken at the
            ' stored log dose.
            Dim arrx(iNumDoses - 1) As Double
            Dim arry1(iNumDoses - 1) As Double
            Dim arry1adj(iNumDoses - 1) As Double


            For i = 0 To iNumDoses - 1

                arrx(i) = dLogDose(i)
                arry1(i) = iDead(i) / iBatch(i) * 100
                arry1adj(i) = getYadjustedLogistic(dModelIntercept, dModelSlope, dLogDose(i))

            Next

            ' After CalculateLogOfDose, dLogDose.Length equals iNumDoses, so this loop covers the
            ' same indices as the one before it.
            For i = 0 To dLogDose.Length - 1

                dataYActual.Add(dLogDose(i), arry1(i))
                dataYmodel.Add(dLogDose(i), arry1adj(i))

            Next

            ' The observed points are drawn as squares only, while the model curve keeps its
            ' connecting line so it reads as a fitted trend.
            CurveObj = pane.AddCurve("Actual Response", dataYActual, Color.DarkGreen, ZedGraph.SymbolType.Square)
            CurveObj.Line.IsVisible = False

            CurveObjModel = pane.AddCurve("Adjusted Model", dataYmodel, Color.Blue, ZedGraph.SymbolType.Circle)

            ' AxisChange recomputes the axis layout after the curves are added, and it must run
            ' before drawing, or the scale and tic labels will not reflect the data.
            zg1.AxisChange()
            zg1.Refresh()

            ' The bitmap is cleared to opaque white before drawing; pane.Draw then paints onto it,
            ' and the result is saved before the graphics objects are disposed.
            g.Clear(Color.FromArgb(255, 255, 255, 255))
            pane.Draw(g)
            oBitmap.Save(pngGraphPath_, System.Drawing.Imaging.ImageFormat.Png)
            g.Dispose()
            oBitmap.Dispose()

        End Sub

        ''' <summary>
        ''' The entry point for the report: it names both files, then writes the graph first and the
        ''' XML second, because the XML references the PNG's file name.
        ''' </summary>
        Public Sub WriteReportFiles()


            ' The file name joins expid, iMinutes_ and today's date with no separators, so expid 0
            ' with 60 minutes starts with "060". Running again on the same day with the same
            ' values overwrites the earlier files.
            xmlDatasetFileName_ = expid.ToString() & iMinutes_ & Format(Now, "yyyy-MM-dd") & ".xml"
            pngGraphFileName_ = expid.ToString() & iMinutes_ & Format(Now, "yyyy-MM-dd") & ".png"

            xmlDatasetPath_ = sReportRoute + xmldatasetfilepath + xmlDatasetFileName_
            pngGraphPath_ = sReportRoute + picturefilepath + pngGraphFileName_

            ' Any exception from either writer shows one generic message. If the graph step
            ' throws, the XML step never runs.
            Try
                WriteDoseResponseGraph()
                WriteXMLDataset()

            Catch e As Exception
                MsgBox("Unhandled exception! Report files.", MsgBoxStyle.Critical)

            Finally


            End Try

        End Sub
#End Region

    End Class

End Namespace
