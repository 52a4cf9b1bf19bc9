Imports WELTEZO.RandomFunctions

<Collection("Crisis")>
Public Class RandomFunctionsTests
    <Fact>
    Public Sub ProbEx_Lognormal_Median_Truncation_And_Tail()
        Dim v As New VariableAleatoria(TipoDistribucion.LogNormal)
        v.Central = 100 : v.Dispersion = 0.5
        Assert.Equal(0.5, v.ProbEx(100), 6)
        ' Far tail, z = 5: Phi(-5) = 2.8665e-7, kept to relative precision.
        Dim tail As Double = v.ProbEx(100 * Math.Exp(2.5))
        Assert.InRange(tail, 2.86e-7, 2.873e-7)
        ' Truncated at median * e^sigma: (0.5 - Phi(-1)) / (1 - Phi(-1)).
        v.Truncada = True : v.Xmin = 0 : v.Xmax = 100 * Math.Exp(0.5)
        Assert.Equal(0.405713, v.ProbEx(100), 5)
        Assert.Equal(0.0, v.ProbEx(v.Xmax * 1.01))
        ' No median: no exceedance, no exception.
        Dim w As New VariableAleatoria(TipoDistribucion.LogNormal)
        Assert.Equal(0.0, w.ProbEx(1))
    End Sub

    <Fact>
    Public Sub BetaAcumulada_Matches_Binomial_Sums_On_Both_Branches()
        ' I_x(2,3) = P(Binomial(4, x) >= 2)
        Assert.Equal(0.5248, FunDistribution.BetaAcumulada(2, 3, 0.4), 9)
        Assert.Equal(0.9963, FunDistribution.BetaAcumulada(2, 3, 0.9), 9)
        Assert.Equal(0.0, FunDistribution.BetaAcumulada(2, 3, 0))
        Assert.Equal(1.0, FunDistribution.BetaAcumulada(2, 3, 1))
    End Sub

    <Fact>
    Public Sub ObtenerAyBdeBeta_Fits_Moments_Or_Gives_Zero()
        Dim a, b As Double
        FunDistribution.ObtenerAyBdeBeta(0.25, 0.1, a, b)
        Assert.Equal(0.25, a / (a + b), 9)
        Assert.Equal(0.01, a * b / ((a + b) ^ 2 * (a + b + 1)), 9)
        ' Variance too large for a Beta on [0, 1].
        FunDistribution.ObtenerAyBdeBeta(0.5, 0.6, a, b)
        Assert.Equal(0.0, a) : Assert.Equal(0.0, b)
    End Sub

    <Fact>
    Public Sub Math_Laguer_And_Simpson_Keep_Moments()
        ' Gamma(shape 4, rate 2): mean 2, variance 1, reproduced by 2 Gauss-Laguerre points.
        Dim c() As ProbabilityConcentration = Crisis.Math.Math.LAGUER(2, 4, 2)
        Assert.Equal(1.0, c(1).Weight + c(2).Weight, 9)
        Assert.Equal(2.0, ProbabilityConcentration.MomentosDeConcentraciones(c, 1), 9)
        Assert.Equal(5.0, ProbabilityConcentration.MomentosDeConcentraciones(c, 2), 9)
        Assert.True(c(1).Value < c(2).Value)
        ' The magnitude density integrates to 1 with an odd and with an even number of points.
        For Each n As Integer In {9, 10}
            Dim h As Double = (7.0 - 4.0) / (n - 1), f(n) As Double
            For i As Integer = 1 To n : f(i) = Crisis.Math.Math.PM(4 + (i - 1) * h, 4, 2, 7) : Next
            Assert.Equal(1.0, Crisis.Math.Math.SimpsonTercioVector(f, n, h), 2)
        Next
        ' Part of a linear ramp f(m) = m between samples 0..2, and nothing outside them.
        Assert.Equal(1.875, Crisis.Math.Math.CalContriV(0.5, 2.5, New Double() {0, 0, 1, 2}, 0, 1, 3), 9)
    End Sub
End Class
