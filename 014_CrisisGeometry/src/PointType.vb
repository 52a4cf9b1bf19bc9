' Point or vector in space (x, y, z) with the geographic helpers the callers use.
<Serializable()> Public Class PointType
  Public x, y, z As Double
  ''' <summary>
  ''' Kilometres per degree of arc on a sphere of radius 6371 km, about 111.19.
  ''' </summary>
  Friend Const KmPorGrado As Double = 6371.0 * System.Math.PI / 180.0

  Public Sub New()
  End Sub
  Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Me.x = x : Me.y = y : Me.z = z
  End Sub
  Public Sub New(ByVal p As PointType)
    IgualaCon(p)
  End Sub

  Public Sub IgualaCon(ByVal p As PointType)
    x = p.x : y = p.y : z = p.z
  End Sub

  ''' <summary>Vector from origen to Me, degrees of longitude/latitude turned into km at the latitude of origen.</summary>
  Public Function KiloNormaliza(ByVal origen As PointType) As PointType
    ' x is taken as longitude and y as latitude, and an east-west degree shrinks with
    ' cos(latitude); origin (0, 60) and Me (1, 60) give about (55.6, 0, 0) km. z is only
    ' differenced, not scaled.
    Return New PointType((x - origen.x) * KmPorGrado * System.Math.Cos(origen.y * System.Math.PI / 180.0), (y - origen.y) * KmPorGrado, z - origen.z)
  End Function

  ''' <summary>Great-circle distance in km to p (coordinates in degrees).</summary>
  Public Function DistGeo(ByVal p As PointType) As Double
    Dim f1 As Double = y * System.Math.PI / 180.0, f2 As Double = p.y * System.Math.PI / 180.0
    Dim df As Double = f2 - f1, dl As Double = (p.x - x) * System.Math.PI / 180.0
    ' Haversine term; from (0, 0) to (1, 0) the result is about 111.19 km.
    Dim a As Double = System.Math.Sin(df / 2) ^ 2 + System.Math.Cos(f1) * System.Math.Cos(f2) * System.Math.Sin(dl / 2) ^ 2
    ' Min keeps rounding from pushing the square root above 1, where Asin would give NaN.
    Return 2.0 * 6371.0 * System.Math.Asin(System.Math.Min(1.0, System.Math.Sqrt(a)))
  End Function

  ''' <summary>Great-circle distance in km between p1 and p2, also left in d.</summary>
  Public Function DistGeo(ByVal p1 As PointType, ByVal p2 As PointType, ByRef d As Single) As Double
    ' The instance's own fields are not used; d receives a single-precision copy of the result.
    Dim r As Double = p1.DistGeo(p2)
    d = CSng(r)
    Return r
  End Function

  Public Function Magnitud() As Double
    Return System.Math.Sqrt(x * x + y * y + z * z)
  End Function

  Friend Function Punto(ByVal p As PointType) As Double
    Return x * p.x + y * p.y + z * p.z
  End Function

  Friend Function Cruz(ByVal p As PointType) As PointType
    Return New PointType(y * p.z - z * p.y, z * p.x - x * p.z, x * p.y - y * p.x)
  End Function

  Friend Function Unitario() As PointType
    Dim m As Double = Magnitud()
    ' A zero vector comes back as a copy of itself instead of dividing by zero into NaN
    ' components.
    If m = 0 Then Return New PointType(Me)
    Return Me / m
  End Function

  ''' <summary>Coordinates of Me in the axes e1, e2, e3.</summary>
  Public Function Rota(ByVal e1 As PointType, ByVal e2 As PointType, ByVal e3 As PointType) As PointType
    ' Dot products with the axes; they are rotated coordinates only when e1, e2, e3 are
    ' orthonormal, and AntiRota undoes them under the same condition.
    Return New PointType(Punto(e1), Punto(e2), Punto(e3))
  End Function

  ''' <summary>Inverse of Rota: Me holds coordinates in e1, e2, e3.</summary>
  Public Function AntiRota(ByVal e1 As PointType, ByVal e2 As PointType, ByVal e3 As PointType) As PointType
    Return e1 * x + e2 * y + e3 * z
  End Function

  Public Function MinDistToSegment(ByVal s As Segmento, ByRef nearest As PointType) As Double
    Dim d As PointType = s.P2 - s.P1
    Dim l2 As Double = d.Punto(d)
    Dim t As Double = 0
    ' t is the projection parameter clamped to [0, 1] so the nearest point stays on the segment; a
    ' zero-length segment keeps t = 0 and answers with P1. Example: P1 (0,0,0), P2 (2,0,0), Me
    ' (3,1,0) gives t = 1.5 clamped to 1, nearest (2,0,0), distance 1.
    If l2 > 0 Then t = System.Math.Max(0.0, System.Math.Min(1.0, (Me - s.P1).Punto(d) / l2))
    nearest = s.P1 + d * t
    Return (Me - nearest).Magnitud
  End Function

  Public Shared Operator +(ByVal a As PointType, ByVal b As PointType) As PointType
    Return New PointType(a.x + b.x, a.y + b.y, a.z + b.z)
  End Operator
  Public Shared Operator -(ByVal a As PointType, ByVal b As PointType) As PointType
    Return New PointType(a.x - b.x, a.y - b.y, a.z - b.z)
  End Operator
  Public Shared Operator *(ByVal a As PointType, ByVal f As Double) As PointType
    Return New PointType(a.x * f, a.y * f, a.z * f)
  End Operator
  Public Shared Operator /(ByVal a As PointType, ByVal f As Double) As PointType
    Return New PointType(a.x / f, a.y / f, a.z / f)
  End Operator

  Public Overrides Function ToString() As String
    ' Invariant culture keeps the decimal point independent of the machine's locale.
    Return x.ToString(Globalization.CultureInfo.InvariantCulture) & " " & y.ToString(Globalization.CultureInfo.InvariantCulture) & " " & z.ToString(Globalization.CultureInfo.InvariantCulture)
  End Function
End Class
