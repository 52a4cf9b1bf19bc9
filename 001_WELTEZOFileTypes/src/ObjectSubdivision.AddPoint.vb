' The rest of the Partial class ObjectSubdivision: appending calculation points.
Partial Public Class ObjectSubdivision
  Public Sub AddPoint(ByVal p As PuntoDeCalculo)
    ReDim Preserve Point(NumPoints + 1)
    Point(NumPoints) = New PuntoDeCalculo(p)
  End Sub
End Class
