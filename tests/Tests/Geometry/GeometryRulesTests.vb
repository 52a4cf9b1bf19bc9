Imports System.Collections
Imports Crisis.Geometry
Imports WELTEZO.CopiaProfunda

Public Class GeometryRulesTests
    ''' <summary>
    ''' Builds a polygon from flat x, y pairs with z always 0; the pair at array index i becomes
    ''' vertex i \ 2 + 1, so vertices are numbered from 1 in the order given.
    ''' </summary>
    Private Shared Function Pol(ParamArray xy() As Double) As Poligono
        Dim p As New Poligono(0)
        For i As Integer = 0 To xy.Length - 1 Step 2
            p.AddVertice(i \ 2 + 1, New PointType(xy(i), xy(i + 1), 0))
        Next
        Return p
    End Function

    <Fact>
    Public Sub TriangulateConcavePolygonCoversItsArea()
        ' L shape, clockwise, area 3
        Dim p As Poligono = Pol(0, 0, 0, 2, 1, 2, 1, 1, 2, 1, 2, 0)
        ' The same knots list is passed to both Triangulate calls below. It must stay empty for
        ' the valid L shape and must have entries after the two-vertex polygon is rejected.
        Dim knots As New ArrayList
        Dim t() As Triangulo = p.Triangulate(knots)
        Assert.Equal(0, knots.Count)
        ' Triangle arrays are used from index 1, so UBound(t) is the triangle count. A simple
        ' polygon of n vertices splits into n - 2 triangles, so the 6-vertex L gives 4.
        Assert.Equal(p.Nver - 2, UBound(t))
        ' The L is a 2 x 2 square with a 1 x 1 corner removed, so its area is 3. The triangle
        ' areas must add up to that to nine places, which rules out overlaps and gaps.
        Assert.Equal(3.0, Enumerable.Range(1, UBound(t)).Sum(Function(i) t(i).Area), 9)
        ' A triangle laid across the notch at (1, 1) would have its centroid outside the L. This
        ' loop would catch that even when the total area happens to come out right.
        For i As Integer = 1 To UBound(t)
            Assert.True(p.InsidePol(t(i).Centroide))
        Next
        ' Two vertices cannot make a triangle. Triangulate is expected to return Nothing and
        ' report through knots instead of throwing.
        Assert.Null(Pol(0, 0, 1, 1).Triangulate(knots))
        Assert.NotEmpty(knots)
    End Sub

    <Fact>
    Public Sub InsidePolAndArrayOfPolygons()
        Dim sq As Poligono = Pol(0, 0, 2, 0, 2, 2, 0, 2)
        Assert.True(sq.InsidePol(New PointType(1, 1, 0)))
        Assert.False(sq.InsidePol(New PointType(3, 1, 0)))
        ' Slot 0 holds an empty polygon, slot 1 a far-away triangle and slot 2 the square. The
        ' result is the index of the polygon that holds the point, so (1, 1) gives 2 and (-1, 1)
        ' gives 0.
        Dim pols() As Poligono = {New Poligono(0), Pol(5, 5, 6, 5, 6, 6), sq}
        Assert.Equal(2, Poligono.InsideArrayOfPolygons(New PointType(1, 1, 0), pols, False))
        Assert.Equal(0, Poligono.InsideArrayOfPolygons(New PointType(-1, 1, 0), pols, False))
    End Sub

    <Fact>
    Public Sub AddVerticeStoresCopiesAndPonSentidoMakesAreaPositive()
        Dim p As New Poligono()
        Dim a As New PointType(0, 0, 0)
        ' One PointType is changed between calls. Vertex 1 must keep x = 0 after a.x is set to 1,
        ' so the Vertice(1).x assertion checks that each vertex keeps its own value.
        p.AddVertice(1, a) : a.y = 1 : p.AddVertice(2, a) : a.x = 1 : p.AddVertice(3, a)
        ' Index 4 is given twice. The second call replaces (1, 5) with (1, 0), so Nver stays 4 and
        ' the polygon is the unit square (0,0), (0,1), (1,1), (1,0).
        a.y = 5 : p.AddVertice(4, a) : a.y = 0 : p.AddVertice(4, a)
        Assert.Equal(4, p.Nver)
        Assert.Equal(0.0, p.Vertice(1).x)
        ' That vertex order runs clockwise, so the signed area is -1. PonSentido(Directo) must
        ' reverse it so that Area gives +1.
        Assert.Equal(-1.0, p.Area(), 9)
        p.PonSentido(TipoSentido.Directo)
        Assert.Equal(1.0, p.Area(), 9)
    End Sub

    <Fact>
    Public Sub BoundingBoxJoinIntersectAndFileOrder()
        ' The box starts inverted, with minimums at 1e20 and maximums at -1e20, so the first
        ' JoinWith takes the other box's limits outright. The argument order is Xmin, Xmax, Ymin,
        ' Ymax.
        Dim b As New BoundingBox(1.0E+20, -1.0E+20, 1.0E+20, -1.0E+20)
        ' The union of [0,2] x [0,2] and [1,3] x [-1,1] is [0,3] x [-1,2].
        b.JoinWith(New BoundingBox(0, 2, 0, 2)) : b.JoinWith(New BoundingBox(1, 3, -1, 1))
        Assert.Equal({0.0, 3.0, -1.0, 2.0}, {b.Xmin, b.Xmax, b.Ymin, b.Ymax})
        ' A box that only touches the corner (3, 2) counts as intersecting. A box starting at x =
        ' 3.1, past Xmax = 3, does not.
        Assert.True(b.Intersects(New BoundingBox(3, 4, 2, 5)))
        Assert.False(b.Intersects(New BoundingBox(3.1, 4, 0, 1)))
        ' [0,3] x [-1,2] intersected with [1,5] x [1,5] gives [1,3] x [1,2].
        b.IntersectWith(New BoundingBox(1, 5, 1, 5))
        Assert.Equal({1.0, 3.0, 1.0, 2.0}, {b.Xmin, b.Xmax, b.Ymin, b.Ymax})
        Dim f As String = Path.GetTempFileName()
        Using fs As New FileStream(f, FileMode.Create)
            b.Escribe(fs)
        End Using
        Dim raw() As Byte = File.ReadAllBytes(f)
        ' Escribe writes four 8-byte doubles in the order Xmin, Ymin, Xmax, Ymax, which differs
        ' from the constructor order. That is why the bytes decode as 1, 1, 3, 2.
        Assert.Equal({1.0, 1.0, 3.0, 2.0}, Enumerable.Range(0, 4).Select(Function(i) BitConverter.ToDouble(raw, 8 * i)).ToArray())
        Dim c As New BoundingBox
        Using fs As New FileStream(f, FileMode.Open)
            c.Lee(fs)
            ' Lee must read exactly the 32 bytes that Escribe wrote, no more.
            Assert.Equal(32L, fs.Position)
        End Using
        Assert.Equal({1.0, 3.0, 1.0, 2.0}, {c.Xmin, c.Xmax, c.Ymin, c.Ymax})
        File.Delete(f)
    End Sub

    <Fact>
    Public Sub DeldivideSquareWithCentre()
        ' Deldivide takes 1-based arrays: xy(1, i) and xy(2, i) are the x and y of node i, and av
        ' lists the node numbers 1 to 5. Row 3 of xy is not filled here.
        Dim xy(3, 5) As Double
        Dim pts(,) As Double = {{0, 0}, {2, 0}, {2, 2}, {0, 2}, {1, 1}}
        Dim av(5) As Short
        For i As Integer = 1 To 5
            xy(1, i) = pts(i - 1, 0) : xy(2, i) = pts(i - 1, 1) : av(i) = CShort(i)
        Next
        Dim nt As Integer, ixy3(3, 5) As Short
        ' The four square corners plus the centre (1, 1) triangulate into four triangles, each of
        ' which shares the centre node 5.
        Deldivide(5, av, xy, nt, ixy3)
        Assert.Equal(4, nt)
        Dim area As Double = 0
        For t As Integer = 1 To nt
            Dim v() As Integer = {ixy3(1, t), ixy3(2, t), ixy3(3, t)}
            Assert.Contains(5, v)
            ' The cross product over 2 gives each triangle's signed area. The sum reaches the
            ' square's 4 only if the triangles share one positive orientation and do not overlap.
            area += ((xy(1, v(1)) - xy(1, v(0))) * (xy(2, v(2)) - xy(2, v(0))) - (xy(2, v(1)) - xy(2, v(0))) * (xy(1, v(2)) - xy(1, v(0)))) / 2
        Next
        Assert.Equal(4.0, area, 9)
        Dim x0, y0, r As Double
        ' For the right triangle (0,0), (2,0), (0,2), the circumcentre is the midpoint of the
        ' hypotenuse, (1, 1), and the radius is sqrt(2).
        Circum(0, 0, 2, 0, 0, 2, x0, y0, r)
        Assert.Equal({1.0, 1.0, Math.Sqrt(2)}, {x0, y0, r})
        ' Collinear points have no circumcircle. Circum is expected to return a radius of at least
        ' 1e14 instead of failing.
        Circum(0, 0, 1, 1, 2, 2, x0, y0, r)
        Assert.True(r >= 1.0E+14)
    End Sub

    <Fact>
    Public Sub TriangleRulesAndKiloNormaliza()
        Dim t As Triangulo = Triangulo.LlenaConVertices(New PointType(0, 0, 0), New PointType(4, 0, 0), New PointType(0, 4, 4))
        Dim q() As Triangulo = t.DivideEn4()
        Assert.Equal(t.Area, Enumerable.Range(1, 4).Sum(Function(i) q(i).Area), 9)
        Dim near As PointType = Nothing
        ' The point nearest to (6, 0, 0) is the vertex (4, 0, 0), at distance 2, and MinDistToSite
        ' returns that point in near.
        Assert.Equal(2.0, t.MinDistToSite(New PointType(6, 0, 0), near), 9)
        Assert.Equal(4.0, near.x, 9)
        Assert.Equal(2.0, t.CalculaH(1, 2), 9)
        Dim e As Triangulo = t.SacaVectoresUnitarios()
        Dim p As New PointType(1, 2, 3)
        ' Rotating with the unit vectors from SacaVectoresUnitarios and then rotating back with
        ' the same vectors must return the original point to nine places.
        Dim back As PointType = p.Rota(e.Vertice(1), e.Vertice(2), e.Vertice(3)).AntiRota(e.Vertice(1), e.Vertice(2), e.Vertice(3))
        Assert.Equal(0.0, (back - p).Magnitud, 9)
        ' one degree of latitude is about 111.2 km; at 60 degrees a degree of longitude is half that
        Assert.Equal(111.19, New PointType(0, 1, 0).KiloNormaliza(New PointType(0, 0, 0)).y, 1)
        ' 111.19 km × cos 60° = 55.6 km.
        Assert.Equal(55.6, New PointType(1, 60, 0).KiloNormaliza(New PointType(0, 60, 0)).x, 1)
    End Sub

    <Fact>
    Public Sub SuperClonCopiesDeeply()
        Dim p As Poligono = Pol(0, 0, 1, 0, 1, 1)
        ' Changing the clone's first vertex must leave the source polygon unchanged, and the clone
        ' must keep all 3 vertices.
        Dim c As Poligono = CopiaProfunda.SuperClon(p)
        c.Vertice(1).x = 9
        Assert.Equal(0.0, p.Vertice(1).x)
        Assert.Equal(3, c.Nver)
    End Sub
End Class
