' Polygon with vertices 1..Nver (closing vertex not repeated).
<Serializable()> Public Class Poligono
  ''' <summary>
  ''' Slot 0 is never a vertex, so the initial one-element array means Nver = 0.
  ''' </summary>
  Private mvarV() As PointType = New PointType(0) {}
  Private mvarNombre As String = ""

  Public Sub New()
  End Sub
  Public Sub New(ByVal n As Integer)
    ' Slot 0 stays Nothing; vertices 1..n start at the origin.
    ReDim mvarV(n)
    For i As Integer = 1 To n
      mvarV(i) = New PointType
    Next
  End Sub
  Public Sub New(ByVal p As Poligono)
    IgualaCon(p)
  End Sub

  Public ReadOnly Property Nver() As Integer
    Get
      Return UBound(mvarV)
    End Get
  End Property

  Public ReadOnly Property Vertice(ByVal i As Integer) As PointType
    Get
      ' Returns the stored object, so changing it changes the polygon.
      Return mvarV(i)
    End Get
  End Property

  ''' <summary>Stores a copy of p as vertex i (a new object), growing the polygon when i > Nver.</summary>
  Public Sub AddVertice(ByVal i As Integer, ByVal p As PointType)
    ' Gaps between the old Nver and i are filled with points at the origin.
    If i > Nver Then
      Dim n As Integer = Nver
      ReDim Preserve mvarV(i)
      For k As Integer = n + 1 To i
        mvarV(k) = New PointType
      Next
    End If
    mvarV(i) = New PointType(p)
  End Sub

  Public Sub Clear()
    ' The name is kept.
    ReDim mvarV(0)
  End Sub

  Public Sub IgualaCon(ByVal p As Poligono)
    ReDim mvarV(p.Nver)
    For i As Integer = 1 To p.Nver
      ' Each vertex is copied, so the two polygons share no points.
      mvarV(i) = New PointType(p.mvarV(i))
    Next
    mvarNombre = p.mvarNombre
  End Sub

  Public Sub Nombra(ByVal name As String)
    mvarNombre = name
  End Sub

  Public Overrides Function ToString() As String
    Return mvarNombre
  End Function

  ''' <summary>Puts the vertices in counter-clockwise order, so that Area comes out positive.</summary>
  Public Sub PonSentido(ByVal s As TipoSentido)
    ' The argument does not change the result; Reverse over 1..Nver keeps slot 0 out of the order.
    If Area() < 0 Then Array.Reverse(mvarV, 1, Nver)
  End Sub

  ''' <summary>Signed plan area: positive for counter-clockwise order.</summary>
  Public Function Area() As Double
    Dim a As Double = 0
    For i As Integer = 1 To Nver
      ' j wraps the last vertex back to the first. Example: the unit square (0,0), (1,0), (1,1),
      ' (0,1) gives terms 0, 1, 1, 0, so Area = 1.
      Dim j As Integer = i Mod Nver + 1
      a += mvarV(i).x * mvarV(j).y - mvarV(j).x * mvarV(i).y
    Next
    Return a / 2
  End Function

  Public ReadOnly Property Centroide() As PointType
    Get
      Dim c As New PointType
      If Nver = 0 Then Return c
      Dim a As Double = Area()
      For i As Integer = 1 To Nver
        Dim j As Integer = i Mod Nver + 1
        Dim f As Double = mvarV(i).x * mvarV(j).y - mvarV(j).x * mvarV(i).y
        c.x += (mvarV(i).x + mvarV(j).x) * f
        c.y += (mvarV(i).y + mvarV(j).y) * f
        ' z is the plain average of the vertex z values.
        c.z += mvarV(i).z / Nver
      Next
      ' A zero-area polygon has no area centroid, so the vertex average is used, z included.
      If a = 0 Then
        Dim m As New PointType
        For i As Integer = 1 To Nver
          m = m + mvarV(i) / Nver
        Next
        Return m
      End If
      ' Shoelace centroid divided by 6A; the unit square gives (0.5, 0.5).
      c.x /= 6 * a : c.y /= 6 * a
      Return c
    End Get
  End Property

  ''' <summary>Ear-clipping into triangles 1..Nver-2. On failure knots gets the reasons and the result is Nothing.</summary>
  Public Function Triangulate(ByVal knots As ArrayList) As Triangulo()
    knots.Clear()
    Dim n As Integer = Nver
    If n < 3 Then
      knots.Add("Polígono " & mvarNombre & " con menos de 3 vértices")
      Return Nothing
    End If
    ' sg turns every orientation test into the counter-clockwise sense, so clockwise input works
    ' too.
    Dim sg As Double = If(Area() < 0, -1.0, 1.0)
    Dim idx As New List(Of Integer)
    For i As Integer = 1 To n
      idx.Add(i)
    Next
    ' n - 3 clipped ears plus the last three vertices fill res(1..n-2); slot 0 is unused.
    Dim res(n - 2) As Triangulo, nt As Integer = 0
    Dim degenerado As Boolean = False
    While idx.Count > 3
      Dim hecho As Boolean = False
      For k As Integer = 0 To idx.Count - 1
        Dim a As PointType = mvarV(idx((k + idx.Count - 1) Mod idx.Count)), b As PointType = mvarV(idx(k)), c As PointType = mvarV(idx((k + 1) Mod idx.Count))
        Dim cr As Double = sg * Triangulo.Lado(a, b, c)
        ' Reflex corners are always skipped; collinear ones are tried only on a pass that follows
        ' one which found no ear.
        If cr < 0 OrElse (cr = 0 AndAlso Not degenerado) Then Continue For
        Dim oreja As Boolean = True
        For Each m As Integer In idx
          Dim p As PointType = mvarV(m)
          ' Vertices at the same plan position as a, b or c are ignored, so repeated points do not
          ' block an ear.
          If Igual(p, a) OrElse Igual(p, b) OrElse Igual(p, c) Then Continue For
          ' A vertex inside or on the candidate blocks it; a collinear candidate (cr = 0) skips
          ' this test and yields a zero-area triangle.
          If cr > 0 AndAlso sg * Triangulo.Lado(a, b, p) >= 0 AndAlso sg * Triangulo.Lado(b, c, p) >= 0 AndAlso sg * Triangulo.Lado(c, a, p) >= 0 Then oreja = False : Exit For
        Next
        If oreja Then
          nt += 1
          res(nt) = Triangulo.LlenaConVertices(a, b, c)
          idx.RemoveAt(k)
          ' Clearing degenerado sends the next search back to strictly convex corners.
          hecho = True : degenerado = False
          Exit For
        End If
      Next
      If Not hecho Then
        ' Two passes in a row without an ear end the triangulation, with the remaining vertex
        ' numbers in knots.
        If degenerado Then
          knots.Add("Polígono " & mvarNombre & ": no se encuentra oreja entre los vértices " & String.Join(",", idx))
          Return Nothing
        End If
        degenerado = True
      End If
    End While
    nt += 1
    ' Example: the unit square clips one ear, leaves three vertices and returns two triangles.
    res(nt) = Triangulo.LlenaConVertices(mvarV(idx(0)), mvarV(idx(1)), mvarV(idx(2)))
    Return res
  End Function

  Private Shared Function Igual(ByVal p As PointType, ByVal q As PointType) As Boolean
    ' Compares plan coordinates exactly; z is ignored.
    Return p.x = q.x AndAlso p.y = q.y
  End Function

  ''' <summary>Point in polygon, in plan (x, y), by ray crossing.</summary>
  Public Function InsidePol(ByVal p As PointType) As Boolean
    Dim dentro As Boolean = False
    ' Starting j at Nver pairs vertex 1 with the last one, closing the ring.
    Dim j As Integer = Nver
    For i As Integer = 1 To Nver
      Dim a As PointType = mvarV(i), b As PointType = mvarV(j)
      ' The first test makes b.y differ from a.y, so the division is never by zero; each edge
      ' crossed by a rightward ray from p flips dentro. Points on an edge can fall either way.
      If (a.y > p.y) <> (b.y > p.y) AndAlso p.x < (b.x - a.x) * (p.y - a.y) / (b.y - a.y) + a.x Then dentro = Not dentro
      j = i
    Next
    Return dentro
  End Function

  ''' <summary>Index (1..UBound) of the first polygon holding p; 0 when none (slot 0 is not tested).</summary>
  Public Shared Function InsideArrayOfPolygons(ByVal p As PointType, ByVal pols() As Poligono, ByVal flag As Boolean) As Integer
    If pols Is Nothing Then Return 0
    ' flag does not affect the result; Nothing entries are skipped and the lowest index holding p
    ' wins.
    For i As Integer = 1 To UBound(pols)
      If pols(i) IsNot Nothing AndAlso pols(i).InsidePol(p) Then Return i
    Next
    Return 0
  End Function
End Class
