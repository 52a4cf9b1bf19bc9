Imports System.Drawing
Imports System.Windows.Forms
Imports Crisis.Geometry
Imports Crisis.GeneralClasses
Imports Crisis.GeneralClasses.Clases
Imports Crisis.GeneralFunctions.Enumerations
Imports WELTEZO.FileTypes

''' <summary>
''' This class shares the Crisis collection with AttenuationTests, so none of its tests runs
''' alongside one that changes the shared attenuation or ordinate settings.
''' </summary>
<Collection("Crisis")>
Public Class GeneralClassesTests
    ' One Poisson area source (1 x 1 degree at 20 km depth) with the table model of AttenuationTests, a
    ' built-in Youngs model that no source uses, one ordinate (0.5 s, 5 levels 1..1000) and a 2 x 2 grid inside the source.
    Private Shared Function LeeCorrida() As HazardModel
        Dim d As String = AttenuationTests.Carpeta()
        Dim tabla As String = AttenuationTests.EscribeTabla(d)
        Dim f As String = Path.Combine(d, "corrida.dat")
        ' The source vertices lie 0.5 degrees either side of (-99, 19) at 20 km depth. They
        ' enclose the 2 × 2 grid that starts at (-99.1, 18.9) with 0.1 spacing.
        File.WriteAllLines(f, {"Test run", "1,0,0,0,0,0,0,0", "Prueba",
            "1,2,1,5", "0.5,1,1000,cm/s/s", "300,3,11,50,100,500,1000,2500",
            "-99.1,18.9,0.1,0.1,2,2", "0",
            """" & tabla & """", """BUILT-IN Youngs""", "4,1,0.5,0,981",
            """Fuente 1""", "1,0,1,1", "4",
            "-99.5,18.5,20", "-98.5,18.5,20", "-98.5,19.5,20", "-99.5,19.5,20",
            "2.0,2.0,0.5,7.5,0.2,7.0,4.5,8.0", "0",
            """Empty""", """Empty"""})
        Dim hm As New HazardModel
        hm.SetDataFile(f)
        ' LeeDatos returns the messages it raised, and an upper bound of 0 means it reported none.
        Assert.Equal(0, UBound(hm.LeeDatos()))
        Return hm
    End Function

    ''' <summary>
    ''' Gives grid node (1, 1) in kilometres relative to the source's first vertex, which is the
    ''' frame ObtieneFocos and GetPoissonRates expect the site in.
    ''' </summary>
    Private Shared Function SitioKN(hm As HazardModel) As PointType
        Return hm.MALLA.LongLat(1, 1).KiloNormaliza(hm.Reg(1).Vertices.Vertice(1))
    End Function

    <Fact>
    Public Sub RunFile_Validates_And_Poisson_Rates_Fall_With_Intensity()
        Dim hm As HazardModel = LeeCorrida()
        ' NA is shared, so reading the run's 5 levels sets it for every ordinate.
        Assert.Equal(1, hm.Nreg) : Assert.Equal(2, hm.Nmod) : Assert.Equal(5, Crisis.Attenuation.Attenuation.Ordenadas.NA)
        Assert.Equal(2.0, hm.Reg(1).DatPoiss.Lambda0)
        ' Built-in parameters: type, 2 parameters, WAmax, units.
        Assert.Equal(New Double() {1, 0.5}, {hm.AttMod(2).Parametros(1), hm.AttMod(2).Parametros(2)})
        Assert.Equal(981, hm.AttMod(2).CoefUnidades)
        Dim lb As New ListBox
        ' Validation messages go into the list box and are joined into the failure text.
        Assert.True(hm.ValidarDatos(lb), String.Join("; ", lb.Items.Cast(Of Object)))
        Assert.True(hm.AttMod(2).Calaca(0.5, 7, 50, 30).Central > 0)

        Dim mdes As MallaCalculo = hm.CalculaMallaDesagregacion()
        Dim epis As New SubRecursiva
        Dim kn As PointType = SitioKN(hm)
        epis.ObtieneFocos(hm.Reg(1), kn, hm.RMAX, hm.FACT_MIN, 5)
        ' The source's first model index, Imo(0), selects the attenuation model. AnuEsp is indexed
        ' by level, ordinate and column.
        Dim r As HazardResults = hm.Reg(1).GetPoissonRates(kn, hm.Ospec, hm.AttMod(hm.Reg(1).Imo(0)), epis, 0, mdes, 0, 0)
        ' At 1 cm/s/s nearly every event of the source exceeds: about Lambda0 = 2 (Simpson over 9 magnitudes errs a little).
        Assert.InRange(r.AnuEsp(1, 1, 0), 1.8, 2.05)
        ' Exceedance rates must fall strictly from each level to the next.
        For i As Integer = 2 To 5
            Assert.True(r.AnuEsp(i, 1, 0) < r.AnuEsp(i - 1, 1, 0))
        Next
        Assert.True(r.AnuEsp(5, 1, 0) > 0)
    End Sub

    <Fact>
    Public Sub ObtieneFocos_Weights_Sum_To_One_Within_DistMax()
        Dim hm As HazardModel = LeeCorrida()
        hm.Reg(1).Triangula()
        Dim kn As PointType = SitioKN(hm)
        Dim epis As New SubRecursiva
        ' A distance limit of 1E+20 keeps every focus, so the weights must sum to 1.
        epis.ObtieneFocos(hm.Reg(1), kn, 1.0E+20, 3, 5)
        Dim todos As Integer = epis.NumFocos
        Assert.True(todos > 8)
        Dim suma As Double = 0
        For i As Integer = 1 To epis.NumFocos : suma += epis.Focos(i).Peso : Next
        Assert.Equal(1.0, suma, 6)
        ' A 60 km cut keeps only the nearer foci.
        epis.ObtieneFocos(hm.Reg(1), kn, 60, 3, 5)
        Assert.InRange(epis.NumFocos, 1, todos - 1)
        For i As Integer = 1 To epis.NumFocos
            ' Each focus kept under the 60 km cut must be closer than 60 km by hypocentral
            ' distance.
            Assert.True(epis.Focos(i).SacaRDCalaca(TipoSource.Area, 0, 0, TipoDistancia.Rhipo, kn, 6, TipoDistancia.Rhipo, True) < 60)
        Next
    End Sub

    <Fact>
    Public Sub Event_Set_Splits_Area_Source_And_Keeps_Its_Rate()
        Dim hm As HazardModel = LeeCorrida()
        ' The argument acts as the number of magnitude bins: the line-source test below passes 1
        ' and gets one event per piece.
        Dim est() As EscenarioSismico = hm.GeneraRegionesTriangularesNuevo(4)
        ' 2 triangles split in 4, times 4 magnitude bins from M0 = 4.5 to Emu = 7.5.
        Assert.Equal(32, UBound(est))
        ' Rates add up to Lambda0 = 2, up to the gap between geographic and projected areas.
        Assert.InRange(est.Skip(1).Sum(Function(e) e.FrecuenciaAnual), 1.98, 2.02)
        ' The array is filled from index 1, and each area piece is a triangle of 3 vertices.
        Assert.Equal(3, est(32).RegTri.Vertices.Nver)
        ' The magnitude count of the hazard integration is left alone.
        Assert.Equal(9, HazardModel.NM)
    End Sub

    <Fact>
    Public Sub Old_Event_Set_Rates_Follow_The_Source_Rate_Above_Its_Minimum_Magnitude()
        Dim hm As HazardModel = LeeCorrida()
        ' Events are generated from magnitude 5.5 up, first from the source as read.
        Dim desde55() As EscenarioSismico = hm.GeneraEscenariosAntiguo(5.5)
        ' The same source restated from M0 = 5.5 with its rate there gives the same events.
        hm.Reg(1).DatPoiss.Lambda0 = hm.Reg(1).DatPoiss.Lambda(5.5)
        hm.Reg(1).DatPoiss.M0 = 5.5
        Dim propia() As EscenarioSismico = hm.GeneraEscenariosAntiguo(5.5)
        ' The totals of both event sets must agree to 9 digits.
        Assert.Equal(1.0, propia.Skip(1).Sum(Function(e) e.FrecuenciaAnual) / desde55.Skip(1).Sum(Function(e) e.FrecuenciaAnual), 9)
    End Sub

    ' Rates at the SitioKN site after ValidarDatos has read the table of the run.
    Private Shared Function Tasas(hm As HazardModel, neps As Integer, fileEps As Short, fileDes As Short) As HazardResults
        Assert.True(hm.ValidarDatos(New ListBox))
        Dim epis As New SubRecursiva
        epis.ObtieneFocos(hm.Reg(1), SitioKN(hm), hm.RMAX, hm.FACT_MIN, 5)
        ' AttMod(1), the table model, is used directly, not taken from Imo.
        Return hm.Reg(1).GetPoissonRates(SitioKN(hm), hm.Ospec, hm.AttMod(1), epis, neps, hm.CalculaMallaDesagregacion(), fileEps, fileDes)
    End Function

    <Fact>
    Public Sub Epsilon_Columns_Leave_The_Untruncated_Column_Alone()
        Dim hm As HazardModel = LeeCorrida()
        ' Both calls ask for three epsilon columns, and only the fileEps argument differs. Column
        ' 0 must come out the same to 12 digits.
        Dim sin As HazardResults = Tasas(hm, 3, 0, 0)
        Dim con As HazardResults = Tasas(hm, 3, 1, 0)
        For i As Integer = 1 To 5
            Assert.Equal(sin.AnuEsp(i, 1, 0), con.AnuEsp(i, 1, 0), 12)
        Next
    End Sub

    <Fact>
    Public Sub Disaggregation_Bins_By_The_Distance_Type_Of_The_Run()
        ' The run names no distance type, so it is epicentral: foci 20 km under the site fall in the
        ' bins below 18 km (6 bins of 300/99 km), where no hypocentral distance can.
        Dim hm As HazardModel = LeeCorrida()
        Assert.Equal(TipoDistancia.Repi, HazardModel.DIST_DES)
        Dim r As HazardResults = Tasas(hm, 0, 0, 1)
        Dim cerca As Double = 0
        For j As Integer = 1 To 6
            ' Sums bins 1 to 6 of the third index over magnitude bins 1 to NmDes - 1.
            For m As Integer = 1 To HazardModel.NmDes - 1 : cerca += r.Desagrega(1, m, j, 1) : Next
        Next
        Assert.True(cerca > 0)
    End Sub

    <Fact>
    Public Sub Event_Set_Of_Line_And_Point_Sources_Takes_Their_Own_Geometry()
        Dim hm As HazardModel = LeeCorrida()
        ' The four vertices become a polyline of 3 segments, each split in 4. With 1 magnitude bin
        ' that gives 12 events.
        hm.Reg(1).TipoFuente = TipoSource.Linea
        Dim est() As EscenarioSismico = hm.GeneraRegionesTriangularesNuevo(1)
        ' 3 segments split in 4: the first piece runs from the first vertex a quarter of the way to the second.
        Assert.Equal(12, UBound(est))
        Assert.Equal(-99.5, est(1).RegTri.Vertices.Vertice(1).x, 9)
        ' The first segment spans one degree of longitude, so the first quarter ends at -99.25.
        Assert.Equal(-99.25, est(1).RegTri.Vertices.Vertice(2).x, 9)
        ' As point sources, each of the 4 vertices gives one event, and the first vertex of its
        ' triangle is the focus centroid.
        hm.Reg(1).TipoFuente = TipoSource.Punto
        est = hm.GeneraRegionesTriangularesNuevo(1)
        Assert.Equal(4, UBound(est))
        Assert.Equal(est(4).Foco.Centroide.x, est(4).RegTri.Vertices.Vertice(1).x)
    End Sub

    <Fact>
    Public Sub ParamJB_Point_Source_Distances()
        Dim sitio As New PointType(0, 0, 0)
        ' The focus is at (3, 4) with depth 12 and the site is at the origin. That gives an
        ' epicentral distance of 5 (3-4-5) and a hypocentral distance of 13 (5-12-13).
        Dim p As New ParamJB(New Triangulo, New PointType(3, 4, 12), 0, 0, 0, 1)
        ' The fourth argument selects the distance returned, and the seventh selects the one
        ' stored in DistDesagrega.
        Assert.Equal(13, p.SacaRDCalaca(TipoSource.Punto, 0, 0, TipoDistancia.Rhipo, sitio, 6, TipoDistancia.Repi, True), 9)
        Assert.Equal(5, p.DistDesagrega, 9)
        Assert.Equal(5, p.SacaRDCalaca(TipoSource.Punto, 0, 0, TipoDistancia.Repi, sitio, 6, TipoDistancia.Rhipo), 9)
        Assert.Equal(13, p.DistDesagrega, 9)
        ' For a point source the Joyner-Boore distance equals the epicentral 5.
        Assert.Equal(5, p.SacaRDCalaca(TipoSource.Punto, 0, 0, TipoDistancia.Rjb, sitio, 6, TipoDistancia.Rhipo), 9)
        Assert.Equal(12, p.SacaProf(sitio), 9)
    End Sub

    <Fact>
    Public Sub MallaCalculo_Indices_Floor_Nearest_And_Clamp()
        Dim m As New MallaCalculo
        ' The origin is (0, 0), with 5 longitudes 0.5 apart and 4 latitudes 1.0 apart, indexed
        ' from 1. Longitude 3 is 0 + 2 × 0.5 = 1.0, and latitude 3 is 2.0.
        m.LlenaMalla(TipoSitios.Rejilla, 0, 0, 5, 4, 0.5, 1.0, "")
        Assert.Equal(1.0, m.Longitud(3)) : Assert.Equal(2.0, m.Latitud(3))
        ' (1.4, 2.2) lies 2.8 and 2.2 spacings from the origin. nepVecino floors these to (2, 2) +
        ' 1 = (3, 3), while Exacta rounds to the nearest node, (4, 3).
        Assert.Equal(New Point(3, 3), m.SacaIndices(New PointType(1.4, 2.2, 0), TipoInterpolacion.nepVecino))
        Assert.Equal(New Point(4, 3), m.SacaIndices(New PointType(1.4, 2.2, 0), TipoInterpolacion.Exacta))
        ' Points outside the grid are clamped. nepVecino stops at column 4, one short of the last,
        ' and at row 1 below the grid. PromInv goes up to the last node, (5, 4).
        Assert.Equal(New Point(4, 1), m.SacaIndices(New PointType(10, -5, 0), TipoInterpolacion.nepVecino))
        Assert.Equal(New Point(5, 4), m.SacaIndices(New PointType(10, 9, 0), TipoInterpolacion.PromInv))
        ' (2, 3) is the far corner node, and 2.1 lies past the last longitude, 2.0.
        Assert.True(m.PerteneceMalla(New PointType(2, 3, 0)))
        Assert.False(m.PerteneceMalla(New PointType(2.1, 3, 0)))
    End Sub

    <Fact>
    Public Sub Lista_Reads_Ascii_Sites_With_City_And_State()
        Dim f As String = Path.Combine(AttenuationTests.Carpeta(), "sitios.txt")
        ' The first line gives the site count, then each line holds one site: quoted city, quoted
        ' state, longitude and latitude.
        File.WriteAllLines(f, {"2", """Puebla"",""Pue"",-98.2,19.04", """Toluca"",""Mex"",-99.66,19.29"})
        Dim l As New Lista
        Assert.True(l.LeeArchSitios(f))
        Assert.Equal(2, l.NumerodeSitios)
        Assert.Equal("Toluca", l.Sitio(2).Ciudad)
        Assert.Equal("Mex", l.Sitio(2).Estado)
        Assert.Equal(-99.66, l.Sitio(2).Posicion.x, 9)
        Assert.Equal(19.29, l.Sitio(2).Posicion.y, 9)
    End Sub

    <Fact>
    Public Sub Lista_Reads_A_Point_Shapefile_Up_To_Its_Cap()
        Dim b As String = Path.Combine(AttenuationTests.Carpeta(), "sitios")
        Dim sh As New Shape()
        ' Writes three point records at longitudes -99, -98 and -97, latitude 19, with cities C1
        ' to C3 in a CITY field.
        sh.OpenCreate(b, TiposShape.Punto, New Collections.ArrayList From {New DBFFieldDescriptor("CITY", "C"c, 10, 0)})
        For i As Integer = 1 To 3
            Dim rec As New ShapeRecord(TiposShape.Punto)
            rec.AddPoint(New PointType(-100 + i, 19, 0))
            sh.AddRecord(sh.CreateDBFRecord(32, New Object() {Nothing, "C" & i}, 1), rec)
        Next
        sh.Close()
        ' The list holds two sites: the third is refused with one message, and reading stops there.
        Dim Cap As Integer = Lista.Max_Sitios, Avisos As Integer
        ' Runs whenever the message loop goes idle and closes each visible message box with OK,
        ' counting it, so the refusal message cannot block the test.
        Dim Responder As EventHandler = Sub(o, e)
                                            For Each m In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToList()
                                                Avisos += 1
                                                m.DialogResult = DialogResult.OK
                                            Next
                                        End Sub
        Dim l As New Lista
        AddHandler Application.Idle, Responder
        Try
            ' Max_Sitios is shared, so the Finally block restores it and removes the handler,
            ' whatever the read does.
            Lista.Max_Sitios = 2
            Assert.True(l.LeeSHP(b & ".shp"))
        Finally
            Lista.Max_Sitios = Cap
            RemoveHandler Application.Idle, Responder
        End Try
        Assert.Equal(2, l.NumerodeSitios)
        ' Site 2 is the second record: city C2 at longitude -100 + 2 = -98.
        Assert.Equal("C2", l.Sitio(2).Ciudad)
        Assert.Equal(-98, l.Sitio(2).Posicion.x, 9)
        Assert.Equal(1, Avisos)
    End Sub
End Class
