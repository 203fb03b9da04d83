' Supplies probability functions for statistical tests: chi-square lower and upper tail
' probabilities and their inverse, the normal cumulative probability, two separate inverse normal
' routines, and the error function pair. The chi-square functions only rescale their arguments and
' hand off to the incomplete gamma routines in DescriptiveStatistics. Erf and ErfC call each other
' for different argument ranges, NormalDistribution is built on Erf, and InvErf is built on
' InvNormalDistribution. The rest evaluate fixed rational polynomial approximations in nested
' Horner form, with thresholds on the argument choosing the coefficient set.
Namespace IRMA
Public Module StatDistributions

    '**************************************************************************
    '''''''' Chi Square Distribution
    '**************************************************************************
    Public Function ChiSquareDistribution(ByVal v As Double, ByVal x As Double) As Double
        '//
        '// Returns the probability P[X^2 < x] that a random variable from a chi-square
        '// distribution with v degrees of freedom will be less than x, where v > 0
        '// and x > 0.
        '//
        Dim result As Double
        ' Both arguments are halved before the call, so v = 4 and x = 3 become IncompleteGamma(2,
        ' 1.5).
        result = DescriptiveStatistics.IncompleteGamma(v / 2, x / 2)
        Return result
    End Function

    Public Function ChiSquareCDistribution(ByVal v As Double, ByVal x As Double) As Double
        '//
        '// Returns the probability P[X^2 > x] that a random variable from a chi-square
        '// distribution with v degrees of freedom will be greater than x, where
        '// v > 0 and x > 0.
        '//
        Dim result As Double
        ' Same halving as ChiSquareDistribution, sent to the complementary gamma routine.
        result = DescriptiveStatistics.IncompleteGammaC(v / 2, x / 2)
        Return result
    End Function

    Public Function InvChiSquareDistribution(ByVal v As Double, ByVal y As Double) As Double
        '//
        '// Returns a value of the ordinate x for which  P[X^2 > x] = y, where v > 0
        '// and 0 <= y <= 1. The accuracy of this function may be estimated from
        '// the accuracy of the inverse incomplete gamma functions.
        '//
        Dim result As Double
        ' The gamma inverse works at half the degrees of freedom, and its result is doubled to
        ' return to the chi-square scale.
        result = 2 * DescriptiveStatistics.InvIncompleteGammaC(0.5 * v, y)
        Return result
    End Function

    '**************************************************************************
    '''''''' Normal Distribution
    '**************************************************************************
    'Cumulative Normal Distribution
    Public Function NormCdf(ByRef x As Double, Optional ByRef Fault As Integer = 0) As Double
        ' Lower-tail normal probability of x. The tail area beyond |x| is computed first and
        ' becomes 1 - Z when x is positive, so both signs share one approximation.
        Dim Zabs As Double 'Absolute Value of Z
        Dim Z As Double    'Working Value for the Cdf
        Dim Tmp As Double  'Temp value
        Dim Expntl As Double 'Exponential value
        'Coefficients to estimate the probability function
        Zabs = Math.Abs(x)
        ' Beyond 37 the tail is taken as exactly 0, making the result 0 for large negative x and 1
        ' for large positive x.
        If Zabs > 37 Then
            Z = 0
        Else
            Expntl = Math.Exp((-(Zabs * Zabs)) / 2)
            ' Below the 7.07106781186547 cutoff, a degree-6 over degree-7 polynomial ratio in Zabs
            ' scales the Gaussian factor. At x = 0 this gives 220.206867912376 / 440.413735824752
            ' = 0.5.
            If Zabs < 7.07106781186547 Then
                Tmp = 0.0352624965998911 * Zabs + 0.700383064443688
                Tmp = Tmp * Zabs + 6.37396220353165
                Tmp = Tmp * Zabs + 33.912866078383
                Tmp = Tmp * Zabs + 112.079291497871
                Tmp = Tmp * Zabs + 221.213596169931
                Tmp = Tmp * Zabs + 220.206867912376
                Z = Expntl * Tmp
                Tmp = 0.0883883476483184 * Zabs + 1.75566716318264
                Tmp = Tmp * Zabs + 16.064177579207
                Tmp = Tmp * Zabs + 86.7807322029461
                Tmp = Tmp * Zabs + 296.564248779674
                Tmp = Tmp * Zabs + 637.333633378831
                Tmp = Tmp * Zabs + 793.826512519948
                Tmp = Tmp * Zabs + 440.413735824752
                Z /= Tmp
            Else
                ' Further out, a continued fraction in Zabs is evaluated from the innermost term
                ' outward.
                Tmp = Zabs + 0.65
                Tmp = Zabs + 4 / Tmp
                Tmp = Zabs + 3 / Tmp
                Tmp = Zabs + 2 / Tmp
                Tmp = Zabs + 1 / Tmp
                Z = Expntl / Tmp / 2.506628274631
            End If
        End If
        ' x = 0 is not flipped, which keeps the 0.5 from the branch above.
        If x > 0 Then Z = 1 - Z
        NormCdf = Z
    End Function

    'Inverse Normal Distribution
    Public Function InvNormCDF(ByRef p As Double, Optional ByRef Fault As Integer = 0) As Double

        ' Normal quantile for probability p. For p outside the open interval (0, 1) it sets Fault
        ' to 1, and on a runtime error it sets Fault to 2, returning 0 in both cases. Fault is not
        ' reset on success, so a caller reusing one variable has to clear it.
        Dim Q As Double             'Holds distance from .5 and other things...
        Dim R As Double
        Dim Z As Double     'Temp variable to hold probability values..

        On Error GoTo Err1     'Invoke the error trap...

        'check for invalid returns
        If p <= 0 Or p >= 1 Then
            Fault = 1
            Exit Function
        End If
        Q = p - 0.5
        ' Central region: within 0.425 of 0.5, a rational function in R = 0.180625 - Q² is used. p
        ' = 0.5 gives Q = 0 and a result of 0.
        If Math.Abs(Q) <= 0.425 Then
            R = 0.180625 - Q * Q
            Z = Q * (((((((2509.08092873012 * R + 33430.5755835881) * R + 67265.7709270087) * R + 45921.9539315499) * R + 13731.6937655095) * R + 1971.59095030655) * R + 133.141667891784) * R + 3.38713287279637) / _
                (((((((5226.49527885285 * R + 28729.0857357219) * R + 39307.8958000927) * R + 21213.7943015866) * R + 5394.19602142475) * R + 687.187007492058) * R + 42.3133307016009) * R + 1)
        Else
            ' In the tails, R is built from the smaller of p and 1 - p, and the sign is restored
            ' from Q at the end, so the two tails mirror each other.
            If Q < 0 Then
                R = p
            Else
                R = 1 - p
            End If
            R = Math.Sqrt(-Math.Log(R))
            ' R up to 5 covers the nearer tail. For p = 0.975, R = Sqrt(-Log(0.025)), about 1.92,
            ' lands here and yields about 1.96.
            If R <= 5 Then
                R -= 1.6
                Z = (((((((0.000774545014278341 * R + 0.0227238449892692) * R + 0.241780725177451) * R + 1.27045825245237) * R + 3.6478483247632) * R + 5.76949722146069) * R + 4.63033784615655) * R + 1.42343711074968) / (((((((1.05075007164442 / 1000000000.0 * R + 0.000547593808499535) * R + 0.0151986665636165) * R + 0.14810397642748) * R + 0.6897673349851) * R + 1.6763848301838) * R + 2.05319162663776) * R + 1)
            Else
                ' Farther tail, for probabilities extremely close to 0 or 1, with its own
                ' coefficient set.
                R -= 5
                Z = (((((((2.01033439929229 / 10000000.0 * R + 0.0000271155556874349) * R + 0.00124266094738808) * R + 0.0265321895265761) * R + 0.296560571828505) * R + 1.78482653991729) * R + 5.46378491116411) * R + 6.6579046435011) / (((((((2.04426310338994 / 1000000000000000.0 * R + 0.000000142151175831645) * R + 0.0000184631831751005) * R + 0.000786869131145613) * R + 0.0148753612908506) * R + 0.136929880922736) * R + 0.599832206555888) * R + 1)
            End If
            If Q < 0 Then Z = -Z
        End If
        InvNormCDF = Z
        Exit Function
Err1:
        Fault = 2
    End Function

    '**************************************************************************
    ''''''  Gaussian normal distribution
    '**************************************************************************
    Public Function Erf(ByVal X As Double) As Double
        '//
        '// Returns the probability, from 0 to X, that a random variable from a normal
        '// distribution with variance 1/2 will be less than X (a normal distribution
        '// with mean 0 and standard deviation 1/2 Sqrt(2)). Hence, to obtain the Gauss
        '// error function (erf X), multiply X by two and then divide the result by
        '// Sqrt(Pi).
        '//
        Dim XSq As Double
        Dim RunTot As Double
        Dim result As Double
        Dim XNum As Double
        Dim XDen As Double
        Const th As Double = 0.5
        Const sqrtpi As Double = 1.1283791670955126
        ' The sign is saved and X made non-negative, so each branch works on |X| and multiplies
        ' the sign back in. X = 0 has sign 0, giving a result of 0.
        result = Math.Sign(X)
        X = Math.Abs(X)
        ' Below 0.5, a rational function in X² is used directly, with no call to ErfC.
        If X < th Then
            XSq = X * X
            XNum = 0.007547728033418632
            XNum = 0.2888051372075941 + XSq * XNum
            XNum = 14.33838421917482 + XSq * XNum
            XNum = 38.0140318123903 + XSq * XNum
            XNum = 3017.827885365076 + XSq * XNum
            XNum = 7404.071427101515 + XSq * XNum
            XNum = 80437.36309608402 + XSq * XNum
            XDen = 0
            XDen = 1 + XSq * XDen
            XDen = 38.01907139519394 + XSq * XDen
            XDen = 658.0701554592405 + XSq * XDen
            XDen = 6379.600173244283 + XSq * XDen
            XDen = 34216.52579246285 + XSq * XDen
            XDen = 80437.36309608402 + XSq * XDen
            RunTot = result * sqrtpi * X * XNum / XDen
            result = RunTot
            Return result
        End If
        ' From 10 upward the value is taken as exactly ±1.
        If X >= 10 Then
            RunTot = result
            result = RunTot
            Return result
        End If
        ' Between 0.5 and 10 the value comes from ErfC, which never calls back into Erf for these
        ' arguments, so the mutual recursion stops after one step.
        RunTot = result * (1 - ErfC(X))
        result = RunTot
        Return result
    End Function

    Public Function ErfC(ByVal X As Double) As Double
        '//
        '// Returns the probability, from X to Infinity, that a random variable from a
        '// normal distribution with variance 1/2 will be less than X (a normal distribution
        '// with mean 0 and standard deviation 1/2 Sqrt(2)). Hence, the Gauss error
        '// function erfc X is Double * Erfc(X).
        '//
        Dim RunTot As Double
        Dim result As Double
        Dim XNum As Double
        Dim XDen As Double
        Const th As Double = 0.5
        ' Negative arguments use the reflection 2 - ErfC(-X), which always recurses with a
        ' positive value.
        If X < 0 Then
            RunTot = 2 - ErfC(-X)
            result = RunTot
            Return result
        End If
        ' Small arguments are handed to Erf, whose small-argument branch returns without calling
        ' ErfC.
        If X < th Then
            RunTot = 1 - Erf(X)
            result = RunTot
            Return result
        End If
        ' At 10 and beyond the result is taken as exactly 0.
        If X >= 10 Then
            RunTot = 0
            result = RunTot
            Return result
        End If
        ' Between 0.5 and 10 the result is Exp of minus DescriptiveStatistics.Square(X), times a
        ' degree-7 over degree-8 polynomial ratio in X.
        XNum = 0
        XNum = 0.5641877825507398 + X * XNum
        XNum = 9.675807882987266 + X * XNum
        XNum = 77.08161730368428 + X * XNum
        XNum = 368.5196154710011 + X * XNum
        XNum = 1143.2620707038861 + X * XNum
        XNum = 2320.4395902516353 + X * XNum
        XNum = 2898.0293292167657 + X * XNum
        XNum = 1826.3348842295113 + X * XNum
        XDen = 1
        XDen = 17.14980943627608 + X * XDen
        XDen = 137.12559605006223 + X * XDen
        XDen = 661.7361207107654 + X * XDen
        XDen = 2094.3843677895397 + X * XDen
        XDen = 4429.612803883682 + X * XDen
        XDen = 6089.542423272444 + X * XDen
        XDen = 4958.82756472114 + X * XDen
        XDen = 1826.3348842295113 + X * XDen
        RunTot = Math.Exp(-DescriptiveStatistics.Square(X)) * XNum / XDen
        result = RunTot
        Return result
    End Function

    ''' <summary>
    ''' Erf of the argument divided by 1.4142135623730951, shifted up by 1 and halved. X = 0 gives
    ''' 0.5 * (0 + 1) = 0.5.
    ''' </summary>
    Public Function NormalDistribution(ByVal X As Double) As Double
        Dim result, RunTot As Double

        RunTot = 0.5 * (Erf(X / 1.4142135623730951) + 1)
        result = RunTot
        Return result
    End Function

    ''' <summary>
    ''' E is mapped to the probability 0.5 * (E + 1), its quantile is taken, and the result is
    ''' divided by Sqrt(2). E = 0 gives InvNormalDistribution(0.5) = 0.
    ''' </summary>
    Public Function InvErf(ByVal E As Double) As Double
        Dim result, RunTot As Double
        RunTot = InvNormalDistribution(0.5 * (E + 1)) / Math.Sqrt(2)
        result = RunTot
        Return result
    End Function

    ''' <summary>
    ''' Normal quantile routine separate from InvNormCDF. Out-of-range input is not flagged: y0 at
    ''' or below 0 returns -10^300, and y0 at or above 1 returns 10^300.
    ''' </summary>
    Public Function InvNormalDistribution(ByVal y0 As Double) As Double
        Dim Result, RunTot As Double
        Dim Expm2 As Double
        Dim S2Pi As Double
        Dim y As Double
        Dim Z As Double
        Dim Z1 As Double
        Dim Y2 As Double
        Dim X As Double
        Dim P0 As Double
        Dim Q0 As Double
        Dim code As Long
        Expm2 = 0.1353352832366127
        S2Pi = 2.5066282746310007
        If y0 <= 0 Then
            RunTot = -(10 ^ 300)
            Result = RunTot
            InvNormalDistribution = Result
            Exit Function
        End If
        If y0 >= 1 Then
            RunTot = 10 ^ 300
            Result = RunTot
            InvNormalDistribution = Result
            Exit Function
        End If
        ' code records whether y was reflected. Inputs above 1 - Expm2 become 1 - y with code 0,
        ' while the others keep code 1, and code 1 negates the tail result at the end.
        code = 1
        y = y0
        If y > 1 - Expm2 Then
            y = 1 - y
            code = 0
        End If
        ' Central branch, reached only with an unreflected y because a reflected one lies below
        ' Expm2. It works on y - 0.5 and returns without using code, so its sign comes from y -
        ' 0.5 itself; y0 = 0.5 returns 0.
        If y > Expm2 Then
            y = y - 0.5
            Y2 = y * y
            P0 = -59.96335010141079
            P0 = 98.00107541859997 + Y2 * P0
            P0 = -56.67628574690703 + Y2 * P0
            P0 = 13.931260938727968 + Y2 * P0
            P0 = -1.2391658386738125 + Y2 * P0
            Q0 = 1
            Q0 = 1.9544885833814176 + Y2 * Q0
            Q0 = 4.676279128988815 + Y2 * Q0
            Q0 = 86.36024213908905 + Y2 * Q0
            Q0 = -225.46268785411937 + Y2 * Q0
            Q0 = 200.26021238006066 + Y2 * Q0
            Q0 = -82.03722561683334 + Y2 * Q0
            Q0 = 15.90562251262117 + Y2 * Q0
            Q0 = -1.1833162112133 + Y2 * Q0
            X = y + y * Y2 * P0 / Q0
            X *= S2Pi
            RunTot = X
            Result = RunTot
            InvNormalDistribution = Result
            Exit Function
        End If
        ' In the tail, X = Sqrt(-2 Log y) gives a first estimate Z = X - Log(X) / X. A rational
        ' correction in 1/X then adjusts it, with separate coefficients below and above X = 8.
        ' Example: y0 = 0.025 gives X about 2.716 and ends near -1.96.
        X = Math.Sqrt(-(2 * Math.Log(y)))
        Z = X - Math.Log(X) / X
        Y2 = 1 / X
        If X < 8 Then
            P0 = 4.0554489230596245
            P0 = 31.525109459989388 + Y2 * P0
            P0 = 57.16281922464213 + Y2 * P0
            P0 = 44.08050738932008 + Y2 * P0
            P0 = 14.684956192885803 + Y2 * P0
            P0 = 2.1866330685079025 + Y2 * P0
            P0 = -0.1402560791713545 + Y2 * P0
            P0 = -0.03504246268278482 + Y2 * P0
            P0 = -0.0008574567851546854 + Y2 * P0
            Q0 = 1
            Q0 = 15.779988325646675 + Y2 * Q0
            Q0 = 45.39076351288792 + Y2 * Q0
            Q0 = 41.3172038254672 + Y2 * Q0
            Q0 = 15.04253856929075 + Y2 * Q0
            Q0 = 2.504649462083094 + Y2 * Q0
            Q0 = -0.1421829228547878 + Y2 * Q0
            Q0 = -0.038080640769157834 + Y2 * Q0
            Q0 = -0.0009332594808954575 + Y2 * Q0
            Z1 = Y2 * P0 / Q0
        Else
            P0 = 3.2377489177694603
            P0 = 6.915228890689842 + Y2 * P0
            P0 = 3.9388102529247444 + Y2 * P0
            P0 = 1.3330346081580755 + Y2 * P0
            P0 = 0.2014853895491791 + Y2 * P0
            P0 = 0.012371663481782003 + Y2 * P0
            P0 = 0.00030158155350823543 + Y2 * P0
            P0 = 2.658069746867375E-06 + Y2 * P0
            P0 = 6.239745391849833E-09 + Y2 * P0
            Q0 = 1
            Q0 = 6.02427039364742 + Y2 * Q0
            Q0 = 3.6798356385616087 + Y2 * Q0
            Q0 = 1.3770209948908132 + Y2 * Q0
            Q0 = 0.21623699359449666 + Y2 * Q0
            Q0 = 0.01342040060885432 + Y2 * Q0
            Q0 = 0.00032801446468212774 + Y2 * Q0
            Q0 = 2.8924786474538064E-06 + Y2 * Q0
            Q0 = 6.790194080099813E-09 + Y2 * Q0
            Z1 = Y2 * P0 / Q0
        End If
        X = Z - Z1
        ' code is nonzero only for inputs left unreflected, whose quantile lies on the negative
        ' side.
        If code <> 0 Then
            X = -X
        End If
        RunTot = X
        Result = RunTot
        InvNormalDistribution = Result
    End Function
End Module
End Namespace
