Imports System.Drawing
Imports Crisis.Geometry
Imports Crisis.Graph2
Imports WELTEZO.FileTypes

Public Class GridTests
    Private Shared Function Carpeta() As String
        ' A new GUID-named folder per call keeps the files of different tests and repeated runs
        ' apart.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "grd_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' 11 x 6 nodes over x 0..10, y 0..5 (plus x0), z = x + 100 y
    Private Shared Function Malla(ByVal tipo As Enumeraciones.TipoVariable, Optional ByVal x0 As Double = 0) As ModGRN
        ' The arguments are type, node counts 11 x 6, x range x0..x0+10, y range 0..5, and z range
        ' x0..x0+510. With a node spacing of 1, node (i, j) sits at x = x0 + i - 1, y = j - 1.
        Dim g As New ModGRN(tipo, 11, 6, x0, x0 + 10, 0, 5, x0, x0 + 510)
        For i As Integer = 1 To 11
            For j As Integer = 1 To 6
                ' This value equals x + 100 y at the node, so the surface is a plane that linear
                ' interpolation reproduces exactly. For example, node (4, 5) at x = 3, y = 4 gets
                ' 403 when x0 = 0.
                g.SetZValue(i, j, x0 + (i - 1) + 100 * (j - 1))
            Next
        Next
        Return g
    End Function

    <Fact>
    Public Sub ModGRNWritesAndReadsEachFormat()
        Dim dir As String = Carpeta()
        ' Each case pairs a storage type with a file format. The short-integer type goes with
        ' GRNShort so that whole-number values survive the trip.
        For Each caso As Object() In {New Object() {Enumeraciones.TipoVariable.TipoSingle, VersionesGRNSoportadas.Surfer6Binario},
                                      New Object() {Enumeraciones.TipoVariable.TipoSingle, VersionesGRNSoportadas.Surfer6ASCII},
                                      New Object() {Enumeraciones.TipoVariable.TipoShort, VersionesGRNSoportadas.GRNShort}}
            Dim f As String = Path.Combine(dir, caso(1).ToString() & ".grd")
            Malla(CType(caso(0), Enumeraciones.TipoVariable)).WriteToFile(f, CType(caso(1), VersionesGRNSoportadas))
            Dim g As New ModGRN()
            ' ReadGRNFromFile returns an error text, and the empty string means success.
            Assert.Equal("", g.ReadGRNFromFile(f))
            Assert.Equal({11S, 6S}, {g.Nx, g.Ny})
            Assert.Equal({0.0, 10.0, 0.0, 5.0}, {g.Xlo, g.Xhi, g.Ylo, g.Yhi})
            ' Node (4, 5) lies at x = 3, y = 4, so the value is 3 + 400 = 403 in every format.
            Assert.Equal(403.0, CDbl(g.GetZ(4, 5)))
            ' The header must record the format that the file was written in.
            Assert.Equal(caso(1), g.MyGridHeader.Version)
        Next
    End Sub

    <Fact>
    Public Sub GetZValueNearestAndBilinear()
        Dim g As ModGRN = Malla(Enumeraciones.TipoVariable.TipoDouble)
        Dim p As New PointType(3.6, 1.25, 0)
        ' At (3.6, 1.25) the plane gives 3.6 + 125 = 128.6. All three linear schemes must
        ' reproduce it exactly.
        Assert.Equal(128.6, g.GetZValue(p, TipoInterpolacion.LinInterp), 9)
        Assert.Equal(128.6, g.GetZValue(p, TipoInterpolacion.Bilineal), 9)
        Assert.Equal(128.6, g.GetZValue(p, TipoInterpolacion.BILINEAL_CANTO_VIVO), 9)
        ' Closest takes the nearest node, (x 4, y 1), so 4 + 100 = 104. LowerBounds takes the node
        ' below and to the left, (3, 1), so 103.
        Assert.Equal(104.0, g.GetZValue(p, TipoInterpolacion.Closest))
        Assert.Equal(103.0, g.GetZValue(p, TipoInterpolacion.LowerBounds))
        Dim zmin, zmax As Double
        ' The box x 2..4, y 1..2 holds its lowest node at (2, 1), giving 102, and its highest at
        ' (4, 2), giving 204.
        g.MáximosEnZona(New BoundingBox(2, 4, 1, 2), zmin, zmax)
        Assert.Equal({102.0, 204.0}, {zmin, zmax})
    End Sub

    <Fact>
    Public Sub GridTagsIdentifyTheirVersion()
        For Each v As VersionesGRNSoportadas In {VersionesGRNSoportadas.Surfer6Binario, VersionesGRNSoportadas.Surfer6ASCII, VersionesGRNSoportadas.Surfer7Binario,
                                                 VersionesGRNSoportadas.Colombia, VersionesGRNSoportadas.GRNByte, VersionesGRNSoportadas.GRNShort,
                                                 VersionesGRNSoportadas.GRNInteger, VersionesGRNSoportadas.GRNDouble, VersionesGRNSoportadas.GRNLong}
            ' getID and getVersion must undo each other for every version listed.
            Assert.Equal(v, ModGRN.getVersion(ModGRN.getID(v)))
        Next
    End Sub

    <Fact>
    Public Sub ModGRNReadsAColombiaGrid()
        Dim f As String = Path.Combine(Carpeta(), "col.asc")
        ' The text grid has 3 columns, 2 rows, a lower-left corner at (0, 0), a cell size of 1 and
        ' a no-data marker, followed by its data rows.
        File.WriteAllText(f, "NCOLS 3" & vbLf & "NROWS 2" & vbLf & "XLLCORNER 0" & vbLf & "YLLCORNER 0" & vbLf & "CELLSIZE 1" & vbLf & "NODATA_value -9999" & vbLf & "1 2 3" & vbLf & "4 5 6" & vbLf)
        Dim g As New ModGRN()
        Assert.Equal("", g.ReadGRNFromFile(f))
        ' The first data row is the top row.
        Assert.Equal({4.0, 6.0, 1.0, 3.0}, {CDbl(g.GetZ(1, 1)), CDbl(g.GetZ(3, 1)), CDbl(g.GetZ(1, 2)), CDbl(g.GetZ(3, 2))})
    End Sub

    <Fact>
    Public Sub AsciiGridReadsBackUnderACommaCulture()
        Dim dir As String = Carpeta()
        Malla(Enumeraciones.TipoVariable.TipoSingle, 0.5).WriteToFile(Path.Combine(dir, "a.grd"), VersionesGRNSoportadas.Surfer6ASCII)
        ' The thread culture is saved here and restored in Finally, so tests that run on this
        ' thread later do not inherit comma decimals.
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            ' One grid written under the invariant culture, one under es-ES
            Malla(Enumeraciones.TipoVariable.TipoSingle, 0.5).WriteToFile(Path.Combine(dir, "b.grd"), VersionesGRNSoportadas.Surfer6ASCII)
            For Each f As String In {"a.grd", "b.grd"}
                Dim g As New ModGRN()
                Assert.Equal("", g.ReadGRNFromFile(Path.Combine(dir, f)))
                ' With x0 = 0.5, every x and z value is fractional, so a decimal comma written or
                ' misread under es-ES would change these limits. Node (4, 5) holds 0.5 + 3 + 400 =
                ' 403.5.
                Assert.Equal({0.5, 10.5, 0.0, 5.0, 0.5, 510.5}, {g.Xlo, g.Xhi, g.Ylo, g.Yhi, g.Zlo, g.Zhi})
                Assert.Equal(403.5, CDbl(g.GetZ(4, 5)))
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    <Fact>
    Public Sub ModTopoFindsNoTileEastOfTheSet()
        ' Two rows of two tiles over x 0..20, y 0..10; the second row repeats the first row's files
        Dim dir As String = Carpeta()
        Malla(Enumeraciones.TipoVariable.TipoSingle).WriteToFile(Path.Combine(dir, "t1.grd"))
        Malla(Enumeraciones.TipoVariable.TipoSingle, 10).WriteToFile(Path.Combine(dir, "t2.grd"))
        ' The file describes 4 tiles: x 0..20 in 2 columns and y 0..10 in 2 rows. The point (25,
        ' 2) lies east of x = 20, so SacaAltitud must return NaN and not borrow an edge tile.
        File.WriteAllText(Path.Combine(dir, "topo.txt"), "4" & vbCrLf & "4" & vbCrLf & "0,20,2" & vbCrLf & "0,10,2" & vbCrLf & "t1.grd" & vbCrLf & "t2.grd" & vbCrLf & "t1.grd" & vbCrLf & "t2.grd" & vbCrLf)
        Dim t As New ModTopo()
        ' IniciaTopo returns a list of problems, which is empty when the set loads.
        Assert.Empty(t.IniciaTopo(Path.Combine(dir, "topo.txt")))
        Assert.Equal(Double.NaN, t.SacaAltitud(New PointType(25, 2, 0), TipoInterpolacion.Closest))
    End Sub

    ' Two tiles side by side over x 0..20, y 0..5
    Private Shared Function Topo() As ModTopo
        Dim dir As String = Carpeta()
        Malla(Enumeraciones.TipoVariable.TipoSingle).WriteToFile(Path.Combine(dir, "t1.grd"))
        ' The second tile is shifted by 10 in x and in z, so the two tiles form one plane z = x +
        ' 100 y over x 0..20.
        Malla(Enumeraciones.TipoVariable.TipoSingle, 10).WriteToFile(Path.Combine(dir, "t2.grd"))
        ' count, type, Xlo, Xhi, tiles in x, Ylo, Yhi, tiles in y, tile files
        File.WriteAllText(Path.Combine(dir, "topo.txt"), "2" & vbCrLf & "4" & vbCrLf & "0,20,2" & vbCrLf & "0,5,1" & vbCrLf & "t1.grd" & vbCrLf & "t2.grd" & vbCrLf)
        Dim t As New ModTopo()
        Assert.Empty(t.IniciaTopo(Path.Combine(dir, "topo.txt")))
        Return t
    End Function

    <Fact>
    Public Sub ModTopoReadsAltitudeFromTwoTiles()
        Dim t As ModTopo = Topo()
        Assert.Equal(2, t.NumMallas)
        ' The point (13.6, 4.25) falls in the second tile: 13.6 + 425 = 438.6.
        Assert.Equal(438.6, t.SacaAltitud(New PointType(13.6, 4.25, 0), TipoInterpolacion.Bilineal), 4)
        Assert.Equal(104.0, t.SacaAltitud(New PointType(3.6, 1.25, 0), TipoInterpolacion.Closest), 4)
        ' Biquadratic interpolation through SacaAltitudCargada must also reproduce the plane
        ' exactly.
        Assert.Equal(438.6, t.SacaAltitudCargada(New PointType(13.6, 4.25, 0), TipoInterpolacion.BiCuadratic), 4)
    End Sub

    <Fact>
    Public Sub ModTopoReadsAltitudeOnTheUpperRightCorner()
        ' The corner (20, 5) is the last node of the second tile: 20 + 500 = 520. A point on the
        ' outer edge must still find its tile.
        Assert.Equal(520.0, Topo().SacaAltitudCargada(New PointType(20, 5, 0), TipoInterpolacion.Bilineal), 4)
    End Sub

    <Fact>
    Public Sub MapaBILWritesAndReopens()
        Dim b As String = Path.Combine(Carpeta(), "mapa")
        Dim m As New MapaBIL()
        m.OpenCreate(b)
        ' 4 columns x 3 rows, upper-left node at (100, 200), steps 10 and -10
        m.LlenaHeaders("I", 3, 4, 32, 100, 200, 10, -10)
        For c As Integer = 1 To 4
            For r As Integer = 1 To 3
                ' The value 10 c + r encodes column and row, so (2, 3) reads back as 23.
                m.PutPoint(c, r, 10 * c + r)
            Next
        Next
        ' Escribe stores the filled grid. The reader below opens only what was written before
        ' Close.
        m.Escribe()
        m.Close()
        Dim n As New MapaBIL()
        Assert.True(n.OpenRead(b))
        n.LeeMalla()
        Assert.Equal(-10.0, n.DY)
        Assert.Equal(23, CInt(n.GetPoint(2, 3)))
        Assert.Equal(23, CInt(n.GetPointRandom(2, 3)))
        ' x 121 is nearest column 3 (x = 120) and y 188 is nearest row 2 (y = 190), so the value
        ' is 32.
        Assert.Equal(32.0, n.GetZ(121, 188, TipoInterpolacion.NearestNeightbor))
        ' (115, 185) sits midway between columns 2 and 3 and between rows 2 and 3. The average of
        ' 22, 23, 32 and 33 is 27.5.
        Assert.Equal(27.5, n.GetZ(115, 185, TipoInterpolacion.BiLinear), 9)
        n.Close()
    End Sub

    <Fact>
    Public Sub GraficaWELTEZODrawsAGrid()
        Dim g As ModGRN = Malla(Enumeraciones.TipoVariable.TipoSingle)
        ' A 40 x 20 pixel image covers the grid's own extent. Pixel (2, 18) lies near the low
        ' corner and (38, 2) near the high one, so their colours must differ and neither may be
        ' the background.
        Dim gr As New GraficaWELTEZO(New BoundingBox(0, 10, 0, 5), 40, 20, Color.White, New Font(FontFamily.GenericSansSerif, 8))
        gr.DibujaGRN(g, ColorStructure.DefaultStructure())
        Dim bajo As Color = gr.BM.GetPixel(2, 18), alto As Color = gr.BM.GetPixel(38, 2)
        Assert.NotEqual(Color.White.ToArgb(), bajo.ToArgb())
        Assert.NotEqual(bajo.ToArgb(), alto.ToArgb())
    End Sub

    <Fact>
    Public Sub GrafGralDrawsAZeroOnALogYAxis()
        Dim f As New Font(FontFamily.GenericSansSerif, 8)
        Dim gr As New GraficaWELTEZO(New BoundingBox(0, 1, 0, 1), 200, 150, Color.White, f) With {.BM = New Bitmap(200, 150)}
        Dim gh As New GraficaWELTEZO(New BoundingBox(0, 1, 0, 1), 200, 20, Color.White, f) With {.BM = New Bitmap(200, 20)}
        Dim gv As New GraficaWELTEZO(New BoundingBox(0, 1, 0, 1), 40, 150, Color.White, f) With {.BM = New Bitmap(40, 150)}
        ' The y series holds zeros, which have no logarithm. GrafGral is expected to return 0 and
        ' still draw red pixels for the other points.
        Assert.Equal(0S, gr.GrafGral(gh, gv, {0, 1, 2, 3, 4}, {0, 0.1, 0.01, 0, 0.001}, 4, False, True, Color.Red, 2, Color.Gray, True))
        Assert.Contains(Color.Red.ToArgb(), Enumerable.Range(0, 200 * 150).Select(Function(k) gr.BM.GetPixel(k Mod 200, k \ 200).ToArgb()))
    End Sub
End Class
