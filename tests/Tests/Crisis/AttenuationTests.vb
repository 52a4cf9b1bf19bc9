Imports Crisis.Attenuation.Attenuation
Imports WELTEZO.RandomFunctions

''' <summary>
''' xUnit never runs tests of one collection in parallel. This matters because these tests and
''' GeneralClassesTests change shared state such as MODBI and Ordenadas.NA.
''' </summary>
<Collection("Crisis")>
Public Class AttenuationTests
    ' Two periods (0 and 1 s), magnitudes 5..7, distances 10..1000: period 0 is 100 * 10^(M-5) / (R/10)
    ' with sigma 0.5 and WAmax 5000; period 1 is half of it with sigmas 0.6, 0.7, 0.8 by magnitude.
    Friend Shared Function EscribeTabla(dir As String) As String
        Dim f As String = Path.Combine(dir, "tabla.ate")
        ' The file gives the magnitude range and count, then the distance range and count (10,
        ' 100, 1000). Each period then has a line of period, sigma and WAmax, followed by one row
        ' per magnitude. Period 1 has 0 in its sigma slot, and its per-magnitude sigmas are on the
        ' last line.
        File.WriteAllLines(f, {"5,7,3", "10,1000,3", "0.0, 0.5, 5000",
            "100,10,1", "1000,100,10", "10000,1000,100",
            "1.0, 0",
            "50,5,0.5", "500,50,5", "5000,500,50", "0.6,0.7,0.8"})
        Return f
    End Function

    Friend Shared Function Carpeta() As String
        ' Each call makes a new, uniquely named temp folder, so tests that write files do not
        ' collide.
        Dim d As String = Path.Combine(Path.GetTempPath(), "crisis_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    Private Shared Function Ords() As Ordenadas()
        ' Element 0 keeps its default; only ordinate 1 is filled, with levels from 1 to 1000
        ' cm/s/s.
        Dim o(1) As Ordenadas
        o(1).Llena(1, 1000, 0.5, "cm/s/s")
        Return o
    End Function

    <Fact>
    Public Sub Table_Read_Gives_Node_And_Interpolated_Values_And_Binary_Round_Trip()
        Dim m As New ModeloAtenuacion
        m.NombreModelo = EscribeTabla(Carpeta())
        Assert.Equal("", m.LeeTablaAtenuacion(Ords()))
        ' Period 0, M 6, R 100 is a table node: 100 × 10^(6 - 5) / (100 / 10) = 100.
        Dim v As VariableAleatoria = m.Calaca(0, 6, 100, 0)
        Assert.Equal(100, v.Central, 6)
        Assert.Equal(0.5, v.Dispersion, 9)
        Assert.Equal(TipoDistribucion.LogNormal, v.Tipo)
        Assert.True(v.Truncada) : Assert.Equal(5000, v.Xmax)
        ' Halfway in period, magnitude and log distance: geometric mean of 100 and 50; sigma mixes 0.5 with 0.6/0.7.
        v = m.Calaca(0.5, 5.5, Math.Sqrt(10 * 100), 0)
        Assert.Equal(Math.Sqrt(100 * 50), v.Central, 6)
        ' Sigma is linear in period: 0.5 at period 0 and 0.65 at period 1 (midway between 0.6 and
        ' 0.7 at M 5.5) average to 0.575.
        Assert.Equal(0.575, v.Dispersion, 9)

        Dim ms As New MemoryStream
        ' A second model reads the binary copy and must reproduce node, midpoint and off-node
        ' values to 9 digits.
        m.WriteTablaBinaria(New BinaryWriter(ms))
        ms.Position = 0
        Dim b As New ModeloAtenuacion
        ' An empty result means the binary read succeeded.
        Assert.Empty(b.LlenaTablaAtenuacionBinaria(New BinaryReader(ms), Ords()))
        For Each p In {New Double() {0, 6, 100}, New Double() {0.5, 5.5, 31.6}, New Double() {1, 7, 300}}
            Dim x = m.Calaca(p(0), p(1), p(2), 0), y = b.Calaca(p(0), p(1), p(2), 0)
            Assert.Equal(x.Central, y.Central, 9) : Assert.Equal(x.Dispersion, y.Dispersion, 9)
        Next
    End Sub

    <Fact>
    Public Sub BuiltIn_Model_Gives_Positive_Median()
        ' Built-in coefficients live in the shared MODBI array and are initialized before a model
        ' of that type is read.
        ModeloAtenuacion.MODBI(2).Initialize(2)
        Dim m As New ModeloAtenuacion With {.TipoBuiltIn = 2, .CoefUnidades = 1}
        m.Parametros = New Double() {0, 0, 0, 0}
        Assert.Equal("", m.LeeTablaAtenuacion(Ords()))
        Dim v As VariableAleatoria = m.Calaca(0.15, 6.5, 30, 10)
        Assert.True(v.Central > 0 And Not Double.IsInfinity(v.Central))
        Assert.True(v.Dispersion > 0)
        ' Doubling the distance from 30 to 60 must lower the median.
        Assert.True(m.Calaca(0.15, 6.5, 60, 10).Central < v.Central)
    End Sub

    <Fact>
    Public Sub Table_With_One_Period_Serves_Longer_Periods()
        Dim m As New ModeloAtenuacion
        m.NombreModelo = Path.Combine(Carpeta(), "pga.ate")
        File.WriteAllLines(m.NombreModelo, {"5,7,3", "10,1000,3", "0.0, 0.5", "100,10,1", "1000,100,10", "10000,1000,100"})
        m.LeeTablaAtenuacion(Ords())
        ' Period 1 lies beyond the table's only period, 0, and gets the period 0 value at M 6, R
        ' 100 unchanged.
        Assert.Equal(100, m.Calaca(1, 6, 100, 0).Central, 6)
    End Sub

    <Fact>
    Public Sub Youngs_Site_Picks_Equations_And_Source_Type_Adds_Its_Term()
        ModeloAtenuacion.MODBI(4).Initialize(4)
        ' Parametros(1): 0 interface, 1 intraslab; Parametros(2): 0 rock, 1 soil.
        Dim interfase As New ModeloAtenuacion With {.TipoBuiltIn = 4, .CoefUnidades = 1, .Parametros = New Double() {0, 0, 1, 0}}
        Dim intraplaca As New ModeloAtenuacion With {.TipoBuiltIn = 4, .CoefUnidades = 1, .Parametros = New Double() {0, 1, 1, 0}}
        interfase.LeeTablaAtenuacion(Ords()) : intraplaca.LeeTablaAtenuacion(Ords())
        ' On soil the intraslab source adds 0.3643 to ln y.
        Assert.Equal(Math.Exp(0.3643), intraplaca.Calaca(0, 7, 50, 30).Central / interfase.Calaca(0, 7, 50, 30).Central, 6)
    End Sub

    <Fact>
    Public Sub AbrahamsonSilva_Deep_Soil_Term_Takes_Rock_Peak_Acceleration()
        ModeloAtenuacion.MODBI(1).Initialize(1)
        ' Both models use the same unit coefficient, so it cancels in the soil-to-rock ratio. Only
        ' Parametros(3) differs: 0 for rock, 1 for deep soil.
        Dim roca As New ModeloAtenuacion With {.TipoBuiltIn = 1, .CoefUnidades = 981, .Parametros = New Double() {0, 0, 0, 0}}
        Dim suelo As New ModeloAtenuacion With {.TipoBuiltIn = 1, .CoefUnidades = 981, .Parametros = New Double() {0, 0, 0, 1}}
        roca.LeeTablaAtenuacion(Ords()) : suelo.LeeTablaAtenuacion(Ords())
        ' At 0.1 s (period 9) the soil factor is exp(a10 + a11 ln(PGA on rock in g + c5)); PGA is the 0.01 s value.
        Dim pga As Double = roca.Calaca(0.01, 6.5, 30, 10).Central
        Dim b As ModelosBuiltIn = ModeloAtenuacion.MODBI(1)
        Assert.Equal(Math.Exp(b.Coef_10(9) + b.Coef_11(9) * Math.Log(pga + b.Coef_C5(9))),
                     suelo.Calaca(0.1, 6.5, 30, 10).Central / roca.Calaca(0.1, 6.5, 30, 10).Central, 6)
    End Sub

    <Fact>
    Public Sub Ordenadas_IntensityLevel_Is_Geometric()
        Dim o As New Ordenadas
        o.Llena(0.01, 1, 0, "g")
        ' NA is shared by all Ordenadas. With 3 levels from 0.01 to 1, the ratio between levels is
        ' (1 / 0.01)^(1/2) = 10.
        Ordenadas.SetNA(3)
        Assert.Equal(0.01, o.IntensityLevel(1), 12)
        Assert.Equal(0.1, o.IntensityLevel(2), 12)
        Assert.Equal(1.0, o.IntensityLevel(3), 12)
    End Sub
End Class
