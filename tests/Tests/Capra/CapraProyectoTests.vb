Imports System.Drawing
Imports System.Xml.Serialization
Imports Crisis.Geometry
Imports WELTEZO.Capra
Imports WELTEZO.FileTypes
Imports WELTEZO.FileTypes.Enumeraciones
Imports WELTEZO.HazardGrid
Imports WELTEZO.LossFunctions
Imports WELTEZO.MetadatosCAPRA
Imports WELTEZO.RandomFunctions

Public Class CapraProyectoTests
    ''' <summary>
    ''' Each test gets its own temporary folder, so it can delete everything it wrote with
    ''' Directory.Delete(dir, True).
    ''' </summary>
    Private Shared Function Carpeta() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "capra_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' Square of side lado with its lower-left corner at (x, y). The ring is closed by repeating
    ''' the first vertex as the fifth point.
    ''' </summary>
    Private Shared Function Cuadro(x As Double, y As Double, lado As Double) As ShapeRecord
        Dim r As New ShapeRecord(TiposShape.Polygon)
        For Each v In {({x, y}), ({x, y + lado}), ({x + lado, y + lado}), ({x + lado, y}), ({x, y})}
            r.AddPoint(New PointType With {.x = v(0), .y = v(1)})
        Next
        Return r
    End Function

    ''' <summary>Polygon layer; campos are (name, type, length, decimals) and valores one row per polygon.</summary>
    Private Shared Function Poligonos(base As String, campos As Object(,), polys As ShapeRecord(), valores As Object()()) As String
        ' The array is one longer than the field count; slot 0 stays Nothing so fields are
        ' numbered from 1, as in the campos of Program.EscribeEjemplo.
        Dim d(campos.GetLength(0)) As DBFFieldDescriptor
        For c = 1 To campos.GetLength(0)
            d(c) = New DBFFieldDescriptor(CStr(campos(c - 1, 0)), CChar(campos(c - 1, 1)), CByte(campos(c - 1, 2)), CByte(campos(c - 1, 3)))
        Next
        Dim shp As New Shape
        shp.OpenCreate(base, TiposShape.Polygon, d)
        For i = 0 To polys.Length - 1
            Dim rec As New DBFRecord(True, campos.GetLength(0))
            ' Record values are 1-based while each row of valores is 0-based, hence c - 1.
            For c = 1 To campos.GetLength(0) : rec.Valor(c) = valores(i)(c - 1) : Next
            shp.AddRecord(rec, polys(i))
        Next
        shp.Close()
        Return base
    End Function

    Private Shared Function Exposicion(dir As String, ParamArray polys As ShapeRecord()) As String
        Dim campos = New Object(,) {{"VALFIS", "F", 15, 2}, {"VALHUM", "F", 15, 2}, {"SE_SISMO", "C", 10, 0}}
        ' Every polygon gets physical value 1e6, 100 occupants and system W1, which is the key
        ' that Vulnerabilidad registers.
        Dim filas = polys.Select(Function(p) New Object() {1000000.0, 100.0, "W1"}).ToArray()
        Return Poligonos(Path.Combine(dir, "expo"), campos, polys, filas)
    End Function

    ''' <summary>AMENormal earthquake file, one scenario (frequency 0.01), intensity 200 everywhere on [9,12]x[19,22], no dispersion.</summary>
    Private Shared Function Amenaza(dir As String) As String
        Dim archivo = Path.Combine(dir, "sismo.ame")
        Dim ame As New AMENormal(TipoAmenaza.Sismo, 1, 2, TipoDistribucion.LogNormal, TipoVariable.TipoSingle, New MetaDatosCAPRA)
        ame.OpenWrite(archivo)
        ' Builds a 5 × 5 grid over x 9..12 and y 19..22 with annual frequency 0.01. Grid (1,1)
        ' holds the intensity and grid (1,2) holds the zero dispersion.
        Dim esc As New EscenarioNormal(1, 2, 0.01, "E1", New GridHeader(5, 5, 9.0, 12.0, 19.0, 22.0, 0, 0), TipoVariable.TipoSingle)
        For i = 1 To 5
            For j = 1 To 5
                esc.mvarGrids(1, 1).SetZValue(i, j, 200.0)
                esc.mvarGrids(1, 2).SetZValue(i, j, 0.0)
            Next
        Next
        ame.AddScenario(esc)
        ame.Close()
        Return archivo
    End Function

    ''' <summary>Library with one function W1: MDR 0.1 (physical) and 0.01 (human) at intensity 200.</summary>
    Private Shared Function Vulnerabilidad() As VulnerabilidadCAPRA
        Dim item As New VulnerabilityItem With {.HazardType = TipoAmenaza.Sismo, .IntensityMeasure = 1}
        ' Index 0 of each array is padding; points 1..3 are intensities 100, 200 and 400. MDR(2),
        ' at intensity 200, is therefore 0.1, as the round-trip test checks.
        item.FVFisica.Llena(3, {0, 100, 200, 400}, {0, 0.05, 0.1, 0.3}, {0, 0, 0, 0})
        item.FVHumana.Llena(3, {0, 100, 200, 400}, {0, 0.005, 0.01, 0.03}, {0, 0, 0, 0})
        Dim lib1 As New VulnerabilidadCAPRA
        lib1.AddVulnerabilityElement("W1", item)
        Return lib1
    End Function

    Private Shared Function AmenazaAbierta(archivo As String) As IAME
        Dim ame As New AMENormal
        ' The hazard stays open because the project holds it; the round-trip test closes it again
        ' through Peligro(1).
        Assert.True(ame.OpenRead(archivo))
        Return ame
    End Function

    <Fact>
    Public Sub ComputeRisk_One_Scenario_Gives_Frequency_Times_Loss_And_Reducer_Excludes()
        Dim dir = Carpeta()
        ' Both squares lie inside the hazard grid. The reducer square 9.5..10.5 × 19.5..20.5
        ' covers the first square but not the second one at (11,21).
        Dim expo = Exposicion(dir, Cuadro(10, 20, 0.1), Cuadro(11, 21, 0.1))
        Dim reductor = Poligonos(Path.Combine(dir, "reductor"), New Object(,) {{"ID", "N", 5, 0}}, {Cuadro(9.5, 19.5, 1)}, {New Object() {1}})
        Dim cpr As New ClaseProyectoCapra
        cpr.AddAmenaza(AmenazaAbierta(Amenaza(dir)), Vulnerabilidad(), Temporalidad.DefaultTemporalidad(1, 1))
        cpr.AddExpo(expo)
        cpr.SetNombrePoligonoReductor(reductor & ".shp")

        ' The minimum piece size 0.06 is below the squares' 0.1 side, which forces each square to
        ' be split.
        Dim errores = cpr.ComputeRisk(0.06)

        Assert.Empty(errores)
        Dim riesgo As New Shape
        ' Results go to a layer named after the exposure with "_Riesgo" added, with one record per
        ' exposure polygon in the same order.
        Assert.True(riesgo.OpenRead(expo & "_Riesgo"))
        Assert.Equal(2, riesgo.NumRecords)
        riesgo.LeeRecordDBF(1)
        ' Subdivided into several points, the polygon still adds 0.01 x 0.1 x 1e6.
        Assert.Equal(1000.0, CDbl(riesgo.GetCurrentValueOfField("PF_T1")), 3)
        ' Relative loss is 1000 / 1e6 = 0.001.
        Assert.Equal(0.001, CDbl(riesgo.GetCurrentValueOfField("PRF_T1")), 4)
        ' Human loss is frequency 0.01 × human MDR 0.01 × 100 occupants = 0.01.
        Assert.Equal(0.01, CDbl(riesgo.GetCurrentValueOfField("PH_T1")), 4)
        riesgo.LeeRecordDBF(2)
        ' The polygon outside the reducer gets -1 instead of a loss.
        Assert.Equal(-1.0, CDbl(riesgo.GetCurrentValueOfField("PF_T1")))
        riesgo.Close()
        ' The project total equals the included polygon's 1000, so the excluded polygon adds
        ' nothing.
        Assert.Equal(1000.0, cpr.ResultadosRiesgo.PrimaTotal.Total, 3)

        cpr.WriteResults(Path.Combine(dir, "run"), ClaseDePerdida.Total)
        ' WriteResults appends "_" and the loss class to the base name; Single requires exactly
        ' one such file.
        Dim res = Directory.GetFiles(dir, "run_*.res").Single()
        Assert.StartsWith("No. de temporalidades:", File.ReadAllLines(res)(0))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub SaveData_Then_Lee_Gives_Same_Project()
        Dim dir = Carpeta()
        Dim expo = Exposicion(dir, Cuadro(10, 20, 0.1))
        Dim mapa = Poligonos(Path.Combine(dir, "mapa"), New Object(,) {{"ID", "N", 5, 0}}, {Cuadro(9, 19, 3)}, {New Object() {1}})
        Dim bmp = Path.Combine(dir, "fondo.bmp")
        ' A 4 × 4 bitmap is enough to give the project one raster entry.
        Using b As New Bitmap(4, 4) : b.Save(bmp, Imaging.ImageFormat.Bmp) : End Using
        Dim vul = Vulnerabilidad()
        ' The element's FileName is set before the library is exported, and the .fvu is written to
        ' that path. Lee later gets MDR(2) = 0.1 back from the saved files.
        vul.GetElemento("W1").FileName = Path.Combine(dir, "W1.fvu")
        vul.GetElemento("W1").ExportToXml(Path.Combine(dir, "W1.fvu"))
        vul.ExportToXml(Path.Combine(dir, "vul.xml"), True)
        Dim cpr As New ClaseProyectoCapra
        cpr.AddAmenaza(AmenazaAbierta(Amenaza(dir)), vul, Temporalidad.DefaultTemporalidad(2, 2))
        cpr.AddExpo(expo)
        cpr.AddMapaVectorial(mapa & ".shp")
        cpr.AddRaster(bmp)
        cpr.SetNombrePoligonoReductor(mapa & ".shp")
        Dim archivo = Path.Combine(dir, "proyecto.txt")
        cpr.SaveData(archivo)
        ' Closes the hazard opened by AmenazaAbierta before the same .ame is opened again through
        ' Lee.
        cpr.Peligro(1).Close()

        Dim leido As New ClaseProyectoCapra
        ' Lee returns an array whose slot 0 is "" and holds no error; Program.Main prints errors
        ' only from index 1 up to UBound.
        Assert.Equal({""}, leido.Lee(archivo))
        Assert.Equal(1, leido.NumAmenazas)
        Assert.Equal({False, True}, {leido.Temporalidad(1, 1), leido.Temporalidad(1, 2)})
        Assert.Equal(0.1, leido.Vulnerabilidad(1).GetElemento("W1").FVFisica.MDR(2))
        Assert.Equal(expo, leido.Exposicion(1))
        Assert.Equal(1, leido.NumMapasVectoriales)
        Assert.Equal(1, leido.NumMapasRaster)
        Assert.Equal(mapa & ".shp", leido.PoligonoReductor)
        Dim otra = Path.Combine(dir, "otra.txt")
        leido.SaveData(otra)
        ' A project that went through SaveData, Lee and SaveData again must produce the same text.
        Assert.Equal(File.ReadAllText(archivo), File.ReadAllText(otra))
        leido.Peligro(1).Close()
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub Lee_With_Missing_Hazard_Reports_It_And_Loads_The_Rest()
        Dim dir = Carpeta()
        Dim expo = Poligonos(Path.Combine(dir, "expo"), New Object(,) {{"VALFIS", "F", 15, 2}, {"VALHUM", "F", 15, 2}}, {Cuadro(10, 20, 0.1)}, {New Object() {5.0, 1.0}})
        Dim falta = Path.Combine(dir, "no_existe.ame")
        Dim archivo = Path.Combine(dir, "proyecto.txt")
        ' Hand-written project in the format that SaveData produces: each section header carries
        ' its count, followed by that many entries. The hazard entry names a missing .ame and a
        ' missing library.
        File.WriteAllLines(archivo, {"AMENAZAS           1", falta, Path.Combine(dir, "no_existe.xml"), "-1 ",
                                     "EXPOSICIÓN         1", expo & ".shp", "MAPAS_VECTORIALES  0", "MAPAS_RASTER       0", "EFSIT_SISMO       0"})
        Dim cpr As New ClaseProyectoCapra
        Dim errores = cpr.Lee(archivo)
        ' Lee reports the failed open and the skipped hazard as separate messages, then goes on
        ' with the exposure section.
        Assert.Contains("Error al abrir el archivo de amenaza " & falta, errores)
        Assert.Contains("No se añadió la amenaza " & falta, errores)
        Assert.Equal(0, cpr.NumAmenazas)
        Assert.Equal(1, cpr.NumArchivosExpo)
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub MetadatosCPR_Writes_Iso19115_Xml_For_Risk_Map()
        Dim dir = Carpeta()
        Dim mapa = Poligonos(Path.Combine(dir, "expo_Riesgo"), New Object(,) {{"OID", "N", 10, 0}}, {Cuadro(10, 20, 0.5)}, {New Object() {1}})
        Dim cpr As New ClaseProyectoCapra
        cpr.AddMapaRiesgo(mapa)
        ' Only constructing MetadatosCPR writes the ISO 19115 .xml next to the risk map registered
        ' with AddMapaRiesgo; the object is not used afterwards.
        Dim md As New MetadatosCPR(cpr)
        Dim leido As MD_Metadata
        Using s = File.OpenRead(mapa & ".xml")
            leido = DirectCast(New XmlSerializer(GetType(MD_Metadata)).Deserialize(s), MD_Metadata)
        End Using
        ' fileIdentifier holds the map's path without extension.
        Assert.Equal(mapa, leido.fileIdentifier.CharacterString)
        Assert.Equal("ISO 19115 Geographic information - Metadata", leido.metadataStandardName.CharacterString)
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub Res_File_Lists_Critical_Scenarios_Under_Their_Headings()
        Dim dir = Carpeta()
        Dim rc As New ResultadosCapra(0, 0)
        ' One physical critical scenario is added by hand to empty results (0, 0): frequency 0.01,
        ' name E7, scenario 7, temporality 2.
        rc.PeoresFisica.Add(New ResultadosEscenarioParciales(New PerdidaColectivaMultiple, 0.01, "E7", 7, 2))
        rc.EscribeResultados(Path.Combine(dir, "run"), ClaseDePerdida.Fisica)
        Dim lineas = File.ReadAllLines(Path.Combine(dir, "run_Fisica.res"))
        ' The last two lines are the column heading and the scenario row. Columns are looked up by
        ' heading name, so the test does not depend on their order.
        Dim cab = lineas(lineas.Length - 2).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim fila = lineas(lineas.Length - 1).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(7, CInt(fila(Array.IndexOf(cab, "Esc"))))
        Assert.Equal(2, CInt(fila(Array.IndexOf(cab, "Tmp"))))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub XmlRW_Capra_Writes_And_Reads_Nested_Map()
        Dim archivo = Path.Combine(Path.GetTempPath(), "capra_xmlrw_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim xml As New WELTEZO.Capra.xmlRW()
        Dim raiz = xml.addKE("WELTEZO", "", 0, True)
        Dim db = xml.addKE("Db", "", raiz, True)
        xml.addKE("Host", "localhost", db)
        xml.addKE("Port", "3306", db)
        xml.writeXML(archivo)
        Dim leido As New WELTEZO.Capra.xmlRW()
        Assert.Equal("", leido.readXML(archivo))
        Assert.Equal("localhost", leido.getValue("Host"))
        Assert.Equal("3306", leido.getValue("Port"))
        Assert.Equal("", leido.getValue("User"))
        Assert.Equal("El archivo no existe", leido.readXML(archivo & ".no"))
        File.Delete(archivo)
    End Sub

    <Fact>
    Public Sub MetadatosCPR_Writes_Iso_Dates_And_Point_Decimals_Under_Comma_Culture()
        Dim dir = Carpeta()
        Dim mapa = Poligonos(Path.Combine(dir, "expo_Riesgo"), New Object(,) {{"OID", "N", 10, 0}}, {Cuadro(10, 20, 0.5)}, {New Object() {1}})
        Dim cpr As New ClaseProyectoCapra
        cpr.AddMapaRiesgo(mapa)
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' es-ES writes decimals with a comma. The old culture is restored in Finally so later
        ' tests, which run one after another, keep it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            Dim md As New MetadatosCPR(cpr)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Dim texto = File.ReadAllText(mapa & ".xml")
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(texto, "<gco:Date>\d{4}-\d{2}-\d{2}</gco:Date>").Count)
        ' 10.5 is the square's largest x, and it must come out with a point as decimal mark
        ' despite the comma culture.
        Assert.Contains("<gco:Decimal>10.5</gco:Decimal>", texto)
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub Res_File_For_Humana_Lists_Only_Human_Critical_Scenarios()
        Dim dir = Carpeta()
        Dim rc As New ResultadosCapra(0, 0)
        rc.PeoresFisica.Add(New ResultadosEscenarioParciales(New PerdidaColectivaMultiple, 0.01, "E7", 7, 2))
        rc.EscribeResultados(Path.Combine(dir, "run"), ClaseDePerdida.Humana)
        ' The only critical scenario is physical, so the Humana file ends at the heading line,
        ' which has no row under it.
        Assert.EndsWith("Nombre", File.ReadAllLines(Path.Combine(dir, "run_Humana.res")).Last())
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub XmlRW_Capra_Reads_Unindented_File_With_Its_Branches()
        Dim archivo = Path.Combine(Path.GetTempPath(), "capra_xmlrw_" & Guid.NewGuid().ToString("N") & ".xml")
        ' A single-line file with no whitespace between elements; its branch Db must survive
        ' reading and rewriting.
        File.WriteAllText(archivo, "<WELTEZO><Db><Host>localhost</Host></Db></WELTEZO>")
        Dim leido As New WELTEZO.Capra.xmlRW()
        leido.readXML(archivo)
        leido.writeXML(archivo)
        Assert.Contains("<Db>", File.ReadAllText(archivo))
        File.Delete(archivo)
    End Sub

    <Fact>
    Public Sub XmlRW_Capra_Writes_The_Same_Map_Twice()
        Dim archivo = Path.Combine(Path.GetTempPath(), "capra_xmlrw_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim xml As New WELTEZO.Capra.xmlRW()
        xml.addKE("Host", "localhost", xml.addKE("WELTEZO", "", 0, True))
        xml.writeXML(archivo)
        ' Writing the same map to the same path a second time must still leave a file from which
        ' Host reads back.
        xml.writeXML(archivo)
        Dim leido As New WELTEZO.Capra.xmlRW()
        leido.readXML(archivo)
        Assert.Equal("localhost", leido.getValue("Host"))
        File.Delete(archivo)
    End Sub
End Class
