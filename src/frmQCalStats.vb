''' <summary>
''' Shows the intercept and slope of a fitted logit model and inverts that model for a chosen
''' response probability. The constructor's tag routes the Qcal response object through one of two
''' write-only properties into a shared late-bound field, which Load and the trackbar handler then
''' read. Load starts at probability 0.5, and each scroll divides the trackbar value by 100 and
''' recomputes the result.
''' </summary>
Public Class frmQCalStats
    ''' <summary>
    ''' Untyped so it can hold either experiment type; its members are resolved at run time.
    ''' </summary>
    Dim myResExp

    Public Sub New(ByVal initialObject As Object, ByVal itag As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Tag = itag

        ' Add any initialization after the InitializeComponent() call.
        If Me.Tag = 0 Then
            DoseResponseFromQcal = initialObject
        ElseIf Me.Tag = 1 Then
            TimeResponseFromQcal = initialObject
        End If


    End Sub

    Private Sub tbrResponseValue_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbrResponseValue.Scroll
        Dim myResponseValue As Double = 0D

        ' The trackbar value is treated as hundredths, so 50 becomes a probability of 0.5.
        txtXValue.Text = CStr(tbrResponseValue.Value / 100)
        myResponseValue = tbrResponseValue.Value / 100

        txtYAdjValue.Text = getPredictedY(myResExp.dModelIntercept, myResExp.dModelSlope, myResponseValue)
    End Sub

    Private Sub frmQCalStats_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtXValue.Text = CStr(0.5)
        tbrResponseValue.Value = 50

        txtYAdjValue.Text = getPredictedY(myResExp.dModelIntercept, myResExp.dModelSlope, CDbl(txtXValue.Text))
        txtB0.Text = myResExp.dModelIntercept
        txtB1.Text = myResExp.dModelSlope
    End Sub

    Public Function getPredictedY(ByVal dModelIntercept As Double, ByVal dModelSlope As Double, ByVal dTesty As Double)
        Dim myFinalY As Double
        ' Solves logit(p) = b0 + b1·x for x; for example, b0 = -2, b1 = 4 and p = 0.5 give (0 + 2)
        ' / 4 = 0.5.
        myFinalY = (Math.Log(dTesty / (1 - dTesty)) - dModelIntercept) / dModelSlope
        Return myFinalY
    End Function

    Public WriteOnly Property DoseResponseFromQcal() As Qcal.IRMA.IRDoseResponseExp
        Set(ByVal value As Qcal.IRMA.IRDoseResponseExp)
            myResExp = value
        End Set
    End Property

    Public WriteOnly Property TimeResponseFromQcal() As Qcal.IRMA.IRTimeResponseExp
        Set(ByVal value As Qcal.IRMA.IRTimeResponseExp)
            myResExp = value
        End Set
    End Property

End Class
