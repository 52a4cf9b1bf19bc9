Imports Crisis.Geometry
Imports Crisis.Graph2
Imports Crisis.Attenuation.Attenuation
Imports Crisis.GeneralClasses.Clases
Imports Crisis.GeneralFunctions.Enumerations
Imports WELTEZO.FileTypes
Imports WELTEZO.HazardGrid
Imports WELTEZO.MetadatosCAPRA
Imports WELTEZO.RandomFunctions
Imports WELTEZO.SiteEffects

Public Class HazardFilesTests

    Private Shared Function Carpeta() As String
        ' Each call gets its own GUID-named folder, so files from different tests never collide.
        Dim d As String = Path.Combine(Path.GetTempPath(), "haz_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' 2x2 grid over [0,1]x[0,1]: nodes (0,0) (1,0) (0,1) (1,1).
    Private Shared Function Malla(ByVal xhi As Double, ByVal ParamArray v() As Double) As ModGRN
        ' The values go to nodes (1,1), (2,1), (1,2) and (2,2) in that order. x spans 0..xhi, and
        ' the z range is taken from the smallest and largest value.
        Dim g As New ModGRN(TipoVariable.TipoSingle, 2, 2, 0, xhi, 0, 1, v.Min, v.Max)
        g.SetZValue(1, 1, CSng(v(0))) : g.SetZValue(2, 1, CSng(v(1)))
        g.SetZValue(1, 2, CSng(v(2))) : g.SetZValue(2, 2, CSng(v(3)))
        Return g
    End Function

    Private Shared Function Escenario(ByVal nombre As String, ByVal frec As Double, ByVal ParamArray v() As Double) As EscenarioNormal
        Dim e As New EscenarioNormal(1, 2, frec, nombre)
        ' grids(1, 1) holds the given node values. grids(1, 2) holds a constant 0.5, which
        ' GetIntensidad returns when its third argument is 2.
        e.mvarGrids(1, 1) = Malla(1, v)
        e.mvarGrids(1, 2) = Malla(1, 0.5, 0.5, 0.5, 0.5)
        Return e
    End Function

    Private Shared Function ArchivoNormal() As String
        Dim f As String = Path.Combine(Carpeta(), "normal.ame")
        Dim w As New AMENormal(TipoAmenaza.Sismo, 1, 2, TipoDistribucion.LogNormal, TipoVariable.TipoSingle, New MetaDatosCAPRA)
        w.OpenWrite(f)
        w.AddScenario(Escenario("E1", 0.01, 100, 200, 300, 400))
        ' E1 has node values 100..400 and E2 has 10..40, so the scenario number can be read from
        ' the result.
        w.AddScenario(Escenario("E2", 0.02, 10, 20, 30, 40))
        w.Close()
        Return f
    End Function

    Private Shared Function P(ByVal x As Double, ByVal y As Double) As PointType
        Return New PointType(x, y, 0)
    End Function

    <Fact> Public Sub AMENormal_WrittenFileReadsBackThroughFactory_AlsoReopened()
        Dim f As String = ArchivoNormal()
        ' The factory picks the reader class from the file content, not from the caller.
        Dim a As IAME = AMEFactory.getAME(f)
        Assert.IsType(Of AMENormal)(a)
        ' The second pass checks that Close leaves the object ready for another OpenRead of the
        ' same file.
        For vez As Integer = 1 To 2
            Assert.True(a.OpenRead(f))
            Assert.Equal(2, a.NumScenarios)
            Assert.Equal(0.02, a.Frequency(2))
            Assert.Equal("E2", a.ScenarioName(2))
            ' The arguments are scenario, intensity, moment and point. Node (0, 0) of E1 is
            ' exactly 100.
            Assert.Equal(100.0, a.GetIntensidad(1, 1, 1, P(0, 0), Nothing), 6)
            ' The centre is the bilinear average (100 + 200 + 300 + 400) / 4 = 250.
            Assert.Equal(250.0, a.GetIntensidad(1, 1, 1, P(0.5, 0.5), Nothing), 6)
            ' For E2 at (0.25, 0.25): 10·0.5625 + 20·0.1875 + 30·0.1875 + 40·0.0625 = 17.5.
            Assert.Equal(17.5, a.GetIntensidad(2, 1, 1, P(0.25, 0.25), Nothing), 6)
            Assert.True(Double.IsNaN(a.GetIntensidad(1, 1, 1, P(2, 2), Nothing)))
            a.Close()
        Next
        File.WriteAllText(f & ".x", "nada")
        ' A file of plain text is expected to make the factory throw InvalidCastException.
        Assert.Throws(Of InvalidCastException)(Function() AMEFactory.getAME(f & ".x"))
    End Sub

    ' Two sections of two points over [0,1]x[0,1]; z = 100 + 100x + 200y, dispersion 0.5.
    Private Shared Function ArchivoLineal(ByVal frec As Double) As String
        Dim f As String = Path.Combine(Carpeta(), "lineal.ame")
        ' Index 0 of every array is unused. Points 1 to 4 are (0,0), (0,1), (1,0) and (1,1), and
        ' the loop fills a median plane and a constant dispersion of 0.5.
        Dim X() As Double = {0, 0, 0, 1, 1}, Y() As Double = {0, 0, 1, 0, 1}
        Dim Z(4, 1, 2) As Double
        For i As Integer = 1 To 4
            Z(i, 1, 1) = 100 + 100 * X(i) + 200 * Y(i)
            Z(i, 1, 2) = 0.5
        Next
        Dim w As New AMELineal(1, 2, TipoAmenaza.Sismo, TipoDistribucion.LogNormal, New MetaDatosCAPRA)
        w.OpenWrite(f)
        w.AddScenario(New EscenarioLineal(X, Y, Z, 2, frec, "L1"))
        w.Close()
        Return f
    End Function

    <Fact> Public Sub AMELineal_WrittenFileReadsBack_TriangularValues()
        Dim f As String = ArchivoLineal(0.01)
        Dim a As IAME = AMEFactory.getAME(f)
        Assert.IsType(Of AMELineal)(a)
        For vez As Integer = 1 To 2
            Assert.True(a.OpenRead(f))
            Assert.Equal("L1", a.ScenarioName(1))
            ' Triangle interpolation reproduces the plane 100 + 100x + 200y exactly: 250 at (0.5,
            ' 0.5) and 175 at (0.25, 0.25).
            Assert.Equal(250.0, a.GetIntensidad(1, 1, 1, P(0.5, 0.5), Nothing), 6)
            Assert.Equal(175.0, a.GetIntensidad(1, 1, 1, P(0.25, 0.25), Nothing), 6)
            Assert.True(Double.IsNaN(a.GetIntensidad(1, 1, 1, P(2, 2), Nothing)))
            ' Scenario 2 was never written. Asking for it gives -10000, not NaN.
            Assert.Equal(-10000.0, a.GetIntensidad(2, 1, 1, P(0.5, 0.5), Nothing))
            a.Close()
        Next
    End Sub

    ' Table model constant over magnitude and distance: 100 (sigma 0.5) at T = 0.5, 200 (sigma 0.7) at T = 1.
    Private Shared Function Modelo() As ModeloAtenuacion
        ' Magnitudes are 5 and 8 and log distances are ln 1 and ln 1000. The ln(100 j) table does
        ' not vary over either, so each period has one median: 100 and 200. Sla gives sigmas 0.5
        ' and 0.7.
        Dim m As New ModeloAtenuacion
        m.Initialize(2, 2, 2)
        m.TipoBuiltIn = TipoModeloBuiltIn.Tabla
        m.NombreModelo = "tabla"
        m.Minf = 5 : m.DMag = 3 : m.NMag = 2
        m.Rinf = Math.Log(1) : m.DRad = Math.Log(1000) : m.NRaD = 2
        m.TipoDis = TipoDistancia.Rhipo
        For j As Integer = 1 To 2
            m.Periodos(j) = 0.5 * j
            m.Sla(j).Valor(0) = 0.3 + 0.2 * j
            For i As Integer = 1 To 2
                For l As Integer = 1 To 2
                    m.Acel(j).Valor(i, l) = Math.Log(100 * j)
                Next
            Next
        Next
        Return m
    End Function

    <Fact> Public Sub AMEParametrico_WrittenFileReadsBack_InterpolatesInPeriod()
        Dim f As String = Path.Combine(Carpeta(), "par.ame")
        ' Models and periods are indexed from 1. Slot 0 is filler.
        Dim mods() As ModeloAtenuacion = {Nothing, Modelo()}
        Dim per() As Double = {0, 0.5, 1.0}
        Dim w As New AMEParametrico(New MetaDatosCAPRA, mods, per)
        w.OpenWrite(f)
        Dim foco As New ParamJB(Triangulo.LlenaConVertices(P(0.4, 0.4), P(0.6, 0.4), P(0.5, 0.6)), New PointType(0.5, 0.5, -10), 0, 0, 1, 1)
        w.AddScenario(New EscenarioParametrico(New GridHeader(2, 2, 0, 1, 0, 1, 0, 0), foco, P(0, 0), 6.5, TipoSource.Punto, 0, 0, 0,
                                               New Short() {1}, New Poligono() {Nothing}, New DatosExtraParametrico(mods, per), 0.05, "P1"))
        w.Close()
        Dim a As IAME = AMEFactory.getAME(f)
        Assert.IsType(Of AMEParametrico)(a)
        For vez As Integer = 1 To 2
            Assert.True(a.OpenRead(f))
            Assert.Equal(0.05, a.Frequency(1))
            ' Intensity 1 is period 0.5, and the flat table gives 100 at any site. Intensity 2
            ' with moment 2 gives sigma 0.7.
            Assert.Equal(100.0, a.GetIntensidad(1, 1, 1, P(0.3, 0.7), Nothing), 6)
            Assert.Equal(0.7, a.GetIntensidad(1, 2, 2, P(0.3, 0.7), Nothing), 6)
            ' T = 0.75 lies halfway between 0.5 and 1. The expected median 150 and sigma 0.6 are
            ' plain averages of the two periods.
            Dim v As VariableAleatoria = DirectCast(a, AMEParametrico).GetIntensidadInterpolada(1, 0.75, P(0.3, 0.7))
            Assert.Equal(150.0, v.Central, 6)
            Assert.Equal(0.6, v.Dispersion, 6)
            ' (3, 3) lies outside the 2 x 2 grid over the unit square, so the result is NaN.
            Assert.True(Double.IsNaN(a.GetIntensidad(1, 1, 1, P(3, 3), Nothing)))
            a.Close()
        Next
    End Sub

    ' Zone x in [0, 0.6]: period grid, one intensity, levels 100 and 300 with factors 2 and 4.
    Private Shared Function ArchivoZona() As String
        Dim d As String = Carpeta()
        ' All three grids span x 0..0.6, which defines the zone that ContainsSite tests.
        Malla(0.6, 1, 1, 1, 1).WriteToFile(Path.Combine(d, "ts.grd"))
        Malla(0.6, 2, 2, 2, 2).WriteToFile(Path.Combine(d, "f1.grd"))
        Malla(0.6, 4, 4, 4, 4).WriteToFile(Path.Combine(d, "f2.grd"))
        Dim f As String = Path.Combine(d, "zona.txt")
        File.WriteAllLines(f, {"ts.grd", "1 2", "100 300", "f1.grd", "f2.grd"})
        Return f
    End Function

    <Fact> Public Sub MallaEfectosSitio_OpenRead_FactorLinearInLevelInsideZone()
        Dim z As New MallaEfectosSitioSismo
        Dim f As String = ArchivoZona()
        Assert.Empty(z.OpenRead(f))
        Assert.Equal(f, z.ArchivoBase)
        Assert.True(z.ContainsSite(P(0.5, 0.5)))
        Assert.False(z.ContainsSite(P(0.8, 0.5)))
        ' Level 200 lies midway between 100 and 300, so the factor is midway between 2 and 4: 3.
        Assert.Equal(3.0, z.getFTInterLevel(P(0.5, 0.5), 1, 200, 1), 6)
        ' Levels outside 100..300 clamp to the end factors: 50 gives 2 and 900 gives 4. With 2 as
        ' the second argument the result is 1.
        Assert.Equal(2.0, z.getFTInterLevel(P(0.5, 0.5), 0, 50, 1), 6)
        Assert.Equal(4.0, z.getFTInterLevel(P(0.5, 0.5), 0, 900, 1), 6)
        Assert.Equal(1.0, z.getFTInterLevel(P(0.5, 0.5), 2, 200, 1), 6)
        ' A missing file must be reported in the returned errors, not thrown.
        Assert.NotEmpty(New MallaEfectosSitioSismo().OpenRead(f & ".no"))
    End Sub

    <Fact> Public Sub ComputeHazardMaps_SiteEffectsChangeOnlyTheZone()
        Dim a As IAME = New AMENormal
        a.OpenRead(ArchivoNormal())
        Dim m As New MallaCalculo
        ' With 0.5 spacing from (0, 0), site (2, 2) is the centre (0.5, 0.5), inside the zone.
        ' Column 3 lies at x = 1, outside it.
        m.LlenaMalla(TipoSitios.Malla, 0, 0, 3, 3, 0.5, 0.5, "")
        ' Return periods start at index 1. Only slot 1 (100) is nonzero, and the test expects a
        ' map only at index 1.
        Dim rp() As Double = {0, 100, 0}
        Dim sin() As ModGRN = a.ComputeHazardMaps(m, 1, rp, 40, 0, 1000, Nothing)
        Dim z As New MallaEfectosSitioSismo
        z.OpenRead(ArchivoZona())
        ' Site effects are passed per intensity, from index 1.
        Dim con() As ModGRN = a.ComputeHazardMaps(m, 1, rp, 40, 0, 1000, {Nothing, z})
        Assert.Null(sin(2))
        Dim v1 As Double = CDbl(sin(1).GetZ(2, 2))
        Assert.InRange(v1, 10.0, 400.0)
        ' Inside the zone the factor is between 2 and 4, so the map must rise by more than half.
        Assert.True(CDbl(con(1).GetZ(2, 2)) > v1 * 1.5)
        ' Outside the zone the map must not change.
        Assert.Equal(CDbl(sin(1).GetZ(3, 2)), CDbl(con(1).GetZ(3, 2)), 6)
    End Sub

    <Fact> Public Sub AMELineal_ComputeHazardMaps_GivesMedianWhereRateIsHalfTheFrequency()
        Dim a As IAME = New AMELineal
        a.OpenRead(ArchivoLineal(0.02))
        Dim m As New MallaCalculo
        m.LlenaMalla(TipoSitios.Malla, 0, 0, 3, 3, 0.5, 0.5, "")
        ' Return period 100 means a rate of 0.01, half the scenario frequency of 0.02. That is
        ' exceedance probability 0.5, so the lognormal median applies: 250 at the centre, within
        ' 3%.
        Dim g() As ModGRN = a.ComputeHazardMaps(m, 1, {0, 100}, 60, 0, 1000, Nothing)
        Assert.Equal(250.0, CDbl(g(1).GetZ(2, 2)), 250.0 * 0.03)
        a.Close()
    End Sub

    <Fact> Public Sub DrawPureBitMap_PaintsTheScenario()
        Dim a As IAME = New AMENormal
        a.OpenRead(ArchivoNormal())
        ' This renders scenario 1 on a 20 x 20 image. At least one pixel must be something other
        ' than white.
        Dim bm As System.Drawing.Bitmap = a.DrawPureBitMap(20, 20, New BoundingBox(0, 1, 0, 1), 1, 1, 1, ColorStructure.DefaultStructure(255))
        Dim blanco As Integer = System.Drawing.Color.White.ToArgb
        Assert.Contains(Enumerable.Range(0, 400), Function(k) bm.GetPixel(k Mod 20, k \ 20).ToArgb <> blanco)
        a.Close()
    End Sub

    <Fact> Public Sub HazardGridAntiguo_WriteThenOpenRead()
        Dim f As String = Path.Combine(Carpeta(), "antiguo.ame")
        Dim h As New HazardGridAntiguo
        ' Frequencies and names start at index 1. Grids are then added per scenario: the median
        ' grid first, then the dispersion grid.
        h.OpenWrite(f, TipoVariable.TipoSingle, TipoAmenaza.Sismo, TipoDistribucion.LogNormal, 1, 2, 2, {0, 0.01, 0.02}, {"", "A", "Escenario B"}, New MetaDatosCAPRA)
        For Each e As EscenarioNormal In {Escenario("A", 0.01, 100, 200, 300, 400), Escenario("B", 0.02, 10, 20, 30, 40)}
            h.AddGRN(e.mvarGrids(1, 1))
            h.AddGRN(e.mvarGrids(1, 2))
        Next
        h.Close()
        Dim r As New HazardGridAntiguo
        Assert.True(r.OpenRead(f))
        Assert.Equal(2, r.NumScenarios)
        Assert.Equal("Escenario B", r.ScenarioName(2))
        Assert.Equal(0.02, r.Frequency(2))
        ' Scenario 2 at the centre: (10 + 20 + 30 + 40) / 4 = 25.
        Assert.Equal(25.0, r.GetIntensidad(2, 1, 1, P(0.5, 0.5), Nothing), 6)
        Assert.Equal(250.0, r.GetIntensidad(1, 1, 1, P(0.5, 0.5), Nothing), 6)
        Assert.Equal(0.5, r.GetIntensidad(1, 1, 2, P(0.5, 0.5), Nothing), 6)
    End Sub

    <Fact> Public Sub HazardGridAntiguo_Parametrico_WriteThenOpenRead()
        Dim f As String = Path.Combine(Carpeta(), "antiguo_par.ame")
        Dim h As New HazardGridAntiguo
        h.OpenWriteParametrico(f, TipoVariable.TipoDouble, TipoAmenaza.Sismo, TipoDistribucion.LogNormal, 1, 2, {0, 0.05}, {"", "P"}, {Nothing, Modelo()}, {0, 0.5, 1.0}, New MetaDatosCAPRA)
        Dim region As New RegionSismo(3, 0)
        region.Imo(0) = 1
        region.TipoFuente = TipoSource.Punto
        Dim foco As New ParamJB(Triangulo.LlenaConVertices(P(0.4, 0.4), P(0.6, 0.4), P(0.5, 0.6)), New PointType(0.5, 0.5, -10), 0, 0, 1, 1)
        h.AddSismoParFromCRISIS(New GridHeader(2, 2, 0, 1, 0, 1, 0, 0), 6.5, foco, P(0, 0), region)
        h.Close()
        Dim r As New HazardGridAntiguo
        Assert.True(r.OpenRead(f))
        Assert.Equal(TipoAME.Parametrico, r.Modo)
        Assert.Equal(1.0, r.Periodos(2))
        ' Intensity 2 is period 1.0, with median 200 and sigma 0.7 from the table model.
        Assert.Equal(200.0, r.GetIntensidad(1, 2, 1, P(0.5, 0.5), Nothing), 6)
        Assert.Equal(0.7, r.GetIntensidad(1, 2, 2, P(0.5, 0.5), Nothing), 6)
    End Sub

    <Fact> Public Sub HazardGridAntiguo_UpdateBounds_FileStillReadsBack()
        Dim f As String = Path.Combine(Carpeta(), "antiguo.ame")
        Dim h As New HazardGridAntiguo
        h.OpenWrite(f, TipoVariable.TipoSingle, TipoAmenaza.Sismo, TipoDistribucion.LogNormal, 1, 1, 2, {0, 0.01}, {"", "A"}, New MetaDatosCAPRA)
        h.AddGRN(Malla(1, 100, 200, 300, 400))
        h.AddGRN(Malla(1, 0.5, 0.5, 0.5, 0.5))
        ' Rewriting the bounds just before Close must not disturb the names or grids already
        ' written.
        h.UpdateBounds(New BoundingBox(0, 1, 0, 1))
        h.Close()
        Dim r As New HazardGridAntiguo
        Assert.True(r.OpenRead(f))
        Assert.Equal("A", r.ScenarioName(1))
        Assert.Equal(250.0, r.GetIntensidad(1, 1, 1, P(0.5, 0.5), Nothing), 6)
    End Sub

    <Fact> Public Sub HazardGridAntiguo_IgualaCon_CopyReadsTheScenarioAgain()
        Dim f As String = Path.Combine(Carpeta(), "antiguo.ame")
        Dim h As New HazardGridAntiguo
        h.OpenWrite(f, TipoVariable.TipoSingle, TipoAmenaza.Sismo, TipoDistribucion.LogNormal, 1, 1, 2, {0, 0.01}, {"", "A"}, New MetaDatosCAPRA)
        h.AddGRN(Malla(1, 100, 200, 300, 400))
        h.AddGRN(Malla(1, 0.5, 0.5, 0.5, 0.5))
        h.Close()
        Dim r As New HazardGridAntiguo
        Assert.True(r.OpenRead(f))
        Assert.Equal(250.0, r.GetIntensidad(1, 1, 1, P(0.5, 0.5), Nothing), 6)
        Dim c As New HazardGridAntiguo
        ' IgualaCon copies the reader's state, so c answers queries without its own OpenRead.
        c.IgualaCon(r)
        Assert.Equal(250.0, c.GetIntensidad(1, 1, 1, P(0.5, 0.5), Nothing), 6)
    End Sub

    <Fact> Public Sub SismoParametrico_BuiltFromItsFields_UsesTheFirstModel()
        Dim foco As New ParamJB(Triangulo.LlenaConVertices(P(0.4, 0.4), P(0.6, 0.4), P(0.5, 0.6)), New PointType(0.5, 0.5, -10), 0, 0, 1, 1)
        Dim s As New SismoParametrico(New GridHeader(2, 2, 0, 1, 0, 1, 0, 0), foco, P(0, 0), Modelo(), 6.5, TipoSource.Punto, 0, 0)
        ' Intensity 2 with moment 1 gives the period-1 median of 200.
        Assert.Equal(200.0, s.GetIntensidad(P(0.5, 0.5), 2, 1, {Nothing, Modelo()}, {0, 0.5, 1.0}), 6)
    End Sub

End Class
