Imports Qcal.IRMA

Public Class StatisticsTests

    <Fact>
    Public Sub IncompleteGammaMatchesKnownValuesOnBothSidesOfItsSplit()
        For Each x In {0.1, 1.0, 3.0, 10.0, 40.0}
            Assert.Equal(1 - Math.Exp(-x), DescriptiveStatistics.IncompleteGamma(1, x), 12)
            Assert.Equal(1.0, DescriptiveStatistics.IncompleteGamma(2.5, x) + DescriptiveStatistics.IncompleteGammaC(2.5, x), 12)
        Next
        ' Q(0.5, x) = erfc(sqrt(x)): erfc(0.5) and erfc(2).
        Assert.Equal(0.4795001221869535, DescriptiveStatistics.IncompleteGammaC(0.5, 0.25), 12)
        Assert.Equal(0.004677734981047266, DescriptiveStatistics.IncompleteGammaC(0.5, 4), 12)
        Assert.Equal(1 - Math.Exp(-1), StatDistributions.ChiSquareDistribution(2, 2), 12)
        ' Calculate hands the statistic over as the degrees of freedom, so far-out arguments occur.
        Assert.Equal(0.0, StatDistributions.ChiSquareDistribution(2000, 1), 12)
        Assert.Equal(1.0, StatDistributions.ChiSquareDistribution(0.001, 300), 12)
    End Sub

    <Fact>
    Public Sub InverseIncompleteGammaUndoesIt()
        For Each a In {0.5, 1.0, 4.0}
            For Each x In {0.2, 2.0, 9.0}
                Assert.Equal(x, DescriptiveStatistics.InvIncompleteGammaC(a, DescriptiveStatistics.IncompleteGammaC(a, x)), 9)
            Next
        Next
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
        Assert.Equal(0.0, StatDistributions.InvNormCDF(1.0, fault))
        Assert.Equal(1, fault)
    End Sub

    <Fact>
    Public Sub VarCovWV2ReadsTheFirstNRowsWithAndWithoutWeights()
        ' The last row lies beyond n = 3 and must not count.
        Dim data(,) As Double = {{1, 2}, {2, 4}, {3, 9}, {100, 100}}
        Dim s(,) As Double = Nothing
        Dim mean() As Double = Nothing
        Dim sumW As Double

        DescriptiveStatistics.VarCovWV2(data, s, 3, 2, , mean, sumW)
        Assert.Equal({2.0, 5.0}, mean)
        Assert.Equal(3.0, sumW)
        Assert.Equal(New Double(,) {{1, 3.5}, {3.5, 13}}, s)

        DescriptiveStatistics.VarCovWV2(data, s, 3, 2, {1.0, 2.0, 1.0, 5.0}, mean, sumW)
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
        Assert.Equal(4.8471, coefs(0, 0), 4)
        Assert.Equal(0.5434, coefs(0, 1), 4)
        Assert.Equal(2.1827, coefs(1, 0), 4)
        Assert.Equal(0.2197, coefs(1, 1), 4)
    End Sub
End Class
