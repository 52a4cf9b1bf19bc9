' Turns a shape record into weighted calculation points. Polygons are triangulated, and each
' triangle is split in four until the square root of its area falls below MaxSize. Polylines are
' bisected until each segment is shorter than MaxSize, and a point record gives one point of
' weight 1. Each point carries its piece's area or length, which is then divided by the record's
' total. Initialize must run first to set MaxSize; Subdivide then refills the array from index 1,
' leaving slot 0 unused.
Imports Crisis.Geometry

Public Structure PuntoDeCalculo
  Public Posicion As PointType
  ''' <summary>
  ''' Holds an area or length until Subdivide divides it by the record's total.
  ''' </summary>
  Public Peso As Double
  Public Sub New(ByVal newPos As PointType, ByVal newPeso As Double)
    Posicion = New PointType
    Posicion.IgualaCon(newPos)
    Peso = newPeso
  End Sub
  Public Sub New(ByVal newPoint As PuntoDeCalculo)
    Posicion = New PointType
    Posicion.IgualaCon(newPoint.Posicion)
    Peso = newPoint.Peso
  End Sub
End Structure

Partial Public Class ObjectSubdivision
  Public Point() As PuntoDeCalculo = New PuntoDeCalculo(0) {}
  Private MaxSize As Double
  ''' <summary>
  ''' Example: a triangle of area 100 with MaxSize 8 has size 10, so it is split, and each of the
  ''' four pieces is tested again; a piece under 8 adds its centroid weighted by its own area.
  ''' </summary>
  Private Sub DivRecNueva(ByVal T As Triangulo)
    Dim TEscogido(4) As Triangulo
    Dim Esquina As New PointType
    Dim Pc As New PointType
    Dim Area As Double = T.Area
    Dim Size As Single = CSng(Math.Sqrt(Area))
    If Size < MaxSize Then
      AddPoint(New PuntoDeCalculo(T.Centroide, Area))
    Else
      TEscogido = T.DivideEn4
      For I As Integer = 1 To 4
        DivRecNueva(TEscogido(I))
      Next I
    End If
  End Sub
  ''' <summary>
  ''' Recursion stops once a segment's geographic length is under MaxSize; the segment's midpoint is
  ''' then added, weighted by that length.
  ''' </summary>
  Private Sub DivLinNueva(ByRef P1 As PointType, ByVal P2 As PointType)
    Dim PPn As New PointType
    PPn = P1 + (P2 - P1) / 2
    Dim Dist As Single = 0
    Dim Longitud As Double = P2.DistGeo(P1, P2, Dist)
    If Longitud < MaxSize Then
      AddPoint(New PuntoDeCalculo(PPn, Longitud))
    Else
      DivLinNueva(P1, PPn)
      DivLinNueva(PPn, P2)
    End If
  End Sub
  Public Sub Initialize(ByVal newMaxSize As Double)
    ReDim Point(0)
    MaxSize = newMaxSize
  End Sub
  Public ReadOnly Property NumPoints() As Integer
    Get
      If Point Is Nothing Then Return 0
      ' Slot 0 is never filled, so the upper bound equals the number of stored points.
      Return UBound(Point)
    End Get
  End Property

  Public Sub Subdivide(ByVal Reg As ShapeRecord, Optional ByVal Ifile As Integer = 0)
    Dim Area, TotalArea As Double
    Dim Pc As New PointType
    Dim Esquina As New PointType
    Dim i As Integer
    Dim k As Integer
    Dim Knots As New ArrayList()
    ReDim Point(0)
    Select Case Reg.Shapetype
      Case TiposShape.Polygon, TiposShape.PolygonZ
        Dim Poly As Poligono
        Dim TList(0) As Triangulo
        TotalArea = 0
        For Parte As Integer = 1 To Reg.NumParts
          Dim NVerts As Integer = Reg.Part(Parte)
          ' The last stored vertex of each part is left out of the polygon.
          Poly = New Poligono(NVerts - 1)
          For I = 1 To NVerts - 1
            Poly.AddVertice(I, Reg.GetPoint(I, Parte))
          Next I
          Poly.PonSentido(TipoSentido.Positivo)
          Area = Poly.Area
          TotalArea = TotalArea + Area
          If Math.Sqrt(Area) > MaxSize Then
            TList = Poly.Triangulate(Knots)
            ' When triangulation reports knots, the whole part falls back to one centroid point
            ' with its full area, and the knots and vertices are written to file Ifile when one is
            ' given.
            If Knots.Count > 0 Then
              Me.AddPoint(New PuntoDeCalculo(Poly.Centroide, Area))
              If Ifile > 0 Then
                ' This part is for reporting errors 
                PrintLine(Ifile, "Error subdividiendo polígono")
                For i = 1 To Knots.Count
                  PrintLine(Ifile, Knots(i - 1).ToString)
                Next i
                PrintLine(Ifile, "Poligono sin KN")
                For I = 1 To Poly.Nver
                  PrintLine(Ifile, Poly.Vertice(I).x, Poly.Vertice(I).y)
                Next I
                ' End error report
              End If
            Else
              For I = 1 To UBound(TList)
                DivRecNueva(TList(I))
              Next I
            End If
          Else
            Me.AddPoint(New PuntoDeCalculo(Poly.Centroide, Area))
          End If
        Next Parte
        ' Example: two parts of area 30 and 10, both under the size limit, end with weights 0.75
        ' and 0.25.
        For I = 1 To Me.NumPoints
          Point(I).Peso = Point(I).Peso / TotalArea
        Next I
      Case TiposShape.Polyline, TiposShape.PolyLineZ
        For I = 1 To Reg.NumParts
          For K = 1 To Reg.Part(I) - 1
            Esquina = Reg.GetPoint(K, I)
            Dim Esquina2 As PointType = Reg.GetPoint(K + 1, I)
            DivLinNueva(Esquina, Esquina2)
          Next K
        Next I
        TotalArea = Reg.Area
        If TotalArea > 0 Then
          For I = 1 To Me.NumPoints
            Point(I).Peso = Point(I).Peso / TotalArea
          Next I
        Else
          ' With a zero total, only the first point is kept, and it gets weight 1.
          ReDim Preserve Point(1)
          Point(1).Peso = 1.0#
        End If
      Case TiposShape.Point, TiposShape.PointZ
        Me.AddPoint(New PuntoDeCalculo(Reg.GetPoint(1, 0), 1.0#))
    End Select
  End Sub

End Class
