' Beta and gamma helpers used by the loss functions.
Public Module FunDistribution

    ' Regularized incomplete beta I_x(a,b)
    Public Function BetaAcumulada(ByVal a As Double, ByVal b As Double, ByVal x As Double) As Double
        ' Outside (0, 1) the value is 0 or 1; a non-positive a is read as all mass at 0, a
        ' non-positive b as all mass at 1.
        If x <= 0 Then Return 0
        If x >= 1 Then Return 1
        If a <= 0 Then Return 1
        If b <= 0 Then Return 0
        ' x^a (1-x)^b / B(a, b), built in logarithms so large a and b do not overflow.
        Dim bt As Double = System.Math.Exp(GAMMLN(a + b) - GAMMLN(a) - GAMMLN(b) + a * System.Math.Log(x) + b * System.Math.Log(1 - x))
        ' The continued fraction converges fast below (a+1)/(a+b+2); above it the symmetry
        ' I_x(a,b) = 1 - I_(1-x)(b,a) is used. Example: a = b = 2, x = 0.3 lies below 0.5 and
        ' takes the direct branch.
        If x < (a + 1) / (a + b + 2) Then Return bt * FraccionBeta(a, b, x) / a
        Return 1 - bt * FraccionBeta(b, a, 1 - x) / b
    End Function

    Private Function FraccionBeta(ByVal a As Double, ByVal b As Double, ByVal x As Double) As Double
        Const Tiny As Double = 1.0E-300
        Dim c As Double = 1, d As Double = 1 - (a + b) * x / (a + 1)
        ' Tiny replaces denominators near zero so the Lentz updates never divide by zero.
        If System.Math.Abs(d) < Tiny Then d = Tiny
        d = 1 / d
        Dim h As Double = d
        For m As Integer = 1 To 300
            Dim m2 As Integer = 2 * m
            Dim aa As Double = m * (b - m) * x / ((a + m2 - 1) * (a + m2))
            d = 1 + aa * d : If System.Math.Abs(d) < Tiny Then d = Tiny
            c = 1 + aa / c : If System.Math.Abs(c) < Tiny Then c = Tiny
            d = 1 / d : h *= d * c
            aa = -(a + m) * (a + b + m) * x / ((a + m2) * (a + m2 + 1))
            d = 1 + aa * d : If System.Math.Abs(d) < Tiny Then d = Tiny
            c = 1 + aa / c : If System.Math.Abs(c) < Tiny Then c = Tiny
            d = 1 / d
            Dim del As Double = d * c
            h *= del
            ' Stops once a step changes h by less than 3E-15 relative; after 300 steps the last h
            ' is returned.
            If System.Math.Abs(del - 1) < 0.000000000000003 Then Exit For
        Next
        Return h
    End Function

    ' Method of moments: k = m(1-m)/s^2 - 1, a = m k, b = (1-m) k; a = b = 0 when no Beta fits
    Public Sub ObtenerAyBdeBeta(ByVal mean As Double, ByVal sd As Double, ByRef a As Double, ByRef b As Double)
        a = 0 : b = 0
        ' NaN fails the comparisons and also leaves a = b = 0.
        If Not (mean > 0 And mean < 1 And sd > 0) Then Return
        Dim k As Double = mean * (1 - mean) / (sd * sd) - 1
        ' k is not positive when sd² ≥ mean(1 - mean). Example: mean 0.2, sd 0.1 gives k = 15, a =
        ' 3, b = 12.
        If Not k > 0 Then Return
        a = mean * k
        b = (1 - mean) * k
    End Sub

    ' ln Gamma(x), Lanczos approximation
    Public Function GAMMLN(ByVal x As Double) As Double
        Dim cof() As Double = {76.180091729471457, -86.505320329416776, 24.014098240830911, -1.231739572450155, 0.001208650973866179, -0.000005395239384953}
        Dim y As Double = x
        Dim tmp As Double = x + 5.5
        tmp -= (x + 0.5) * System.Math.Log(tmp)
        Dim ser As Double = 1.0000000001900149
        For j As Integer = 0 To 5
            y += 1
            ser += cof(j) / y
        Next
        ' Meant for x > 0; GAMMLN(5) ≈ ln 24 ≈ 3.178.
        Return -tmp + System.Math.Log(2.5066282746310007 * ser / x)
    End Function

End Module
