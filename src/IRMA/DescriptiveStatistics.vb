Namespace IRMA
Public Module DescriptiveStatistics

    '**************************************************************************
    '''''''' Weighted means and covariance matrix
    '**************************************************************************
    Public Sub VarCovWV2(ByVal data(,) As Double, ByRef S(,) As Double, ByVal n As Long, ByVal p As Long, _
                         Optional ByVal weights() As Double = Nothing, Optional ByRef Mean() As Double = Nothing, _
                         Optional ByRef SumW As Double = 0)
        '//
        '// Over the first n rows and p columns of data: the weighted means into Mean,
        '// the sum of the weights into SumW and the covariance matrix, divided by
        '// SumW - 1, into S. Every weight is 1 when none are passed.
        '//
        Dim i, j, k As Long
        Dim w As Double
        ReDim Mean(p - 1)
        ReDim S(p - 1, p - 1)
        SumW = 0
        For i = 0 To n - 1
            w = 1
            If weights IsNot Nothing Then w = weights(i)
            SumW += w
            For j = 0 To p - 1
                Mean(j) += w * data(i, j)
            Next j
        Next i
        For j = 0 To p - 1
            Mean(j) /= SumW
        Next j
        For i = 0 To n - 1
            w = 1
            If weights IsNot Nothing Then w = weights(i)
            For j = 0 To p - 1
                For k = j To p - 1
                    S(j, k) += w * (data(i, j) - Mean(j)) * (data(i, k) - Mean(k))
                Next k
            Next j
        Next i
        For j = 0 To p - 1
            For k = j To p - 1
                S(j, k) /= (SumW - 1)
                S(k, j) = S(j, k)
            Next k
        Next j
    End Sub

    '**************************************************************************
    '''''''' Incomplete gamma function
    '**************************************************************************
    Public Function IncompleteGamma(ByVal a As Double, ByVal x As Double) As Double
        '//
        '// Returns the regularized lower incomplete gamma function P(a, x), where
        '// a > 0 and x >= 0. The series converges quickly below x = a + 1 and the
        '// continued fraction of IncompleteGammaC above it.
        '//
        Dim result As Double
        Dim term As Double
        Dim ap As Double
        Dim i As Integer
        If x <= 0 Or a <= 0 Then Return 0
        If x >= a + 1 Then Return 1 - IncompleteGammaC(a, x)
        ap = a
        term = 1 / a
        result = term
        For i = 1 To 100000
            ap += 1
            term *= x / ap
            result += term
            If Math.Abs(term) < Math.Abs(result) * 0.000000000000001 Then Exit For
        Next i
        result *= Math.Exp(-x + a * Math.Log(x) - LogGamma(a))
        Return result
    End Function

    Public Function IncompleteGammaC(ByVal a As Double, ByVal x As Double) As Double
        '//
        '// Returns the complemented incomplete gamma function Q(a, x) = 1 - P(a, x),
        '// evaluated by a continued fraction (modified Lentz) from x = a + 1 upward.
        '//
        Dim result As Double
        Dim an, b, c, d, delta As Double
        Dim i As Integer
        Const tiny As Double = 1.0E-300
        If x <= 0 Or a <= 0 Then Return 1
        If x < a + 1 Then Return 1 - IncompleteGamma(a, x)
        b = x + 1 - a
        c = 1 / tiny
        d = 1 / b
        result = d
        For i = 1 To 100000
            an = -i * (i - a)
            b += 2
            d = an * d + b
            If Math.Abs(d) < tiny Then d = tiny
            c = b + an / c
            If Math.Abs(c) < tiny Then c = tiny
            d = 1 / d
            delta = d * c
            result *= delta
            If Math.Abs(delta - 1) < 0.000000000000001 Then Exit For
        Next i
        result *= Math.Exp(-x + a * Math.Log(x) - LogGamma(a))
        Return result
    End Function

    Public Function InvIncompleteGammaC(ByVal a As Double, ByVal y As Double) As Double
        '//
        '// Returns the x >= 0 for which Q(a, x) = y, where 0 <= y <= 1. Q falls as x
        '// grows, so x is bracketed by doubling and then found by bisection.
        '//
        Dim lo As Double = 0
        Dim hi As Double = 1
        Dim mid As Double
        Dim i As Integer
        If a <= 0 Or y >= 1 Then Return 0
        If y <= 0 Then Return Double.PositiveInfinity
        Do While IncompleteGammaC(a, hi) > y
            lo = hi
            hi *= 2
        Loop
        For i = 1 To 200
            mid = (lo + hi) / 2
            If IncompleteGammaC(a, mid) > y Then
                lo = mid
            Else
                hi = mid
            End If
            If hi - lo <= hi * 0.000000000000001 Then Exit For
        Next i
        Return (lo + hi) / 2
    End Function

    Public Function Square(ByVal x As Double) As Double
        Return x * x
    End Function

    Private Function LogGamma(ByVal x As Double) As Double
        '//
        '// Natural log of the gamma function for x > 0: the recurrence
        '// ln G(x) = ln G(x + 1) - ln x lifts x to 15 or more, where Stirling's
        '// series is accurate to double precision.
        '//
        Dim shift As Double = 0
        Dim x2 As Double
        Do While x < 15
            shift += Math.Log(x)
            x += 1
        Loop
        x2 = 1 / (x * x)
        Return (x - 0.5) * Math.Log(x) - x + 0.91893853320467278 _
            + (1 / 12.0 - x2 * (1 / 360.0 - x2 * (1 / 1260.0 - x2 / 1680.0))) / x - shift
    End Function
End Module
End Namespace
