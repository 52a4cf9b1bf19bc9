Imports WELTEZO.LossFunctions
Imports WELTEZO.Seguro

Public Class LossFunctionsTests
    ' A hazard whose scenarios each hold one loss (total = retained) of the given mean/sigma on 100 of exposure.
    Private Shared Function Amenaza(frec As Double(), media As Double(), sigma As Double()) As ResultadosAmenaza
        ' Sized for as many scenarios as frequencies given; the scenarios are then added under the
        ' numbers 1, 2, 3…, which GetMayoresEscenarios_Order_By_Criterion reads back as Escenario.
        Dim am As New ResultadosAmenaza(frec.Length, 0)
        For i = 0 To frec.Length - 1
            Dim esc As New ResultadosEscenario(frec(i), "E" & (i + 1), 0)
            ' The fourth argument, 0.2, is the chance of no loss, so near zero loss every scenario
            ' counts with 0.8 of its frequency, as BetaAnu_Rates_Fall_With_Loss checks.
            Dim p As New PerdidaIndividual(media(i), sigma(i), 100, 0.2, 0)
            ' Only the first two slots carry the loss; the third stays Nula.
            esc.AgregaPerdidaIndividual(New PerdidaIndividualMultiple(p, p, PerdidaIndividual.Nula))
            am.AgregaEscenario(i + 1, esc)
        Next
        Return am
    End Function

    <Fact>
    Public Sub PerdidaIndividual_Moments_And_ProbExcedencia()
        ' Relative values are taken on the exposure: the mean is 30/100 = 0.3, the variance
        ' (30/100)^2 = 0.09, and the coefficient of variation 0.3/0.3 = 1.
        Dim p As New PerdidaIndividual(30, 30, 100, 0.2, 0.1)
        Assert.Equal(0.3, p.EsperanzaRelativa, 12)
        Assert.Equal(0.09, p.VarianzaRelativa, 12)
        Assert.Equal(1, p.CoeficienteDeVariacion, 12)
        Dim a, b As Double
        p.ObtenerABFicticia(a, b)
        ' These are the moments matched on the part between the two masses. Removing 0.2 at zero
        ' and 0.1 at full loss leaves 0.7, with mean (0.3 - 0.1)/0.7 = 0.2857 and variance 0.0327.
        ' That gives a = 1.5 and b = 1.5 × 0.7143/0.2857 = 3.75.
        Assert.Equal(1.5, a, 9)
        Assert.Equal(3.75, b, 9)
        ' Just above zero, only the 0.2 mass at no loss is left out: 1 - 0.2 = 0.8. At the full
        ' exposure nothing is exceeded, because the 0.1 mass sits exactly at 100.
        Assert.Equal(0.8, p.ProbExcedencia(0), 9)
        Assert.Equal(0, p.ProbExcedencia(100))
        ' The exceedance curve integrates back to the mean.
        Dim integral As Double = 0
        ' Midpoint rule with 100000 strips 0.001 wide, covering 0 up to the exposure of 100. The
        ' curve holds at least 0.1 right up to 100, so the full-loss mass is inside the 30.
        For k = 0 To 99999
            integral += p.ProbExcedencia((k + 0.5) / 1000) / 1000
        Next
        Assert.Equal(30, integral, 2)
        ' No spread: a step at the mean; no exposure: never exceeded.
        Dim fija As New PerdidaIndividual(40, 0, 100, 0, 0)
        Assert.Equal(1, fija.ProbExcedencia(39.9))
        Assert.Equal(0, fija.ProbExcedencia(40.1))
        Assert.Equal(0, New PerdidaIndividual(40, 10, 0, 0, 0).ProbExcedencia(1))
    End Sub

    <Fact>
    Public Sub CombinaAmenazas_Two_Hazards()
        Dim p1 As New PerdidaIndividual(20, 10, 100, 0, 0)
        Dim p2 As New PerdidaIndividual(60, 12, 200, 0, 0)
        ' Slot 0 is Nothing, as the hazard arrays here start at 1.
        Dim c = PerdidaIndividual.CombinaAmenazas({Nothing, p1, p2})
        ' Relative means 0.2 and 0.3 combine to 0.44 on the largest exposure; the spread takes the CoV (0.2) of the largest mean.
        Assert.Equal(88, c.Esperanza, 9)
        Assert.Equal(17.6, c.DesviacionEstandar, 9)
        Assert.Equal(200, c.ValorExpuesto)
        Assert.Equal(0, c.P0)
        ' With one hazard the very same instance comes back, not a copy.
        Assert.Same(p1, PerdidaIndividual.CombinaAmenazas({Nothing, p1}))
    End Sub

    <Fact>
    Public Sub PerdidaColectiva_Sums_And_Binary_RoundTrip()
        Dim pc As New PerdidaColectivaMultiple()
        pc.AgregaIndividualMultiple(New PerdidaIndividualMultiple(New PerdidaIndividual(30, 30, 100, 0.2, 0.1), PerdidaIndividual.Nula, New PerdidaIndividual(1, 2, 10, 0.9, 0)))
        pc.AgregaIndividualMultiple(New PerdidaIndividualMultiple(New PerdidaIndividual(10, 5, 50, 0.5, 0.4), PerdidaIndividual.Nula, PerdidaIndividual.Nula))
        ' The first slots add up: means 30 + 10, sigmas 30 + 5, variances 900 + 25 and exposures
        ' 100 + 50. The zero-loss and full-loss chances multiply: 0.2 × 0.5 = 0.1 and 0.1 × 0.4 =
        ' 0.04.
        Dim t = pc(ClaseDePerdida.Fisica)
        Assert.Equal(40, t.Esperanza)
        Assert.Equal(35, t.SumaSigma)
        Assert.Equal(925, t.SumaVar)
        Assert.Equal(150, t.Expuesto)
        Assert.Equal(0.1, t.P0, 12)
        Assert.Equal(0.04, t.P1, 12)
        ' Index 0 is the spread of independent losses (the root of the summed variances), and
        ' index 1 the spread of fully correlated ones.
        Assert.Equal(Math.Sqrt(925), t(0), 12)
        Assert.Equal(35, t(1), 12)
        Dim ms As New MemoryStream()
        pc.GuardarBinario(New BinaryWriter(ms))
        ' Three classes of six Doubles at 8 bytes each make 144 bytes.
        Assert.Equal(3 * 6 * 8, ms.Length)
        ms.Position = 0
        Dim leida = PerdidaColectivaMultiple.LeerBinario(New BinaryReader(ms))
        ' All six sums of each of these three classes must survive the round trip.
        For Each clase In {ClaseDePerdida.Total, ClaseDePerdida.Retenida, ClaseDePerdida.Humana}
            Dim a = pc(clase), b = leida(clase)
            Assert.Equal({a.Esperanza, a.SumaSigma, a.SumaVar, a.Expuesto, a.P0, a.P1}, {b.Esperanza, b.SumaSigma, b.SumaVar, b.Expuesto, b.P0, b.P1})
        Next
    End Sub

    <Fact>
    Public Sub BetaAnu_Rates_Fall_With_Loss()
        Dim am = Amenaza({0.01, 0.1}, {60, 20}, {35, 15})
        ' The hazard premium is the frequency-weighted mean: 0.6 + 2 = 2.6.
        Assert.Equal(0.01 * 60 + 0.1 * 20, am.Prima.Total, 12)
        Dim anterior = Double.MaxValue
        ' Loss levels climb from almost nothing to just under the exposure of 100, and each rate
        ' must be strictly below the one before.
        For Each x In {0.000001, 10, 30, 50, 70, 90, 99}
            Dim tasas = PMLFunctions.BetaAnu(x, ClaseDePerdida.Total, {Nothing, am}, 0)
            ' With only hazard 1 given, entry 0 must equal entry 1.
            Assert.Equal(tasas(1), tasas(0))
            Assert.True(tasas(0) < anterior, "rate at " & x)
            anterior = tasas(0)
        Next
        ' At almost no loss every scenario with damage counts: sum of f (1 - P0).
        Assert.Equal(0.11 * 0.8, PMLFunctions.BetaAnu(0.000001, ClaseDePerdida.Fisica, {Nothing, am}, 0)(0), 6)
        Assert.Equal(0, PMLFunctions.BetaAnu(10, ClaseDePerdida.Humana, {Nothing, am}, 0)(0))
        am.Activa = False
        ' An inactive hazard contributes no rate.
        Assert.Equal(0, PMLFunctions.BetaAnu(10, ClaseDePerdida.Total, {Nothing, am}, 0)(0))
    End Sub

    <Fact>
    Public Sub AgregaEscenario_Accumulates_Building_Premiums()
        Dim am As New ResultadosAmenaza(1, 2)
        Dim esc As New ResultadosEscenario(0.1, "E1", 2)
        esc.SetEPEdificio(2, New PrimaMultiple(30, 20, 1), 1, 0)
        ' Adding the scenario scales its building-2 losses of 30 and 20 by its frequency 0.1,
        ' giving 3 total and 2 retained. Building 1 gets nothing.
        am.AgregaEscenario(1, esc)
        Assert.Equal(3, am.PrimaEdificio(2).Total, 12)
        Assert.Equal(2, am.PrimaEdificio(2).Retenida, 12)
        Assert.Equal(0, am.PrimaEdificio(1).Total)
    End Sub

    <Fact>
    Public Sub AplicaCapas_Certain_Loss_Is_Exposed_Up_To_The_Insurers_Share()
        Dim pol As New CabezaPoliza(TiposPoliza.Agrupadas, "P1", False)
        Dim c As Capa
        c.Llena(1000000, 50, 30, 0)
        pol.AgregaCapa(c)
        Dim porCapa() As Double = Nothing
        Dim neta = New PerdidaIndividual(650000, 0, 1000000, 0, 0).AplicaCapas(pol, porCapa)
        ' The insurer's 30 % of the 1e6 limit.
        Assert.Equal(300000, neta.ValorExpuesto, 6)
    End Sub

    <Fact>
    Public Sub GetMayoresEscenarios_Order_By_Criterion()
        Dim am = Amenaza({0.5, 0.01, 0.1}, {10, 50, 30}, {5, 5, 5})
        Dim orden = Function(crit As Criterio, n As Integer) am.GetMayoresEscenarios(ClaseDePerdida.Total, n, 1, crit).Cast(Of ResultadosEscenarioParciales)().Select(Function(e) e.Escenario).ToArray()
        ' By loss alone the order is 50, 30, 10; asking for 5 of the 3 scenarios returns the 3.
        Assert.Equal({2, 3, 1}, orden(Criterio.MayorPerdida, 5))
        ' VaR keeps the same order here, cut to the first 2.
        Assert.Equal({2, 3}, orden(Criterio.VaR, 2))
        ' Weighted by frequency: 5, 0.5 and 3.
        Assert.Equal({1, 3, 2}, orden(Criterio.MayorPerdidaFrecuencia, 3))
        am.Activa = False
        ' An inactive hazard returns Nothing, not an empty list.
        Assert.Null(am.GetMayoresEscenarios(ClaseDePerdida.Total, 3, 1, Criterio.MayorPerdida))
    End Sub

    <Fact>
    Public Sub BrutaANeta_Total_Loss_Pays_The_Layer()
        ' Deductible 10 % and limit 60 on 100 of exposure: the layer from 10 to 60.
        Dim neta = New PerdidaIndividual(99.999, 1, 100, 0, 0).BrutaANeta(New CondicionesDeSeguro(100, 60, 10, 0, 100, False))
        ' Mean 99.999 with sigma 1 puts almost all of the loss at the full 100. So the whole
        ' 50-wide layer is paid, and it is also the net exposure.
        Assert.Equal(50, neta.Esperanza, 9)
        Assert.Equal(50, neta.ValorExpuesto, 9)
    End Sub

    <Fact>
    Public Sub BrutaANeta_Refuses_A_Mean_And_Sigma_That_No_Beta_Has()
        ' Mean 30 and sigma 60 on 100: the sigma is above Sqrt(0.3 * 0.7) of the exposure.
        Dim ex = Assert.Throws(Of Exception)(Function() New PerdidaIndividual(30, 60, 100, 0, 0).BrutaANeta(New CondicionesDeSeguro(100, 60, 10, 0, 100, False)))
        ' Sqrt(0.21) ≈ 0.458, so no beta on 100 has a sigma over about 45.8; only part of the
        ' message is checked.
        Assert.Contains("beta", ex.Message)
    End Sub

    <Fact>
    Public Sub NuaBeta_Limit_Above_Every_Exposure()
        Dim am = Amenaza({0.01, 0.1}, {60, 20}, {35, 15})
        ' No loss exceeds the exposure of 100, so the rate at the limit of 200 is 0.
        Dim tasa = PMLFunctions.BetaAnu(50, ClaseDePerdida.Total, {Nothing, am}, 0)(0)
        ' Feeding NuaBeta the rate at loss 50 must give back 50 to three decimals.
        Assert.Equal(50, PMLFunctions.NuaBeta(tasa, 200, ClaseDePerdida.Total, {Nothing, am}, 0, 0), 3)
    End Sub
End Class
