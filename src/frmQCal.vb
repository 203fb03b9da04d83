Imports System.Math, System.IO
Imports Qcal.IRMA
Imports Qcal.DDSS

''' <summary>
''' Main form. It holds the grid, the fitted results and the plot for the experiment type picked on
''' the toolbar.
''' </summary>
Public Class frmQCal

    ''' <summary>
    ''' Nothing outside runTRCalculations and runDRCalculations.
    ''' </summary>
    Private LReg As BinaryLogisticRegression
    Private myDoseResExp As IRDoseResponseExp
    Private myTimeResExp As IRTimeResponseExp
    ''' <summary>
    ''' 0 means dose response and 1 means time response. It is set only by ActivateDoseResponse and
    ''' ActivateTimeDoseResponse, and it selects the run, export and custom-values paths.
    ''' </summary>
    Private iExpType As Integer

    Private Sub runTRCalculations()
        '**************************************************************
        ' Purpose:  This function will:
        '               Call read the raw data exp. 
        '               Call Log Reg. Analysis
        '**************************************************************
        '-------------------------------------------------------------
        ' Define Variables:
        '------------------
        Dim dLLike, dAIC As Double
        Dim dCoefsarr(,) As Double
        Dim xTest As Double()
        Dim arrFcastCI(1) As Object
        Dim dMatrx(1, 1) As Double

        '-------------------------------------------------------------
        'Instantiate class objects
        '-------------------------
        myTimeResExp = New IRTimeResponseExp
        LReg = New BinaryLogisticRegression
        '---------------------------------------------------
        'Initial Work: Read Data and Run Helper functions
        ' in other objects
        '---------------------------------------------------
        ReadTRExpRawData(myTimeResExp)
        myTimeResExp.MakeDoseSuccesArray()


        '---------------------------------------------------
        'Binary Logistic Regression Calculations
        '---------------------------------------------------
        Dim i, iCol As Integer
        Dim iDF As Long

        ' Sized from TimeSuccesArray, which is read after MakeDoseSuccesArray has run, so keep
        ' that call ahead of this line.
        Dim xTrain(myTimeResExp.TimeSuccesArray.iNumObs - 1, 1) As Double

        '------------------------------------------------------
        'load up training Matrix xtrain() with the following
        '-----------------------------------------------------
        'populate xtrain(,0)= log of time
        'populate xTrain(,1)= yObserved(exp)
        '------------------------------------------------------
        For i = 0 To myTimeResExp.TimeSuccesArray.iNumObs - 1
            ' Math.Log gives negative infinity for a time of 0 and NaN for a negative one, so
            ' every time entered must be above zero before the fit.
            xTrain(i, 0) = Log(myTimeResExp.TimeSuccesArray.dX(i))
            xTrain(i, 1) = myTimeResExp.TimeSuccesArray.dY(i)
        Next i
        '---------------------------------------------------
        ' Only one y-filed in the training set 
        ' at this time. NO WRAPPED FREQ SUPPORTED YET
        '------------------------------------------------

        LReg.data = xTrain
        ' These fit settings match runDRCalculations. Change both methods together.
        iDF = 1
        LReg.Alpha = 0.05
        LReg.Convg = 1.0E-08
        LReg.Maxiter = 15
        '------------------------------------------------------
        'Calculate Logistic Regression & parameters
        '------------------------------------------------------
        LReg.Calculate(iDF)

        ' Row 0 holds the intercept and row 1 the slope. Columns 0 to 3 hold the estimate,
        ' standard error, z value and p value, as read below.
        dCoefsarr = LReg.Coefs
        dLLike = LReg.LogLike
        dAIC = LReg.AIC

        myTimeResExp.dModelIntercept = dCoefsarr(0, 0)
        myTimeResExp.dModelSlope = dCoefsarr(1, 0)

        'Model Statistics for a Time Response Curve
        myTimeResExp.dModelInterceptStdError = dCoefsarr(0, 1)
        myTimeResExp.dModelInterceptZValue = dCoefsarr(0, 2)
        myTimeResExp.dModelInterceptPval = dCoefsarr(0, 3)

        myTimeResExp.dModelSlopeStdError = dCoefsarr(1, 1)
        myTimeResExp.dModelSlopeZValue = dCoefsarr(1, 2)
        myTimeResExp.dModelSlopePval = dCoefsarr(1, 3)

        arrFcastCI(0) = myTimeResExp.dEfectiveDose50
        arrFcastCI(1) = myTimeResExp.dEfectiveDose90

        ' Set FCastCI before Estimate. The two values passed in are the stored 50% and 90%
        ' estimates, in log units.
        LReg.FCastCI = 1
        LReg.Estimate(arrFcastCI)
        ' LReg.ci replaces the array allocated at the top of this method; it is not copied into
        ' it.
        dMatrx = LReg.ci

        txtIntercept.Text = myTimeResExp.dModelIntercept.ToString("N4")
        txtInterceptStdError.Text = myTimeResExp.dModelInterceptStdError.ToString("N4")
        txtInterceptZValue.Text = myTimeResExp.dModelInterceptZValue.ToString("N4")
        txtInterceptPval.Text = myTimeResExp.dModelInterceptPval.ToString("G4")

        txtSlope.Text = myTimeResExp.dModelSlope.ToString("N4")
        txtSlopeStdError.Text = myTimeResExp.dModelSlopeStdError.ToString("N4")
        txtSlopeZvalue.Text = myTimeResExp.dModelSlopeZValue.ToString("N4")
        txtSlopePval.Text = myTimeResExp.dModelSlopePval.ToString("G4")

        ' Math.Log is the natural log, so Exp undoes it. For example, a stored value of -2.3026 is
        ' shown as 0.1000, while the Log boxes show -2.3026.
        txtLX50.Text = Exp(myTimeResExp.dEfectiveDose50).ToString("N4")
        txtLX90.Text = Exp(myTimeResExp.dEfectiveDose90).ToString("N4")
        txtLogLX50.Text = myTimeResExp.dEfectiveDose50.ToString("N4")
        txtLogLX90.Text = myTimeResExp.dEfectiveDose90.ToString("N4")

        'create conf intervals array
        For i = 0 To 1
            For iCol = 0 To 1
                ' Each limit in LReg.ci is overwritten in place with getPredictedY of that limit.
                ' The LL and UL boxes show these converted values, not the raw ci entries.
                dMatrx(i, iCol) = myTimeResExp.getPredictedY(myTimeResExp.dModelIntercept, myTimeResExp.dModelSlope, dMatrx(i, iCol))
            Next iCol
        Next i

        txtLX50ConIntLL.Text = dMatrx(0, 0).ToString("N4")
        txtLX50ConIntUL.Text = dMatrx(0, 1).ToString("N4")

        txtLX90ConfIntLL.Text = dMatrx(1, 0).ToString("N4")
        txtLX90ConfIntUL.Text = dMatrx(1, 1).ToString("N4")

        'OPVB's "Show solution in datagridview Proc." Modified for QCal
        Dim actual(myTimeResExp.iNumTimeIntervals - 1) As Double
        For i = 0 To myTimeResExp.iNumTimeIntervals - 1
            ' VB "/" on two Integers returns a Double, so nothing is truncated. For example, 16
            ' dead of 60 gives 26.67. A batch of 0 gives Infinity, or NaN when dead is also 0.
            actual(i) = (myTimeResExp.iDead(i) / myTimeResExp.iBatch(i)) * 100
        Next

        Dim yadjusted(myTimeResExp.iNumTimeIntervals - 1) As Double

        '****************************************************************
        '****************************************************************
        '**********   Begin VB6 Port  *******************************
        '     * - This was code taken from the OPVB
        '     * code, but it was modified to keep the log value and the
        '     * regular value of the dose on the plot.
        '     * I switched x and xTest. The used used x as the independent
        '     * value and that made it confusing to modify the plot proc.
        '     Revised 2-24-09.
        '       *
        '*****************************************************************
        ReDim xTest(myTimeResExp.iNumTimeIntervals - 1)

        For i = 0 To myTimeResExp.iNumTimeIntervals - 1
            ' The plot x is the natural log of time, the same scale as the fit.
            xTest(i) = Log(myTimeResExp.dTime(i))
            yadjusted(i) = getYadjustedLogistic(myTimeResExp.dModelIntercept, _
                                                myTimeResExp.dModelSlope, _
                                                xTest(i))
        Next

        '**********************************************************
        'method modified such that 1 is for Time Responses,
        '0 is for Dose Responses
        '**********************************************************
        CreateGraph(graphPanel, myTimeResExp.iNumTimeIntervals, actual, yadjusted, _
                     xTest, 1)

        ' LReg is set only for the length of a run. Other members must not rely on it afterwards.
        LReg = Nothing
    End Sub 'runcalculations

    Private Sub runDRCalculations()
        '**************************************************************
        ' Purpose:  This function will:
        '               Call read the raw data exp. 
        '               Call Log Reg. Analysis
        '**************************************************************
        '-------------------------------------------------------------
        ' Define Variables:
        '------------------
        Dim dLLike, dAIC As Double
        Dim dCoefsarr(,), dCiArr(,) As Double
        Dim xTest As Double()
        Dim arrFcastCI(1) As Object

        '-------------------------------------------------------------
        'Instantiate class objects
        '-------------------------
        myDoseResExp = New IRDoseResponseExp
        LReg = New BinaryLogisticRegression
        '---------------------------------------------------
        'Initial Work: Read Data and Run Helper functions
        ' in other objects
        '---------------------------------------------------
        ReadDRExpRawData(myDoseResExp)
        myDoseResExp.MakeDoseSuccesArray()
        ' Must run before the plotting loop, which reads dLogDose. The time path takes Log inline
        ' instead.
        myDoseResExp.CalculateLogOfDose() ' only needed for Dose Res

        '---------------------------------------------------
        'Binary Logistic Regression Calculations
        '---------------------------------------------------
        Dim i, iCol As Integer
        Dim iDF As Long

        ' Sized from doseSuccesArray, so it must follow MakeDoseSuccesArray.
        Dim xTrain(myDoseResExp.doseSuccesArray.iNumObs - 1, 1) As Double

        '------------------------------------------------------
        'load up training Matrix xtrain() with the following
        '-----------------------------------------------------
        'populate xtrain(,0)= logDose
        'populate xTrain(,1)= yObserved(exp)
        '------------------------------------------------------
        For i = 0 To myDoseResExp.doseSuccesArray.iNumObs - 1
            ' Same rule as the time fit: a dose of 0 gives negative infinity. The smallest sample
            ' dose, 0.01, becomes about -4.6052 here.
            xTrain(i, 0) = Log(myDoseResExp.doseSuccesArray.dX(i))
            xTrain(i, 1) = myDoseResExp.doseSuccesArray.dY(i)
        Next i
        '---------------------------------------------------
        ' Only one y-filed in the training set 
        ' at this time. NO WRAPPED FREQ SUPPORTED YET
        '------------------------------------------------

        LReg.data = xTrain
        ' These fit settings match runTRCalculations. Change both methods together.
        iDF = 1
        LReg.Alpha = 0.05
        LReg.Convg = 1.0E-08
        LReg.Maxiter = 15
        '------------------------------------------------------
        'Calculate Logistic Regression & parameters
        '------------------------------------------------------
        LReg.Calculate(iDF)

        dCoefsarr = LReg.Coefs
        dLLike = LReg.LogLike
        dAIC = LReg.AIC

        myDoseResExp.dModelIntercept = dCoefsarr(0, 0)
        myDoseResExp.dModelSlope = dCoefsarr(1, 0)

        'Model Statistics for a Dose Response Curve
        myDoseResExp.dModelInterceptStdError = dCoefsarr(0, 1)
        myDoseResExp.dModelInterceptZValue = dCoefsarr(0, 2)
        myDoseResExp.dModelInterceptPval = dCoefsarr(0, 3)

        myDoseResExp.dModelSlopeStdError = dCoefsarr(1, 1)
        myDoseResExp.dModelSlopeZValue = dCoefsarr(1, 2)
        myDoseResExp.dModelSlopePval = dCoefsarr(1, 3)

        arrFcastCI(0) = myDoseResExp.dEfectiveDose50
        arrFcastCI(1) = myDoseResExp.dEfectiveDose90

        LReg.FCastCI = 1
        LReg.Estimate(arrFcastCI)
        dCiArr = LReg.ci
        txtIntercept.Text = myDoseResExp.dModelIntercept.ToString("N4")
        txtInterceptStdError.Text = myDoseResExp.dModelInterceptStdError.ToString("N4")
        txtInterceptZValue.Text = myDoseResExp.dModelInterceptZValue.ToString("N4")
        txtInterceptPval.Text = myDoseResExp.dModelInterceptPval.ToString("G4")
        txtSlope.Text = myDoseResExp.dModelSlope.ToString("N4")
        txtSlopeStdError.Text = myDoseResExp.dModelSlopeStdError.ToString("N4")
        txtSlopeZvalue.Text = myDoseResExp.dModelSlopeZValue.ToString("N4")
        txtSlopePval.Text = myDoseResExp.dModelSlopePval.ToString("G4")
        ' Exp turns the natural-log estimate back into a dose. For example, -2.9957 is shown as
        ' 0.0500.
        txtLX50.Text = Exp(myDoseResExp.dEfectiveDose50).ToString("N4")
        txtLX90.Text = Exp(myDoseResExp.dEfectiveDose90).ToString("N4")
        txtLogLX50.Text = myDoseResExp.dEfectiveDose50.ToString("N4")
        txtLogLX90.Text = myDoseResExp.dEfectiveDose90.ToString("N4")

        'create confint arr
        For i = 0 To 1
            For iCol = 0 To 1
                ' Converted in place as in the time fit. Row 0 is the 50% estimate and row 1 the
                ' 90% estimate; column 0 is LL and column 1 is UL.
                dCiArr(i, iCol) = myDoseResExp.getPredictedY(myDoseResExp.dModelIntercept, _
                                                         myDoseResExp.dModelSlope, _
                                                         dCiArr(i, iCol))
            Next iCol
        Next i

        txtLX50ConIntLL.Text = dCiArr(0, 0).ToString("N4")
        txtLX50ConIntUL.Text = dCiArr(0, 1).ToString("N4")
        txtLX90ConfIntLL.Text = dCiArr(1, 0).ToString("N4")
        txtLX90ConfIntUL.Text = dCiArr(1, 1).ToString("N4")


        'OPVB's "Show solution in datagridview Proc." Modified for QCal
        Dim actual(myDoseResExp.iNumDoses - 1) As Double
        For i = 0 To myDoseResExp.iNumDoses - 1
            ' Percent dead per grid row. The sample row 0.1, 36, 60 gives 60.
            actual(i) = (myDoseResExp.iDead(i) / myDoseResExp.iBatch(i)) * 100
        Next

        Dim yadjusted(myDoseResExp.iNumDoses - 1) As Double

        '****************************************************************
        '****************************************************************
        '**********   Begin VB6 Port  *******************************
        '     * - This was code taken from the OPVB
        '     * code, but it was modified to keep the log value and the
        '     * regular value of the dose on the plot.
        '     * I switched x and xTest. The used used x as the independent
        '     * value and that made it confusing to modify the plot proc.
        '     Revised 2-24-09.
        '       *
        '*****************************************************************
        ReDim xTest(myDoseResExp.iNumDoses - 1)

        For i = 0 To myDoseResExp.iNumDoses - 1
            xTest(i) = myDoseResExp.dLogDose(i)
            yadjusted(i) = getYadjustedLogistic(myDoseResExp.dModelIntercept, _
                                                myDoseResExp.dModelSlope, _
                                                xTest(i))
        Next
        '**********************************************************
        'method modified such that 1 is for Time Responses,
        '0 is for Dose Responses
        '**********************************************************

        CreateGraph(graphPanel, myDoseResExp.iNumDoses, actual, yadjusted, _
                     xTest, 0)

        LReg = Nothing
    End Sub 'runcalculations


    ''' <summary>
    ''' n must not exceed the length of xTest, yTest or yadjusted. xTest defaults to Nothing, so it
    ''' must be passed whenever n is above 0.
    ''' </summary>
    Private Sub CreateGraph( _
   ByVal zgc As ZedGraph.ZedGraphControl, _
   ByVal n As Integer, _
   ByVal yTest As Double(), _
   ByVal yadjusted As Double(), _
   Optional ByRef xTest As Double() = Nothing, _
   Optional ByVal iExpType As Integer = 0 _
)

        '-------------------------------------------------
        'Revised 2-27-09.  
        'Added an optional parameter to toggle title, x and y 
        'axis descriptions when to different types of plots.
        'Toggled to time response when 1
        'Orig. design and bulk of code from the OPVB project.
        '------------------------------------------------
        ' Get a reference to the GraphPane
        Dim myPane As ZedGraph.GraphPane = zgc.GraphPane

        ' Set the Titles
        With myPane
            Dim myCurve As ZedGraph.LineItem
            Dim myPointsTest As ZedGraph.PointPairList
            Dim myPointsyAdjusted As ZedGraph.PointPairList
            Dim i As Integer

            '**************************************
            ' Create two lists of data points
            '**************************************

            .CurveList.Clear()

            ' Set the Titles of main graph & axes
            '------------------------------------
            .Title.Text = "Binary Logistic Regression"

            ' This is the parameter, which hides the form field of the same name.
            If iExpType = 1 Then
                .XAxis.Title.Text = "Log(Minutes)"
            Else
                .XAxis.Title.Text = "Log(Dose)"
            End If

            .YAxis.Title.Text = "% Dead"


            myPointsTest = New ZedGraph.PointPairList
            myPointsyAdjusted = New ZedGraph.PointPairList

            ' Both series share xTest, so each observed point and its fitted point line up
            ' vertically.
            For i = 0 To n - 1
                myPointsTest.Add(xTest(i), yTest(i))
            Next

            For i = 0 To n - 1
                myPointsyAdjusted.Add(xTest(i), yadjusted(i))
            Next

            myCurve = .AddCurve("Experimental", myPointsTest, Color.Red, ZedGraph.SymbolType.Diamond)
            ' Observed points are markers only. The model series keeps its connecting line.
            myCurve.Line.IsVisible = False
            myCurve.Symbol.Fill = New ZedGraph.Fill(Color.Firebrick)

            myCurve = .AddCurve("Adjusted Model", myPointsyAdjusted, Color.Blue, ZedGraph.SymbolType.Circle)


        End With

        ' Tell ZedGraph to refigure the
        ' axes since the data have changed
        zgc.AxisChange()
        ' AxisChange rescales the axes to the new points. Refresh then repaints the graph.
        zgc.Refresh()
    End Sub

    Private Sub ClearGraph( _
   ByVal zgc As ZedGraph.ZedGraphControl, _
   Optional ByRef iExperimentType As Integer = 0 _
)

        ' Get a reference to the GraphPane
        Dim myPane As ZedGraph.GraphPane = zgc.GraphPane

        '*********************************************
        ' Clear out the last graph and establish title
        ' and axis labels/field
        '*********************************************
        With myPane

            .CurveList.Clear()

            ' Set the Titles of main graph & axes
            '------------------------------------
            .Title.Text = "Binary Logistic Regression"

            ' Defaults to the dose label when no type is passed, as in the form's Load handler.
            If iExperimentType = 1 Then
                .XAxis.Title.Text = "Log(Minutes)"
            Else
                .XAxis.Title.Text = "Log(Dose)"
            End If


            .YAxis.Title.Text = "%Dead/Knocked Down"

        End With

        zgc.Refresh()
    End Sub

    Private Sub dgDosis_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles dgDosis.KeyDown

        'Revised 2-25-09.
        'Ctrl-V pastes clipboard data into the grid,
        'Ctrl-C copies the selected cells to the clipboard.

        If e.KeyCode = Keys.V And e.Control Then
            ' This paste runs whether or not edit mode is on, because setting Value from code is
            ' not blocked by ReadOnly.
            PasteData()

        ElseIf e.KeyCode = Keys.C And e.Control Then
            tsbCopy_Click(sender, e)

        End If

    End Sub

    Private Sub frmQCal_Load(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MyBase.Load

        loadDoseResponseSampleData()

        ActivateDoseResponse()

        ' The grid starts read-only with sample data, so OK can fit at once without entering edit
        ' mode.
        tsbGridEdit.Checked = False
        btnOK.Enabled = True
        ClearGraph(graphPanel)
    End Sub

    ''' <summary>
    ''' Nine sample rows of dose, dead and total, each batch 60.
    ''' </summary>
    Private Sub loadDoseResponseSampleData()
        Dim doseResSampleData As DataGridViewRow

        dgDosis.Rows.Clear()
        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.01", "0", "60")
        dgDosis.Rows.Add(doseResSampleData)


        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.03", "4", "60")
        dgDosis.Rows.Add(doseResSampleData)

        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.05", "8", "60")
        dgDosis.Rows.Add(doseResSampleData)

        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.06", "9", "60")
        dgDosis.Rows.Add(doseResSampleData)

        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.07", "16", "60")
        dgDosis.Rows.Add(doseResSampleData)

        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.08", "21", "60")
        dgDosis.Rows.Add(doseResSampleData)

        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.1", "36", "60")
        dgDosis.Rows.Add(doseResSampleData)

        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.15", "42", "60")
        dgDosis.Rows.Add(doseResSampleData)

        'Load sample values into Grid
        doseResSampleData = MakeDGVRow("0.2", "42", "60")
        dgDosis.Rows.Add(doseResSampleData)

    End Sub

    Private Sub loadTimeResponseSampleData()
        Dim timeResSampleData As DataGridViewRow

        dgDosis.Rows.Clear()
        'Load sample values into Grid
        timeResSampleData = MakeDGVRow("10", "0", "60")
        dgDosis.Rows.Add(timeResSampleData)


        'Load sample values into Grid
        timeResSampleData = MakeDGVRow("20", "4", "60")
        dgDosis.Rows.Add(timeResSampleData)

        'Load sample values into Grid
        timeResSampleData = MakeDGVRow("30", "16", "60")
        dgDosis.Rows.Add(timeResSampleData)

        'Load sample values into Grid
        timeResSampleData = MakeDGVRow("40", "27", "60")
        dgDosis.Rows.Add(timeResSampleData)

        'Load sample values into Grid
        timeResSampleData = MakeDGVRow("50", "34", "60")
        dgDosis.Rows.Add(timeResSampleData)

        'Load sample values into Grid
        timeResSampleData = MakeDGVRow("60", "40", "60")
        dgDosis.Rows.Add(timeResSampleData)

    End Sub

    Private Sub tsEditGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tsbGridEdit.Click
        If tsbGridEdit.Checked = True Then
            Try
                dgDosis_Validating(tsbGridEdit, New System.ComponentModel.CancelEventArgs)
            Catch ex As Exception
            End Try
            ' Locks the grid and enables OK whatever the outcome of the Try above.
            dgDosis_Validated(tsbGridEdit, e)

            tsbGridEdit.Checked = False
        Else
            ' While the grid is editable, OK and export are off, so no fit or export reads rows
            ' that are still being changed.
            tsbGridEdit.Checked = True
            dgDosis.AllowUserToAddRows = True
            dgDosis.ReadOnly = False
            btnOK.Enabled = False
            tsbExcelCreate.Enabled = False
        End If

    End Sub

    Private Sub ValidatingGrid()

    End Sub

    Private Sub ReadDRExpRawData(ByVal myIRDRExp As IRDoseResponseExp)
        'Read Data to an IRDoseResponse Exp OBJ
        myIRDRExp.iNumDoses = dgDosis.RowCount
        ReDim myIRDRExp.dDose(myIRDRExp.iNumDoses - 1)
        ReDim myIRDRExp.iDead(myIRDRExp.iNumDoses - 1)
        ReDim myIRDRExp.iBatch(myIRDRExp.iNumDoses - 1)

        ' The arrays from the ReDims above are replaced by the ones getGridData returns. Column 1
        ' is x, column 2 is dead and column 3 is total.
        myIRDRExp.dDose = getGridData(1, True)
        myIRDRExp.iDead = getGridData(2, False)
        myIRDRExp.iBatch = getGridData(3, False)

    End Sub

    Private Sub ReadTRExpRawData(ByVal myTRExp As IRTimeResponseExp)
        'Read Data to an Time Response Exp OBJ
        myTRExp.iNumTimeIntervals = dgDosis.RowCount
        ReDim myTRExp.dTime(myTRExp.iNumTimeIntervals - 1)
        ReDim myTRExp.iDead(myTRExp.iNumTimeIntervals - 1)
        ReDim myTRExp.iBatch(myTRExp.iNumTimeIntervals - 1)

        myTRExp.dTime = getGridData(1, True)
        myTRExp.iDead = getGridData(2, False)
        myTRExp.iBatch = getGridData(3, False)

    End Sub


    ''' <summary>
    ''' Returns an Integer array, or a Double array when getDouble is True. The column number is
    ''' 1-based. The new-row placeholder is not counted.
    ''' </summary>
    Public Function getGridData(ByVal column As Integer, Optional ByRef getDouble As Boolean = False)
        'Instead of Parselist
        Dim i, iActualNumRows As Integer
        Dim iColumnValues() As Integer
        Dim dColumnValues() As Double

        iActualNumRows = 0
        For Each row As DataGridViewRow In dgDosis.Rows
            If row.IsNewRow Then Continue For


            iActualNumRows += 1
        Next

        ' ReDim takes an upper bound, so each array has iActualNumRows + 1 elements and the last
        ' one stays 0. For example, 9 rows give indices 0 to 9. Callers loop only to RowCount - 1.
        ReDim iColumnValues(iActualNumRows)
        ReDim dColumnValues(iActualNumRows)

        For i = 0 To iActualNumRows - 1
            If getDouble = False Then
                ' CType of Nothing gives 0. Non-numeric text throws InvalidCastException. Text
                ' with a fraction is rounded to even, so "4.5" gives 4 and "5.5" gives 6.
                iColumnValues(i) = CType(dgDosis(column - 1, i).Value, Integer)
            Else
                dColumnValues(i) = CType(dgDosis(column - 1, i).Value, Double)
            End If
        Next
        If getDouble = False Then
            Return iColumnValues
        End If
        Return dColumnValues
    End Function

    Private Sub tsbExcelCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tsbExcelCreate.Click
        Dim dt As New DataTable
        Dim filename As String = ""
        Dim commIndex As Integer = 0
        Dim saveFileDialog1 As New SaveFileDialog

        ' Export is enabled only after a run finishes without an exception, and switching type
        ' disables it. So the object for the current type has been filled here.
        If iExpType = 1 Then
            dt = myTimeResExp.MakeOutputDataTable
        Else
            dt = myDoseResExp.MakeOutputDataTable
        End If


        saveFileDialog1.Filter = "Excel files (*.xls)|*.xls|All files (*.*)|*.*"
        ' FilterIndex is 1-based, so 2 preselects "All files".
        saveFileDialog1.FilterIndex = 2
        saveFileDialog1.RestoreDirectory = True

        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            filename = saveFileDialog1.FileName


            If Not filename Is Nothing Then

                CreateXMLSS(filename, "IRMA outfile", dt)
            End If
        End If
        saveFileDialog1.Dispose()


    End Sub


    Private Sub PasteData()
        Dim getclp, astr, cellStr As String
        Dim rowVal(), cellVal() As String

        Dim iColIndex, iRowIndex As Integer

        '------------------------------------------------------------------------------ 
        'Put clipboard text in a string
        '------------------------------------------------------------------------------
        getclp = System.Windows.Forms.Clipboard.GetText()

        '------------------------------------------------------------------------------ 
        ' Split the string into an array of rows
        ' If check for 1 ror applies to the old excel "paste special" clipboard copy
        '------------------------------------------------------------------------------
        rowVal = getclp.Split(Environment.NewLine)
        ' Under .NET Framework 4.5 the string argument becomes its first Char, so this splits on
        ' carriage return only, and every later piece starts with the line feed. Text with no
        ' carriage return gives one piece and nothing is pasted.
        If rowVal.Length = 1 Then Exit Sub

        '------------------------------------------------------------------------------ 
        'Get Column index and row index of current selected cell in the DGV
        '------------------------------------------------------------------------------
        ' An erased grid has no current cell to paste at.
        If dgDosis.CurrentCell Is Nothing Then Exit Sub
        iColIndex = dgDosis.CurrentCell.ColumnIndex
        iRowIndex = dgDosis.CurrentCell.RowIndex


        For Each astr In rowVal
            ' The piece after the last line end holds nothing but line-end characters.
            If astr.Trim(ControlChars.Cr, ControlChars.Lf) = "" Then Exit Sub

            ' Keeps one row beyond the row being written, so the next pasted line always has a
            ' target row.
            If iRowIndex + 1 >= dgDosis.RowCount Then
                dgDosis.Rows.Add()
            End If

            '------------------------------------------------------------------------------ 
            ' Split the row into an array of cells.  Cells are divided by chr9 (tab)
            '------------------------------------------------------------------------------
            cellVal = astr.Split(ControlChars.Tab)

            '-------------------------------------------------------------------------
            ' For all cells in a row, place each cell's value in dgv
            '-------------------------------------------------------------------------

            For Each cellStr In cellVal
                If cellStr.Contains(ControlChars.Tab) Then
                    cellStr = cellStr.Replace(ControlChars.Tab, "")
                End If
                ' Cells to the right of the last grid column are dropped without a message.
                If iColIndex < dgDosis.ColumnCount Then
                    dgDosis.Item(iColIndex, iRowIndex).Value = cellStr
                End If

                iColIndex = iColIndex + 1
            Next cellStr

            ' Every row after the first restarts at the column of the first selected cell.
            iColIndex = dgDosis.SelectedCells.Item(0).ColumnIndex
            iRowIndex = iRowIndex + 1
        Next astr

    End Sub

    Private Sub tsbCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tsbGridCopy.Click

        Dim content As DataObject = dgDosis.GetClipboardContent
        ' With no cell selected, as in an erased grid, there is nothing to copy.
        If content Is Nothing Then Exit Sub
        Clipboard.SetDataObject(content)
    End Sub


    Private Sub tsbPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tsbPaste.Click

        ' Discards any uncommitted cell edit before the rows are replaced.
        dgDosis.CancelEdit()
        PasteFromExcel(dgDosis)
    End Sub

    Private Sub PasteFromExcel(ByVal objDataGridView As DataGridView)
        Dim str As String
        Dim arrstr(), strarr() As String
        Dim x, y As Integer

        str = Clipboard.GetText
        ' Rows end with CR LF, LF or CR. The empty pieces between them, and after the line end that
        ' ends a spreadsheet copy, add no row.
        arrstr = str.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)  'split the string into rows

        'This code fixed a defect in .4: Re did the way the code reads in xls data
        'if a cell is blanl from the xls snip. Bug Track 103
        objDataGridView.Rows.Clear()


        ' All rows were cleared above, so this adds exactly one row per piece.
        Try
            For y = 0 To arrstr.Length - 1
                If objDataGridView.Rows.Count < arrstr.Length Then
                    objDataGridView.Rows.Add()
                End If

                strarr = arrstr(y).Split(ControlChars.Tab)  ' Splits the row into an array of cells


                For x = 0 To strarr.Length - 1

                    objDataGridView(x, y).Value = strarr(x)

                Next

            Next
        Catch

            ' Any failure in the loop ends here, typically a row with more cells than the grid has
            ' columns. Rows filled before the failure stay in the grid.
            MessageBox.Show("INPUT ERROR" & vbCrLf & _
                            "More Columns in the source that in the destination!" & objDataGridView.ColumnCount)

        End Try

    End Sub

    ''' <summary>
    ''' Three text cells in grid order: x, dead, total. The values stay strings until getGridData
    ''' converts them.
    ''' </summary>
    Private Function MakeDGVRow(ByVal sCol1 As String, ByVal sCol2 As String, ByVal sCol3 As String)
        Dim newCell As DataGridViewCell
        Dim newRow As DataGridViewRow

        newRow = New DataGridViewRow()
        ' create cols with data

        'Populate Fields (Cell by Cell)
        newCell = New DataGridViewTextBoxCell()
        newCell.Value = sCol1
        newRow.Cells.Add(newCell)

        newCell = New DataGridViewTextBoxCell()
        newCell.Value = sCol2
        newRow.Cells.Add(newCell)

        newCell = New DataGridViewTextBoxCell()
        newCell.Value = sCol3
        newRow.Cells.Add(newCell)

        ' Return row object reference
        Return newRow


    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnOK.Click

        Try
            If iExpType = 1 Then
                runTRCalculations()
            Else
                runDRCalculations()
            End If

            ' Reached only when the run completes. After an exception both stay off, since the
            ' experiment object holds only part of that run.
            tsbExcelCreate.Enabled = True
            btnModeling.Enabled = True
        Catch ex As Exception
            tsbExcelCreate.Enabled = False
            btnModeling.Enabled = False
            MsgBox("You should not be seeing this. Bad programer, bad!" & vbCr & vbCr & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnCancel.Click
        Me.Close()
    End Sub


    Private Sub tsbDoseResponse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDoseResponse.Click
        ActivateDoseResponse()
    End Sub

    Private Sub tsbTimeResponse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbTimeResponse.Click
        ActivateTimeDoseResponse()
    End Sub

    Private Sub ActivateDoseResponse()

        tsbDoseResponse.Checked = True
        tsbTimeResponse.Checked = False
        tsbExcelCreate.Enabled = False
        btnModeling.Enabled = False

        Me.Text = "QCal - Dose Response"
        ' Set before ClearGraph so the x-axis title matches the mode.
        iExpType = 0
        dgTxtXvalues.HeaderText = "Dose"
        lblX50.Text = "LD50/KD50"
        lblX90.Text = "LD90/KD90"
        ' Replaces whatever rows the grid held.
        loadDoseResponseSampleData()
        ClearGraph(graphPanel, iExpType)
    End Sub

    Private Sub ActivateTimeDoseResponse()

        tsbDoseResponse.Checked = False
        tsbTimeResponse.Checked = True
        tsbExcelCreate.Enabled = False
        btnModeling.Enabled = False

        Me.Text = "QCal - Time Response"
        ' Set before ClearGraph so the axis reads Log(Minutes).
        iExpType = 1

        dgTxtXvalues.HeaderText = "Minutes"
        lblX50.Text = "LT/KDT50"
        lblX90.Text = "LT/KDT90"

        loadTimeResponseSampleData()
        ClearGraph(graphPanel, iExpType)

    End Sub

    Private Sub dgDosis_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles dgDosis.Validating

        Dim iRow, i, ic, iCol As Integer
        iRow = dgDosis.Rows.Count
        ' While the grid is editable its last row is the empty new row, which holds no data.
        If iRow > 0 AndAlso dgDosis.Rows(iRow - 1).IsNewRow Then iRow -= 1
        ic = dgDosis.ColumnCount

        ' Only reports problems. It never sets e.Cancel, so Validated still runs and locks the
        ' grid.
        If iRow = 0 Then
            MsgBox("No Data!", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' Stops at the first non-numeric cell, so only one message is shown per pass.
        For i = 0 To iRow - 1
            For iCol = 0 To ic - 1
                If Not IsNumeric(dgDosis.Item(iCol, i).Value) Then
                    MsgBox("The grid contains invalid characters. Only numerical values", MsgBoxStyle.Information)
                    Exit Sub
                End If
            Next iCol
        Next i

    End Sub

    Private Sub dgDosis_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles dgDosis.Validated
        dgDosis.ReadOnly = True
        dgDosis.AllowUserToAddRows = False
        btnOK.Enabled = True
    End Sub

    Private Sub btnModeling_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnModeling.Click

        'run current exp through  and give data to fromQcalStats

        Dim stats As frmQCalStats
        Dim objResponseExp As Object

        objResponseExp = New Object

        ' The experiment object is passed as Object. The custom values dialog gets the type both
        ' as an argument and in Tag.
        If iExpType = 0 Then
            objResponseExp = myDoseResExp
        ElseIf iExpType = 1 Then
            objResponseExp = myTimeResExp
        End If

        stats = New frmQCalStats(objResponseExp, iExpType)
        stats.Tag = iExpType
        stats.ShowDialog()
        stats.Dispose()

    End Sub

    Private Sub tsbErase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbErase.Click
        EraseDataGrid(dgDosis)
    End Sub

    Private Sub EraseDataGrid(ByVal objDataGridView As DataGridView)
        objDataGridView.Rows.Clear()
    End Sub

End Class
