' Axis-aligned box Xmin..Xmax, Ymin..Ymax; read and written in shapefile order.
<Serializable()> Public Class BoundingBox
  ''' <summary>
  ''' Nothing enforces Xmin &lt;= Xmax; IntersectWith can leave them reversed.
  ''' </summary>
  Public Xmin, Xmax, Ymin, Ymax As Double

  Public Sub New()
  End Sub
  Public Sub New(ByVal xmin As Double, ByVal xmax As Double, ByVal ymin As Double, ByVal ymax As Double)
    Me.Xmin = xmin : Me.Xmax = xmax : Me.Ymin = ymin : Me.Ymax = ymax
  End Sub

  Public Sub Iguala(ByVal b As BoundingBox)
    Xmin = b.Xmin : Xmax = b.Xmax : Ymin = b.Ymin : Ymax = b.Ymax
  End Sub

  ''' <summary>Reads Xmin, Ymin, Xmax, Ymax as little-endian doubles at the current position.</summary>
  Public Sub Lee(ByVal fs As FileStream)
    Dim b(31) As Byte
    ' A short read throws instead of leaving a box half updated from an incomplete record.
    If fs.Read(b, 0, 32) < 32 Then Throw New EndOfStreamException()
    ' The file order is Xmin, Ymin, Xmax, Ymax, unlike the constructor's xmin, xmax, ymin, ymax.
    Xmin = BitConverter.ToDouble(b, 0) : Ymin = BitConverter.ToDouble(b, 8)
    Xmax = BitConverter.ToDouble(b, 16) : Ymax = BitConverter.ToDouble(b, 24)
  End Sub

  Public Sub Escribe(ByVal fs As FileStream)
    ' Writes 32 bytes in the same order Lee reads them.
    For Each v As Double In New Double() {Xmin, Ymin, Xmax, Ymax}
      fs.Write(BitConverter.GetBytes(v), 0, 8)
    Next
  End Sub

  Public Sub Clear()
    Xmin = 0 : Xmax = 0 : Ymin = 0 : Ymax = 0
  End Sub

  Public Sub JoinWith(ByVal b As BoundingBox)
    ' Union; a box left at zeros by Clear pulls the origin into the result.
    Xmin = System.Math.Min(Xmin, b.Xmin) : Xmax = System.Math.Max(Xmax, b.Xmax)
    Ymin = System.Math.Min(Ymin, b.Ymin) : Ymax = System.Math.Max(Ymax, b.Ymax)
  End Sub

  Public Function Intersects(ByVal b As BoundingBox) As Boolean
    ' Touching edges count as intersecting, since the tests use <= and >=.
    Return b.Xmin <= Xmax AndAlso b.Xmax >= Xmin AndAlso b.Ymin <= Ymax AndAlso b.Ymax >= Ymin
  End Function

  Public Sub IntersectWith(ByVal b As BoundingBox)
    ' For disjoint boxes the result is reversed: [0,2] with [3,5] gives Xmin 3, Xmax 2, so test
    ' Intersects first.
    Xmin = System.Math.Max(Xmin, b.Xmin) : Xmax = System.Math.Min(Xmax, b.Xmax)
    Ymin = System.Math.Max(Ymin, b.Ymin) : Ymax = System.Math.Min(Ymax, b.Ymax)
  End Sub
End Class
