' Converts a polygon shapefile into GDI+ Region objects, one per part of each record, each paired
' with its own copy of that record's attribute row, so that a point can be looked up to find its
' attributes. CreaDeShape builds the instance, shifting every vertex by the shape's minimum corner
' and scaling it by the resolution. The query methods apply the same shift and scale to the point,
' then test the regions in stored order and stop at the first one that contains it. The region and
' record lists must stay aligned by index.
Option Explicit On 

Imports System.Collections
Imports System.Drawing

Imports Crisis.Geometry
Public Class claseRegion
    Private mvarResolucion As Integer
    Private mvarRegiones As ArrayList
    Private mvarRecDBF As ArrayList
    Private mvarXmin As Double
    Private mvarYmin As Double
    Private mvarIndiceCampoPreferido As Integer
    ''' <summary>
    ''' Returns Nothing, with a message in errores, when the shape is not a polygon type or lacks
    ''' the preferred field. A part that throws is skipped and reported while the build goes on, so
    ''' the result can hold fewer regions than there are parts.
    ''' </summary>
    Public Shared Function CreaDeShape(ByVal shapecompleto As Shape, _
                                        ByVal resolucion As Integer, _
                                        ByVal campoPreferido As String, _
                                        ByRef errores As ArrayList) As claseRegion
        errores = New ArrayList
        Select Case shapecompleto.ShapeType
            Case Shape.nCrisisShp.POLYGON, _
                Shape.nCrisisShp.POLYGON25D, _
                 Shape.nCrisisShp.POLYGONM
            Case Else
                errores.Add("El shape pasado no puede convertirse a esta clase")
                Return Nothing
        End Select

        Dim numRegistros As Integer = shapecompleto.NumRecords
        Dim bound As BoundingBox = shapecompleto.Bounds()
        Dim props As claseRegion = New claseRegion()
        props.mvarIndiceCampoPreferido = shapecompleto.GetFieldIndex(campoPreferido.Trim)

        ' A zero index is rejected along with negative ones.
        If props.mvarIndiceCampoPreferido <= 0 Then
            errores.Add("El shape no contiene el campo " & campoPreferido.Trim)
            Return Nothing
        End If

        props.mvarRegiones = New ArrayList
        props.mvarRecDBF = New ArrayList

        props.mvarXmin = bound.Xmin
        props.mvarYmin = bound.Ymin


        props.mvarResolucion = resolucion

        For h As Integer = 1 To numRegistros
            shapecompleto.LeeRecord(h)

            Dim numpartes As Integer = shapecompleto.RecordSHP.NumParts
            ' These arrays are filled from index 1, so slot 0 stays empty; only the first polygon
            ' of each part is used below.
            Dim geom(numpartes)() As Crisis.Geometry.Poligono
            For p As Integer = 1 To numpartes
                geom(p) = shapecompleto.ConvertToPolygons(h, p)
            Next
            Dim rn(numpartes)() As PointF
            For p As Integer = 1 To numpartes
                Try

                    Dim numVer As Integer = geom(p)(1).Nver
                    ReDim rn(p)(numVer - 1)
                    Dim ix As Integer = 0

                    ' Integer targets round the scaled coordinates. For example, x = 10.37 with
                    ' Xmin = 10 and resolution 10 gives 3.7, which rounds to 4. Such rounding can
                    ' make neighbouring vertices equal, and the check below drops those repeats.
                    Dim cx, cy As Integer

                    For v As Integer = 1 To numVer
                        cx = (geom(p)(1).Vertice(v).x - props.mvarXmin) * props.mvarResolucion
                        cy = (geom(p)(1).Vertice(v).y - props.mvarYmin) * props.mvarResolucion
                        If ix > 0 Then
                            If (cx <> rn(p)(ix - 1).X) Or (cy <> rn(p)(ix - 1).Y) Then
                                rn(p)(ix).X = cx
                                rn(p)(ix).Y = cy
                                ix += 1
                            End If
                        Else
                            rn(p)(ix).X = cx
                            rn(p)(ix).Y = cy

                            ix += 1
                        End If
                    Next
                    ' Shrinks the array to the vertices actually kept, cutting the slots left by
                    ' dropped duplicates.
                    ReDim Preserve rn(p)(ix - 1)

                    Dim rgn As Region
                    Using gp As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
                        gp.AddPolygon(rn(p))
                        rgn = New Region(gp)
                    End Using

                    ' The row is added right after its region inside the same Try, so a failure
                    ' adds neither and the indexes stay paired. A record with several parts
                    ' therefore gets one row per part.
                    Dim rd As DBFRecord = New DBFRecord()
                    rd.Iguala(shapecompleto.RecordDBF)
                    props.mvarRecDBF.Add(rd)
                    props.mvarRegiones.Add(rgn)
                Catch ex As Exception
                    errores.Add("No se pudo cargar la parte " & p & " del registro " & h & ": " & ex.Message)
                End Try
            Next

        Next
        Return props
    End Function
    Public Function SacaAtributo(ByVal Sitio As PointType) As DBFRecord
        Dim i As Integer = 0
        For Each region As Region In mvarRegiones
            ' The point is transformed as at build time but kept as Single and not rounded.
            ' Returns the first containing region's row, or Nothing when no region contains the
            ' point.
            If region.IsVisible(CSng(Sitio.x - mvarXmin) * mvarResolucion, CSng(Sitio.y - mvarYmin) * mvarResolucion) Then
                Dim rec As DBFRecord
                rec = mvarRecDBF.Item(i)

                Try
                    Return rec
                Catch ex As Exception
                    Throw New System.IndexOutOfRangeException("An attempt has been made to retrieve the value of an inexistent DB field")
                End Try
            End If

            i = i + 1
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Uses the same search as SacaAtributo but returns only the value of the field chosen in
    ''' CreaDeShape. A failing field lookup is rethrown as IndexOutOfRangeException.
    ''' </summary>
    Public Function SacaAtributoPreferido(ByVal Sitio As PointType) As Object
        Dim i As Integer = 0
        For Each region As Region In mvarRegiones
            If region.IsVisible(CSng(Sitio.x - mvarXmin) * mvarResolucion, CSng(Sitio.y - mvarYmin) * mvarResolucion) Then
                Dim rec As DBFRecord
                rec = mvarRecDBF.Item(i)

                Try
                    Return rec.Item(mvarIndiceCampoPreferido)
                Catch ex As Exception
                    Throw New System.IndexOutOfRangeException("An attempt has been made to retrieve the value of an inexistent DB field")
                End Try
            End If

            i = i + 1
        Next
        Return Nothing
    End Function
End Class
