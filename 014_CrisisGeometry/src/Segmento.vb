' Segment from P1 to P2 (a Structure: callers use ReDim'd elements without New).
<Serializable()> Public Structure Segmento
  Public P1, P2 As PointType

  Public Sub New(ByVal p1 As PointType, ByVal p2 As PointType)
    Me.P1 = New PointType(p1) : Me.P2 = New PointType(p2)
  End Sub

  Public Shared Function DivideEn4(ByVal s As Segmento) As Segmento()
    Dim r(4) As Segmento
    Dim d As PointType = (s.P2 - s.P1) / 4
    For i As Integer = 1 To 4
      r(i) = New Segmento(s.P1 + d * (i - 1), s.P1 + d * i)
    Next
    Return r
  End Function

  Public Sub Iguala(ByVal s As Segmento)
    P1 = New PointType(s.P1) : P2 = New PointType(s.P2)
  End Sub

  ''' <summary>Length; with km = True the coordinates are degrees and the result is km.</summary>
  Public Function Length(Optional ByVal km As Boolean = False) As Double
    If km Then Return P2.KiloNormaliza(P1).Magnitud
    Return (P2 - P1).Magnitud
  End Function

  Public ReadOnly Property Centroide() As PointType
    Get
      Return (P1 + P2) / 2
    End Get
  End Property
End Structure
