' Splits a source region into small pieces around a site and keeps one focus per piece that lies
' within a distance limit. ObtieneFocos calls Initialize, then for each triangle or segment sets
' Plano and recurses. A piece is kept once it is far compared with its size, or already below the
' minimum size; otherwise it is split again. Each kept focus weighs its area, its length, or 1 for
' points, and is then divided by the region area.
Option Explicit On 
Imports Crisis.Geometry
Imports Crisis.GeneralClasses.Clases
Imports Crisis.GeneralFunctions.Enumerations

<System.CLSCompliant(True)> _
Public Class SubRecursiva

    Dim Sitio As New PointType
    ''' <summary>
    ''' Slot 0 stays unused, so foci occupy indices 1 to NumFocos.
    ''' </summary>
    Public Focos(0) As ParamJB
    Dim Plano As New Triangulo
    Dim DistMax, TamMin, FactMin As Double

    Private Sub DivRecNueva(ByVal T As Triangulo)
        Dim Dim1, Dim2, Dist, Fact, i As Double, P As PointType
        Dim Junk(4) As Triangulo, PAux As New PointType

        P = New PointType
        P.IgualaCon(T.Centroide)
        Dim1 = T.Area
        Dim2 = Math.Sqrt(Dim1)
        Dist = (Sitio - P).Magnitud
        ' Fact is distance over piece size; e.g. Dist 20 and area 16 give Dim2 4 and Fact 5, so
        ' with FactMin 3 the piece is kept.
        Fact = Dist / Dim2

        If Fact > FactMin Or Dim2 < TamMin Then
            If Dist < DistMax Then
                ' Exit Sub leaves only this call, so later sibling pieces still run but each stops
                ' here once the cap is reached.
                If NumFocos = RegionSismo.Max_Focos Then Exit Sub
                ' Dropping the point to the site's height makes Dim1 the horizontal distance.
                PAux = New PointType(P.x, P.y, Sitio.z)
                Dim1 = (Sitio - PAux).Magnitud
                ' The weight Dim2 * Dim2 equals the triangle area.
                AddFoco(New ParamJB(Plano, P, Dim1, Dist, 0, Dim2 * Dim2))
            End If
        Else
            Junk = T.DivideEn4
            For i = 1 To 4
                ' Only indices 1 to 4 of the DivideEn4 result are visited.
                DivRecNueva(Junk(i))
            Next i
        End If
    End Sub

#Region "Division lineal"

    Private Sub DivLinNueva(ByRef P1 As PointType, ByVal P2 As PointType)
        Dim Dim1, Dim2, Dist, Fact As Double, P As PointType
        Dim PAux As New PointType

        P = New PointType
        ' P is the segment midpoint; both halves are then refined separately.
        P = P1 + (P2 - P1) / 2
        Dist = (Sitio - P).Magnitud
        Dim2 = (P2 - P1).Magnitud
        Fact = Dist / Dim2

        If Fact > FactMin Or Dim2 < TamMin Then
            If Dist < DistMax Then
                If NumFocos = RegionSismo.Max_Focos Then Exit Sub
                PAux = New PointType(P.x, P.y, Sitio.z)
                Dim1 = (Sitio - PAux).Magnitud
                ' Here the weight is the segment length.
                AddFoco(New ParamJB(Plano, P, Dim1, Dist, 0, Dim2))
            End If
        Else
            DivLinNueva(P1, P)
            DivLinNueva(P, P2)
        End If
    End Sub

#End Region

#Region "Divisiones 3D"

    Public Sub Initialize(ByVal SiteKn As PointType, ByVal newDistMax As Double, ByVal newTamMin As Double, ByVal newFactMin As Double)
        Me.Sitio.IgualaCon(SiteKn)

        ' Resetting to one slot makes NumFocos 0.
        ReDim Focos(0)
        Me.Plano = New Triangulo

        Me.DistMax = newDistMax
        Me.TamMin = newTamMin
        Me.FactMin = newFactMin
    End Sub

    Private Sub AddFoco(ByVal newFoco As ParamJB)
        Dim I As Integer = NumFocos
        ReDim Preserve Focos(I + 1)
        Focos(I + 1) = New ParamJB
        Focos(I + 1).IgualaCon(newFoco)
    End Sub

    Public ReadOnly Property NumFocos() As Integer
        Get
            If Focos Is Nothing Then Return 0 Else Return UBound(Focos)
        End Get
    End Property

#End Region

#Region "Get and Set Foco from RegionSismo"

    Public Sub ObtieneFocos(ByVal Reg As RegionSismo, ByVal SitioActualKN As PointType, ByVal DistMax As Double, ByVal QMin As Double, ByVal TamMin As Double)
        Dim Dim1 As Double, Dim2 As Double, R As Double, i As Integer
        Dim PAux1 As PointType

        Initialize(SitioActualKN, DistMax, TamMin, QMin)

        Select Case Reg.TipoFuente
            Case TipoSource.Area
                ' An area region with Nver vertices is walked as Nver - 2 triangles, a line as
                ' Nver - 1 segments, and a point set as Nver points.
                For i = 1 To Reg.Vertices.Nver - 2
                    Plano.Iguala(Reg.TriKN(i).SacaVectoresUnitarios())
                    DivRecNueva(Reg.TriKN(i))
                Next
            Case TipoSource.Linea
                For i = 1 To Reg.Vertices.Nver - 1
                    Plano.Iguala(Reg.TriKN(i).SacaVectoresSegmento())

                    DivLinNueva(Reg.TriKN(i).Vertice(1), Reg.TriKN(i).Vertice(2))
                Next
            Case TipoSource.Puntual
                For i = 1 To Reg.Vertices.Nver
                    R = (Reg.TriKN(i).Vertice(1) - SitioActualKN).Magnitud
                    If R < DistMax Then
                        PAux1 = New PointType(Reg.TriKN(i).Vertice(1).x, Reg.TriKN(i).Vertice(1).y, SitioActualKN.z)
                        Dim1 = (SitioActualKN - PAux1).Magnitud
                        ' A point focus has no plane and a unit weight.
                        AddFoco(New ParamJB(New Triangulo, Reg.TriKN(i).Vertice(1), Dim1, R, 0, 1))
                    End If
                Next
        End Select

        Dim2 = Reg.Area()
        ' Dividing by the region area turns the weights into fractions of it.
        For i = 1 To Me.NumFocos()
            Focos(i).SetPeso(Focos(i).Peso / Dim2)
        Next
    End Sub

#End Region

End Class
