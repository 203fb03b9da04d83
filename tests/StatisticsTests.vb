Imports Qcal.IRMA

''' <summary>
''' Checks the statistics routines against known values and against the fits that the window
''' reports.
''' </summary>
Public Class StatisticsTests

    <Fact>
    Public Sub IncompleteGammaMatchesKnownValuesOnBothSidesOfItsSplit()
        For Each x In {0.1, 1.0, 3.0, 10.0, 40.0}
            ' P(1, x) is 1 - e^-x. With a = 1 the split at x = 2 sends 0.1 and 1 to the series and
            ' 3, 10 and 40 to the continued fraction; with a = 2.5 the split at 3.5 sends 0.1, 1
            ' and 3 to the series, so P + Q = 1 checks that the two paths agree.
            Assert.Equal(1 - Math.Exp(-x), DescriptiveStatistics.IncompleteGamma(1, x), 12)
            Assert.Equal(1.0, DescriptiveStatistics.IncompleteGamma(2.5, x) + DescriptiveStatistics.IncompleteGammaC(2.5, x), 12)
        Next
        ' Q(0.5, x) = erfc(sqrt(x)): erfc(0.5) and erfc(2).
        Assert.Equal(0.4795001221869535, DescriptiveStatistics.IncompleteGammaC(0.5, 0.25), 12)
        Assert.Equal(0.004677734981047266, DescriptiveStatistics.IncompleteGammaC(0.5, 4), 12)
        ' A chi-square with 2 degrees of freedom at 2 equals P(1, 1) = 1 - e^-1.
        Assert.Equal(1 - Math.Exp(-1), StatDistributions.ChiSquareDistribution(2, 2), 12)
    End Sub

    <Fact>
    Public Sub InverseIncompleteGammaUndoesIt()
        For Each a In {0.5, 1.0, 4.0}
            For Each x In {0.2, 2.0, 9.0}
                ' InvIncompleteGammaC brackets by doubling from 1 and then bisects; for x = 9 the
                ' bracket grows 1, 2, 4, 8, 16, so bisection runs between 8 and 16.
                Assert.Equal(x, DescriptiveStatistics.InvIncompleteGammaC(a, DescriptiveStatistics.IncompleteGammaC(a, x)), 9)
            Next
        Next
        ' The upper tail for 2 degrees of freedom is e^(-x/2), so an upper-tail probability of
        ' e^-1 gives x = 2.
        Assert.Equal(2.0, StatDistributions.InvChiSquareDistribution(2, Math.Exp(-1)), 9)
    End Sub

    <Fact>
    Public Sub NormalDistributionsAndTheirInverses()
        Assert.Equal(0.975002104851780, StatDistributions.NormCdf(1.96), 6)
        Assert.Equal(0.024997895148220, StatDistributions.NormCdf(-1.96), 6)
        Assert.Equal(1.959963984540054, StatDistributions.InvNormCDF(0.975), 6)
        Assert.Equal(0.975002104851780, StatDistributions.NormalDistribution(1.96), 9)
        Assert.Equal(-1.959963984540054, StatDistributions.InvNormalDistribution(0.025), 9)
        Dim fault As Integer
        ' p = 1 has no finite quantile: the call returns 0 and reports 1 through its fault
        ' argument.
        Assert.Equal(0.0, StatDistributions.InvNormCDF(1.0, fault))
        Assert.Equal(1, fault)
    End Sub

    <Fact>
    Public Sub VarCovWV2ReadsTheFirstNRowsWithAndWithoutWeights()
        ' The last row lies beyond n = 3 and must not count.
        Dim data(,) As Double = {{1, 2}, {2, 4}, {3, 9}, {100, 100}}
        ' S and mean can start as Nothing because VarCovWV2 ReDims both, which also zeroes them
        ' before the second call reuses them.
        Dim s(,) As Double = Nothing
        Dim mean() As Double = Nothing
        Dim sumW As Double

        DescriptiveStatistics.VarCovWV2(data, s, 3, 2, , mean, sumW)
        ' Unweighted, the first three rows give means 2 and 5 and, over n - 1 = 2, var x = (1 + 0
        ' + 1) / 2 = 1, cov = (3 + 0 + 4) / 2 = 3.5 and var y = (9 + 1 + 16) / 2 = 13.
        Assert.Equal({2.0, 5.0}, mean)
        Assert.Equal(3.0, sumW)
        Assert.Equal(New Double(,) {{1, 3.5}, {3.5, 13}}, s)

        DescriptiveStatistics.VarCovWV2(data, s, 3, 2, {1.0, 2.0, 1.0, 5.0}, mean, sumW)
        ' Weights 1, 2, 1 give SumW 4 and means (1 + 4 + 3) / 4 = 2 and (2 + 8 + 9) / 4 = 4.75;
        ' the divisor is SumW - 1 = 3, so var x = 2 / 3 and cov = (2.75 + 4.25) / 3 = 7 / 3.
        Assert.Equal({2.0, 4.75}, mean)
        Assert.Equal(4.0, sumW)
        Assert.Equal(2 / 3, s(0, 0), 12)
        Assert.Equal(7 / 3, s(0, 1), 12)
        Assert.Equal(7 / 3, s(1, 0), 12)
        Assert.Equal(26.75 / 3, s(1, 1), 12)
    End Sub

    <Fact>
    Public Sub WeightedFitOfGroupedCountsMatchesTheFitPerIndividual()
        ' The dose-response sample, one row per dose and outcome, weighted by its count.
        Dim doses = {0.01, 0.03, 0.05, 0.06, 0.07, 0.08, 0.1, 0.15, 0.2}
        Dim dead = {0, 4, 8, 9, 16, 21, 36, 42, 42}
        ' Each dose gives two rows, outcome 1 weighted by its dead and outcome 0 by the other 60 -
        ' dead, so 18 weighted rows stand for 540 individuals.
        Dim data(17, 1) As Double
        Dim weights(17) As Double
        For i = 0 To 8
            data(2 * i, 0) = Math.Log(doses(i)) : data(2 * i, 1) = 1 : weights(2 * i) = dead(i)
            data(2 * i + 1, 0) = Math.Log(doses(i)) : data(2 * i + 1, 1) = 0 : weights(2 * i + 1) = 60 - dead(i)
        Next
        Dim fit As New BinaryLogisticRegression
        fit.data = data
        fit.Weights = weights
        fit.Alpha = 0.05
        fit.Convg = 0.00000001
        fit.Maxiter = 15
        fit.Calculate(1)
        Dim coefs(,) As Double = fit.Coefs
        Assert.Null(fit.BinLogError)
        ' Column 0 of Coefs holds the estimate and column 1 its standard error, the same figures
        ' the window shows for its fit.
        Assert.Equal(4.8471, coefs(0, 0), 4)
        Assert.Equal(0.5434, coefs(0, 1), 4)
        Assert.Equal(2.1827, coefs(1, 0), 4)
        Assert.Equal(0.2197, coefs(1, 1), 4)
    End Sub

    ''' <summary>
    ''' The dose-response sample as the window fits it: one row per individual.
    ''' </summary>
    Private Shared Function PerIndividualSample() As Double(,)
        Dim doses = {0.01, 0.03, 0.05, 0.06, 0.07, 0.08, 0.1, 0.15, 0.2}
        Dim dead = {0, 4, 8, 9, 16, 21, 36, 42, 42}
        Dim data(539, 1) As Double
        For i = 0 To 539
            ' i \ 60 gives the dose group and i Mod 60 the place in it; the first dead(g) places
            ' of each group get outcome 1.
            data(i, 0) = Math.Log(doses(i \ 60))
            data(i, 1) = If(i Mod 60 < dead(i \ 60), 1, 0)
        Next
        Return data
    End Function

    <Fact>
    Public Sub ModelTestsGoodnessOfFitAndAssociationOfThePerIndividualFit()
        Dim data = PerIndividualSample()
        Dim fit As New BinaryLogisticRegression With {.data = data, .Alpha = 0.05, .Convg = 0.00000001, .Maxiter = 15,
            .HL_Test = 1, .GOF_Test = 1, .MofA = 1}
        fit.Calculate(1)
        Assert.Null(fit.BinLogError)
        ' The dead sum to 178 of 540, leaving 362 failures, and 178 × 362 = 64436 dead-alive pairs
        ' for the association measures.
        Assert.Equal(362.0, CDbl(fit.Fail))
        Assert.Equal(64436.0, CDbl(fit.Pairs))
        ' Tiny p-values are compared as a ratio to 3 places rather than as absolute differences.
        Assert.Equal(1.0, fit.WaldP / 2.922E-23, 3)
        Assert.Equal(127.4647, CDbl(fit.ScoreStat), 4)
        Assert.Equal(1.0, fit.ScoreP / 1.47E-29, 3)
        Assert.Equal(171.9618, CDbl(fit.LRStat), 4)
        Assert.Equal(1.0, fit.LRPval / 2.759E-39, 3)
        Assert.Equal(10.5894, CDbl(fit.Pstat), 4)
        ' Nine covariate patterns less two parameters leave 7 degrees of freedom.
        Assert.Equal(7.0, CDbl(fit.PearsonDf))
        Assert.Equal(0.15756, CDbl(fit.PearsonP), 5)
        Assert.Equal(10.7776, CDbl(fit.Deviance), 4)
        Assert.Equal(0.14862, CDbl(fit.DevP), 5)
        Assert.Equal(0.8259, CDbl(fit.Cstat), 5)
        Assert.Equal(0.65181, CDbl(fit.SomersD), 5)
        Assert.Equal(0.70662, CDbl(fit.Gamma), 5)
        Assert.Equal(0.2886, CDbl(fit.Tau), 5)
        ' HLP is checked only against the upper chi-square tail of the fit's own HL statistic and
        ' degrees of freedom.
        Assert.Equal(StatDistributions.ChiSquareCDistribution(CDbl(fit.HLDf), CDbl(fit.HLStat)), CDbl(fit.HLP), 12)

        ' A second call on the same instance starts its sums afresh.
        fit.data = data
        fit.Calculate(1)
        Assert.Null(fit.BinLogError)
        Assert.Equal(178.0, CDbl(fit.SuccessW))
        Assert.Equal(171.9618, CDbl(fit.LRStat), 4)
        Assert.Equal(10.5894, CDbl(fit.Pstat), 4)
        Assert.Equal(0.8259, CDbl(fit.Cstat), 5)
    End Sub

    <Fact>
    Public Sub GoodnessOfFitFindsEachCovariatePatternOnceWhateverTheRowOrder()
        ' Grouped counts entered from the highest dose down, the first group smaller than the last.
        Dim doses = {4.0, 2.0, 1.0}
        ' Groups of 4, 6 and 8 fill the 18 rows with three covariate patterns in descending dose;
        ' 3 patterns less 2 parameters give 1 degree of freedom.
        Dim batch = {4, 6, 8}
        Dim dead = {3, 3, 1}
        Dim data(17, 1) As Double
        Dim row = 0
        For g = 0 To 2
            For k = 0 To batch(g) - 1
                data(row, 0) = Math.Log(doses(g))
                data(row, 1) = If(k < dead(g), 1, 0)
                row += 1
            Next
        Next
        Dim fit As New BinaryLogisticRegression With {.data = data, .Alpha = 0.05, .Convg = 0.00000001, .Maxiter = 15, .GOF_Test = 1}
        fit.Calculate(1)
        Assert.Equal(1.0, CDbl(fit.PearsonDf))
        Assert.Equal(0.1404, CDbl(fit.Pstat), 4)
        Assert.Equal(0.1393, CDbl(fit.Deviance), 4)
    End Sub

    <Fact>
    Public Sub DroppingAConstantPredictorLeavesTheCallersData()
        Dim data(9, 1) As Double
        For i = 0 To 9
            data(i, 0) = 2
            data(i, 1) = i Mod 2
        Next
        Dim fit As New BinaryLogisticRegression With {.data = data, .Alpha = 0.05, .Convg = 0.00000001, .Maxiter = 15}
        fit.Calculate(1)
        Assert.NotNull(fit.DroppedVars)
        ' The constant column is reported as dropped, yet every value in the caller's array is
        ' still 2.
        Assert.All(Enumerable.Range(0, 10), Sub(i) Assert.Equal(2.0, data(i, 0)))
    End Sub

    <Fact>
    Public Sub ScoringEndsWithTheLikelihoodItReached()
        ' The sample per individual, stopped after two passes: -2LogL, AIC and the likelihood
        ' ratio come from the last accepted pass.
        Dim data = PerIndividualSample()
        ' With Maxiter 2, row 1 of IterHist is the last pass; AIC adds 2 per parameter, 2 × 2 = 4,
        ' to its -2LogL, and the likelihood ratio is that row's first column less its second.
        Dim fit As New BinaryLogisticRegression With {.data = data, .Alpha = 0.05, .Convg = 0.00000001, .Maxiter = 2}
        fit.Calculate(1)
        Dim history(,) As Double = fit.IterHist
        Assert.Equal(history(1, 1), CDbl(fit.Log2LH2))
        Assert.Equal(history(1, 1) + 4, CDbl(fit.AIC), 9)
        Assert.Equal(history(1, 0) - history(1, 1), CDbl(fit.LRStat), 9)

        ' Here the last full step raises -2LogL by rounding alone, about 1E-11: the fit has
        ' converged and must say so rather than report a diverging algorithm.
        Dim close(,) As Double = {{1.7406568842663694, 1}, {1.3280163460075931, 1}, {1.3194297548939611, 1},
            {1.4796511118671165, 1}, {0.2489309600782259, 1}, {1.0900832075113818, 1}, {-1.3588509109610929, 0},
            {-1.210028241951963, 0}, {1.7582416943079986, 1}, {-0.53835208645945043, 0}, {-1.4671359786145091, 0},
            {1.2899878524662869, 1}, {0.9559533460791938, 1}, {-0.32996458296196751, 1}, {0.16619942810675115, 1},
            {1.8823516629088446, 1}, {1.960585070755605, 1}, {1.8914910628886386, 1}, {-0.568732784394516, 1},
            {0.03284351063558999, 1}}
        ' Twenty rows with one predictor, most with outcome 1; the slope must come out at 11.2142.
        fit = New BinaryLogisticRegression With {.data = close, .Alpha = 0.05, .Convg = 0.00000001, .Maxiter = 15}
        fit.Calculate(1)
        Dim coefs(,) As Double = fit.Coefs
        Assert.Null(fit.BinLogError)
        Assert.Equal(11.2142, coefs(1, 0), 4)
    End Sub
End Class
