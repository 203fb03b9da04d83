' Holds the counts and the fitted logistic model of a time-response experiment, and turns them
' into four outputs: a per-individual 0/1 success array, a results DataTable, a PNG chart and an
' XML report dataset. Callers first fill the time, dead and batch arrays, the interval count and
' the model coefficients through properties. Every output method then reads those shared fields,
' so they must be set beforehand. The model is evaluated at the log of time, and the LT50 and LT90
' values come from inverting it at 0.5 and 0.9. WriteReportFiles is the report entry point: it
' fixes the output paths, then writes the graph and after it the XML that names the graph.
Imports System.Windows.Forms
Imports System.Data
Imports System.Xml
Imports System.IO
Imports System.Math
Imports Qcal.IRMA
Imports Qcal.DDSS
Imports ZedGraph
Imports System.Drawing.Drawing2D

Namespace IRMA
Public Class IRTimeResponseExp
#Region "Structures"
    ''' <summary>
    ''' Flattened form of the experiment with one entry per individual. dX and dY are parallel
    ''' arrays of length iNumObs, and dY holds 1 for a recorded death and 0 otherwise.
    ''' </summary>
    Structure strucTimeSuccesArray
        Dim iNumObs As Integer '--Number of observations to record successes
        Dim dX() As Double  '--Values tested in the binary response experiment
        Dim dY() As Integer  '--Recorded sucesses for a given value
    End Structure
#End Region

#Region "Global Variables"
    '-- Number of observations to record successes
    Private iNumTimeIntervals_ As Integer
    '-- Values tested in the binary response experiment
    Private dDose_ As Double
    ''' <summary>
    ''' dTime_, iDead_ and iBatch_ are parallel arrays indexed by time interval, and the output
    ''' methods read all three with the same index i.
    ''' </summary>
    Private dTime_() As Double = Nothing
    '-- Recorded sucesses for a given value
    Private iDead_() As Integer = Nothing
    ''' <summary>
    ''' Number of individuals tested in each interval. It is the divisor of every percentage, so a
    ''' zero batch gives a NaN or infinite Double rather than an error.
    ''' </summary>
    Private iBatch_() As Integer = Nothing
    ''' <summary>
    ''' Coefficients of the logistic model, which the code evaluates at the log of time. They are
    ''' set through the properties and read by the LT properties, the table, the graph and the XML.
    ''' </summary>
    Private dModelIntercept_ As Double
    Private dModelSlope_ As Double
    Private dModelInterceptStdError_ As Double
    Private dModelInterceptZValue_ As Double
    Private dModelInterceptPval_ As Double
    Private dModelSlopeStdError_ As Double
    Private dModelSlopeZValue_ As Double
    Private dModelSlopePval_ As Double
    ''' <summary>
    ''' Held by value; the TimeSuccesArray property explains what that means to callers.
    ''' </summary>
    Private timeSuccesArray_ As New strucTimeSuccesArray
    '-- Data table to manage the output results
    Private dTablOutputDataTable_ As DataTable
    '-Report Global Variables-'
    Private zg1 As New ZedGraphControl
    '-- File names and paths
    Private xmlDatasetFileName_, pngGraphFileName_, xmlDatasetPath_, pngGraphPath_ As String
#End Region
#Region "Report Variables"
    ''' <summary>
    ''' These values are written as attributes of the Experiment element of the XML dataset, and
    ''' expid also begins both report file names. update and crdate hold the time the instance was
    ''' created.
    ''' </summary>
    Private expid As Integer = 0
    Private update As Date = Now
    Private crdate As Date = Now
    Private idperson As Integer = 0
    Private idsample As Integer = 0
    Private generation As Integer = 0
#End Region
#Region "Public Properties"
    Public ReadOnly Property xmlDatasetFileName() As String
        Get
            xmlDatasetFileName = xmlDatasetFileName_
        End Get
    End Property
    Public ReadOnly Property pngGraphFileName() As String
        Get
            pngGraphFileName = pngGraphFileName_
        End Get
    End Property
    Public Property iNumTimeIntervals() As Integer
        Get
            iNumTimeIntervals = iNumTimeIntervals_
        End Get
        Set(ByVal value As Integer)
            iNumTimeIntervals_ = value
        End Set
    End Property
    Public Property dDose() As Double
        Get
            dDose = dDose_
        End Get
        Set(ByVal value As Double)
            dDose_ = value
        End Set
    End Property
    Public Property dModelIntercept() As Double
        Get
            dModelIntercept = dModelIntercept_
        End Get
        Set(ByVal value As Double)
            dModelIntercept_ = value
        End Set
    End Property
    Public Property dModelInterceptStdError() As Double
        Get
            dModelInterceptStdError = dModelInterceptStdError_
        End Get
        Set(ByVal value As Double)
            dModelInterceptStdError_ = value
        End Set
    End Property
    Public Property dModelInterceptZValue() As Double
        Get
            dModelInterceptZValue = dModelInterceptZValue_
        End Get
        Set(ByVal value As Double)
            dModelInterceptZValue_ = value
        End Set
    End Property
    Public Property dModelInterceptPval() As Double
        Get
            dModelInterceptPval = dModelInterceptPval_
        End Get
        Set(ByVal value As Double)
            dModelInterceptPval_ = value
        End Set
    End Property

    Public Property dModelSlope() As Double
        Get
            dModelSlope = dModelSlope_
        End Get
        Set(ByVal value As Double)
            dModelSlope_ = value
        End Set
    End Property
    Public Property dModelSlopeStdError() As Double
        Get
            dModelSlopeStdError = dModelSlopeStdError_
        End Get
        Set(ByVal value As Double)
            dModelSlopeStdError_ = value
        End Set
    End Property
    Public Property dModelSlopeZValue() As Double
        Get
            dModelSlopeZValue = dModelSlopeZValue_
        End Get
        Set(ByVal value As Double)
            dModelSlopeZValue_ = value
        End Set
    End Property
    Public Property dModelSlopePval() As Double
        Get
            dModelSlopePval = dModelSlopePval_
        End Get
        Set(ByVal value As Double)
            dModelSlopePval_ = value
        End Set
    End Property
    ''' <summary>
    ''' Time on the model's log scale at which the fitted probability is 0.5, recomputed from the
    ''' current coefficients on each read. Example: intercept -2 and slope 1 give (0 + 2) / 1 = 2,
    ''' and the XML then writes Exp(2), about 7.389.
    ''' </summary>
    Public ReadOnly Property dEfectiveDose50() As Double
        Get
            Return getPredictedY(dModelIntercept_, dModelSlope_, 0.5)
        End Get
    End Property
    ''' <summary>
    ''' Same inversion at 0.9. With intercept -2 and slope 1 it gives (Log(9) + 2) / 1, about 4.197.
    ''' </summary>
    Public ReadOnly Property dEfectiveDose90() As Double
        Get
            Return getPredictedY(dModelIntercept_, dModelSlope_, 0.9)
        End Get
    End Property
    '-- Data table to manage the output results
    Public ReadOnly Property dTablOutputDataTable() As DataTable
        Get
            dTablOutputDataTable = dTablOutputDataTable_
        End Get
    End Property
    ''' <summary>
    ''' Returns and stores the array reference itself, so changes made through either side are seen
    ''' by the other.
    ''' </summary>
    Public Property dTime() As Double()
        Get
            dTime = dTime_
        End Get
        Set(ByVal value As Double())
            dTime_ = value
        End Set
    End Property
    Public Property iDead() As Integer()
        Get
            iDead = iDead_
        End Get
        Set(ByVal value As Integer())
            iDead_ = value
        End Set
    End Property
    Public Property iBatch() As Integer()
        Get
            iBatch = iBatch_
        End Get
        Set(ByVal value As Integer())
            iBatch_ = value
        End Set
    End Property
    ''' <summary>
    ''' Because this is a Structure, the getter hands back a copy, and changing fields of the
    ''' returned value leaves the stored one unchanged unless it is assigned back through the
    ''' setter. The dX and dY arrays inside the copy still refer to the same array objects.
    ''' </summary>
    Public Property TimeSuccesArray() As strucTimeSuccesArray
        Get
            TimeSuccesArray = timeSuccesArray_
        End Get
        Set(ByVal value As strucTimeSuccesArray)
            timeSuccesArray_ = value
        End Set
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Expands the per-interval counts into one observation per individual. dTime_, iDead_ and
    ''' iBatch_ need iNumTimeIntervals_ entries each, and iDead_(i) must not exceed iBatch_(i), or
    ''' deaths spill into the next interval's slots or past the array end. Example: times {5, 10},
    ''' batches {3, 2} and dead {1, 2} give iNumObs 5, dX {5, 5, 5, 10, 10} and dY {1, 0, 0, 1, 1}.
    ''' </summary>
    Public Sub MakeDoseSuccesArray(Optional ByRef log As Boolean = False)
        Dim i, j, k, l As Integer
        ' iNumObs starts from 0 and adds every batch size, one slot per individual.
        timeSuccesArray_.iNumObs = 0
        For i = 0 To iNumTimeIntervals_ - 1
            timeSuccesArray_.iNumObs += iBatch_(i)
        Next
        ' ReDim zero-fills both arrays, which is what leaves survivors at 0 in dY. With no
        ' individuals the bounds become 0 To -1, an empty array.
        ReDim timeSuccesArray_.dX(0 To timeSuccesArray_.iNumObs - 1)
        ReDim timeSuccesArray_.dY(0 To timeSuccesArray_.iNumObs - 1)

        For i = 0 To iNumTimeIntervals_ - 1
            ' l is the start offset of interval i, equal to the sum of all earlier batch sizes; in
            ' the example above it runs 0, then 3.
            If (i = 0) Then
                l = 0
            Else
                l += iBatch_(i - 1)
            End If
            For j = l To l + iBatch_(i) - 1
                timeSuccesArray_.dX(j) = dTime_(i)
            Next
            ' Deaths fill the first iDead_(i) slots of the interval's block, so the position
            ' within a block carries nothing beyond the count.
            For k = l To l + iDead_(i) - 1
                timeSuccesArray_.dY(k) = 1
            Next
        Next
    End Sub
    Private Sub ReadIRExpRawData()

    End Sub

    ''' <summary>
    ''' Fitted probability of the logistic model at dTextX, as a percentage: 100·u/(1+u) with u =
    ''' Exp(a + b·x). Example: a = 0, b = 1 and x = 0 give u = 1 and a result of 50.
    ''' </summary>
    Public Function getExpectDependetLogistic(ByVal a As Double, ByVal b As Double, ByVal dTextX As Double)
        Dim p As Double
        Dim u As Double
        u = Exp(a + b * dTextX)
        p = (u / (1 + u)) * 100
        getExpectDependetLogistic = p
    End Function
    ''' <summary>
    ''' Inverts the logistic model, returning the x at which the fitted probability equals dTesty as
    ''' (Log(dTesty / (1 - dTesty)) - a) / b. dTesty must lie strictly between 0 and 1 for the log
    ''' to be finite. A zero slope yields an infinite or NaN Double instead of an exception.
    ''' </summary>
    Public Function getPredictedY(ByVal a As Double, ByVal b As Double, ByVal dTesty As Double)
        Dim x As Double
        x = (Math.Log(dTesty / (1 - dTesty)) - a) / b
        getPredictedY = x
    End Function
    ''' <summary>
    ''' Writes the success array as one "x,y" text line per observation up to iNumObs, so the output
    ''' reflects the last MakeDoseSuccesArray call. Before any such call iNumObs is 0 and the file
    ''' is created empty. Errors are shown in a message box rather than thrown.
    ''' </summary>
    Public Sub WriteDoseSuccesArrayToFile(ByVal path As String)
        Dim fileWriter As IO.StreamWriter
        Dim i As Integer
        Try
            fileWriter = New IO.StreamWriter(path)
            For i = 0 To timeSuccesArray_.iNumObs - 1
                fileWriter.WriteLine(timeSuccesArray_.dX(i).ToString & "," & _
                    timeSuccesArray_.dY(i).ToString)
            Next
            fileWriter.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the output table from scratch on each call. It adds one row per time interval with
    ''' the observed and model percentages, then an empty separator row, then ten labelled rows that
    ''' carry model statistics in the Time column. For n intervals the table therefore has n + 11
    ''' rows, and it is also kept for the read-only property.
    ''' </summary>
    Public Function MakeOutputDataTable() As DataTable
        Dim dtrOutputDataTableRows(0 To iNumTimeIntervals_ - 1) As DataRow
        dTablOutputDataTable_ = New DataTable()
        ' Columns.Add by name creates String columns, and their types are changed right after,
        ' while the table is still empty. D and E remain String and are given no values in this
        ' method.
        dTablOutputDataTable_.Columns.Add("IRMA")
        dTablOutputDataTable_.Columns("IRMA").DataType = GetType(String)
        dTablOutputDataTable_.Columns.Add("Time")
        dTablOutputDataTable_.Columns("Time").DataType = GetType(Double)
        dTablOutputDataTable_.Columns.Add("Dead")
        dTablOutputDataTable_.Columns("Dead").DataType = GetType(Integer)
        dTablOutputDataTable_.Columns.Add("Batch")
        dTablOutputDataTable_.Columns("Batch").DataType = GetType(Integer)
        dTablOutputDataTable_.Columns.Add("D")
        dTablOutputDataTable_.Columns.Add("E")
        dTablOutputDataTable_.Columns.Add("T(Mins)")
        dTablOutputDataTable_.Columns("T(Mins)").DataType = GetType(Double)
        dTablOutputDataTable_.Columns.Add("yTest")
        dTablOutputDataTable_.Columns("yTest").DataType = GetType(Double)
        dTablOutputDataTable_.Columns.Add("yAdjusted")
        dTablOutputDataTable_.Columns("yAdjusted").DataType = GetType(Double)
        Dim i As Integer
        For i = 0 To iNumTimeIntervals_ - 1
            dtrOutputDataTableRows(i) = dTablOutputDataTable_.NewRow()
            dtrOutputDataTableRows(i)("Time") = dTime(i)
            dtrOutputDataTableRows(i)("Dead") = iDead(i)
            dtrOutputDataTableRows(i)("Batch") = iBatch(i)
            dtrOutputDataTableRows(i)("T(Mins)") = dTime(i)
            ' Observed percentage: 3 dead out of 10 gives 30. The / operator divides the Integer
            ' operands as Doubles, so nothing is truncated.
            dtrOutputDataTableRows(i)("yTest") = iDead(i) / iBatch(i) * 100
            ' The model value is taken at the log of the time, the same scale the LT50 and LT90
            ' rows use.
            dtrOutputDataTableRows(i)("yAdjusted") = getYadjustedLogistic(dModelIntercept, dModelSlope, Log(dTime_(i)))
            dTablOutputDataTable_.Rows.Add(dtrOutputDataTableRows(i))
        Next
        Dim rDataRow As DataRow
        rDataRow = dTablOutputDataTable_.NewRow
        ' Blank row separating the per-interval data from the statistics block.
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "Intercept"
        rDataRow("Time") = dModelIntercept
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "Slope"
        rDataRow("Time") = dModelSlope_
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "LT50"
        ' The LT50 and LT90 rows hold values on the model's log-time scale; only the XML dataset
        ' converts them with Exp.
        rDataRow("Time") = dEfectiveDose50
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "LT90"
        rDataRow("Time") = dEfectiveDose90
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "b0 SE"
        rDataRow("Time") = dModelInterceptStdError_
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "b0 Z val"
        rDataRow("Time") = dModelInterceptZValue
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "b0 pval"
        rDataRow("Time") = dModelInterceptPval
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "b1 SE"
        rDataRow("Time") = dModelSlopeStdError
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "b1 Z val"
        rDataRow("Time") = dModelSlopeZValue
        dTablOutputDataTable_.Rows.Add(rDataRow)

        rDataRow = dTablOutputDataTable_.NewRow
        rDataRow("IRMA") = "b1 pval"
        rDataRow("Time") = dModelSlopePval_
        dTablOutputDataTable_.Rows.Add(rDataRow)

        MakeOutputDataTable = dTablOutputDataTable_
    End Function
#End Region

#Region "Report Functions"
    ''' <summary>
    ''' Writes the report XML to xmlDatasetPath_, so WriteReportFiles must set the paths first. The
    ''' nesting is ReportStart, then Experiment with metadata attributes, then a Time element named
    ''' by the dose. That Time element holds LC50, LC90, the image path and one Details element per
    ''' interval with its time and rounded percentage. If the writer cannot be created, a message
    ''' box is shown and nothing is written.
    ''' </summary>
    Private Sub WriteXMLDataset()

        Dim i As Integer
        ' Create an XmlWriterSettings object with the correct options.
        Dim _exportDestination As String = New String("report_resources")
        Dim proba As Double
        Dim element As Integer = 0
        Dim myXmlWriterSettings As XmlWriterSettings = New XmlWriterSettings()
        myXmlWriterSettings.Indent = True
        ' One tab per indentation level.
        myXmlWriterSettings.IndentChars = ("" & ChrW(9) & "")

        ' Write the XML data to the file using the XmlWriter.
        ' Make sure to flush and to close the XmlWriter or data will 
        ' not be written to the file.
        Dim myXmlWriter As XmlWriter
        Try
            myXmlWriter = XmlWriter.Create(xmlDatasetPath_, myXmlWriterSettings)
            myXmlWriter.WriteStartDocument()
        Catch ex As Exception
            MsgBox("Report XML dataset error!", MsgBoxStyle.Critical)
            Exit Sub
        End Try

        myXmlWriter.WriteStartElement("ReportStart")

        myXmlWriter.WriteStartElement("Experiment")
        myXmlWriter.WriteAttributeString("exp", Convert.ToString(expid))
        myXmlWriter.WriteAttributeString("update", Convert.ToString(update))
        myXmlWriter.WriteAttributeString("cdate", Convert.ToString(crdate))
        myXmlWriter.WriteAttributeString("idperson", Convert.ToString(idperson))
        myXmlWriter.WriteAttributeString("idsample", Convert.ToString(idsample))
        myXmlWriter.WriteAttributeString("generation", Convert.ToString(generation))

        myXmlWriter.WriteStartElement("Time")
        myXmlWriter.WriteAttributeString("name", CStr(dDose))

        myXmlWriter.WriteStartElement("LC50")
        ' The model works on log time, so Exp converts LT50 back to time units before rounding to
        ' three places, with halves rounded away from zero; Exp(2) is written as 7.389.
        myXmlWriter.WriteString(CStr(Math.Round(Exp(dEfectiveDose50), 3, MidpointRounding.AwayFromZero)))
        myXmlWriter.WriteEndElement()

        myXmlWriter.WriteStartElement("LC90")
        myXmlWriter.WriteString(CStr(Math.Round(Exp(dEfectiveDose90), 3, MidpointRounding.AwayFromZero)))
        myXmlWriter.WriteEndElement()

        element = CInt(dDose_)
        myXmlWriter.WriteStartElement("Image")
        ' Location of the PNG from WriteTimeResponseGraph, built from the same route pieces that
        ' WriteReportFiles uses for pngGraphPath_.
        myXmlWriter.WriteString(sReportRoute & picturefilepath & _
            pngGraphFileName_)
        myXmlWriter.WriteEndElement()

        For i = 0 To iNumTimeIntervals - 1
            myXmlWriter.WriteStartElement("Details")

            myXmlWriter.WriteStartElement("Time")
            ' The Double is converted implicitly to the String that WriteString expects, using the
            ' current culture's number format.
            myXmlWriter.WriteString(dTime_(i))
            myXmlWriter.WriteEndElement()

            myXmlWriter.WriteStartElement("Percent")
            ' Same observed percentage as the table's yTest column.
            proba = iDead(i) / iBatch(i) * 100
            myXmlWriter.WriteString(CStr(Math.Round(proba, 3, MidpointRounding.AwayFromZero)))
            myXmlWriter.WriteEndElement()

            myXmlWriter.WriteEndElement()
        Next

        ' These three calls close Time, Experiment and ReportStart, in that order; the LC, Image
        ' and Details elements were closed as they were written.
        myXmlWriter.WriteEndElement()
        myXmlWriter.WriteEndElement()
        myXmlWriter.WriteEndElement()

        myXmlWriter.WriteEndDocument()
        ' Flush and Close push the buffered XML to the file.
        myXmlWriter.Flush()
        myXmlWriter.Close()

    End Sub
    ''' <summary>
    ''' Renders the observed and fitted percentages onto a 400 by 300 bitmap and saves it as a PNG
    ''' at pngGraphPath_. The saved image comes from pane.Draw on the bitmap's Graphics, not from
    ''' the control's own surface.
    ''' </summary>
    Private Sub WriteTimeResponseGraph()
        Dim i As Integer = 0
        Dim crvLine As LineItem
        Dim xsize1(1), y(1) As Double
        Dim labels As String()

        Dim pane As GraphPane = Me.zg1.GraphPane

        Dim list1 As New PointPairList
        Dim list2 As New PointPairList

        Using screen As Graphics = zg1.CreateGraphics()
            screen.Clear(Color.White)
        End Using
        ' Clears the curves and objects left from an earlier call, so repeated reports do not
        ' stack old series on the pane.
        Me.zg1.GraphPane.CurveList.Clear()
        Me.zg1.GraphPane.GraphObjList.Clear()
        Dim rec As RectangleF
        rec.Height = 300
        rec.Width = 400
        pane.Rect = rec
        Dim bmp As New Bitmap(400, 300)
        Dim g As Graphics = Graphics.FromImage(bmp)

        ' Set the GraphPane title
        pane.Title.Text = "Time Reponse"

        ' Set the titles and axis labels
        pane.XAxis.Title.Text = "Time(Minutes)"
        pane.YAxis.Title.Text = "% Dead"

        labels = New String(9) {}
        labels(0) = "10"
        labels(1) = "20"
        labels(2) = "30"
        labels(3) = "40"
        labels(4) = "50"
        labels(5) = "60"
        labels(6) = "70"
        labels(7) = "80"
        labels(8) = "90"
        labels(9) = "100"

        pane.YAxis.Scale.TextLabels() = labels

        pane.XAxis.Type = AxisType.Linear
        pane.YAxis.Type = AxisType.Linear
        ' The axis range comes from the first and last time, so it covers every point only when
        ' dTime_ is in ascending order.
        pane.XAxis.Scale.Min = Me.dTime_(0)
        pane.XAxis.Scale.Max = Me.dTime_(Me.dTime.Length - 1)
        pane.YAxis.Scale.Min = 0
        ' Percentages are plotted on a fixed scale from 0 to 100.
        pane.YAxis.Scale.Max = 100

        pane.Legend.IsVisible = True
        pane.Legend.Position = LegendPos.TopCenter

        pane.XAxis.MajorGrid.IsVisible = True
        pane.YAxis.MajorGrid.IsVisible = True
        pane.Fill() = New ZedGraph.Fill(Color.Gold, Color.FromArgb(255, 255, 225), 45.0F)
        pane.Chart.Fill = New Fill(Color.Goldenrod, Color.FromArgb(220, 220, 255), 45.0F)
        pane.Chart.Border = New Border(True, Color.White, 1.0F)
        Dim xvaluen(0 To Me.iNumTimeIntervals_ - 1), yadjust1(0 To Me.iNumTimeIntervals_ - 1), ytests(0 To Me.iNumTimeIntervals_ - 1) As Double

        ' Same observed and model values as MakeOutputDataTable, with the model evaluated at the
        ' log of each time.
        For i = 0 To iNumTimeIntervals_ - 1
            xvaluen(i) = Me.dTime_(i)
            ytests(i) = Me.iDead(i) / Me.iBatch(i) * 100
            yadjust1(i) = getYadjustedLogistic(Me.dModelIntercept, Me.dModelSlope, Log(Me.dTime_(i)))
        Next

        ' This loop runs to dTime.Length, while the value arrays were sized by iNumTimeIntervals_,
        ' so the time array must not be longer than that count.
        For i = 0 To dTime.Length - 1
            list1.Add(Me.dTime_(i), ytests(i))
            list2.Add(Me.dTime_(i), yadjust1(i))
        Next
        Dim crv As LineItem = pane.AddCurve("Actual Response", _
            list1, Color.DarkGreen, SymbolType.Square)
        ' Observed points are shown as markers only, while the model curve keeps its connecting
        ' line.
        crv.Line.IsVisible = False
        crvLine = pane.AddCurve("Adjusted Model", _
             list2, Color.Blue, SymbolType.Circle)

        ' AxisChange recalculates the pane's scales and layout before the pane is drawn onto the
        ' bitmap.
        Me.zg1.AxisChange()
        Me.zg1.Refresh()
        g.Clear(Color.FromArgb(255, 255, 255, 255))
        pane.Draw(g)

        bmp.Save(pngGraphPath_, Imaging.ImageFormat.Png)
        g.Dispose()
        bmp.Dispose()
    End Sub
#End Region

#Region "Report Methods"
    ''' <summary>
    ''' Builds both file names from expid, the dose and today's date in yyyy-MM-dd form. With expid
    ''' 0 and dose 5, the XML name is "05" followed by the date and ".xml". The paths are set before
    ''' either writer runs because both writers read them from fields.
    ''' </summary>
    Public Sub WriteReportFiles()
        xmlDatasetFileName_ = expid.ToString & dDose_ & _
            Format(Now, "yyyy-MM-dd") & ".xml"
        pngGraphFileName_ = expid.ToString & dDose_ & _
            Format(Now, "yyyy-MM-dd") & ".png"
        xmlDatasetPath_ = sReportRoute & _
            xmldatasetfilepath & xmlDatasetFileName_
        pngGraphPath_ = sReportRoute & _
            picturefilepath & pngGraphFileName_
        Try
            ' The graph is written first, then the XML that refers to it. An exception from either
            ' ends the report with a generic message, and if the graph fails the XML is not
            ' written.
            WriteTimeResponseGraph()
            WriteXMLDataset()
        Catch ex As Exception
            MsgBox("Unhandled exception! Report files.", MsgBoxStyle.Critical)
            Exit Sub
        Finally

        End Try
    End Sub

#End Region

End Class
End Namespace
