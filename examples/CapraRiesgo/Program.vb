' Example: reads a CAPRA project file (or first writes a tiny one), computes the risk and writes the results.
Imports Crisis.Geometry
Imports WELTEZO.Capra
Imports WELTEZO.FileTypes
Imports WELTEZO.FileTypes.Enumeraciones
Imports WELTEZO.HazardGrid
Imports WELTEZO.LossFunctions
Imports WELTEZO.MetadatosCAPRA
Imports WELTEZO.RandomFunctions

Module Program
    ''' <summary>Usage: CapraRiesgo.exe [project file [minimum piece size]]. Without a project file, a demo project is written to the temp folder.</summary>
    Function Main(args As String()) As Integer
        Dim proyecto As String
        If args.Length > 0 Then
            proyecto = Path.GetFullPath(args(0))
        Else
            proyecto = EscribeEjemplo(Path.Combine(Path.GetTempPath(), "capra_ejemplo"))
            Console.WriteLine("Entradas de ejemplo escritas en " & Path.GetDirectoryName(proyecto))
        End If
        Dim tamMin As Double = If(args.Length > 1, Double.Parse(args(1), Globalization.CultureInfo.InvariantCulture), 0.05)

        Dim cpr As New ClaseProyectoCapra
        Dim errores As String() = cpr.Lee(proyecto)
        For i As Integer = 1 To UBound(errores)
            Console.WriteLine("Error al leer el proyecto: " & errores(i))
        Next
        Console.WriteLine("Proyecto " & proyecto & ": " & cpr.NumAmenazas & " amenaza(s), " & cpr.NumArchivosExpo & " capa(s) de exposición")

        Dim erroresRiesgo As ArrayList = cpr.ComputeRisk(tamMin)
        For Each e As Object In erroresRiesgo
            Console.WriteLine("Error en el cálculo: " & e.ToString())
        Next
        Dim base As String = Path.Combine(Path.GetDirectoryName(proyecto), Path.GetFileNameWithoutExtension(proyecto))
        cpr.WriteResults(base, ClaseDePerdida.Total)

        For i As Integer = 1 To cpr.NumArchivosRiesgo
            Console.WriteLine("Mapa de riesgo: " & cpr.MapasRiesgo(i) & ".shp (.shx, .dbf), metadatos ISO 19115: " & cpr.MapasRiesgo(i) & ".xml")
        Next
        Console.WriteLine("Resultados: " & base & "_" & ClaseDePerdida.Total.ToString() & ".res")
        Console.WriteLine("Bitácora: " & Path.Combine(My.Application.Info.DirectoryPath, "CAPRA.log"))
        Console.WriteLine("Pérdida anual esperada (física): " & cpr.ResultadosRiesgo.PrimaTotal.Total.ToString("0.00"))
        cpr.Close()
        Return If(UBound(errores) = 0 And erroresRiesgo.Count = 0, 0, 1)
    End Function

    ''' <summary>Writes an exposure layer, an AMENormal earthquake file, one .fvu with its library and the project file that names them.</summary>
    Private Function EscribeEjemplo(dir As String) As String
        Directory.CreateDirectory(dir)

        ' Exposure: one 0.1° x 0.1° block worth 1e6 with 100 occupants, structural system W1.
        Dim campos() As DBFFieldDescriptor = {Nothing, New DBFFieldDescriptor("VALFIS", "F"c, 15, 2),
                                             New DBFFieldDescriptor("VALHUM", "F"c, 15, 2), New DBFFieldDescriptor("SE_SISMO", "C"c, 10, 0)}
        Dim expo As String = Path.Combine(dir, "manzanas")
        Dim shp As New Shape
        shp.OpenCreate(expo, TiposShape.Polygon, campos)
        Dim bloque As New ShapeRecord(TiposShape.Polygon)
        For Each v As Double() In {({-74.1, 4.6}), ({-74.1, 4.7}), ({-74.0, 4.7}), ({-74.0, 4.6}), ({-74.1, 4.6})}
            bloque.AddPoint(New PointType With {.x = v(0), .y = v(1)})
        Next
        Dim fila As New DBFRecord(True, 3)
        fila.Valor(1) = 1000000.0 : fila.Valor(2) = 100.0 : fila.Valor(3) = "W1"
        shp.AddRecord(fila, bloque)
        shp.Close()

        ' Hazard: two scenarios of uniform intensity (Gal), 200 every 100 years and 400 every 500 years.
        Dim archivoAme As String = Path.Combine(dir, "sismo.ame")
        Dim ame As New AMENormal(TipoAmenaza.Sismo, 1, 2, TipoDistribucion.LogNormal, TipoVariable.TipoSingle, New MetaDatosCAPRA)
        ame.OpenWrite(archivoAme)
        For Each esc As Double() In {({0.01, 200.0}), ({0.002, 400.0})}
            Dim e As New EscenarioNormal(1, 2, esc(0), "Escenario " & esc(1) & " Gal", New GridHeader(11, 11, -74.5, -73.5, 4.2, 5.2, 0, 0), TipoVariable.TipoSingle)
            For i As Integer = 1 To 11
                For j As Integer = 1 To 11
                    e.mvarGrids(1, 1).SetZValue(i, j, esc(1))
                    e.mvarGrids(1, 2).SetZValue(i, j, 0.0)
                Next
            Next
            ame.AddScenario(e)
        Next
        ame.Close()

        ' Vulnerability: function W1 (mean damage ratio against PGA in Gal) in its .fvu and a library naming it.
        Dim item As New VulnerabilityItem With {.HazardType = TipoAmenaza.Sismo, .IntensityMeasure = 1, .Description = "Mampostería"}
        item.FVFisica.Llena(3, {0, 100, 200, 400}, {0, 0.05, 0.1, 0.3}, {0, 0.02, 0.04, 0.08})
        item.FVHumana.Llena(3, {0, 100, 200, 400}, {0, 0.0005, 0.001, 0.01}, {0, 0, 0, 0})
        item.FileName = Path.Combine(dir, "S_W1(Gal).fvu")
        item.ExportToXml(item.FileName)
        Dim biblioteca As New VulnerabilidadCAPRA With {.Abstract = "Ejemplo", .HazardType = TipoAmenaza.Sismo}
        biblioteca.AddVulnerabilityElement("W1", item)
        biblioteca.ExportToXml(Path.Combine(dir, "vulnerabilidad.xml"), True)

        ' Project file, written by the project itself.
        Dim amenaza As New AMENormal
        amenaza.OpenRead(archivoAme)
        Dim cpr As New ClaseProyectoCapra
        cpr.AddAmenaza(amenaza, biblioteca, Temporalidad.DefaultTemporalidad(1, 1))
        cpr.AddExpo(expo)
        Dim proyecto As String = Path.Combine(dir, "proyecto.txt")
        cpr.SaveData(proyecto)
        amenaza.Close()
        Return proyecto
    End Function
End Module
