' Circumcircle and Delaunay triangulation of a point set (Bowyer-Watson).
Public Module Triangulacion
  ''' <summary>Centre (x0, y0) and radius r of the circle through three points; r = 1E20 when they are collinear.</summary>
  Public Sub Circum(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal x3 As Double, ByVal y3 As Double, _
                    ByRef x0 As Double, ByRef y0 As Double, ByRef r As Double)
    ' d is zero exactly when the points are collinear. Example: (0,0), (2,0), (0,2) give d = 8,
    ' centre (1, 1) and r = √2.
    Dim d As Double = 2 * (x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2))
    If d = 0 Then
      ' The huge radius puts every point inside, so Deldivide removes a collinear triangle
      ' whenever the next point is inserted.
      x0 = 0 : y0 = 0 : r = 1.0E+20
      Return
    End If
    Dim s1 As Double = x1 * x1 + y1 * y1, s2 As Double = x2 * x2 + y2 * y2, s3 As Double = x3 * x3 + y3 * y3
    x0 = (s1 * (y2 - y3) + s2 * (y3 - y1) + s3 * (y1 - y2)) / d
    y0 = (s1 * (x3 - x2) + s2 * (x1 - x3) + s3 * (x2 - x1)) / d
    r = System.Math.Sqrt((x1 - x0) ^ 2 + (y1 - y0) ^ 2)
  End Sub

  ''' <summary>Delaunay triangulation of the points Avert(1..n), whose coordinates are xy(1, Avert(i)), xy(2, Avert(i)).
  ''' Gives nt triangles with their point numbers in ixy3(1..3, 1..nt), counter-clockwise.</summary>
  Public Sub Deldivide(ByVal n As Short, ByVal Avert() As Short, ByVal xy(,) As Double, ByRef nt As Integer, ByRef ixy3(,) As Short)
    ' Local copies of the points sit at 1..n, and the three vertices of an enclosing triangle at
    ' n+1..n+3.
    Dim px(n + 3), py(n + 3) As Double
    Dim xmin As Double = Double.MaxValue, xmax As Double = Double.MinValue, ymin As Double = Double.MaxValue, ymax As Double = Double.MinValue
    For i As Integer = 1 To n
      px(i) = xy(1, Avert(i)) : py(i) = xy(2, Avert(i))
      xmin = System.Math.Min(xmin, px(i)) : xmax = System.Math.Max(xmax, px(i))
      ymin = System.Math.Min(ymin, py(i)) : ymax = System.Math.Max(ymax, py(i))
    Next
    ' Twenty times the larger span, at least 1, so the enclosing triangle holds every point with
    ' margin; a 10 by 4 spread gives dm = 200.
    Dim dm As Double = System.Math.Max(System.Math.Max(xmax - xmin, ymax - ymin), 1.0) * 20
    Dim cx As Double = (xmin + xmax) / 2, cy As Double = (ymin + ymax) / 2
    px(n + 1) = cx - dm : py(n + 1) = cy - dm
    px(n + 2) = cx + dm : py(n + 2) = cy - dm
    px(n + 3) = cx : py(n + 3) = cy + dm
    Dim tris As New List(Of Integer())
    tris.Add(New Integer() {n + 1, n + 2, n + 3})
    For i As Integer = 1 To n
      Dim malos As New List(Of Integer())
      For Each t As Integer() In tris
        Dim x0, y0, r As Double
        Circum(px(t(0)), py(t(0)), px(t(1)), py(t(1)), px(t(2)), py(t(2)), x0, y0, r)
        ' A bad triangle has the new point strictly inside its circumcircle; the 1E-12 shrink
        ' keeps points lying on the circle from counting.
        If (px(i) - x0) ^ 2 + (py(i) - y0) ^ 2 < r * r * (1 - 1.0E-12) Then malos.Add(t)
      Next
      Dim bordes As New List(Of Integer())
      For Each t As Integer() In malos
        For k As Integer = 0 To 2
          Dim a As Integer = t(k), b As Integer = t((k + 1) Mod 3)
          Dim compartido As Boolean = False
          For Each u As Integer() In malos
            ' An edge is shared when another bad triangle holds both of its ends; only unshared
            ' edges bound the cavity.
            If u IsNot t AndAlso Array.IndexOf(u, a) >= 0 AndAlso Array.IndexOf(u, b) >= 0 Then compartido = True : Exit For
          Next
          If Not compartido Then bordes.Add(New Integer() {a, b})
        Next
      Next
      For Each t As Integer() In malos
        ' Removal is by array reference, so exactly the objects collected above are dropped.
        tris.Remove(t)
      Next
      For Each e As Integer() In bordes
        ' Each cavity edge joined to the new point gives one new triangle.
        tris.Add(New Integer() {e(0), e(1), i})
      Next
    Next
    nt = 0
    For Each t As Integer() In tris
      ' Triangles using an enclosing vertex are dropped.
      If t(0) > n OrElse t(1) > n OrElse t(2) > n Then Continue For
      nt += 1
      ' ixy3 must already exist with a first dimension up to 3; it only grows, so entries past nt
      ' can remain from earlier use.
      If nt > ixy3.GetUpperBound(1) Then ReDim Preserve ixy3(3, nt)
      ' A negative cross product means clockwise order, so vertices 2 and 3 are swapped; the
      ' numbers are mapped back through Avert.
      Dim sentido As Double = (px(t(1)) - px(t(0))) * (py(t(2)) - py(t(0))) - (py(t(1)) - py(t(0))) * (px(t(2)) - px(t(0)))
      ixy3(1, nt) = Avert(t(0))
      ixy3(2, nt) = Avert(If(sentido < 0, t(2), t(1)))
      ixy3(3, nt) = Avert(If(sentido < 0, t(1), t(2)))
    Next
  End Sub
End Module
