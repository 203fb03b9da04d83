Option Strict Off
Option Explicit On
Imports System.Math
Namespace IRMA
''' <summary>
''' Fits the model in Calculate and scores new values in Estimate. Set data, the optional weights
''' and the flags, then call Calculate(1) for a model with an intercept or Calculate(0) without one.
''' Failures are reported through BinLogError rather than raised. Calculate can also show modal
''' message boxes, and two of them wait for a Yes/No answer.
''' </summary>
Public Class BinaryLogisticRegression
    'Performs binary logistic regression.
    '
    ' ----Reference----
    '    A program for binary logistic regression.
    '    Computer Programs in Biomedicine 16 (1983), 105-111.
    ' -----------------
    'Variables passed to object
    'Alpha: Critical alpha for the confidence intervals.
    Public WriteOnly Property Alpha() As Double
        Set(ByVal value As Double)
            Alpha_ = value
        End Set
    End Property
    Private Alpha_ As Double
    ' Number of groups for the Hosmer-Lemeshow test (default 10).
    Public WriteOnly Property someClass() As Object
        Set(ByVal value As Object)
            Class_ = value
        End Set
    End Property
    Private Class_ As Double
    ' Convergence criterion for Fisher Scoring: Default value is 1.0E-8
    ' If unspecified, Convergence Criterion set to 1.0E-8.
    Public WriteOnly Property Convg() As Object
        Set(ByVal value As Object)
            Convg_ = value
        End Set
    End Property
    Private Convg_ As Double
    ' Data array.  Data must be formated as follows:
    '   Predictor variables in the first columns.
    '   Response variable (0 or 1) in the last column.
    Public WriteOnly Property data() As Double(,)
        Set(ByVal value As Double(,))
            Data_ = value
        End Set
    End Property
    Private Data_ As Double(,)
    ' Output variables.
    ' AIC: Akaike Information Criterion
    Public ReadOnly Property AIC() As Object
        Get
            AIC = AIC_
        End Get
    End Property
    Private AIC_ As Double
    ' ChiSquare Matrix: Contains results from the Hosmer-Lemeshow Test
    ' Columns: 0. Number of cases; 1. Frequency of Failures
    '           2. Expected Frequency of Failures; 3. Frequency of Successes
    '           4. Expected Frequency of Successes; 5. Chi-square Contribution
    ' Rows: Number of Classes
    Public ReadOnly Property ChiSquare() As Object
        Get
            ChiSquare = ChiSquare_
        End Get
    End Property
    Private ChiSquare_ As Double(,)
    'Set to 1 to compute the confidence intervals in Estimate.
    Public WriteOnly Property FCastCI() As Object
        Set(ByVal value As Object)
            FcastCI_ = value
        End Set
    End Property
    Private FcastCI_ As Double
    ' Matrix of adjusted confidence intervals
    ' Column(0): Lower bounds
    ' Column(1): Upper bounds
    ' Row: Observation
    Public ReadOnly Property ci() As Object
        Get
            ci = CI_
        End Get
    End Property
    Private CI_ As Double(,)
    'Matrix of regression coefficients and related statistical values.
    'Column values:
    '      1) Regression Coefficient (Beta)
    '      2) Asymptotic Standard Error Based on Information Matrix
    '      3) Z value [Beta/ASE(Beta)]
    '      4) Pr > |Z| values based on standard normal distribution
    '      5) Adjusted lower bounds for the calculation of the CI (Alpha/2)
    '      6) Adjusted upper bounds for the calculation of the CI (Alpha/2)
    'Rows: Coefficients corresponding to the variable in the same row
    '           of the original data matrix.
    Public ReadOnly Property Coefs() As Object
        Get
            Coefs = Coefs_
        End Get
    End Property
    Private Coefs_ As Double(,) 'Beta coefficients
    Private b_ As Double()
    ' C: ROC area under the curve and equivalent to the Wilcoxin statistic.
    Public ReadOnly Property Cstat() As Object
        Get
            Cstat = C_
        End Get
    End Property
    Private C_ As Double
    'Change in parameter estimates when individual observations are deleted
    'Rows: Observations
    Public ReadOnly Property DBeta() As Object
        Get
            DBeta = DBeta_
        End Get
    End Property
    Private DBeta_ As Object()
    ' DBetaS: Confidence interval displacement diagnostic that measures the
    '   influence of each observation on each parameter.
    Public ReadOnly Property DBetaS() As Object
        Get
            DBetaS = DBetaS_
        End Get
    End Property
    Private DBetaS_ As Object()
    ' Delta: Individual change in deviance goodness of fit.
    Public ReadOnly Property Delta() As Object
        Get
            Delta = Delta_
        End Get
    End Property
    Private Delta_ As Object()
    ' DeltaChi2: Confidence interval displacement diagnostic that measures the
    '   influence of each observation on the overall fit of the model.
    Public ReadOnly Property DeltaChi2() As Object
        Get
            DeltaChi2 = DeltaChi2_
        End Get
    End Property
    Private DeltaChi2_ As Object()
    ' Degrees of freedom for the deviance.
    Public ReadOnly Property DevDf() As Object
        Get
            DevDf = DevDf_
        End Get
    End Property
    Private DevDf_ As Long
    ' Deviance: deviance goodness-of-fit statistic.
    Public ReadOnly Property Deviance() As Object
        Get
            Deviance = Deviance_
        End Get
    End Property
    Private Deviance_ As Double
    ' DevP: Pr > ChiSq for Deviance goodness of fit statistic
    Public ReadOnly Property DevP() As Object
        Get
            DevP = DevP_
        End Get
    End Property
    Private DevP_ As Double
    ' Dresid: Deviance residuals for each of the values of the predictor
    '   variables.
    Public ReadOnly Property Dresid() As Object
        Get
            Dresid = Dresid_
        End Get
    End Property
    Private Dresid_ As Object()
    ' Variables dropped from the model because of problems with collinearity
    ' or no variability in the values for the variable.
    ' Output: Matrix(0,x)=Column Value (used to index them in the data array)
    '         Matrix(1,x)=Reason (i.e., collinerearity or zero variance)
    Public ReadOnly Property DroppedVars() As Object
        Get
            DroppedVars = Drop_
        End Get
    End Property
    Private Drop_ As Object
    ' BinlogError: String value indicating a fatal error.
    ' Empty if it executed properly.
    Public ReadOnly Property BinLogError() As Object
        Get
            BinLogError = Error_
        End Get
    End Property
    Private Error_ As Object
    ' Fail: Number of cases where the response variable is zero.
    Public ReadOnly Property Fail() As Object
        Get
            Fail = Fail_
        End Get
    End Property
    Private Fail_ As Double
    ' FailW: Weighted number of cases where the response variable is zero.
    Public ReadOnly Property FailW() As Object
        Get
            FailW = FailW_
        End Get
    End Property
    Private FailW_ As Double
    'Set to 1 to compute the goodness-of-fit statistics and residuals.
    Public WriteOnly Property GOF_Test()
        Set(ByVal value)
            GOF_Test_ = value
        End Set
    End Property
    Private GOF_Test_ As Double
    ' Value of the Goodman Kruskal Gamma statistic for the relationship between
    '   the probabilities and the list of outcomes.
    Public ReadOnly Property Gamma() As Object
        Get
            Gamma = Gamma_
        End Get
    End Property
    Private Gamma_ As Double
    ' HLDf: Degrees of freedom for the Hosmer-Lemeshow Statistic
    Public ReadOnly Property HLDf() As Object
        Get
            HLDf = HLDf_
        End Get
    End Property
    Private HLDf_ As Long
    ' HLp: p-value for the Hosmer-Lemeshow Statistic
    ' Value based on a chi-square distribution with df=G-2
    Public ReadOnly Property HLP() As Object
        Get
            HLP = HLP_
        End Get
    End Property
    Private HLP_ As Double
    Public ReadOnly Property HLStat() As Object
        Get
            HLStat = HL_Stat_
        End Get
    End Property
    Private HL_Stat_ As Double
    'Set to 1 to compute the Hosmer-Lemeshow statistic.
    Public WriteOnly Property HL_Test()
        Set(ByVal value)
            HL_Test_ = value
        End Set
    End Property
    Private HL_Test_ As Double
    ' H2: -2LogLH2.
    Private H2_ As Double
    'HStep: Half-step adjustment
    ' Default setting is False
    Public WriteOnly Property HStep() As Object
        Set(ByVal value As Object)
            ' When True, each rejected step halves lambda instead of using the line search.
            HStep_ = value
        End Set
    End Property
    Private HStep_ As Boolean
    ' IterHist: Iteration history.
    '   Displays the number of iterations, -2 log likelihood and step adjustments.
    Public ReadOnly Property IterHist() As Object
        Get
            IterHist = IterHist_
        End Get
    End Property
    Private IterHist_ As Double(,)
    'Int: Intercept
    Private Int_ As Long
    'Leverage: The diagonal elements of the HAT matrix 
    Public ReadOnly Property Leverage() As Object
        Get
            Leverage = Leverage_
        End Get
    End Property
    Private Leverage_ As Object()
    ' Log2LH1: -2LogLH1.  (LogLikelihood for the 'null model' or intercept)
    Public ReadOnly Property Log2LH1() As Object
        Get
            Log2LH1 = Log2LH1_
        End Get
    End Property
    Private Log2LH1_ As Double
    ' Log2LH2: -2LogLH2. (LogLikelihood of the final model)
    Public ReadOnly Property Log2LH2() As Object
        Get
            Log2LH2 = Log2LH2_
        End Get
    End Property
    Private Log2LH2_ As Double
    ' Maximum number of iterations for the Fisher scoring algorithm
    ' If set to 0, MaxIter is set to 25.
    Public WriteOnly Property Maxiter() As Object
        Set(ByVal value As Object)
            MaxIter_ = value
        End Set
    End Property
    Private MaxIter_ As Long
    'MofA: Measure of association
    'Set to 1 to compute the measures of association.
    Public WriteOnly Property MofA()
        Set(ByVal value)
            MofA_ = value
        End Set
    End Property
    Private MofA_ As Double
    ' NC: Number of concordant pairs. A pair of observations
    '   for which the study case has a higher rank for the probability than
    '   the reference case of a pair where the study case falls in the lower
    '   ranked event probability.
    'ND: Number of discordant pairs.  A pair of observations
    '   for which the study case has a higher rank for the probability than
    '   the reference case of a pair where the study case falls in the higher
    '   ranked event probability.
    Public ReadOnly Property LogLike() As Object
        Get
            LogLike = LB_
        End Get
    End Property
    Private LB_ As Double
    Public ReadOnly Property LRDF() As Object
        Get
            LRDF = LRDF_
        End Get
    End Property
    Private LRDF_ As Long
    Private NC_ As Double
    Private ND_ As Double
    'LRP: Pr > ChiSq for likelihood ratio model chi-square.
    ' Chi-square with degrees of freedom equal to the difference in the number
    '   of parameters in the models twice the difference in log-likelihoods.
    Public ReadOnly Property LRPval() As Object
        Get
            LRPval = LRP_
        End Get
    End Property
    Private LRP_ As Double
    'LRstat: likelihood ratio model chi-square.
    'LRstat = 2(L1 - L2)
    Public ReadOnly Property LRStat() As Object
        Get
            LRStat = LRStat_
        End Get
    End Property
    Private LRStat_ As Double
    ' Odds ratio and associated confidence limits
    Public ReadOnly Property Odds() As Object
        Get
            Odds = Odds_
        End Get
    End Property
    Private Odds_ As Object(,)
    ' Pairs: Number of possible pairs of observations within different categories.
    Public ReadOnly Property Pairs() As Object
        Get
            Pairs = Pairs_
        End Get
    End Property
    Private Pairs_ As Double
    ' PctTied: The percent of pairs in the sample to which
    '   neither an event or a nonevent can be ascribed. This value is just the
    '   percent of ties.
    Public ReadOnly Property PctTied() As Object
        Get
            PctTied = PctTied_
        End Get
    End Property
    Private PctTied_ As Double
    ' PctCon and PctDis: Percentage of concordant/discordant relationships.
    Public ReadOnly Property pctCon() As Object
        Get
            pctCon = PctCon_
        End Get
    End Property
    Private PctCon_ As Double
    Public ReadOnly Property pctDis() As Object
        Get
            pctDis = PctDis_
        End Get
    End Property
    Private PctDis_ As Double
    ' Pearson degrees of freedom.
    Public ReadOnly Property PearsonDf() As Object
        Get
            PearsonDf = PearsonDf_
        End Get
    End Property
    Private PearsonDf_ As Long
    'Pp: Pr > ChiSq for Goodness-of-fit Pearson statistic
    Public ReadOnly Property PearsonP() As Object
        Get
            PearsonP = PearsonP_
        End Get
    End Property
    Private PearsonP_ As Double
    'PearsonS: Pearson residual for each the combinations
    '   values of the predictor variables.
    'Statistic divided by the square root of 1-Hii (from the hat matrix)
    Public ReadOnly Property PearsonS() As Object
        Get
            PearsonS = PearsonS_
        End Get
    End Property
    Private PearsonS_ As Object()
    ' Phat: Estimated values of the indicator random variable
    '   corresponding to the Y (response) variables.
    Public ReadOnly Property phat() As Object
        Get
            phat = Phat_
        End Get
    End Property
    Private Phat_ As Double()
    'pstat: Pearson goodness-of-fit statistic.  Sum of the
    '   squared Pearson residual values.
    'Presid: Pearson residuals for each of the values of the 
    '   predictor variables.
    Public ReadOnly Property PResid() As Object
        Get
            PResid = Presid_
        End Get
    End Property
    Private Presid_ As Object()
    Public ReadOnly Property Pstat() As Object
        Get
            Pstat = Pstat_
        End Get
    End Property
    Private Pstat_ As Double
    ' Variable used to store the weights associated with each of the
    ' responses.
    Public WriteOnly Property Weights() As Object
        Set(ByVal value As Object)
            ' Needs one weight per data row. When never set, Calculate uses weights of 1.
            Weights_ = value
        End Set
    End Property
    Private Weights_ As Double()
    ' Sum of the weights.
    Private W_ As Double
    ' Y: Response variable array
    Public ReadOnly Property Responses() As Object
        Get
            Responses = Y_
        End Get
    End Property
    Private Y_ As Double()
    ' ScoreP: p-value of the Score test for the overall model.
    Public ReadOnly Property ScoreP() As Object
        Get
            ScoreP = Score_P_
        End Get
    End Property
    Private Score_P_ As Double
    ' ScoreDf: Degrees of freedom for the score statistic
    Private Score_DF_ As Long
    Public ReadOnly Property ScoreDF() As Object
        Get
            ScoreDF = Score_DF_
        End Get
    End Property
    ' Scores: Predicted probabilities computed by Estimate.
    Public ReadOnly Property Scores() As Object
        Get
            Scores = Scores_
        End Get
    End Property
    Private Scores_ As Double()
    ' Score: Statistic value from the score test for the general association of
    '   the predictor variables to the response variables.
    Private Score_Stat_ As Double
    Public ReadOnly Property ScoreStat() As Object
        Get
            ScoreStat = Score_Stat_
        End Get
    End Property
    'Stats: Array containing the means and standard deviations of the predictor
    '   variables.
    ' Rows 0 and 1 contain the respective means and standard deviations.
    ' Columns: Variables
    Public ReadOnly Property Stats() As Object
        Get
            Stats = Stats_
        End Get
    End Property
    Private Stats_ As Double(,)
    ' Correlation and covariance matrices of the variables.
    Private R_ As Double(,)
    Private s_ As Double(,)
    ' SomersD: Somer's statistic.
    Public ReadOnly Property SomersD() As Object
        Get
            SomersD = SomersD_
        End Get
    End Property
    Private SomersD_ As Double
    'Success: Number of cases where the response variable is one.
    Public ReadOnly Property Success() As Object
        Get
            Success = Success_
        End Get
    End Property
    Private Success_ As Double
    'SuccessW: Weighted number of cases where the response variable is one.
    Public ReadOnly Property SuccessW() As Object
        Get
            SuccessW = SuccessW_
        End Get
    End Property
    Private SuccessW_ As Double
    'Tau: Kendall tau-a statistic.
    Public ReadOnly Property Tau() As Object
        Get
            Tau = Tau_
        End Get
    End Property
    Private Tau_ As Double
    'Ties: Number of tied pairs.
    'Pairs = NC+ND+Ties
    Public ReadOnly Property Ties() As Object
        Get
            Ties = Ties_
        End Get
    End Property
    Private Ties_ As Double
    'VarCovar: Variance covariance matrix
    Public ReadOnly Property VarCovar() As Object
        Get
            VarCovar = VarCovar_
        End Get
    End Property
    Private VarCovar_ As Double(,)
    'Wp: Pr > ChiSq for the Wald statistic.
    ' p-values are computed on a chi-square distribution.
    Public ReadOnly Property WaldP() As Object
        Get
            WaldP = Wald_P_
        End Get
    End Property
    Private Wald_P_ As Double
    'WaldDF: Degrees of freedom for the Wald statistic
    'WaldDf = P.
    Public ReadOnly Property WaldDF() As Object
        Get
            WaldDF = Wald_DF_
        End Get
    End Property
    Private Wald_DF_ As Long
    ' Wald: test statistic value for the general association of the
    '   predictor variables to the response variables.
    Public ReadOnly Property WaldStat() As Object
        Get
            WaldStat = Wald_Stat_
        End Get
    End Property
    Private Wald_Stat_ As Double
    ' Covariate patterns used by the goodness-of-fit statistics:
    ' number of cases, number of successes and observation index.
    Private Parray As Double(,)
    'Tolerance for zero variance
    Private Const eps_ As Double = 0.0000000000000001
    ' Methods
    ' Calculates the logistic regression model and tests for goodness-of-fit
    Public Sub Calculate(ByVal Intercept As Long)
        Const eps As Double = eps_
        Dim CholFactor(,) As Double = Nothing
        Dim Increment As Double

        On Error GoTo Err_Trap
        ' A new call starts without the error of an earlier one.
        Error_ = Nothing
        ' Check inputs
        'If maxiter is set to zero. Set it to 25.
        If MaxIter_ = 0 Then
            MaxIter_ = 25
        End If
        'Set the intercept value
        Int_ = Intercept
        ' Get number of observations and variables.
        Dim N As Long
        Dim P As Long
        N = UBound(Data_, 1)
        P = UBound(Data_, 2)
        Dim Nu As Long
        Dim Pi As Long

        Nu = N + 1
        Pi = P + Int_
        ' Redimension output variables
        ReDim Drop_(1, Pi - 1)
        ' Create Arrays
        Dim NzVar() As Double
        ReDim NzVar(P)
        Dim Sigma(,) As Double
        ReDim Sigma(P + Int_, P + Int_)
        ReDim s_(P, P)
        ReDim R_(P, P)

        ' Checks for number of observations less than one and a half times
        ' the number of variables.
        If Nu <= (Pi * 1.5) Then
            If Nu <= P + 1 Then
                On Error Resume Next
                Error_ = "Insufficient observations to complete analysis."
                Exit Sub
            Else
                MsgBox("The analysis may have too few" & vbCr & "observations.  It is recommended" & vbCr & "to have 2 observations for each" & vbCr & "variable in the model.", MsgBoxStyle.Exclamation, "Warning!")
            End If
        End If
        ' Check for weights
        Dim i As Long
        Dim j As Long
        Dim Inc As Double
        Dim Mean() As Double
        On Error Resume Next
        ' Reading element 0 raises when no weight array was assigned. The division forces that
        ' read, and Err.Number then tells the two cases apart. Without weights, the covariance is
        ' computed with no weight argument, and only afterwards is Weights_ filled with ones.
        ' Later loops can therefore always index Weights_(i).
        Inc = Weights_(0) / 1
        Inc = Err.Number
        On Error GoTo Err_Trap
        If Inc <> 0 Then
            DescriptiveStatistics.VarCovWV2(Data_, s_, Nu, _
                                            P + 1, , Mean, W_)
            ReDim Weights_(N)
            For i = 0 To N
                Weights_(i) = 1
            Next i
        Else
            DescriptiveStatistics.VarCovWV2(Data_, s_, Nu, _
                                            P + 1, Weights_, Mean, W_)
        End If
        ' Covariance matrix
        Err.Clear()
        Dim Nn As Long
        Nn = Nu - 1
        Sigma = Cov_SSCP(s_, Mean, Nu, Nn, P, Pi)
        '
        For i = 0 To Pi - 1
            NzVar(i) = 1
        Next i
        ' Every pivot is flagged first. SWP then clears the flag of each pivot whose swept value
        ' is 0.01 or less, and only those flags in NzVar feed the drop loop below. Pivot 0 is
        ' always swept, and the last row, the response, is never a pivot.
        SWP(Sigma, NzVar, 0.01)

        ' Determine if there are any variables with zero variance
        j = 0
        For i = 0 + Int_ To Pi - 1
            ' NzVar and Sigma carry the intercept at index 0 while s_ does not, hence the shift by
            ' Int_. The i > 0 test keeps the intercept out of the zero-variance check. Each
            ' dropped variable fills one column of Drop_: row 0 holds its data column and row 1
            ' the reason.
            If s_((i - Int_), (i - Int_)) < eps_ And i > 0 Then
                'Put the variable in the drop matrix
                Drop_(0, j) = i - Int_
                Drop_(1, j) = "Zero Variance"
                NzVar(i) = 0
                j = j + 1
            ElseIf NzVar(i) = 0 Then
                ' Highly collinear variables
                Drop_(0, j) = i - Int_
                Drop_(1, j) = "Highly Collinear"
                j = j + 1
            End If
        Next i
        Dim k As Long
        Dim m As Long
        Dim ShortCorr(,) As Double
        Dim ShortCov(,) As Double
        Dim Vbl As Long
        Dim DropVbl As Long

        ' Remove variables with zero variance or highly collinear
        If j > 0 Then
            ' The columns are compacted in a copy, so the caller's array keeps its values.
            Data_ = Data_.Clone()
            ReDim ShortCorr(P - j, P - j)
            ReDim ShortCov(P - j, P - j)
            k = 0
            m = 0
            DropVbl = Int_
            For Vbl = 0 To P
                If Vbl = P Then DropVbl = 0
                If NzVar(Vbl + DropVbl) = 1 Or Vbl = P Then
                    'Vbl = variable to keep.
                    k = 0
                    Mean(m) = Mean(Vbl)
                    For i = 0 To Nu - 1
                        Data_(i, m) = Data_(i, Vbl)
                    Next i
                    For i = 0 To P
                        If i = P Then DropVbl = 0
                        If NzVar(i + DropVbl) = 1 Or i = P Then
                            ShortCorr(k, m) = s_(i, Vbl)
                            k = k + 1
                        End If
                    Next i
                    m = m + 1
                    DropVbl = Int_
                End If
            Next Vbl
            ' Variable dimension
            P = (P - j)
            Pi = (P + Int_)
            ' Redimensions the arrays
            ReDim s_(P, P)
            ReDim Sigma(P, P)
            ' Each ReDim Preserve here changes only the last dimension, which Preserve requires.
            ' Drop_ keeps just its j used columns.
            ReDim Preserve Drop_(1, j - 1)
            ReDim Preserve Mean(P)
            ReDim Preserve Data_(N, P)

            For i = 0 To P
                For Vbl = 0 To P
                    'Replace covariance matrix with updated values
                    s_(i, Vbl) = ShortCorr(i, Vbl)
                Next Vbl
            Next i
        Else
            Drop_ = Nothing
        End If
        ' End Zero Variance Solution
        Dim NewP As Long
        'Number of variables excluding intercept
        NewP = (Pi - Int_)
        Dim PP1 As Long
        PP1 = NewP + 1
        'Find CORR and associated statistics for independent variables
        ReDim R_(NewP, NewP)
        Stats_ = New Double(1, NewP) {} 'redimension R and Stats
        ' R_ and Stats_ include the response as their last row and column.
        For i = 0 To PP1 - 1
            For j = i + 1 To PP1 - 1
                Inc = s_(i, j) / _
                Sqrt(s_(i, i) * s_(j, j))
                R_(i, j) = Inc
                R_(j, i) = Inc
            Next j
            R_(i, i) = 1
        Next i

        ' Get mean and standard deviation of independent variables
        For i = 0 To PP1 - 1
            Stats_(0, i) = Mean(i)
            Stats_(1, i) = Sqrt(s_(i, i))
        Next i
        'This ends the redimensioning of the matrices for the null model
        ReDim b_(Pi - 1)
        ReDim Coefs_(Pi - 1, 5)
        Dim Delta() As Double
        ReDim Delta(Pi - 1)
        ' Initialize variables
        ReDim IterHist_(2, MaxIter_ - 1)
        ReDim Odds_(Pi - Int_ - 1, 4)
        Dim Lcoef As Double

        'Create work arrays
        Dim WorkA(,) As Double
        Dim PhatY(,) As Double
        ReDim WorkA(N, PP1)
        ReDim Phat_(N)
        ReDim PhatY(N, 1)
        Dim Workc() As Double
        ReDim Workc(N)
        Dim Work_d(,) As Double
        Dim Workf(,) As Double
        Dim Work(,) As Double
        ReDim Work_d(N, Pi - 1)
        ReDim Workf(N, Pi - 1)
        ReDim Work(Pi - 1, Pi - 1)
        Dim Works() As Double
        ReDim Works(Pi - 1)
        ReDim Y_(N)
        ' Initialize variables
        Dim lambda As Double
        Dim PrevLambda As Double
        Dim Pd As Long
        Dim tied As Long
        Dim Phat1 As Double
        Dim Phat2 As Double
        Dim Phatmp As Double
        Dim Weight As Double
        Dim Resp As Double
        Dim Response() As Double
        ReDim Response(N)
        Dim Check As Boolean
        Dim Jj As Long
        Dim Slope As Double
        Dim Intcp As Double
        Dim Adjust() As Double
        Dim Iter As Long
        Dim Kk As Long
        Dim Ff As Long
        Dim error0 As Double
        Dim H2 As Double
        Dim Fault As Integer
        Dim SearchFault As Integer
        Dim Converged As Boolean
        Dim WorkInv(,) As Double = Nothing
        Dim FirstWorks() As Double = Nothing
        Dim FirstB() As Double = Nothing
        ' The sums below start from 0, as on the first call on this instance.
        Success_ = 0
        SuccessW_ = 0
        Log2LH2_ = 0
        Wald_Stat_ = 0
        Score_Stat_ = 0
        HL_Stat_ = 0
        Deviance_ = 0
        Pstat_ = 0
        NC_ = 0
        Ties_ = 0
        'Store the responses and the design matrices.
        For i = 0 To N
            Resp = Data_(i, NewP)
            If Not (Resp = 0 Or Resp = 1) Then
                Error_ = "Response is not dichotomous (0's and 1's)."
                Exit Sub
            End If
            Y_(i) = Resp
            Success_ = (Success_ + Resp)
            SuccessW_ = (SuccessW_ + Resp * Weights_(i))
            Work_d(i, 0) = 1
            Workf(i, 0) = 1
            WorkA(i, NewP) = Resp
            WorkA(i, PP1) = i
        Next i
        'Transpose independent variables
        For j = 0 To NewP - 1
            k = j + Int_
            ' With an intercept, Workf holds predictors centered at their means while Work_d keeps
            ' raw values. Without one, Lcoef is 0 and k = j, so the first predictor overwrites the
            ' column of ones.
            Lcoef = Mean(j) * Int_
            For i = 0 To N
                Slope = (Data_(i, j))
                Work_d(i, k) = Slope
                Workf(i, k) = Slope - Lcoef
                WorkA(i, j) = Slope
            Next i
        Next j
        'Free up space.
        Data_ = Nothing
        'This ends the assignment and transposition of
        'independent variables to the algorithm matrix
        Fail_ = Nu - Success_
        FailW_ = W_ - SuccessW_
        'Progress Bar
        Progress(0.12)
        ' Starting values: b_(0) is the logit of the weighted response rate and the rest are 0.
        ' With SuccessW 30 and FailW 70, b_(0) = Log(30/70) ≈ -0.847.
        b_(0) = Log(SuccessW_ / (FailW_))
        For j = Int_ To Pi - 1
            b_(j) = 0
        Next j
        Progress(0.15)
        If IsNothing(Convg_) Or Convg_ = 0 Then
            Convg_ = 0.00000001
        End If
        ' Starting Fisher Scoring Algorithm (Relaxed IRLS)
        '   See Lange, K. Numerical Analysis for Statisticians, chapter 8, 1999.
        Check = False
        Adjust = b_
        Lambda = 1

        For Iter = 1 To MaxIter_
            'Step 1
            error0 = 0
            For i = 0 To N
                Weight = Weights_(i)
                Slope = (b_(0) * Workf(i, 0))
                For j = 1 To Pi - 1
                    Slope += (b_(j) * Workf(i, j))
                Next j
                'Checks existence of MLE's
                If Slope < -700 Then Slope = -700
                Phat2 = 1.0# / (1.0# + Exp(-(Slope)))
                If Phat2 < 0.00000001 Then
                    Phat2 = 0.00000001
                    error0 += 1
                End If
                If Phat2 > 0.99999999 Then
                    Phat2 = 0.99999999
                    error0 += 1
                End If
                Phat_(i) = Phat2
                Phat1 = (1 - Phat2)
                Workc(i) = (Phat2 * Phat1)
                Resp = Y_(i)
                ' Working response z = eta + (y - p) / (p(1 - p)). Workc holds the IRLS weights
                ' p(1 - p).
                Response(i) = (Slope + (Resp - Phat2) / Phat2 / Phat1)
                'Step 2
                Log2LH2_ = (Log2LH2_ + (Weight * Resp * Log(Phat2) + _
                    Weight * (1 - Resp) * Log(Phat1)))
            Next i
            'Step 3
            Log2LH2_ = (-2 * Log2LH2_)
            ' The separation check runs only from the 13th pass on.
            If Iter > 12 Then
                'Quasi-separation of Data
                If (QSEP(error0, Nu)) Then
                    Error_ = "Quasi-separation detected."
                    Exit Sub
                End If
            End If
            'Iteration history.
            IterHist_(0, Iter - 1) = Iter - 1
            IterHist_(1, Iter - 1) = Log2LH2_
            'Step 4
            ' A full step that changes -2LogL by less than the criterion has converged, even when
            ' rounding leaves the value a little above H2.
            Converged = lambda = 1 And H2 > 0 And Abs(Log2LH2_ - H2) / Abs(H2) < Convg_
            If Iter = 1 Or Log2LH2_ < H2 Or Converged Then
                'Step 5
                lambda = 1.0#
                Adjust = b_
                H2 = Log2LH2_
                ' Work becomes the weighted information matrix X'WVX over the design in Workf, and
                ' Works the right-hand side X'WVz. Solving them gives the new coefficients
                ' themselves, not an increment.
                For j = 0 To Pi - 1
                    'Step 6
                    For k = j To Pi - 1
                        Weight = 0
                        For i = 0 To N
                            Weight += _
                                Workf(i, k) * Weights_(i) * Workc(i) * Workf(i, j)
                        Next i
                        Work(j, k) = (Weight)
                        Work(k, j) = (Weight)
                    Next k
                    'Step 7
                    Resp = 0
                    For i = 0 To N
                        Resp += _
                            Workf(i, j) * Weights_(i) * Workc(i) * Response(i)
                    Next i
                    Works(j) = (Resp)
                Next j
                'Step 8
                'CHOLESKY returns the lower triangular matrix
                CholFactor = CHOLESKY(Work, Fault)
                If Fault <> 0 Then
                    Work = PosDef(Work)
                    CholFactor = CHOLESKY(Work, Fault)
                End If
                'Step 9
                'Returns the regression coefs.
                b_ = CHOL_SOLVE(CholFactor, Works)
                ' With an intercept, the first pass runs at the intercept-only starting values.
                ' Its inverse information and first solution are kept for the score statistic.
                If Iter = 1 Then
                    'Inverse of the information matrix of the first model
                    WorkInv = CHOL_INV(CholFactor)
                    'Stores the first working vector and estimates for the score statistic
                    FirstWorks = Works
                    FirstB = b_
                End If
                ' Leaves only after the information matrix is formed at the converged estimates,
                ' so the variance-covariance matrix below belongs to them.
                If Converged Then Exit For
            Else
                'Step 10
                For j = 0 To Pi - 1
                    Delta(j) = -(b_(j) - Adjust(j))
                Next j
                'Step 11
                If HStep_ Then
                    lambda = lambda / 2.0
                Else
                    ' LSearch chooses the step by interpolating -2LogL values. When it raises an
                    ' error, the step is halved instead.
                    LSearch(lambda, PrevLambda, H2, Phatmp, Log2LH2_, Works, Delta, Intcp, 0.00000001, SearchFault)
                    If SearchFault = 1 Then lambda = lambda / 2.0
                End If
                'Step 12
                For j = 0 To Pi - 1
                    b_(j) = (Adjust(j) - Delta(j) * lambda)
                Next j
                'Step 13
                Phatmp = Log2LH2_
                ' A reduced step does not use up an iteration: Iter is decremented so the next
                ' pass reruns the same iteration number. The first pass always takes the accepting
                ' branch, so Iter - 1 stays a valid index.
                Iter = Iter - 1
                'Step 14
                IterHist_(2, Iter - 1) += 1
                'Step 14.1 Abs(lambda) = eps
                If Abs(lambda) <= eps_ Then
                    Check = True
                    Exit For
                End If
            End If
            'Step 15
            If H2 = 0 Then H2 = Log2LH2_
            Log2LH2_ = 0
            ' End the Fisher scoring algorithm
        Next Iter

        ' Step 15 cleared Log2LH2_ when the loop ran out. H2 holds the last accepted value, as it
        ' does on convergence.
        Log2LH2_ = H2
        ' Working Array is no longer needed.
        Workf = Nothing
        ' Trims the history to the passes run. When the loop ran to completion, Iter is MaxIter_ +
        ' 1.
        ReDim Preserve IterHist_(2, Iter - 1)
        ' Calculate the variance-covariance matrix of the independent
        ' variables
        ' Step 17
        VarCovar_ = CHOL_INV(CholFactor)
        Dim prod As Double
        Dim prod2 As Double
        Dim Num As Double
        Dim Score_St As Double
        Dim VcRed(,) As Double = Nothing
        Dim InfRed(,) As Double
        Dim workc1() As Double
        Dim Solution() As Double
        Dim CholScore(,) As Double = Nothing

        ' Converts back from centered predictors: b0 = b0c - sum(mean_i * b_i). With b0c = 0.5,
        ' one mean of 2 and a slope of 0.3, b0 = 0.5 - 0.6 = -0.1. The covariance of the intercept
        ' with each slope is adjusted the same way.
        If Int_ = 1 Then
            ReDim VcRed(NewP - 1, NewP - 1)
            ReDim InfRed(NewP - 1, NewP - 1)
            ReDim workc1(NewP - 1)
            'Adjust the intercept and its covariances for the centered variables
            For i = 1 To Pi - 1
                b_(0) = (b_(0) - Mean(i - 1) * b_(i))
                prod = 0
                prod2 = 0
                For j = 1 To Pi - 1
                    VcRed(i - 1, j - 1) = VarCovar_(i, j)
                    prod = prod + (Mean(j - 1) * VarCovar_(i, j))
                    InfRed(i - 1, j - 1) = WorkInv(i, j)
                    prod2 = prod2 + (Mean(j - 1) * WorkInv(i, j))
                Next j
                prod = VarCovar_(i, 0) - prod
                VarCovar_(i, 0) = prod
                VarCovar_(0, i) = prod
                workc1(i - 1) = -prod
            Next i
            ' Variance of the intercept
            CholFactor = CHOLESKY(VcRed)
            CholScore = CHOLESKY(InfRed)
            Solution = CHOL_SOLVE(CholFactor, workc1)
            Score_St = 0
            For i = 0 To NewP - 1
                Num = 0
                For j = 0 To NewP - 1
                    Num += Solution(j) * VcRed(i, j)
                Next j
                Score_St += (Num * Solution(i))
            Next i
            ' Var(b0) = x' V x + 1 / I00. Here V is the slope covariance block, I00 the intercept
            ' entry of the last information matrix, and x the solution above.
            VarCovar_(0, 0) = (Score_St + (1 / Work(0, 0)))
        End If
        If Check Then
            MsgBox("Algorithm is diverging." & vbCr & vbCr _
            & "Consider different starting values.", _
                MsgBoxStyle.OkOnly, "Error!")
            Error_ = "Failure of IRLS algorithm in LogisticReg.Calculate."
            Exit Sub
        End If
        ' Only a loop that ran out leaves Iter at MaxIter_ + 1. The prompt appears only then, and
        ' only when MaxIter_ is at least 25. Answering Yes continues with the unconverged
        ' estimates.
        If Iter > 25 And Iter = MaxIter_ + 1 Then
            If MsgBox("Algorithm failed to converge.  Results may be misleading." & vbCr & vbCr & "Consider increasing the number of iterations.", MsgBoxStyle.YesNo, "Continue?") = MsgBoxResult.No Then
                Error_ = "Excessive iterations of IRLS algorithmin LogisticReg.Calculate."
                Exit Sub
            End If
        End If
        ' Critical 1-Alpha/2 value for the confidence intervals
        Increment = StatDistributions.InvNormCDF((1 - Alpha_ / 2), 0)
        'Populate the coefficient table.
        For i = 0 To Pi - 1
            ' Columns are 0-based: estimate, standard error, z, two-sided p, lower limit, upper
            ' limit.
            Coefs_(i, 0) = b_(i)
            Coefs_(i, 1) = Sqrt(VarCovar_(i, i))
            Coefs_(i, 2) = (Coefs_(i, 0) / Coefs_(i, 1))
            Coefs_(i, 3) = (1 - StatDistributions.NormCdf(Abs(Coefs_(i, 2)), 0)) * 2
            Coefs_(i, 4) = (Coefs_(i, 0) - Coefs_(i, 1) * Increment)
            Coefs_(i, 5) = (Coefs_(i, 0) + Coefs_(i, 1) * Increment)
        Next i

        ' Odds & Confidence limits
        For i = Int_ To Pi - 1
            k = i - Int_
            'Returns a string value if the beta
            ' is greater than 600.
            If (Coefs_(i, 0) > 600 Or _
                Coefs_(i, 4) > 600 Or _
                Coefs_(i, 5) > 600) Then
                Odds_(k, 0) = "Inf"
                Odds_(k, 1) = Coefs_(i, 2) ^ 2
                Odds_(k, 2) = Coefs_(i, 3)
                Odds_(k, 3) = "Inf"
                Odds_(k, 4) = "Inf"
            Else
                Odds_(k, 0) = Exp(Coefs_(i, 0))
                Odds_(k, 1) = Coefs_(i, 2) ^ 2
                Odds_(k, 2) = Coefs_(i, 3)
                Odds_(k, 3) = Exp(Coefs_(i, 4))
                Odds_(k, 4) = Exp(Coefs_(i, 5))
            End If
        Next i

        Progress(0.45)
        If Int_ = 1 Then
            'Invert the reduced matrices to obtain the Wald and score statistics.
            VcRed = CHOL_INV(CholFactor)
            WorkInv = CHOL_INV(CholScore)
            '
            Wald_Stat_ = 0
            Score_Stat_ = 0
            For i = 0 To NewP - 1
                prod = 0
                prod2 = 0
                For j = 0 To NewP - 1
                    ' Wald Statistics
                    prod += b_(j + 1) * VcRed(j, i)
                    prod2 += FirstB(j + 1) * WorkInv(j, i)
                Next j
                Wald_Stat_ += (prod * b_(i + 1))
                Score_Stat_ += (prod2 * FirstB(i + 1))
            Next i
        Else
            'No need for the Cholesky decompositions.
            For i = 0 To Pi - 1
                prod = 0
                prod2 = 0
                For j = 0 To Pi - 1
                    ' Wald Statistics
                    prod += b_(j) * Work(i, j)
                    prod2 += FirstWorks(j) * WorkInv(i, j)
                Next j
                Wald_Stat_ += (prod * b_(i))
                Score_Stat_ += (prod2 * FirstWorks(i))
            Next i
        End If

        'Wald Test: statistic on Chi-square distribution with P degrees of freedom
        Wald_DF_ = Pi - Int_
        Wald_P_ = StatDistributions.ChiSquareCDistribution(Wald_DF_, Wald_Stat_)

        'Score statistic chi-square with P degrees of freedom
        Score_DF_ = Pi - Int_
        Score_P_ = StatDistributions.ChiSquareCDistribution(Score_DF_, Score_Stat_)
        ' End Score statistic.

        'Free up some space
        Work = Nothing
        Works = Nothing

        'Convert the likelihoods for output  
        LB_ = (Log2LH2_ / (-2))
        'Model Fit Statistics
        'AIC: Akaike's criterion.
        AIC_ = (Log2LH2_ + 2 * (1 + Pi - Int_))
        'Likelihood ratio test
        Log2LH1_ = IterHist_(1, 0)
        LRStat_ = (Log2LH1_ - Log2LH2_)
        LRDF_ = (Pi - Int_)
        If ((Log2LH1_ - Log2LH2_) < 0) Then
            LRP_ = 1
        Else
            LRP_ = StatDistributions.ChiSquareCDistribution(LRDF_, LRStat_)
        End If
        '***Hosmer and Lemeshow Statistic***
        If HL_Test_ = 1 Or MofA_ = 1 Then
            'Hosmer Lemeshow Statistic was requested or Measure of association.
            For i = 0 To N
                PhatY(i, 0) = Phat_(i)
                PhatY(i, 1) = Y_(i)
            Next i
        End If
        Progress(0.55)
        If HL_Test_ = 1 Then
            'Hosmer-Lemeshow Statistic
            If Class_ = 0 Then Class_ = 10
            ReDim ChiSquare_((Class_ - 1), 5)
            Dim PhatCut() As Double
            Dim m1 As Double
            Dim m2 As Long
            Dim Sm1 As Double
            Dim m4 As Double '(temporary sum of successes)
            Dim J_ As Long
            Dim ClassCount() As Double
            ReDim PhatCut(Nu \ Class_)
            'Sort phat vector ascending.
            QuickSort1j(PhatY, 0, N, 0, 1)
            'Goodness of fit test.
            m1 = (Nu \ Class_) 'Integer division.
            ' Each group gets Nu \ Class_ cases, and each case of the remainder goes to a
            ' different, randomly chosen group. With Nu = 103 and 10 groups, seven groups hold 10
            ' and three hold 11.
            Sm1 = Nu Mod Class_ 'modulus is equal to the remainder.
            ReDim ClassCount(Class_ - 1)
            For Jj = 0 To Class_ - 1
                ClassCount(Jj) = m1
            Next Jj
            m2 = 0
            If Sm1 > 0 Then 'sm1 = remainder
                'Assigns the remaining cases to randomly chosen classes.
                Randomize()
                Do
                    'Generate number between 0 and 1
                    m4 = Rnd(1234)
                    'Kk is the desired number between 0 and Class_-1
                    Kk = Int(m4 * Class_)
                    If ClassCount(Kk) < (m1 + 1) Then
                        'Only increment if total Number of Cases in category
                        'is less than m1 + 1
                        ClassCount(Kk) = (m1 + 1)
                        m2 += 1
                    End If
                Loop Until (m2 >= Sm1)
            End If
            m2 = 0
            For Ff = 0 To Class_ - 1
                m4 = 0
                J_ = 0
                Sm1 = 0
                For Jj = 0 To ClassCount(Ff) - 1
                    ' m2 walks through the sorted rows across all groups. Sm1 is reused here as a
                    ' running mean of the group's probabilities.
                    m2 += 1
                    If m2 > Nu Then Exit For
                    m4 = (m4 + PhatY((m2 - 1), 1))
                    J_ += 1
                    Sm1 = (Sm1 + (PhatY((m2 - 1), 0) - Sm1) / J_)
                Next Jj
                ChiSquare_(Ff, 0) = J_
                ChiSquare_(Ff, 1) = (J_ - m4)
                ChiSquare_(Ff, 2) = (J_ * (1 - Sm1))
                ChiSquare_(Ff, 3) = m4
                ChiSquare_(Ff, 4) = (J_ * Sm1)
                ' Adds (O - E)²/E for failures and for successes. A group of 10 with 3 successes
                ' and a mean probability of 0.25 expects 2.5 successes and 7.5 failures. It
                ' contributes 0.25/7.5 + 0.25/2.5 ≈ 0.133.
                ChiSquare_(Ff, 5) = (((ChiSquare_(Ff, 1) - ChiSquare_(Ff, 2)) ^ 2) / ChiSquare_(Ff, 2) + _
                                    ((ChiSquare_(Ff, 3) - ChiSquare_(Ff, 4)) ^ 2) / ChiSquare_(Ff, 4))
                HL_Stat_ = (HL_Stat_ + ChiSquare_(Ff, 5))
            Next Ff
            ' Degrees of freedom are groups minus 2, so 10 groups give 8.
            HLDf_ = Class_ - 2
            HLP_ = StatDistributions.ChiSquareCDistribution(HLDf_, HL_Stat_)
        End If
        Progress(0.6)
        'Goodness of Fit test
        If GOF_Test_ = 1 Then
            ReDim PearsonS_(N)
            ReDim Dresid_(N)
            ReDim DeltaChi2_(N)
            ReDim Delta_(N)
            ReDim DBeta_(N)
            ReDim Leverage_(N)
            ReDim DBetaS_(N)
            ReDim Presid_(N)
            ReDim Parray(N, 2)
            Dim PhatHat() As Double
            ReDim PhatHat(N)
            Dim Xorder() As Object
            ReDim Xorder(P)
            Dim J_ As Long
            Dim Npat As Long
            Dim Amax As Double
            Dim Amin As Double
            Dim nCases As Double
            Dim Tmp As Double
            Dim Tmp1 As Double
            Dim Tmp2 As Double
            Dim DevSq As Double
            ' Sort keys are the predictor columns in order, then the row index column, so
            ' identical covariate patterns end up next to each other.
            For i = 0 To P - 1
                Xorder(i) = i
            Next i
            Xorder(i) = UBound(WorkA, 2)
            'Sort the rows on the predictor values.
            Sort_j(WorkA, 0, N, 0, Xorder, UBound(WorkA, 2))
            Npat = 0
            Pd = 1
            tied = WorkA(0, P)
            ' Comparison runs from the last predictor down, and J_ reaches -1 only when every
            ' predictor matches the previous row. For each pattern, Parray keeps the number of
            ' rows, the number of successes and the original index of the pattern's last row.
            For i = 1 To N
                For J_ = P - 1 To 0 Step -1
                    If WorkA(i, J_) <> WorkA(i - 1, J_) Then Exit For
                Next J_
                If J_ = -1 Then
                    Pd = (Pd + 1)
                    tied = tied + WorkA(i, P)
                Else
                    Parray(Npat, 0) = Pd
                    Parray(Npat, 1) = tied
                    Parray(Npat, 2) = WorkA(i - 1, P + 1)
                    Npat = Npat + 1
                    Pd = 1
                    tied = WorkA(i, P)
                End If
            Next i
            Parray(Npat, 0) = Pd
            Parray(Npat, 1) = tied
            Parray(Npat, 2) = WorkA(N, P + 1)
            Npat = Npat + 1
            WorkA = Nothing
            '
            Progress(0.65)
            ' Hat diagonal h = w x' V x on the raw design, with the square root of the weight
            ' applied on both sides. It is scaled by n p(1 - p) to give the leverage below.
            For i = 0 To N
                Amax = Sqrt(Weights_(i))
                'Diagonal elements of Hat Matrix
                Prod = 0
                For k = 0 To Pi - 1
                    Amin = 0
                    For j = 0 To Pi - 1
                        Amin += Work_d(i, j) * VarCovar_(j, k) * Amax
                    Next j
                    Prod += (Amin * Work_d(i, k) * Amax)
                Next k
                PhatHat(i) = (Prod)
            Next i
            Work_d = Nothing
            ' Each pattern is represented by one row. Residual arrays are filled only at those
            ' indices, and the other entries stay empty.
            For Kk = 0 To Npat - 1
                i = Parray(Kk, 2)
                Resp = Parray(Kk, 1)
                nCases = Parray(Kk, 0)
                Phat2 = Phat_(i)
                Phat1 = (1 - Phat2)
                ' Pearson residual (y - n p) / sqrt(n p(1 - p)): with n = 4, y = 3 and p = 0.5 it
                ' is 1.
                Presid_(i) = (Resp - nCases * Phat2) / Sqrt(nCases * Phat2 * Phat1)
                Tmp = nCases * Workc(i) * PhatHat(i)
                Leverage_(i) = (Tmp)
                Prod = 0
                If nCases = 0 Then
                    Prod = -Sqrt(2 * nCases * Abs(Log(Phat1)))
                ElseIf nCases = Resp Then
                    ' When every case in a pattern is a success, the deviance residual is sqrt(2 n
                    ' |Log p|). In the general branch, the Resp <> 0 test avoids Log(0).
                    Prod = (Sqrt(2 * nCases * Abs(Log(Phat2))))
                Else
                    Amax = Sign(Resp - nCases * Phat2) 'SIGN_FN
                    If (Resp - (nCases * Phat2)) = 0 Then Amax = 1
                    ' Leaving the loop here leaves Kk below Npat. That sends control to the branch
                    ' that zeroes Deviance and Pstat and shows a warning.
                    If (Tmp < 0.00000001 Or Tmp > 0.99999999) And Int_ = 1 Then Exit For
                    If Resp <> (0) Then
                        Prod = (Resp * Log(Resp / nCases / Phat2))
                    End If
                    Prod = (Prod + ((nCases - Resp) * _
                        Log((nCases - Resp) / nCases / Phat1)))
                    Prod = Amax * Sqrt(Abs(2 * Prod))
                End If
                Dresid_(i) = Prod
                'Compute change in chi-square
                DevSq = (Prod * Prod)
                Deviance_ = (Deviance_ + DevSq)
                Phat1 = Presid_(i)
                Tmp1 = Phat1 * Phat1
                Tmp2 = (1 - Tmp)
                Pstat_ = (Pstat_ + Tmp1)
                Delta_(i) = (DevSq + (Tmp1 * Tmp / Tmp2))
                DBeta_(i) = (Tmp1 * Tmp / Tmp2)
                ' With h the leverage and r the Pearson residual: DeltaChi2 = r²/(1 - h), DBeta =
                ' r² h/(1 - h), and DBetaS = r² h/(1 - h)². For r = 1 and h = 0.2 these are 1.25,
                ' 0.25 and 0.3125.
                DeltaChi2_(i) = Tmp1 / Tmp2
                'Pearson Residuals
                PearsonS_(i) = (Phat1 / Sqrt(Tmp2))
                DBetaS_(i) = (PearsonS_(i) ^ 2 * Tmp) / Tmp2
            Next Kk
            If Kk = Npat Then
                ' Degrees of freedom are patterns minus parameters. If a chi-square call raises,
                ' its p-value stays 0.
                On Error Resume Next
                PearsonP_ = 0
                DevP_ = 0
                PearsonDf_ = Npat - Pi
                PearsonP_ = StatDistributions.ChiSquareCDistribution(PearsonDf_, Pstat_)
                DevDf_ = Npat - Pi
                DevP_ = StatDistributions.ChiSquareCDistribution(DevDf_, Deviance_)
                On Error GoTo Err_Trap
            Else
                Deviance_ = 0
                Pstat_ = 0
                MsgBox("Model uses all degrees of freedom" & vbCr & _
                       "or leverage is equal to 1. Goodness" & vbCr & _
                       " of fit tests cannot be computed.", MsgBoxStyle.Exclamation, "Error!")
            End If
        End If
        Progress(0.7)
        'Measures of Association
        If MofA_ = 1 Then
            'Pairs(events/nonevents)
            Pairs_ = (Success_ * Fail_)

            ' When the HL test ran, PhatY is already sorted.
            If HL_Test_ <> 1 Then
                QuickSort1j(PhatY, 0, N, 0, 1)
            End If
            Dim Workb(,) As Double
            ReDim Workb(N, 1)
            ' Splits the sorted rows into failures first (from row 0) and successes after them
            ' (from row Fail_). Each block keeps ascending probability order.
            Pd = 0
            tied = Fail_
            For i = 0 To N
                If PhatY(i, 1) = 0 Then
                    Workb(Pd, 1) = (0)
                    Workb(Pd, 0) = PhatY(i, 0)
                    Pd += 1
                Else
                    Workb(tied, 1) = (1)
                    Workb(tied, 0) = PhatY(i, 0)
                    tied += 1
                End If
            Next i
            PhatY = Workb
            ' NC is the number of concordant pairs
            ' Ties is the number of tied pairs
            Pd = Fail_ + 1
            ' Successes are in ascending order, so once one has a higher probability than failure
            ' i, every later success does too. All of them are counted at once and the scan stops.
            ' Equal probabilities met before that point count as ties.
            For i = 0 To Fail_ - 1
                Phat1 = PhatY(i, 0)
                For Kk = Fail_ To Nu - 1
                    Phat2 = PhatY(Kk, 0)
                    If Phat2 > Phat1 Then
                        NC_ = NC_ + (Nu - Kk)
                        Exit For
                    ElseIf Phat2 = Phat1 Then
                        Ties_ = (Ties_ + 1)
                    End If

                Next Kk
            Next i
            'The number of discordant pairs equals the total number of pairs
            'minus the number of concordant and tied pairs.
            ND_ = (Pairs_ - NC_ - Ties_)
            ' Gamma: Goodman Kruskal Gamma statistic
            If (NC_ + ND_) > eps_ Then
                Gamma_ = (NC_ - ND_) / (NC_ + ND_)
            Else
                Gamma_ = (NC_ - ND_) / eps_
            End If

            ' Tau: Tau-a statistic
            Tau_ = ((NC_ - ND_) / Nu / (Nu - 1) / 0.5)
            'Dxy: Somer's D
            SomersD_ = (NC_ - ND_) / (NC_ + ND_ + Ties_)
            'C: ROC Area
            C_ = (NC_ + 0.5 * (Pairs_ - NC_ - ND_)) / Pairs_
            'Percent concordance
            PctCon_ = NC_ / (NC_ + ND_ + Ties_)
            'Percent discordance
            PctDis_ = ND_ / (NC_ + ND_ + Ties_)
            'Percent tied
            PctTied_ = Ties_ / (NC_ + ND_ + Ties_)
        End If
        Progress(0.75)
        Exit Sub
Err_Trap:
        ' Any runtime error not handled above ends here. Outputs already computed are kept.
        Error_ = "Unhandled exception in LogReg.Calculate."
    End Sub
    'Produce the Forecasting outputs
    Public Sub Estimate(ByRef EstData As Object)
        'Tolerance for difference in the log likelihoods and
        'the scaled gradient
        Const eps As Double = eps_
        On Error GoTo Err_Trap
        Dim NraD As Long
        Dim Nvar As Long
        Dim j As Long
        Dim i As Long
        Dim k As Long
        Dim Slope As Double
        Dim Ttl As Double
        Dim vslope As Double
        ' Needs a prior Calculate for Coefs_, VarCovar_ and Int_. EstData is one-dimensional, and
        ' each value multiplies every slope, so the linear predictor is b0 + EstData(i) × (sum of
        ' slopes).
        NraD = UBound(EstData)
        Nvar = (UBound(VarCovar_, 2))
        j = Int_
        'Redimension the Conf. Int. arrays
        ReDim CI_(NraD, 1)
        ReDim Scores_(NraD)
        Dim vconf() As Double
        ReDim vconf(NraD)
        For i = 0 To NraD
            Slope = Coefs_(0, 0) * Int_
            For j = Int_ To Nvar
                Slope = Slope + EstData(i) * Coefs_(j, 0)
            Next j
            Scores_(i) = (Slope)
        Next i
        'This ends the dependent variable definition loop
        If FcastCI_ = 1 Then
            Dim Zf As Double
            Zf = (1 - Alpha_ / 2)
            Dim tval As Double
            tval = StatDistributions.InvNormCDF(Zf, 0)
            'Mean model confidence intervals.
            'Calculate the variance confidence interval
            'Confidence interval for phat
            For i = 0 To NraD
                Ttl = 0
                For j = 0 To Nvar
                    Slope = VarCovar_(0, j) * Int_
                    For k = Int_ To Nvar
                        Slope = Slope + EstData(i) * VarCovar_(k, j)
                    Next k
                    If j = 0 And Int_ = 1 Then
                        Ttl = (Ttl + Slope)
                    Else
                        Ttl = Ttl + Slope * EstData(i)
                    End If
                Next j
                vconf(i) = Ttl
            Next i
            'Find the final confidence intervals
            For i = 0 To NraD
                ' The interval is built on the logit scale and then mapped through the logistic
                ' function. Limits therefore stay inside (0, 1) and are not symmetric about the
                ' estimate. A logit of 0 with variance 0.25 and 1.96 gives 0.5, with limits 0.273
                ' and 0.727.
                Ttl = (tval * Sqrt(vconf(i)))
                vslope = Scores_(i)

                CI_(i, 0) = vslope - Ttl
                CI_(i, 1) = vslope + Ttl
                Scores_(i) = (1 / (1 + Exp(-(vslope))))
                CI_(i, 0) = 1 / (1 + Exp(-CI_(i, 0)))
                CI_(i, 1) = 1 / (1 + Exp(-CI_(i, 1)))
            Next i
            'End Confidence Intervals calculation
            Exit Sub
        Else
            ' Without intervals, Scores_ is only converted from logit to probability.
            For i = 0 To NraD
                Scores_(i) = (1 / (1 + Exp(-Scores_(i))))
            Next i
            Exit Sub
        End If
Err_Trap:
        Error_ = "Unhandled exception in Reg.Estimate."
    End Sub
    'Progress report used in running the procedure
    Private Sub Progress(ByVal Pct As Object)
        'Default procedure does nothing.
    End Sub

    ' SWP sweeps the matrix on the pivots flagged in indx.
    '    Pivots not greater than tol are flagged as dropped.
    Private Function SWP(ByVal IP_A, ByVal indx, _
                           ByVal tol, _
                           Optional ByRef SSQ1 = Nothing)
        Dim Mat As Object
        Dim kp As Double
        Dim temp As Double
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim l As Long
        Dim N As Long

        N = UBound(IP_A, 1)
        ' k = N - 1 keeps the last row and column out of the pivots.
        k = N - 1
        ' Arrays are reference types, so Mat is the caller's matrix and the sweep changes it in
        ' place. indx likewise writes its flags into the caller's array.
        Mat = IP_A
        For i = 0 To k
            If indx(i) = 1 Then
                kp = Mat(i, i)
                ' Pivot 0 is swept whatever its size. Any other pivot not above tol is left alone
                ' and flagged 0 in indx.
                If kp > tol Or i = 0 Then
                    If Not IsNothing(SSQ1) Then
                        SSQ1(i, 1) = ((Mat(i, N) ^ 2) / kp)
                    End If
                    ' Division by pivot
                    For j = 1 To k + 1
                        Mat(i, j) = (Mat(i, j) / kp)
                    Next j
                    ' Col reductions
                    For j = 1 To k + 1
                        If j <> i Then
                            temp = Mat(j, i)
                            For l = 1 To k + 1
                                Mat(j, l) = (Mat(j, l) - temp * Mat(i, l))
                            Next l
                            Mat(j, i) = (-temp / kp)
                        End If
                    Next j
                    ' Row reduction
                    Mat(i, i) = (1 / kp)
                Else
                    indx(i) = 0
                End If
            End If
        Next i
        SWP = Mat
    End Function
    'Explore the existence of MLE's
    Private Function QSEP(ByRef Sep As Double, ByRef n As Long) As Boolean
        QSEP = False
        Dim crit As Double
        ' crit is the share of clamped probabilities. A share of 0.05 or more aborts, and one of 1E-4
        ' or more asks whether to go on. For example, a single clamped case among 500 gives 0.002.
        crit = Sep / n
        If crit >= 0.05 Then
            MsgBox("Complete separation of data points.  Maximum " & vbCr & "likelihood estimates may not exist." & vbCr & vbCr & "Procedure aborting.", MsgBoxStyle.Exclamation, "ERROR!")
            QSEP = True
            Exit Function
        ElseIf crit >= 0.0001 Then
            If MsgBox("Quasi-separation of the iterative algorithm." & vbCr & vbCr & "Results may be misleading.", MsgBoxStyle.YesNo, "Continue?") = MsgBoxResult.No Then
                QSEP = True
                Exit Function
            End If
        End If
    End Function
    'Cholesky decomposition of a symmetric, positive definite matrix
    Private Function CHOLESKY(ByRef A(,) As Double, _
                        Optional ByRef Fault As Integer = 0)
        ' A(n x n) symmetric and positive definite array  = F
        '   Fault code:
        '           0: Cholesky decomposition Successful
        '           1: A is not positive definite
        '               or is nearly singular.
        '           2: Error during the decomposition
        On Error GoTo Err_Trap
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim Sum As Double
        Dim nN As Long
        nN = UBound(A, 1)
        Dim F(,) As Double
        ReDim F(nN, nN)

        ' Builds a lower triangular F with A = F F', reading only the lower triangle of A. A
        ' nonpositive pivot returns Fault 1 with F filled only up to that row. On a runtime error,
        ' Fault is 2 and no matrix is assigned to the result.
        For i = 0 To nN
            Sum = 0
            For j = 0 To i - 1
                Sum = Sum + F(i, j) * F(i, j)
            Next j
            F(i, i) = A(i, i) - Sum
            If F(i, i) <= 0 Then
                Fault = 1
                CHOLESKY = F
                Exit Function
            Else
                F(i, i) = Sqrt(F(i, i))
                For k = i + 1 To nN
                    Sum = 0
                    For j = 0 To i - 1
                        Sum = Sum + (F(k, j) * F(i, j))
                    Next j
                    F(k, i) = (A(k, i) - Sum) / F(i, i)
                Next k
            End If
        Next i
        CHOLESKY = F
        Exit Function
Err_Trap:
        Fault = 2
    End Function
    ' CHOL_SOLVE: Solves the set of N linear equations A*x = b,
    '    where A is a positive definite symmetric matrix.
    ' It is assumed that A has lower triangular Cholesky
    '   decomposition L (from A = L * L-Transpose).
    ' Then solve: L*y=b; L-Transpose*x=y  
    Private Function CHOL_SOLVE(ByRef L(,) As Double, _
            ByRef b() As Double, Optional ByRef Fault As Integer = 0)
        ' L is the lower triangluar Cholesky decomposition of a 
        '   positive definite symmetric and n x n matrix.
        ' b is an n x 1 vector of right-hand side of the linear
        '   equation system.
        On Error GoTo Err_Trap
        Dim i As Long
        Dim k As Long
        Dim n As Long
        Dim Sum As Double
        n = UBound(L, 1)
        k = UBound(b)
        Dim x() As Double
        ReDim x(n)

        Dim y() As Double
        ReDim y(n)

        ' Forward substitution L y = b, then back substitution with the transpose read as L(k, i).
        ' b needs at least as many entries as L has rows.
        For i = 0 To n
            Sum = b(i)
            For k = i - 1 To 0 Step -1
                Sum = Sum - L(i, k) * y(k)
            Next k
            y(i) = Sum / L(i, i)
        Next i
        For i = n To 0 Step -1
            Sum = y(i)
            For k = i + 1 To n
                Sum = Sum - L(k, i) * x(k)
            Next k
            x(i) = Sum / L(i, i)
        Next i
        CHOL_SOLVE = x
        Exit Function
Err_Trap:
        Fault = 1
    End Function
    'Inverts a symmetric matrix following Cholesky decomposition.
    Private Function CHOL_INV(ByRef L(,) As Double, _
                    Optional ByRef Fault As Integer = 0)
        ' L is a lower triangular matrix generated by the Cholesky decomposition
        '   of a symmetric n x n matrix A.  Fault codes:
        '   0: n*n CHOL_INV returned
        '   1: Error during the inversion
        On Error GoTo Err_Trap
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim n As Long
        n = UBound(L, 1)
        Dim CHOL_L_INV(,) As Double
        ReDim CHOL_L_INV(n, n)

        Dim INV_A(,) As Double
        ReDim INV_A(n, n)

        ' Matrix Inversion
        For j = n To 0 Step -1
            CHOL_L_INV(j, j) = 1 / L(j, j)
            For i = j - 1 To 0 Step -1
                For k = i + 1 To j
                    CHOL_L_INV(i, j) = CHOL_L_INV(i, j) - L(k, i) * CHOL_L_INV(k, j) / L(i, i)
                Next k
            Next i
        Next j
        ' Calculation of inv(transpose(L)) * inv(L)
        For i = 0 To n
            For j = i To n
                For k = j To n
                    INV_A(i, j) = INV_A(i, j) + CHOL_L_INV(i, k) * CHOL_L_INV(j, k)
                Next k
                INV_A(j, i) = INV_A(i, j)
            Next j
        Next i
        CHOL_INV = INV_A
        Exit Function
Err_Trap:
        Fault = 1
    End Function
    ' POSDEF forces a matrix, which is symmetric but not positive
    ' definite, to be positive definite.
    Private Function PosDef(ByRef A(,) As Double)
        Dim Diag As Object
        Dim increment As Double
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim N As Long
        N = UBound(A, 1)
        Dim PosDef_Out(,) As Double
        ReDim PosDef_Out(N, N)

        For i = 1 To N
            increment = Abs(Diag(i, 1))
            If increment = 0 Then increment = eps_
            Diag(i, 1) = increment
        Next i
        For i = 1 To N
            For j = i To N
                increment = 0
                For k = 2 To N + 1
                    increment = increment + Diag(i, k) * Diag(k - 1, 1) * Diag(j, k)
                Next k
                PosDef_Out(i, j) = increment
                PosDef_Out(j, i) = increment
            Next j
        Next i
        PosDef = PosDef_Out
    End Function
    'QuickSort procedure...Works with matricies
    'Used in the Hosmer-Lemeshow and Measures of Association Tasks
    Private Sub QuickSort1j(ByRef ip(,) As Double, _
        ByVal LL As Long, _
        ByVal UL As Long, _
        ByVal j As Long, _
        ByVal p As Long, _
        Optional ByRef Fault As Integer = 0)
        ' LL and UL define the portion of ip on which the 'sort is
        '   preformed and j specifies the column to be sorted.
        ' LL = Low limit for the rows to be sorted
        ' UL = Upper limit for the rows to be sorted
        ' j = Column to be sorted
        ' p = column dimension of the matrix
        On Error GoTo Err_Trap
        Dim w As Long
        Dim ul1 As Long
        Dim dum As Double
        Dim chk As Double
        Dim n As Long

        ' Sorts rows LL..UL ascending on column j, moving columns 0 to p with each row, so p must
        ' be the last column index. The order among equal keys is not preserved.
        If (UL > LL) Then
            chk = ip(((LL + UL) \ 2), j)
            w = LL
            ul1 = UL
            Do
                If ((ip(w, j) >= chk) And (ip(ul1, j) <= chk)) Then
                    For n = 0 To p
                        dum = ip(w, n)
                        ip(w, n) = ip(ul1, n)
                        ip(ul1, n) = dum
                    Next n
                    w = w + 1
                    ul1 = ul1 - 1
                Else
                    If (ip(w, j) < chk) Then w = w + 1
                    If (ip(ul1, j) > chk) Then ul1 = ul1 - 1
                End If
            Loop While (w <= ul1)
            QuickSort1j(ip, LL, ul1, j, p)
            QuickSort1j(ip, w, UL, j, p)
        End If
        Exit Sub
Err_Trap:
        Fault = 1
    End Sub

    ' SORT
    ' SORTS ROWS OF MATRIX IP(M,N) IN ASCENDING ORDER
    ' ON THE VALUES OF THE COLUMNS LISTED IN 'COL'.
    ' The first column is sorted over the whole interval; each
    '   succeeding column is sorted over the intervals defined by the
    '   tied values in the already sorted columns.
    Private Sub Sort_j(ByRef ip(,) As Double, _
                            ByVal LL As Long, _
                            ByVal UL As Long, _
                            ByVal q As Long, _
                       ByVal col As Object, _
                       ByVal p As Long, _
                       Optional ByRef Fault As Integer = 0)
        ' LL= low limit
        ' UL= upper limit
        ' q= index in col of the column to be sorted
        ' p = variable dimension of the array
        On Error GoTo Err_Trap
        Dim j As Long
        Dim l As Long
        Dim xL As Long
        Dim n As Double
        Dim nx As Double

        ' Sorts on col(q), then recursively sorts each run of equal values on the next listed
        ' column.
        If q <= UBound(col) Then
            j = col(q)  'SET variable number of current col.
            xL = 1
            QuickSort1j(ip, LL, UL, j, p)
            nx = ip(LL, j)
            For l = LL + 1 To UL
                n = ip(l, j)
                If nx = n Then
                    xL = (xL + 1)
                Else 'New value encountered
                    nx = n
                    If xL > 1 Then '(...Not less than 2...)
                        If (q + 1) >= UBound(col) Then
                            ' No run after this one is sorted either, so none is left to the tail.
                            xL = 1
                            Exit For
                        End If
                        'Recursive call for evaluation of the next column.
                        Sort_j(ip, (l - xL), l - 1, q + 1, col, p)
                        xL = 1
                        '
                    End If
                End If
            Next l
            If xL > 1 Then '(...Not less than 2...)
                Sort_j(ip, UL - xL + 1, UL, q + 1, col, p)
            End If
            q = q + 1
            LL = UL
        End If
        Exit Sub
Err_Trap:
        Fault = 1
    End Sub
    ' Searches for the step length, lambda, that minimizes the likelihood
    '   function along the tangent direction Delta from the old parameter
    '   estimator b_.
    Private Sub LSearch(ByRef a1 As Double, _
                        ByRef a2 As Double, _
                        ByVal F0 As Double, _
                        ByVal f1 As Double, _
                        ByVal f2 As Double, _
                        ByRef Grad As Object, _
                        ByRef Delta As Object, _
                        ByRef Tau As Double, _
                        ByVal eps As Double, _
                        Optional ByRef Fault As Integer = 0)
        On Error GoTo Err_Trap

        Dim D12 As Double
        Dim c1 As Double
        Dim c2 As Double
        Dim coeff1 As Double
        Dim coeff2 As Double
        Dim k As Long

        'Compute initial values for iterative calculation
        If a1 = 1 Then
            Tau = 0
            For k = 0 To UBound(Grad)
                Tau += Grad(k) * Delta(k)
            Next k
            D12 = -Tau / 2.0# / (F0 - f1 - Tau)
            a1 = (D12)
        Else
            'iterative process using the quadatic interpolation
            a2 = (-Tau / 2 / (f1 - f2 - Tau))
            'Check if the minimum value is beyond a2
            Dim dlambda As Double
            dlambda = a1 - a2
            c1 = f1 - (a1 * Tau) - F0
            c2 = f2 - (a2 * Tau) - F0
            coeff1 = (c1 / a1 ^ 2 - c2 / a2 ^ 2) / dlambda
            coeff2 = (a1 * c2 / a2 ^ 2 - a2 * c1 / a1 ^ 2) / dlambda
            D12 = ((-coeff2 + Sqrt(coeff2 ^ 2 - 3 * coeff1 * Tau)) / 3 / coeff1)
        End If
        ' The new step is made positive. Once a2 is positive, the step is held to at most half the
        ' previous one. a2 then keeps the previous step for the next call.
        If D12 <= 0 Then D12 = Abs(D12)
        If a2 > 0 AndAlso D12 > a1 / 2 Then D12 = a1 / 2
        a2 = (a1)
        a1 = (D12)
        Exit Sub
Err_Trap:
        Fault = 1
    End Sub

    ' COVARIANCE AND SSCP MATRIX
    ' Creates the sums of squares and cross-products matrix from the
    ' covariance matrix S and the means z of the variables.
    Private Function Cov_SSCP(ByRef S(,) As Double, _
                              ByRef z() As Double, _
                              ByRef n As Long, _
                              ByRef df As Long, _
                              ByRef p1 As Long, _
                              ByRef p2 As Long)
        Dim Prod As Double
        Dim p As Long
        Dim p3 As Long
        Dim j As Long
        Dim k As Long
        Dim results(,) As Double

        ' Turns the covariance matrix back into raw sums of squares and cross-products, S·df +
        ' n·mean_a·mean_b. With variance 4, df 9, n 10 and mean 3 that is 36 + 90 = 126. With an
        ' intercept, row and column 0 hold n and n times each mean, every variable moves up one
        ' index, and the response's cross-products go to row and column p2.
        ReDim results(0 To UBound(S, 1) + 1, 0 To UBound(S, 2) + 1)
        results(0, 0) = n
        For j = Int_ To p2
            p3 = j - Int_
            If Int_ = 1 Then
                Prod = (z(p3) * n)
                results(j, 0) = (Prod)
                results(0, j) = (Prod)
                Prod = ((S(p3, p1) * df) + (n * z(p1) * z(p3)))
                results(j, p2) = (Prod)
                results(p2, j) = (Prod)
            End If
            For k = j To p1
                p = k - Int_
                Prod = ((S(p3, p) * df) + (n * z(p3) * z(p)))
                results(j, k) = (Prod)
                results(k, j) = (Prod)
            Next k
        Next j
        Cov_SSCP = results
    End Function

End Class 'End Logistic Regression
End Namespace
