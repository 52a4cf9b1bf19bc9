Imports System.Collections
Imports Crisis.Geometry
Imports WELTEZO.FileTypes

Public Class ShapeTests
    ' Two 2x2 squares side by side: record 1 at x 0..2 (NOMBRE "A", VAL 1.5), record 2 at x 2..4 ("B", 7.25).
    Private Shared Function CreaCapa() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "geo_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim baseName As String = Path.Combine(dir, "capa")
        Dim sh As New Shape()
        ' NOMBRE is a character field 10 wide. VAL is numeric, 10 wide with 2 decimals.
        sh.OpenCreate(baseName, TiposShape.Polygon, New ArrayList From {New DBFFieldDescriptor("NOMBRE", "C"c, 10, 0), New DBFFieldDescriptor("VAL", "N"c, 10, 2)})
        Dim datos(,) As Object = {{0.0, "A", 1.5}, {2.0, "B", 7.25}}
        For r As Integer = 0 To 1
            Dim rec As New ShapeRecord(TiposShape.Polygon)
            Dim x0 As Double = CDbl(datos(r, 0))
            ' Each ring is closed by repeating (0, 0) at the end, which is why part 1 reports 5
            ' points later.
            For Each c As Double() In {New Double() {0, 0}, New Double() {0, 2}, New Double() {2, 2}, New Double() {2, 0}, New Double() {0, 0}}
                rec.AddPoint(New PointType(x0 + c(0), c(1), 0))
            Next
            ' The value array starts with Nothing, so field values begin at index 1, the same
            ' layout that SacaAtributo returns below.
            sh.AddRecord(sh.CreateDBFRecord(32, New Object() {Nothing, datos(r, 1), datos(r, 2)}, 2), rec)
        Next
        ' Close must run before the layer is opened for reading.
        sh.Close()
        Return baseName
    End Function

    <Fact>
    Public Sub PolygonLayerRoundTrip()
        Dim sh As New Shape()
        Assert.True(sh.OpenRead(CreaCapa()))
        Assert.Equal(2, sh.NumRecords)
        Assert.Equal(CInt(TiposShape.Polygon), sh.ShapeType)
        ' LeeRecord(2) makes record B current, for both its geometry in RecordSHP and its field
        ' values.
        sh.LeeRecord(2)
        Assert.Equal(5, sh.RecordSHP.NumPointsOfPart(1))
        ' Point 3 of part 1 is (2 + 2, 2), so x is 4.
        Assert.Equal(4.0, sh.RecordSHP.GetPoint(3, 1).x)
        Assert.Equal(4.0, sh.RecordSHP.Area(), 9)
        Assert.Equal("B", Trim(CStr(sh.GetCurrentValueOfField("NOMBRE"))))
        Assert.Equal(7.25, CDbl(sh.GetCurrentValueOfField("VAL")))
        ' Bounds covers both squares: x 0..4, y 0..2.
        Dim b As BoundingBox = sh.Bounds()
        Assert.Equal({0.0, 4.0, 0.0, 2.0}, {b.Xmin, b.Xmax, b.Ymin, b.Ymax})
        Assert.True(sh.InsideShape(New PointType(3, 1, 0)))
        Assert.False(sh.InsideShape(New PointType(5, 1, 0)))
        ' (1, 1) lies in record 1, so VAL at index 2 is 1.5. (1, 3) lies in no record, which gives
        ' Nothing.
        Assert.Equal(1.5, CDbl(sh.SacaAtributo(New PointType(1, 1, 0))(2)))
        Assert.Null(sh.SacaAtributo(New PointType(1, 3, 0)))
        ' Area(0, 0) adds both squares, 4 + 4 = 8, in coordinate units. The call with True gives
        ' km² on the sphere.
        Assert.Equal(8.0, sh.Area(0, 0), 9)
        ' 2x2 degrees at the equator: about (2 * 111.19)^2 km2
        Assert.InRange(sh.Area(1, 0, True), 49400.0, 49500.0)
        sh.Close()
    End Sub

    <Fact>
    Public Sub ClaseRegionFindsAttributes()
        Dim sh As New Shape()
        sh.OpenRead(CreaCapa())
        Dim errores As ArrayList = Nothing
        ' errores comes back through the last parameter and is expected to be empty. VAL is named
        ' as the field that SacaAtributoPreferido returns.
        Dim reg As claseRegion = claseRegion.CreaDeShape(sh, 100, "VAL", errores)
        Assert.Empty(errores)
        Assert.Equal("A", Trim(CStr(reg.SacaAtributo(New PointType(1, 1, 0))(1))))
        ' (3, 1.5) lies in record B, so the preferred field VAL gives 7.25.
        Assert.Equal(7.25, CDbl(reg.SacaAtributoPreferido(New PointType(3, 1.5, 0))))
        sh.Close()
    End Sub

    <Fact>
    Public Sub RasterizaShapeWritesOneGridPerField()
        Dim baseName As String = CreaCapa()
        ' With 1 × 1 cells the layer's 0..4 by 0..2 extent gives 5 x 3 nodes, stored as VAL.grd
        ' next to the layer. Node (2, 2) at (1, 1) falls in A and node (4, 2) at (3, 1) falls in
        ' B.
        Assert.Empty(Shape.RasterizaShape(baseName, New ArrayList From {"VAL"}, 1.0, 1.0, Enumeraciones.TipoVariable.TipoSingle))
        Dim g As New ModGRN()
        Assert.Equal("", g.ReadGRNFromFile(Path.Combine(Path.GetDirectoryName(baseName), "VAL.grd")))
        Assert.Equal({5S, 3S}, {g.Nx, g.Ny})
        Assert.Equal(1.5, CDbl(g.GetZ(2, 2)), 5)
        Assert.Equal(7.25, CDbl(g.GetZ(4, 2)), 5)
    End Sub

    <Fact>
    Public Sub AccentedNamesAndTextsReadBack()
        Dim baseName As String = Path.Combine(Path.GetTempPath(), "geo_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(baseName)
        baseName = Path.Combine(baseName, "capa")
        Dim sh As New Shape()
        ' A field name with Ñ and a value with ñ check that non-ASCII text survives in both the
        ' header and the record.
        sh.OpenCreate(baseName, TiposShape.Punto, New ArrayList From {New DBFFieldDescriptor("AÑO", "C"c, 10, 0), New DBFFieldDescriptor("VAL", "N"c, 10, 2)})
        Dim rec As New ShapeRecord(TiposShape.Punto)
        rec.AddPoint(New PointType(1, 1, 0))
        sh.AddRecord(sh.CreateDBFRecord(32, New Object() {Nothing, "Peña", 7.25}, 2), rec)
        sh.Close()
        sh = New Shape()
        Assert.True(sh.OpenRead(baseName))
        ' No LeeRecord call comes first, so this relies on OpenRead leaving record 1 current.
        Assert.Equal("Peña", Trim(CStr(sh.GetCurrentValueOfField("AÑO"))))
        Assert.Equal(7.25, CDbl(sh.GetCurrentValueOfField("VAL")))
        sh.Close()
    End Sub

    <Fact>
    Public Sub NumbersReadBackUnderACommaCulture()
        Dim escrita As String = CreaCapa()
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            ' One layer written under the invariant culture, one under es-ES
            For Each baseName As String In {escrita, CreaCapa()}
                Dim sh As New Shape()
                Assert.True(sh.OpenRead(baseName))
                sh.LeeRecord(2)
                Assert.Equal(7.25, CDbl(sh.GetCurrentValueOfField("VAL")))
                sh.Close()
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    <Fact>
    Public Sub RasterizaShapeTakesABlankNumberAsZero()
        Dim baseName As String = CreaCapa()
        Dim dbf() As Byte = File.ReadAllBytes(baseName & ".dbf")
        ' Blanks the "1.5" of record 1
        Dim k As Integer = Enumerable.Range(0, dbf.Length - 2).First(Function(i) dbf(i) = AscW("1"c) AndAlso dbf(i + 1) = AscW("."c) AndAlso dbf(i + 2) = AscW("5"c))
        ' Byte 32 is the ASCII space, so the numeric field becomes blank.
        dbf(k) = 32 : dbf(k + 1) = 32 : dbf(k + 2) = 32
        File.WriteAllBytes(baseName & ".dbf", dbf)
        Assert.Empty(Shape.RasterizaShape(baseName, New ArrayList From {"VAL"}, 1.0, 1.0, Enumeraciones.TipoVariable.TipoSingle))
        Dim g As New ModGRN()
        Assert.Equal("", g.ReadGRNFromFile(Path.Combine(Path.GetDirectoryName(baseName), "VAL.grd")))
        ' The blank VAL must rasterize as 0 at (1, 1), while record B keeps 7.25.
        Assert.Equal(0.0, CDbl(g.GetZ(2, 2)), 5)
        Assert.Equal(7.25, CDbl(g.GetZ(4, 2)), 5)
    End Sub

    <Fact>
    Public Sub SubdividePolygonAndPolylineIntoWeightedPoints()
        Dim pol As New ShapeRecord(TiposShape.Polygon)
        ' An L shape of 0.2 × 0.2 minus a 0.1 × 0.1 corner, with area 0.03 and its ring closed.
        For Each c As Double() In {New Double() {0, 0}, New Double() {0, 0.2}, New Double() {0.1, 0.2}, New Double() {0.1, 0.1}, New Double() {0.2, 0.1}, New Double() {0.2, 0}, New Double() {0, 0}}
            pol.AddPoint(New PointType(c(0), c(1), 0))
        Next
        Dim os As New ObjectSubdivision()
        os.Initialize(0.05)
        os.Subdivide(pol)
        Assert.True(os.NumPoints > 4)
        ' However many points the 0.05 size produces, their weights must add up to 1.
        Assert.Equal(1.0, Enumerable.Range(1, os.NumPoints).Sum(Function(i) os.Point(i).Peso), 9)
        Dim lin As New ShapeRecord(TiposShape.PolyLine)
        lin.AddPoint(New PointType(0, 0, 0)) : lin.AddPoint(New PointType(0.1, 0, 0)) : lin.AddPoint(New PointType(0.1, 0.3, 0))
        ' A size of 1000 is far larger than the polyline. Each segment becomes one point weighted
        ' by its length share: 0.1 / 0.4 = 0.25 and 0.3 / 0.4 = 0.75.
        os.Initialize(1000)
        os.Subdivide(lin)
        Assert.Equal(2, os.NumPoints)
        Assert.Equal(0.25, os.Point(1).Peso, 3)
        Assert.Equal(0.75, os.Point(2).Peso, 3)
        ' The second segment runs along x = 0.1, so its point has x = 0.1.
        Assert.Equal(0.1, os.Point(2).Posicion.x, 9)
    End Sub
End Class
