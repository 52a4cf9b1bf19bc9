' Triangle with vertices 1..3.
<Serializable()> Public Class Triangulo
  Private mvarV(3) As PointType

  Public Sub New()
    For i As Integer = 1 To 3
      mvarV(i) = New PointType
    Next
  End Sub

  Public Shared Function LlenaConVertices(ByVal p1 As PointType, ByVal p2 As PointType, ByVal p3 As PointType) As Triangulo
    Dim t As New Triangulo
    t.mvarV(1).IgualaCon(p1) : t.mvarV(2).IgualaCon(p2) : t.mvarV(3).IgualaCon(p3)
    Return t
  End Function

  Public ReadOnly Property Vertice(ByVal i As Integer) As PointType
    Get
      Return mvarV(i)
    End Get
  End Property

  ''' <summary>Area of the triangle in space; with km = True the coordinates are degrees and the result is km².</summary>
  Public Function Area(Optional ByVal km As Boolean = False) As Double
    If km Then Return KiloNormalizaTriangulo(mvarV(1)).Area()
    Return (mvarV(2) - mvarV(1)).Cruz(mvarV(3) - mvarV(1)).Magnitud / 2
  End Function

  Public ReadOnly Property Centroide() As PointType
    Get
      Return (mvarV(1) + mvarV(2) + mvarV(3)) / 3
    End Get
  End Property

  ''' <summary>The four triangles (1..4) cut by the midpoints of the sides.</summary>
  Public Function DivideEn4() As Triangulo()
    Dim m12 As PointType = (mvarV(1) + mvarV(2)) / 2
    Dim m23 As PointType = (mvarV(2) + mvarV(3)) / 2
    Dim m31 As PointType = (mvarV(3) + mvarV(1)) / 2
    Return New Triangulo() {Nothing, LlenaConVertices(mvarV(1), m12, m31), LlenaConVertices(m12, mvarV(2), m23), _
                            LlenaConVertices(m31, m23, mvarV(3)), LlenaConVertices(m12, m23, m31)}
  End Function

  Public Sub Iguala(ByVal t As Triangulo)
    For i As Integer = 1 To 3
      mvarV(i).IgualaCon(t.mvarV(i))
    Next
  End Sub

  Public Function KiloNormalizaTriangulo(ByVal origen As PointType) As Triangulo
    Return LlenaConVertices(mvarV(1).KiloNormaliza(origen), mvarV(2).KiloNormaliza(origen), mvarV(3).KiloNormaliza(origen))
  End Function

  ''' <summary>True when the longest side is more than f times the height over it.</summary>
  Public Function IsSlender(ByVal f As Double) As Boolean
    Dim l As Double = System.Math.Max((mvarV(2) - mvarV(1)).Magnitud, System.Math.Max((mvarV(3) - mvarV(2)).Magnitud, (mvarV(1) - mvarV(3)).Magnitud))
    Dim a As Double = Area()
    If a <= 0 Then Return True
    Return l / (2 * a / l) > f
  End Function

  ''' <summary>Shortest distance from p to the triangle; nearest gets the closest point of it.</summary>
  Public Function MinDistToSite(ByVal p As PointType, ByRef nearest As PointType) As Double
    Dim n As PointType = (mvarV(2) - mvarV(1)).Cruz(mvarV(3) - mvarV(1)).Unitario
    Dim q As PointType = p - n * (p - mvarV(1)).Punto(n)
    If n.Magnitud > 0 AndAlso DentroEnPlano(q, n) Then
      nearest = q
      Return (p - q).Magnitud
    End If
    Dim best As Double = Double.MaxValue, c As PointType = Nothing
    For i As Integer = 1 To 3
      Dim d As Double = p.MinDistToSegment(New Segmento(mvarV(i), mvarV(i Mod 3 + 1)), c)
      If d < best Then best = d : nearest = c
    Next
    Return best
  End Function

  Private Function DentroEnPlano(ByVal q As PointType, ByVal n As PointType) As Boolean
    For i As Integer = 1 To 3
      Dim a As PointType = mvarV(i), b As PointType = mvarV(i Mod 3 + 1)
      If (b - a).Cruz(q - a).Punto(n) < 0 Then Return False
    Next
    Return True
  End Function

  ''' <summary>Unit axes of the triangle's plane: e1 along side 1-2, e2 in the plane, e3 normal (upwards), as Vertice(1..3).</summary>
  Public Function SacaVectoresUnitarios() As Triangulo
    Dim e1 As PointType = (mvarV(2) - mvarV(1)).Unitario
    Dim e3 As PointType = (mvarV(2) - mvarV(1)).Cruz(mvarV(3) - mvarV(1)).Unitario
    If e3.z < 0 Then e3 = e3 * -1
    Return LlenaConVertices(e1, e3.Cruz(e1), e3)
  End Function

  ''' <summary>Unit axes of the segment from vertex 1 to 2: e1 along it, e2 horizontal across it, e3 = e1 x e2.</summary>
  Public Function SacaVectoresSegmento() As Triangulo
    Dim e1 As PointType = (mvarV(2) - mvarV(1)).Unitario
    Dim e2 As PointType = New PointType(0, 0, 1).Cruz(e1).Unitario
    If e2.Magnitud = 0 Then e2 = New PointType(1, 0, 0)
    Return LlenaConVertices(e1, e2, e1.Cruz(e2))
  End Function

  ''' <summary>Inside or on the triangle, in plan (x, y).</summary>
  Public Function InsideTriangulo(ByVal p As PointType) As Boolean
    Dim s1 As Double = Lado(mvarV(1), mvarV(2), p), s2 As Double = Lado(mvarV(2), mvarV(3), p), s3 As Double = Lado(mvarV(3), mvarV(1), p)
    Return Not ((s1 < 0 OrElse s2 < 0 OrElse s3 < 0) AndAlso (s1 > 0 OrElse s2 > 0 OrElse s3 > 0))
  End Function

  Friend Shared Function Lado(ByVal a As PointType, ByVal b As PointType, ByVal p As PointType) As Double
    Return (b.x - a.x) * (p.y - a.y) - (b.y - a.y) * (p.x - a.x)
  End Function

  ''' <summary>z of the triangle's plane at (x, y).</summary>
  Public Function CalculaH(ByVal x As Double, ByVal y As Double) As Double
    Dim n As PointType = (mvarV(2) - mvarV(1)).Cruz(mvarV(3) - mvarV(1))
    If n.z = 0 Then Return mvarV(1).z
    Return mvarV(1).z - (n.x * (x - mvarV(1).x) + n.y * (y - mvarV(1).y)) / n.z
  End Function
End Class
