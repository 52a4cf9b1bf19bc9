' Draws plots and maps into the bitmap BM by mapping a logical (world) rectangle onto a pixel
' rectangle whose origin is always (0,0). The constructor fixes both rectangles, PonEscalaLogica
' can later replace the logical one, and each drawing method converts its inputs through LogToPix,
' LogToPixX/Y or PixToLogX/Y before painting with GDI+. Grid rasters (DibujaGRN, DibujaModTopo)
' work per pixel, going from pixel back to logical coordinates and asking the grid for a value.
' Vectors, polygons, shapes and text go from logical to pixel coordinates. GrafGral ties three
' instances together, this one for the plot and two strips for axis labels, by giving them the
' same logical window so labels line up with grid lines. Some methods create BM on first use,
' while others return early or need a bitmap that already exists, so call order matters.
Imports System.Drawing
Imports System.Windows.Forms
Imports Crisis.Geometry
Imports WELTEZO.FileTypes

'''<summary>
'''Class GraficaWELTEZO
'''</summary>
<Serializable(), CLSCompliant(True)> _
Public Class GraficaWELTEZO

#Region "PRIVATE Variables"
''' <summary>
''' Logical window: PonEscalaLogica stores the largest y in Top and the smallest in Bottom, so
''' Height is negative and y grows upward on screen.
''' </summary>
Private mvarEscLogica As RectangleF 'local copy
''' <summary>
''' Pixel rectangle, set only in the constructor with Left = Top = 0.
''' </summary>
Private mvarEscPixels As Rectangle  'local copy
Private mvarBackColor As Color      'local copy
Private mvarFont As Font            'local copy
''' <summary>
''' Black brush used by DibujaLetrero for all text.
''' </summary>
Private mvarBrush As Brush          'local copy
''' <summary>
''' Shared drawing target; DibujaGRN, DibujaGRNCuadros and DibujaModTopo create it at the pixel size
''' when it is Nothing, DibujaPoligono/DibujaPoligonoArray/ClearBM exit without it, and the rest use
''' it directly.
''' </summary>
Public BM As Bitmap             'Bitmap de la gráfica
#End Region


#Region "PUBLIC Properties"
Public ReadOnly Property EscalaLogica() As RectangleF
    Get
        Return mvarEscLogica
    End Get
End Property
Public ReadOnly Property EscalaPixels() As Rectangle
    Get
        Return mvarEscPixels
    End Get
End Property

Public Property BackColor() As Color
    Get
        Return mvarBackColor
    End Get
    Set(ByVal Value As Color)
        mvarBackColor = Value
    End Set
End Property
Public ReadOnly Property Font() As Font
    Get
        Font = mvarFont
    End Get
End Property
#End Region


''' <summary>
''' BM is not created here; the zoom box becomes the logical window through PonEscalaLogica, and the
''' pixel window starts at (0,0) with the given size.
''' </summary>
Public Sub New(ByVal zoom As BoundingBox, ByVal width As Integer, ByVal height As Integer, ByVal back As Color, ByVal font As Font)
    PonEscalaLogica(zoom.Xmin, zoom.Xmax, zoom.Ymin, zoom.Ymax)
    mvarEscPixels = New Rectangle(0, 0, width, height)
    mvarBackColor = back
    mvarFont = font
    mvarBrush = New SolidBrush(Color.Black)
End Sub

#Region "PUBLIC Subs"
''' <summary>
''' Walks every pixel, converts it to logical coordinates, and colours it only when that point lies
''' inside the grid, so pixels outside the grid keep whatever BM already holds.
''' </summary>
Public Sub DibujaGRN(ByVal malla As ModGRN, ByVal colStruc As ColorStructure, Optional ByVal blending As Byte = 0)
    Dim p1 As New PointType
    Dim col, colpix As Color
    Dim iR, iG, iB As Integer
    Dim Z As Double

    If BM Is Nothing Then
        BM = New Bitmap(EscalaPixels.Width, EscalaPixels.Height)
    End If

    For X_ As Integer = 0 To EscalaPixels.Width - 1
        For Y_ As Integer = 0 To EscalaPixels.Height - 1
            p1.x = PixToLogX(X_) : p1.y = PixToLogY(Y_)
            If malla.InsideGrid(p1) Then
                ' Interpolation mode 3 of TipoInterpolacion is requested for each sampled point.
                Z = malla.GetZValue(p1, CType(3, TipoInterpolacion))
                col = colStruc.GetColor(Z, malla.Zhi, malla.Zlo)
                ' Blending is a 0–255 weight for the new colour against the pixel already in BM; 0
                ' overwrites outright.
                If blending > 0 Then
                    colpix = BM.GetPixel(X_, Y_)
                    ' Integer weighted average per channel, e.g. blending 128, new R 255, old R 0
                    ' gives 255*128\255 + 0 = 128.
                    iR = (CInt(col.R) * blending \ 255) + (CInt(colpix.R) * (255 - blending) \ 255)
                    iG = (CInt(col.G) * blending \ 255) + (CInt(colpix.G) * (255 - blending) \ 255)
                    iB = (CInt(col.B) * blending \ 255) + (CInt(colpix.B) * (255 - blending) \ 255)
                    col = Color.FromArgb(col.A, iR, iG, iB)
                End If
                BM.SetPixel(X_, Y_, col)
            End If
        Next Y_
    Next X_

End Sub


''' <summary>
''' Paints one filled rectangle per grid cell, coloured by the Z of the cell's corner node, then
''' optionally adds dashed reference lines and axis numbers.
''' </summary>
Public Sub DibujaGRNCuadros(ByVal grd As ModGRN, ByVal colStruc As ColorStructure, ByVal drawLines As Boolean, ByVal drawNumbers As Boolean, ByVal xLabel As String, ByVal yLabel As String)
    Dim p1, p2 As PointType
    Dim col As Color
    Dim Z As Double
    Dim k As Integer

    If BM Is Nothing Then
        BM = New Bitmap(EscalaPixels.Width, EscalaPixels.Height)
    End If

    ' Loops stop at Nx-1 and Ny-1 because node (i, j) plus Dx, Dy gives the far corner, so the
    ' last row and column of nodes are only used as far corners.
    For i As Integer = 1 To grd.Nx - 1
        For j As Integer = 1 To grd.Ny - 1
            p1 = grd.GetCoordinates(i, j)
            p2 = New PointType(p1.x + grd.Dx, p1.y + grd.Dy, 0)

            Z = CType(grd.GetZ(i, j), Double)
            col = colStruc.GetColor(Z, grd.Zhi, grd.Zlo)

            DibujaRectangulo(p1.x, p1.y, p2.x, p2.y, col)
        Next j
    Next i

    If drawLines Then
        DibujaLineasDeReferencia(grd.Xlo, grd.Xhi, grd.Nx, grd.Ylo, grd.Yhi, grd.Ny)
    End If

    ' Labels skip node 1 and node Nx/Ny, so only interior grid positions get numbers.
    If drawNumbers Then
        'Se dibuja en la parte inferior de la gráfica
        For k = 2 To grd.Nx - 1
            p1 = grd.GetCoordinates(k, 1)
            Dim text As String = Format(p1.x, "0")
            Dim w As Double = SacaAnchoTexto(text)
            Dim h As Double = SacaAlturaTexto(text)
            Dim x As Integer = LogToPixX(p1.x)

            ' Centres the x label on the node's pixel column and sits it on the bottom edge of the
            ' bitmap.
            DibujaLetrero(text, x - w / 2, EscalaPixels.Height - h)
        Next k
        'Se dibuja en el margen izquierdo de la gráfica
        For k = 2 To grd.Ny - 1
            p1 = grd.GetCoordinates(1, k)
            Dim text As String = Format(p1.y, "0.00")
            Dim w As Double = SacaAnchoTexto(text)
            Dim h As Double = SacaAlturaTexto(text)
            Dim y As Integer = LogToPixY(p1.y)

            ' Y labels start 2 pixels from the left edge and are centred vertically on the node's
            ' pixel row.
            DibujaLetrero(text, 2, y - h / 2)
        Next k
    End If
End Sub


''' <summary>
''' Normalises Z to 0–1 within Zmin..Zmax, finds the scale interval holding it in ZArr, and
''' interpolates each RGB channel linearly between the two colour rows bounding that interval.
''' </summary>
Public Function SacaColor(ByVal Z As Double, ByVal Zmax As Double, ByVal Zmin As Double) As Drawing.Color 'Saca un color según los valores Zmin, Zmax, Z de un espectro de siete colores, asignado en una escala no lineal, con interpolaciones lineales
    Dim Alpha, deltaAlpha_, B, deltaB, G, deltaG As Double ' variables del Color en 3D
    Dim R1, G1, B1, A1 As Byte 'Componentes del color
    Dim i, NCtr As Integer 'Contadores

    ' Rows 1–6 are colour stops matched to ZArr(1..6); column 1 feeds red, 2 green and 3 blue. Row
    ' 0 and column 0 are never read.
    Dim colArr(,) As Integer = {{0, 0, 0, 0}, _
                                {0, 255, 255, 255}, _
                                {0, 0, 200, 200}, _
                                {0, 0, 128, 64}, _
                                {0, 255, 255, 0}, _
                                {0, 255, 128, 0}, _
                                {0, 255, 0, 0}}
    Dim ZArr() As Double

    ' Every returned colour has the same alpha, whatever Z is.
    A1 = 200 'Alpha blending

    'Establecemos la escala Zmin, Zmax  LINEAL
    If Zmin = Zmax Then Zmax = Zmin + 1
    ReDim ZArr(6) 'se trabaja con menos indices
    ' Breakpoints are uneven, so equal steps of Z do not give equal colour changes.
    ZArr(1) = 0 : ZArr(2) = 0.1 : ZArr(3) = 0.3 : ZArr(4) = 0.6 : ZArr(5) = 0.8 : ZArr(6) = 1
    NCtr = 5 'Número de divisiones de la escala

    'Normalizamos Z*
    Z = (Z - Zmin) / (Zmax - Zmin)
    ' Values outside the range are clamped, so they take the end colours.
    If Z < 0 Then Z = 0
    If Z > 1 Then Z = 1

    'Hallamos el intervalo en que se encuentra
    For i = 2 To NCtr + 1
        If Z <= ZArr(i) Then Exit For
    Next i

    'HACEMOS INTERPOLACION LINEAL DEL COLOR
    'Encubrimos el color al extremo inferior
    deltaAlpha_ = (colArr(i, 1) - colArr(i - 1, 1)) / (ZArr(i) - ZArr(i - 1))
    deltaG = (colArr(i, 2) - colArr(i - 1, 2)) / (ZArr(i) - ZArr(i - 1))
    deltaB = (colArr(i, 3) - colArr(i - 1, 3)) / (ZArr(i) - ZArr(i - 1))

    ' Assigning the Double result to a Byte rounds it to the nearest integer.
    R1 = colArr(i - 1, 1) + ((deltaAlpha_) * (Z - ZArr(i - 1)))
    G1 = colArr(i - 1, 2) + ((deltaG) * (Z - ZArr(i - 1)))
    B1 = colArr(i - 1, 3) + ((deltaB) * (Z - ZArr(i - 1)))

    Return Color.FromArgb(A1, R1, G1, B1)

End Function

''' <summary>
''' Sets the picture box image and also paints BM at once through a temporary Graphics, which is
''' disposed afterwards.
''' </summary>
Public Sub DibujaAPictureBox(ByVal P As PictureBox)
    Dim g1 As Graphics = P.CreateGraphics() 'g1 es la picturebox
    P.Image = BM 'Para que salga en blanco cuando se está pulsando
    g1.DrawImage(BM, 0, 0) 'Para que salga en blanco cuando se está pulsando
    g1.Dispose()
End Sub


'''<summary>
'''Dibuja un triángulo en la escala lógica
'''</summary>
Public Sub DibujaTriangulo(ByVal Tr As Triangulo, ByVal ColorFrontera As Color, ByVal Ancho As Short)
    ' Vertices are read as Vertice(1) to Vertice(3), and the three edges close the outline.
    Dim Pluma As New Pen(ColorFrontera) : Pluma.Width = CType(Ancho, Single)
    Dim g1 As Graphics = Graphics.FromImage(BM)
    Dim p0, pf1, pf2 As Point
    p0 = LogToPix(Tr.Vertice(1).x, Tr.Vertice(1).y)
    pf1 = LogToPix(Tr.Vertice(2).x, Tr.Vertice(2).y)
    pf2 = LogToPix(Tr.Vertice(3).x, Tr.Vertice(3).y)
    g1.DrawLine(Pluma, p0, pf1)
    g1.DrawLine(Pluma, pf1, pf2)
    g1.DrawLine(Pluma, pf2, p0)
End Sub


'''<summary>
'''Dibuja una polilínea en la escala lógica
'''</summary>
Public Sub DibujaPolilinea(ByVal X() As Double, ByVal Y() As Double, ByVal N As Integer, ByVal ColorFrontera As Color, _
                           ByVal Ancho As Short)
    ' X and Y are read from index 1 to N; index 0 is not used.
    Dim Pluma As New Pen(ColorFrontera)

    If N < 2 Then Exit Sub 'Se requieren cuando menos 2 puntos

    Pluma.Width = CType(Ancho, Single)
    Dim g1 As Graphics = Graphics.FromImage(BM)
    Dim pi, pf As Point
    pi = LogToPix(X(1), Y(1))
    For K As Integer = 2 To N
        pf = LogToPix(X(K), Y(K))
        g1.DrawLine(Pluma, pi, pf)
        ' The end point becomes the start of the next segment, so the segments chain into one
        ' line.
        pi.X = pf.X : pi.Y = pf.Y
    Next K
End Sub


'''<summary>
'''Dibuja un Shape de líneas en la contenedora
'''</summary>
Public Sub DibujaShape(ByVal Sh As Shape, ByVal pluma As Pen)
    ' Every DelayK records the shared Refresca event is raised so listeners can update during long
    ' drawings.
    Const DelayK As Integer = 500
    Dim p1, p2 As PointType
    Dim pa, pb As Point
    Dim g1 As Graphics

    g1 = System.Drawing.Graphics.FromImage(BM) 'Hacemos el dibujo en bitmap
    Select Case Sh.ShapeType
        ' All four line-type kinds are drawn the same way, as segments along each part; polygons
        ' are outlined but not filled.
        Case TiposShape.PolyLine, TiposShape.Polygon, TiposShape.PolyLineZ, TiposShape.PolygonZ 'Líneas
            For i As Integer = 1 To Sh.NumRecords
                ' Loads record i into Sh.RecordSHP, which the following GetPoint and NumParts
                ' calls read.
                Sh.LeeRecordSHP(i) 'i = RecNumber
                For iPart As Integer = 1 To Sh.RecordSHP.NumParts
                    'Ponemos el punto inicial de cada parte
                    p1 = Sh.RecordSHP.GetPoint(1, iPart)
                    pa = LogToPix(p1.x, p1.y)
                    For iPtOfPart As Integer = 1 To Sh.RecordSHP.NumPointsOfPart(iPart)
                        'Obtenemos el siguiente punto
                        p2 = Sh.RecordSHP.GetPoint(iPtOfPart, iPart)
                        pb = LogToPix(p2.x, p2.y)
                        'Dibujamos la línea
                        If DentroCuadro(p1, EscalaLogica) Or DentroCuadro(p2, EscalaLogica) Then
                            g1.DrawLine(pluma, pa.X, pa.Y, pb.X, pb.Y)
                        End If
                        p1.IgualaCon(p2)
                        pa.X = pb.X : pa.Y = pb.Y
                    Next iPtOfPart
                Next iPart
                If i Mod DelayK = 0 Then
                    'Delay si es necesario
                    RaiseEvent Refresca()
                End If
            Next i
        Case TiposShape.Point 'Puntos
            For i As Integer = 1 To Sh.NumRecords
                Sh.LeeRecordSHP(i) 'i = recnumber
                ' Point records are read with part index 0.
                p1 = Sh.RecordSHP.GetPoint(1, 0)
                If DentroCuadro(p1, EscalaLogica) Then
                    pa = LogToPix(p1.x, p1.y)
                    ' Each point is a 2×2 pixel ellipse whose top-left corner is at the point.
                    g1.DrawEllipse(pluma, pa.X, pa.Y, 2, 2)
                    ' Here the Refresca check sits inside the visibility test, so it fires only
                    ' when record number i is a multiple of 500 and visible.
                    If i Mod DelayK = 0 Then
                        'Delay si es necesario
                        RaiseEvent Refresca()
                    End If
                End If
            Next i
    End Select
End Sub


''' <summary>
''' Product test: (P.x-Left)*(P.x-Right) is zero or negative exactly when P.x lies between the two
''' edges, whatever their order, so it works with the negative-height logical window. Example: Top
''' 10, Bottom 0, y 4 gives (4-10)*(4-0) = -24, inside.
''' </summary>
Public Shared Function DentroCuadro(ByVal P As PointType, ByVal Cuadro As RectangleF) As Boolean
    'Determina si P está dentro de Cuadro (margen inclusive)
    If (P.x - Cuadro.Left) * (P.x - Cuadro.Right) > 0 Then Return False
    If (P.y - Cuadro.Top) * (P.y - Cuadro.Bottom) > 0 Then Return False
    Return True
End Function

Public Sub PonEscalaLogica(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double)
    ' Top receives y2 (the maximum) and Bottom y1 (the minimum), which makes Height negative and
    ' flips y in every conversion.
    mvarEscLogica = RectangleF.FromLTRB(CType(x1, Single), CType(y2, Single), CType(x2, Single), CType(y1, Single))
End Sub

''' <summary>
''' x and y are read from index 1 to N into the zero-based vertex array.
''' </summary>
Public Sub DibujaPoligonoArray(ByVal x() As Double, ByVal y() As Double, ByVal N As Integer, ByVal ColorFrontera As Color, _
                 ByVal ColorRelleno As Color, ByVal Ancho As Short, ByVal Hatch As Boolean, ByVal Relleno As Boolean)
    Dim Pluma As Pen
    Dim k As Integer
    Dim vertice() As Point

    ' Returns without drawing when no bitmap exists; it does not create one.
    If BM Is Nothing Then Exit Sub

    Pluma = New Pen(ColorFrontera)
    ReDim vertice(N - 1)

    Pluma.Width = CType(Ancho, Single)
    Dim g1 As Graphics = Graphics.FromImage(BM)
    For k = 1 To N
        vertice(k - 1) = LogToPix(x(k), y(k)) 'pasamos los puntos a pixels
    Next k
    If Relleno Then
        ' The fill uses the fill colour at alpha 20, so underlying pixels show through.
        Dim col As Color = Color.FromArgb(20, ColorRelleno.R, ColorRelleno.G, ColorRelleno.B)
        If Hatch Then
            ' Hatch style: DottedGrid dots in the fill colour over the translucent background
            ' colour.
            Dim hatch1 As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedGrid, ColorRelleno, col)
            g1.FillPolygon(hatch1, vertice, Drawing.Drawing2D.FillMode.Winding) 'Rellenamos el polígono
        Else
            Dim br As New SolidBrush(col)
            g1.FillPolygon(br, vertice, Drawing.Drawing2D.FillMode.Winding)
        End If
    End If
    ' The outline is drawn after any fill so it stays on top.
    g1.DrawPolygon(Pluma, vertice)

End Sub

'''<summary>
'''Dibuja un polígono en la escala lógica
'''</summary>
Public Sub DibujaPoligono(ByVal Poli As Poligono, ByVal ColorFrontera As Color, ByVal ColorRelleno As Color, _
                          ByVal Ancho As Short, ByVal Hatch As Boolean, ByVal Relleno As Boolean)
    Dim Pluma As Pen
    Dim k As Integer
    Dim vertice() As Point

    If BM Is Nothing Then Exit Sub

    Pluma = New Pen(ColorFrontera)
    ReDim vertice(Poli.Nver - 1)

    Pluma.Width = CType(Ancho, Single)
    Dim g1 As Graphics = Graphics.FromImage(BM)
    For k = 1 To Poli.Nver
        vertice(k - 1) = LogToPix(Poli.Vertice(k).x, Poli.Vertice(k).y) 'pasamos los puntos a pixels
    Next k
    If Relleno Then
        Dim col As Color = Color.FromArgb(20, ColorRelleno.R, ColorRelleno.G, ColorRelleno.B)
        If Hatch Then
            Dim hatch1 As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedGrid, ColorRelleno, col)
            g1.FillPolygon(hatch1, vertice, Drawing.Drawing2D.FillMode.Winding) 'Rellenamos el polígono
        Else
            Dim br As New SolidBrush(col)
            g1.FillPolygon(br, vertice, Drawing.Drawing2D.FillMode.Winding)
        End If
    End If
    g1.DrawPolygon(Pluma, vertice)

End Sub

'''<summary>
'''Dibuja una malla dentro de EscalaLogica
'''</summary>
Public Sub DibujaModTopo(ByVal topo As ModTopo, ByVal cl As ColorStructure)
    Dim A(,) As Double
    Dim p1 As New PointType
    Dim Z, Zmax, Zmin As Double
    Dim Col As Color

    If BM Is Nothing Then
        BM = New Bitmap(EscalaPixels.Width, EscalaPixels.Height)
    End If

    ' VB upper bounds make A one element larger in each direction than the loops use.
    ReDim A(EscalaPixels.Width, EscalaPixels.Height)
    ' Sentinels; if no pixel yields a valid value they stay as they are and reach GetColor
    ' unchanged.
    Zmax = -1.0E+20
    Zmin = +1.0E+20
    For I As Integer = 0 To EscalaPixels.Width - 1
        p1.x = PixToLogX(I)
        For J As Integer = 0 To EscalaPixels.Height - 1
            p1.y = PixToLogY(J)
            If topo.GeneralHeader.InsideGrid(p1) Then
                ' Interpolation mode 2 of TipoInterpolacion; NaN marks points with no data.
                Z = topo.SacaAltitud(p1, CType(2, TipoInterpolacion))
                'Si es NoData pasamos
                If Not Double.IsNaN(Z) Then
                    A(I, J) = Z
                    Zmin = Math.Min(Z, Zmin)
                    Zmax = Math.Max(Z, Zmax)
                End If
            End If
        Next J
    Next I

    'Dibujamos
    For I As Integer = 0 To EscalaPixels.Width - 1
        For J As Integer = 0 To EscalaPixels.Height - 1
            ' Pixels outside the grid or with no data keep A's default of 0 and are still painted
            ' with the colour for 0 in the found range.
            Z = A(I, J)
            Col = cl.GetColor(Z, Zmax, Zmin)
            BM.SetPixel(I, J, Col)
        Next J
    Next I
End Sub

''' <summary>
''' Repeats the LogToPix formula inline; the ByRef coordinates are only read.
''' </summary>
Public Sub DibujaLinea(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByVal CC As Drawing.Color, ByVal Ancho As Integer, ByVal Estilo As Drawing.Drawing2D.DashStyle)
    Dim pluma As New Pen(CC)
    pluma.Width = CType(Ancho, Single)
    pluma.DashStyle = Estilo
    Dim g1 As Graphics = Graphics.FromImage(BM)
    Dim pi, pf As Point
    pi.X = CType(((x1 - mvarEscLogica.Left) * mvarEscPixels.Width / (mvarEscLogica.Width)), Integer)
    pi.Y = CType(((y1 - mvarEscLogica.Top) * mvarEscPixels.Height / (mvarEscLogica.Height)), Integer)
    pf.X = CType(((x2 - mvarEscLogica.Left) * mvarEscPixels.Width / (mvarEscLogica.Width)), Integer)
    pf.Y = CType(((y2 - mvarEscLogica.Top) * mvarEscPixels.Height / (mvarEscLogica.Height)), Integer)
    g1.DrawLine(pluma, pi, pf)
End Sub

''' <summary>
''' Draws Nex evenly spaced vertical and Ney horizontal dashed lines. Example: Xi 0, Xf 10, Nex 6
''' gives dx 2 and lines at 0, 2, 4, 6, 8, 10.
''' </summary>
Public Sub DibujaLineasDeReferencia(ByVal Xi As Double, ByVal Xf As Double, ByVal Nex As Integer, ByVal Yi As Double, ByVal Yf As Double, ByVal Ney As Integer)
    Dim X, Y As Double
    Dim dy As Double = (Yf - Yi) / (Ney - 1)
    Dim dx As Double = (Xf - Xi) / (Nex - 1)

    For K As Integer = 1 To Nex
        X = Xi + (K - 1) * dx
        ' Vertical lines run from the window's bottom (minimum y) up to Yf.
        DibujaLinea(X, EscalaLogica.Bottom, X, Yf, Color.Chocolate, 1, Drawing.Drawing2D.DashStyle.Dash)
    Next K
    For h As Integer = 1 To Ney
        Y = Yi + (h - 1) * dy
        ' Horizontal lines run from the window's left edge to Xf.
        DibujaLinea(EscalaLogica.Left, Y, Xf, Y, Color.Chocolate, 1, Drawing.Drawing2D.DashStyle.Dash)
    Next h
End Sub

Public Sub DibujaCirculo(ByRef x1 As Double, ByRef y1 As Double, ByVal CC As Drawing.Color, ByVal Ancho As Integer)
    Dim p1 As Point
    Dim br As New SolidBrush(CC)
    Dim g1 As Graphics = Graphics.FromImage(BM)
    p1 = LogToPix(x1, y1)
    ' Ancho is the diameter in pixels; the disk is centred on the point.
    g1.FillEllipse(br, CType(p1.X - Ancho / 2, Integer), CType(p1.Y - Ancho / 2, Integer), Ancho, Ancho)
End Sub

Public Sub DibujaRectangulo(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByVal cc As Drawing.Color)
    Dim p1, p2 As Point
    Dim br As New SolidBrush(cc)
    Dim g1 As Graphics = Graphics.FromImage(BM)
    p1 = LogToPix(x1, y1)
    p2 = LogToPix(x2, y2)
    ' The second point has the larger logical y, so its pixel Y is the smaller one and becomes the
    ' rectangle top.
    g1.FillRectangle(br, Rectangle.FromLTRB(p1.X, p2.Y, p2.X, p1.Y))
End Sub

''' <summary>
''' Chooses a tick step d1 by halving or doubling until 5 to 11 ticks span YgMin..YgMax, returns the
''' range and count through Yi, Yf and N, then labels each tick. Example YgMin 0, YgMax 100: N goes
''' 102, 52, 27, 14, then d1 16 gives Yi 0, Yf 112 and N 8.
''' </summary>
Public Sub DibujaEscalaVer(ByVal YgMin As Double, ByVal YgMax As Double, ByRef Yi As Double, ByRef Yf As Double, ByRef N As Integer) 'Calculamos los pasos para la escala vertical
    Dim Y, Yp, X, Ky As Double
    Dim r, Kx As Integer
    Dim T As String
    Dim W, H As Double
    Dim d1 As Double = 1
    Dim formato As String = "G"
    Do
        ' Int floors, so Yi <= YgMin and Yf > YgMax, also for negative values.
        Yi = d1 * Int(YgMin / d1)
        Yf = d1 * (Int(YgMax / d1) + 1)
        N = CType((Int((Yf - Yi) / d1) + 1), Integer)

        If N >= 5 And N <= 11 Then Exit Do
        If N < 5 Then d1 = d1 / 2
        If N > 11 Then d1 = d1 * 2
    Loop
    For r = 1 To N
        Y = Yi + (r - 1) * d1
        T = Format(Y, formato)
        X = 2
        Kx = LogToPixY(Y)
        ' Label top is centred on the tick row; the label is drawn only if it fits fully between
        ' the bitmap top and bottom.
        Yp = Kx - SacaAlturaTexto(T) / 2
        W = Kx + SacaAlturaTexto(T) / 2
        Ky = Yp
        If Yp >= EscalaPixels.Top And _
           W <= EscalaPixels.Bottom Then
            DibujaLetrero(T, X, Ky)
        End If
    Next r
End Sub

''' <summary>
''' Same step search as DibujaEscalaVer for the horizontal axis, returning Xi, Xf and N.
''' </summary>
Public Sub DibujaEscalaHor(ByVal XgMin As Double, ByVal XgMax As Double, ByRef Xi As Double, ByRef Xf As Double, ByRef N As Integer) 'Calculamos los pasos para la escala horizontal
    Dim X, Xp, Y, Ky As Double
    Dim r, Kx As Integer
    Dim T As String
    Dim W, H As Double
    Dim d1 As Double = 1
    Dim formato As String = "0.#"
    Do
        Xi = d1 * Int(XgMin / d1)
        Xf = d1 * (Int(XgMax / d1) + 1)
        N = CType(Int((Xf - Xi) / d1 + 1), Integer)
        If N >= 5 And N <= 11 Then Exit Do
        If N < 5 Then d1 = d1 / 2
        If N > 11 Then d1 = d1 * 2
    Loop
    For r = 1 To N
        X = Xi + (r - 1) * d1
        T = CType(X, String)
        ' Labels sit 2 pixels above the bitmap's bottom edge.
        Y = EscalaPixels.Height - SacaAlturaTexto(T) - 2
        Kx = LogToPixX(X)
        ' Left edge centres the text on the tick; the right-side check adds the full width to the
        ' tick position, so labels near the right edge are dropped sooner.
        Xp = Kx - SacaAnchoTexto(T) / 2
        H = Kx + SacaAnchoTexto(T)
        Ky = Xp
        If Xp >= EscalaPixels.Left And _
           H <= EscalaPixels.Right Then
            DibujaLetrero(T, Ky, Y)
        End If
        X = X + d1
    Next r
End Sub

''' <summary>
''' Paints the whole bitmap with the current BackColor; it does nothing before a bitmap exists.
''' </summary>
Public Sub ClearBM()
    If BM Is Nothing Then Exit Sub
    Dim g1 As Graphics = Graphics.FromImage(BM)
    g1.Clear(mvarBackColor)
End Sub

'''<summary>
'''Devuelve la altura en pixels del texto <paramref name="A"/> en la escala lógica.
'''</summary>
Public Function SacaAlturaTexto(ByVal A As String) As Double
    ' Measuring goes through a Graphics on BM, so BM must exist before any text sizing.
    Dim g1 As Graphics = Graphics.FromImage(BM)
    Dim SZ As New SizeF
    SZ = g1.MeasureString(A, mvarFont)
    Return SZ.Height
End Function

'''<summary>
'''Devuelve el ancho en pixels del texto <paramref name="A"/> en la escala lógica.
'''</summary>
Public Function SacaAnchoTexto(ByVal A As String) As Double
    Dim SZ As New SizeF
    Dim g1 As Graphics = Graphics.FromImage(BM)
    SZ = g1.MeasureString(A, mvarFont)
    Return SZ.Width
End Function

'''<summary>
'''Escribe un letrero en la posición dada en pixels en la escala lógica
'''</summary>
Public Sub DibujaLetrero(ByVal A As String, ByVal x1enPixels As Double, ByVal y1enPixels As Double)
    Dim g1 As Graphics = Graphics.FromImage(BM)
    ' The position is the text's top-left corner in pixels.
    g1.DrawString(A, mvarFont, mvarBrush, CType(x1enPixels, Single), CType(y1enPixels, Single))
End Sub
#End Region


#Region "CONVERSION COORDENADAS"
'''<summary>Pasa de coordenadas reales a pixels.</summary>
Public Function LogToPix(ByVal x1 As Double, ByVal y1 As Double) As System.Drawing.Point
    Dim p As New Point()
    ' The pixel origin is always (0,0), so this matches LogToPixX/LogToPixY. Example: logical y
    ' 0..10, height 200: Top 10, Height -10, y 2.5 gives (2.5-10)*200/-10 = 150.
    p.X = CType(((x1 - mvarEscLogica.Left) * mvarEscPixels.Width / (mvarEscLogica.Width)), Integer)
    p.Y = CType(((y1 - mvarEscLogica.Top) * mvarEscPixels.Height / (mvarEscLogica.Height)), Integer)
    Return p
End Function

'''<summary>Transforma una longitud lógica a pixels.</summary>
Public Function LogToPixX(ByVal X As Double) As Integer
    Return CType(((X - mvarEscLogica.Left) * mvarEscPixels.Width / (mvarEscLogica.Width) + mvarEscPixels.Left), Integer)
End Function

'''<summary>Transforma una longitud lógica a pixels</summary>
'''<param name="Y">Coordenada en lógicas</param>
Public Function LogToPixY(ByVal Y As Double) As Integer
    Return CType(((Y - mvarEscLogica.Top) * mvarEscPixels.Height / (mvarEscLogica.Height) + mvarEscPixels.Top), Integer)
End Function

'''<summary>Transforma una coordenada en pixels a lógica X.</summary>
Public Function PixToLogX(ByVal K As Integer) As Double
    ' Inverse of LogToPixX. Example: width 200, logical x 0..10: pixel 50 gives 2.5.
    Return ((K - mvarEscPixels.Left) * mvarEscLogica.Width / mvarEscPixels.Width) + mvarEscLogica.Left
End Function

'''<summary>Transforma una coordenada en pixels a lógica Y.</summary>
Public Function PixToLogY(ByVal K As Integer) As Double
    ' The negative logical Height makes pixel 0 map to the window's maximum y.
    Return ((K - mvarEscPixels.Top) * mvarEscLogica.Height / mvarEscPixels.Height) + mvarEscLogica.Top
End Function
#End Region


#Region "PUBLIC Functions"
'EVENT SHARED
Public Shared Event Refresca()

'FUNCTION GrafGral--------------------------------------------------------
'Grafica cualquier gráfica, incluyendo escala
'Si el valor retornado es:
'0: OK
'1: Falló la función de dibujo por logarítmica
'2: Falló la escala por logarítmica
'-------------------------------------------------------------------------
Public Function GrafGral(ByRef GHor As GraficaWELTEZO, ByRef GVer As GraficaWELTEZO, _
                         ByVal X() As Double, ByVal Y() As Double, _
                         ByVal N As Integer, ByVal BanLogX As Boolean, ByVal BanLogY As Boolean, _
                         ByVal ColorCurva As Color, ByVal Ancho As Short, _
                         ByVal ColorLineas As Color, _
                         ByVal Escala As Boolean) As Short 'Escala nos dice si se dibuja o no la escala
    ' Draws X,Y as a curve in this instance, with grid lines here and tick labels in GVer
    ' (vertical) and GHor (horizontal); returns 0, or 1 or 2 when a log axis cannot be scaled.
    Dim YgMin, YgMax, dY, XgMin, XgMax, dX As Double
    Dim XiG(), YiG() As Double
    Dim Xp, Yp As Point
    Dim fX, fY As String
    Dim f1 As String = "0.###"
    Dim f2 As String = "0.###"
    If BanLogX Then f1 = "0E+00"
    If BanLogY Then f2 = "0E+00"

    Dim Tb As Brush = Brushes.Black 'Color del Texto
    Dim g1 As Graphics
    Dim T As String
    Dim G1Hor As Graphics
    Dim G2Ver As Graphics
    Dim S As Double

    ' Arrays are sized N and used from index 1.
    ReDim XiG(N)
    ReDim YiG(N)

    'INICIALIZACIONES
    GrafGral = 0


    'Para el caso en que BanLogX o BanLogY sea logarítmica
    Dim h1, H2 As Double
    Dim KMax, KMin As Integer
    'Para el dibujo de las mayores e inlogarítmicas
    Dim L1, L2 As Double 'Límites inferior y superior de las mayores
    Dim K1, K2 As Integer
    Dim Posi, Posf As Double
    Dim J1, J2, k As Integer
    Dim m, i As Integer

    'ESCALAS LOGICAS
    '-----------------------
    If Escala Then
        XgMin = +1.0E+20 : XgMax = -1.0E+20
        YgMin = +1.0E+20 : YgMax = -1.0E+20
        For i = 1 To N
            If BanLogX Then
                ' On log axes non-positive values are left out of the minimum but not the maximum.
                If X(i) > 0 Then XgMin = Math.Min(X(i), XgMin)
            Else
                XgMin = Math.Min(X(i), XgMin)
            End If
            If BanLogY Then
                If Y(i) > 0 Then YgMin = Math.Min(Y(i), YgMin)
            Else
                YgMin = Math.Min(Y(i), YgMin)
            End If
            XgMax = Math.Max(X(i), XgMax)
            YgMax = Math.Max(Y(i), YgMax)
        Next i
        If BanLogX Then
            ' Log X stops with result 1 if either extent is negative; log Y below stops with 2 if
            ' either is zero or negative.
            If XgMax < 0 Or XgMin < 0 Then
                GrafGral = 1 : Exit Function
            End If
            ' The rest of the function uses the resulting XgMin/XgMax as base-10 exponents on log
            ' axes, KMin as the count of vertical grid positions and dX as their spacing.
            Call Graficas.LimGrafLog(XgMin, XgMax, KMin, dX)
        Else
            Call Graficas.LimGraf(XgMin, XgMax, KMin, dX) 'Saca la escala sin parte logarítmica
        End If
        If BanLogY Then
            If YgMax <= 0 Or YgMin <= 0 Then
                GrafGral = 2 : Exit Function
            End If
            Call Graficas.LimGrafLog(YgMin, YgMax, KMax, dY)
        Else
            Call Graficas.LimGraf(YgMin, YgMax, KMax, dY)
        End If
        ' All three instances get the same logical window so labels in the strips line up with
        ' lines in the plot.
        Call PonEscalaLogica(XgMin, XgMax, YgMin, YgMax)
        Call GHor.PonEscalaLogica(XgMin, XgMax, YgMin, YgMax)
        Call GVer.PonEscalaLogica(XgMin, XgMax, YgMin, YgMax)
    End If 'Escala
    'END ESCALA==================================================

    'PARA TEXTO DE LA ESCALA
    g1 = Graphics.FromImage(BM)
    ' The strips' bitmaps must already exist; they are not created here.
    G1Hor = Graphics.FromImage(GHor.BM)
    G2Ver = Graphics.FromImage(GVer.BM)


    'DIBUJO DE LAS LINEAS (MARGEN EXCLUIDO)
    '---------------------------------------
    If Escala Then
        For h As Integer = 2 To KMax - 1
            Yp = LogToPix(XgMin, ((h - 1) * dY + YgMin))
            Call DibujaLinea(XgMin, ((h - 1) * dY + YgMin), XgMax, ((h - 1) * dY + YgMin), ColorLineas, 1, _
                 Drawing.Drawing2D.DashStyle.Solid)
            Xp = GVer.LogToPix(XgMin, ((h - 1) * dY + YgMin))
            'Graficamos la etiqueta del texto
            'Según sea logarítmica o no
            If BanLogY Then
                ' On a log axis the position is an exponent, so the label shows 10 raised to it.
                S = CType(10 ^ ((h - 1) * dY + YgMin), Single)
            Else
                S = ((h - 1) * dY + YgMin)
            End If
            fY = Format(S, f2)
            Dim SizeTexto As New SizeF
            SizeTexto = G2Ver.MeasureString(fY, GVer.Font)
            ' Label is centred across the strip's width and vertically on the line's pixel row.
            G2Ver.DrawString(fY, GVer.Font, Tb, (GVer.EscalaPixels.Width - SizeTexto.Width) / 2, Xp.Y - SizeTexto.Height / 2)
        Next h

        For k = 2 To KMin - 1
            Yp = LogToPix(((k - 1) * dX + XgMin), YgMax)
            Call DibujaLinea(((k - 1) * dX + XgMin), YgMin, ((k - 1) * dX + XgMin), YgMax, _
                             ColorLineas, 1, Drawing.Drawing2D.DashStyle.Solid)
            Xp = GHor.LogToPix(((k - 1) * dX + XgMin), YgMax)

            'Graficamos la etiqueta del texto
            If BanLogX Then
                S = CType(10 ^ ((k - 1) * dX + XgMin), Single)
            Else
                S = ((k - 1) * dX + XgMin)
            End If
            fX = Format(S, f1)
            Dim SizeTexto As New SizeF
            SizeTexto = G1Hor.MeasureString(fX, GHor.Font) 'Sacamos el tamaño del texto
            'Graficamos el texto
            G1Hor.DrawString(fX, GHor.Font, Tb, Xp.X - SizeTexto.Width / 2, (GHor.EscalaPixels.Height - SizeTexto.Height) / 2)

        Next k

        ' Adds lines at log10(2..9) inside each decade, e.g. decade 0 gets lines at 0.301, 0.477
        ' and so on, the positions of values 2 to 9.
        If BanLogX Then
            'Ponemos las mayores
            L1 = XgMin : L2 = XgMax - 1
            For Posi = L1 To L2
                For Posf = 2 To 9
                    Dim XL As Double = Posi + CType(Math.Log10(Posf), Single)
                    Call DibujaLinea(XL, YgMin, XL, YgMax, ColorLineas, 1, Drawing.Drawing2D.DashStyle.Solid)
                Next Posf
            Next Posi
        End If
        If BanLogY Then
            'Ponemos las mayores
            L1 = YgMin : L2 = YgMax - 1
            For Posi = L1 To L2
                For Posf = 2 To 9
                    Dim YL As Double = Posi + CType(Math.Log10(Posf), Single)
                    Call DibujaLinea(XgMin, YL, XgMax, YL, ColorLineas, 1, Drawing.Drawing2D.DashStyle.Solid)
                Next Posf
            Next Posi
        End If
    End If
    'END PONEMOS LAS LINEAS=======================================

    '--Dibujo normal---------------------------------------
    For i = 1 To N
        If BanLogX Then
            ' Non-positive values are pinned to the axis minimum; when Escala is False XgMin stays
            ' 0, so they map to 0.
            If X(i) > 0 Then XiG(i) = CType(Math.Log10(X(i)), Single) Else XiG(i) = XgMin
        Else
            XiG(i) = X(i)
        End If
    Next i
    For i = 1 To N
        If BanLogY Then
            If Y(i) > 0 Then YiG(i) = CType(Math.Log10(Y(i)), Single) Else YiG(i) = YgMin
        Else
            YiG(i) = Y(i)
        End If
    Next i
    ' A single point is shown as a 10-pixel disk instead of a line.
    If N >= 2 Then
        Call DibujaPolilinea(XiG, YiG, N, ColorCurva, Ancho)
    Else
        DibujaCirculo(XiG(1), YiG(1), ColorCurva, 10)
    End If
End Function

#End Region

End Class
