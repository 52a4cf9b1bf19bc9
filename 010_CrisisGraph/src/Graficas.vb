' Draws X/Y curves with grid lines and axis labels onto off-screen bitmaps, then copies them to
' PictureBox controls. GRAPH_MOS pairs a logical window with a pixel rectangle, maps between them,
' and draws onto its bitmap BM through Gr. ScaleMOS must create BM before the other drawing
' members are used. GrafGral drives three GRAPH_MOS values (main plot, horizontal labels, vertical
' labels): it finds the data extents, rounds them with LimGraf or LimGrafLog, rescales all three
' to the same window, draws grid and labels, then the curve, and finally copies each bitmap to its
' control.
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

<CLSCompliant(True)> _
<Serializable()> Public Module Graficas
    <CLSCompliant(True)> _
<Serializable()> Public Structure GRAPH_MOS
        ''' <summary>
        ''' Logical window; when its Top is the larger Y value its Height is negative, which flips Y
        ''' so larger values appear higher on screen.
        ''' </summary>
        Dim EscLogica As RectangleF
        ''' <summary>
        ''' Pixel target area; ScaleMOS sets its origin to 0,0, so the mappings that add
        ''' EscPixels.Left/Top match those that do not.
        ''' </summary>
        Dim EscPixels As Rectangle
        Dim NCi As Double
        Dim NCc As Double
        Dim NCd As Double
        Dim BackColor As Color
        Dim Font As Font
        Dim Brush As System.Drawing.Brush
        ''' <summary>
        ''' Graphics bound to BM; several methods recreate it from BM when it is Nothing.
        ''' </summary>
        Dim Gr As Graphics
        Dim BM As Bitmap
        ''' <summary>
        ''' Copies the bitmap onto the control at its top-left corner.
        ''' </summary>
        Public Sub Muestra(ByVal P As PictureBox)
            Dim AA As Graphics
            AA = P.CreateGraphics
            AA.DrawImage(BM, 0, 0)
            AA.Dispose()
        End Sub
        ''' <summary>
        ''' Fills the polygon (when Relleno is set) before outlining it so the border stays on top;
        ''' the fill uses the fill colour at alpha 20, either solid or as a dotted-grid hatch of the
        ''' full colour over that translucent colour.
        ''' </summary>
        Public Sub PolyArreglo(ByRef P As PictureBox, ByVal x As Double(), ByVal y As Double(), ByVal N As Integer, _
                               ByVal ColorFrontera As Color, ByVal ColorRelleno As Color, ByVal Ancho As Short, _
                               ByVal Hatch As Boolean, ByVal Relleno As Boolean)
            Dim i As Integer
            Dim Pena As Pen
            Dim P1() As Point
            Dim Fondo As Color
            Dim BrushHatch As HatchBrush
            Dim BrushSolid As SolidBrush

            ' Without a bitmap from ScaleMOS there is nothing to draw on, so the call does
            ' nothing.
            If BM Is Nothing Then Exit Sub

            Pena = New Pen(ColorFrontera)
            ' P1 is zero-based while x and y are read from 1 to N, hence the i - 1 shift.
            ReDim P1(0 To N - 1)
            Pena.Width = Ancho
            If Gr Is Nothing Then Gr = Graphics.FromImage(BM)
            For i = 1 To N
                P1(i - 1) = LogToPix(x(i), y(i))
            Next i
            If Relleno Then
                Fondo = Color.FromArgb(20, ColorRelleno.R, ColorRelleno.G, ColorRelleno.B)
                If Hatch Then
                    BrushHatch = New HatchBrush(HatchStyle.DottedGrid, ColorRelleno, Fondo)
                    Gr.FillPolygon(BrushHatch, P1, FillMode.Winding)
                    BrushHatch.Dispose()
                Else
                    BrushSolid = New SolidBrush(Fondo)
                    Gr.FillPolygon(BrushSolid, P1, FillMode.Winding)
                    BrushSolid.Dispose()
                End If
            End If
            Gr.DrawPolygon(Pena, P1)
            Pena.Dispose()
        End Sub
        ''' <summary>
        ''' Draws N - 1 connected segments between consecutive 1-based points; with fewer than two
        ''' points nothing is drawn.
        ''' </summary>
        Public Sub PolyLineaMOS(ByRef P As PictureBox, ByVal X As Double(), ByVal Y As Double(), ByVal N As Integer, ByVal ColorFrontera As Color, ByVal Ancho As Short)
            Dim i As Integer
            Dim P1, P2 As Point
            Dim Pena As New Pen(ColorFrontera)
            If N < 2 Then Pena.Dispose() : Exit Sub

            Pena.Width = Ancho
            If Gr Is Nothing Then Gr = Graphics.FromImage(BM)
            P1 = LogToPix(X(1), Y(1))
            For i = 2 To N
                P2 = LogToPix(X(i), Y(i))
                Gr.DrawLine(Pena, P1, P2)
                ' The end of this segment becomes the start of the next one.
                P1.X = P2.X
                P1.Y = P2.Y
            Next i
            Pena.Dispose()

        End Sub
        ''' <summary>
        ''' Discards the previous graphics and bitmap, then builds a fresh bitmap cleared to the
        ''' background colour; Width and Height apply only when no control is given, otherwise the
        ''' control's size, colour and font are used.
        ''' </summary>
        Public Sub ScaleMOS(ByRef P As PictureBox, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, Optional ByVal Width As Integer = 100, Optional ByVal Height As Integer = 100)
            Dim Gra As Graphics
            If Gr IsNot Nothing Then Gr.Dispose()
            If BM IsNot Nothing Then BM.Dispose()
            ' (x1, y1) is the top-left corner and (x2, y2) the bottom-right, so passing y1 greater
            ' than y2 gives a flipped Y axis.
            EscLogica = RectangleF.FromLTRB(x1, y1, x2, y2)
            Brush = Brushes.Black
            If P Is Nothing Then
                EscPixels = Rectangle.FromLTRB(0, 0, Width, Height)
                BackColor = Color.Wheat
                Font = New Font(SystemFonts.DefaultFont.Name, 8, FontStyle.Regular)
                BM = New Bitmap(Width, Height)
            Else
                EscPixels = Rectangle.FromLTRB(0, 0, P.Width, P.Height)
                BackColor = P.BackColor
                Font = P.Font
                BM = New Bitmap(P.Width, P.Height)
            End If
            Gr = Graphics.FromImage(BM)
            Gr.Clear(BackColor)
            ' Without a control the image stays off-screen only.
            If P Is Nothing Then Exit Sub
            Gra = P.CreateGraphics
            Gra.DrawImage(BM, 0, 0)
            Gra.Dispose()
        End Sub
        ''' <summary>
        ''' Draws a line in logical coordinates with the given width and dash style, using the same
        ''' mapping as LogToPix.
        ''' </summary>
        Public Sub LineaMOS(ByRef P As PictureBox, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, _
                                                ByVal CC As Color, ByVal Ancho As Integer, ByVal Estilo As DashStyle)
            Dim W1, W2 As Point
            Dim Pena As New Pen(CC)
            Pena.Width = Ancho
            Pena.DashStyle = Estilo
            If Gr Is Nothing Then Gr = Graphics.FromImage(BM)
            ' Double-to-Integer assignment rounds to the nearest pixel, with ties going to the
            ' even value.
            W1.X = (x1 - EscLogica.Left) * EscPixels.Width / EscLogica.Width
            W1.Y = (y1 - EscLogica.Top) * EscPixels.Height / EscLogica.Height
            W2.X = (x2 - EscLogica.Left) * EscPixels.Width / EscLogica.Width
            W2.Y = (y2 - EscLogica.Top) * EscPixels.Height / EscLogica.Height
            Gr.DrawLine(Pena, W1, W2)
            Pena.Dispose()
        End Sub
        ''' <summary>
        ''' Fills a disc of diameter Ancho pixels centred on the logical point.
        ''' </summary>
        Public Sub CirculoMOS(ByVal P As PictureBox, ByRef x1 As Double, ByRef y1 As Double, ByVal CC As Color, ByVal Ancho As Integer)
            Dim W1 As Point
            Dim Bru As New SolidBrush(CC)
            If Gr Is Nothing Then Gr = Graphics.FromImage(BM)
            W1 = LogToPix(x1, y1)
            Gr.FillEllipse(Bru, CInt(W1.X - Ancho / 2), CInt(W1.Y - Ancho / 2), Ancho, Ancho)
        End Sub
        ''' <summary>
        ''' Fills the rectangle spanned by two logical corners; the top pixel edge comes from y2 and
        ''' the bottom from y1, so on a flipped Y axis y1 should be the lower logical value to get a
        ''' positive height.
        ''' </summary>
        Public Sub RectMOS(ByVal P As PictureBox, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, _
                                                        ByVal cc As Color)
            Dim Xi, Xf, Yi, Yf As Integer
            Dim brushV As New SolidBrush(cc)
            Gr = Graphics.FromImage(BM)
            Xi = (x1 - EscLogica.Left) * EscPixels.Width / EscLogica.Width + EscPixels.Left
            Yi = (y1 - EscLogica.Top) * EscPixels.Height / EscLogica.Height + EscPixels.Top
            Xf = (x2 - EscLogica.Left) * EscPixels.Width / EscLogica.Width + EscPixels.Left
            Yf = (y2 - EscLogica.Top) * EscPixels.Height / EscLogica.Height + EscPixels.Top
            Gr.FillRectangle(brushV, Rectangle.FromLTRB(Xi, Yf, Xf, Yi))
        End Sub
        Public Sub Cls()
            Gr.Clear(BackColor)
        End Sub
        ''' <summary>
        ''' Measured with the structure's Font through Gr, in pixels.
        ''' </summary>
        Public Function TextHeight(ByVal A As String) As Double
            Dim SF As New SizeF
            SF = Gr.MeasureString(A, Font)
            Return SF.Height
        End Function
        Public Function TextWidth(ByVal A As String) As Double
            Dim SF As New SizeF
            SF = Gr.MeasureString(A, Font)
            Return SF.Width
        End Function
        ''' <summary>
        ''' Position is in pixels, not logical units, because Gr has no transform.
        ''' </summary>
        Public Sub Print(ByVal A As String, ByVal x1 As Double, ByVal Y1 As Double)
            Gr.DrawString(A, Font, Brush, x1, Y1)
        End Sub
        ''' <summary>
        ''' Linear map from logical to pixel space. Example: window (0,1)-(1,0) on 100x100 pixels
        ''' gives Height -1, so y = 0.25 maps to (0.25 - 1) * 100 / -1 = 75.
        ''' </summary>
        Public Function LogToPix(ByVal x1 As Double, ByVal y1 As Double) As Point
            LogToPix.X = (x1 - EscLogica.Left) * EscPixels.Width / EscLogica.Width
            LogToPix.Y = (y1 - EscLogica.Top) * EscPixels.Height / EscLogica.Height
        End Function
        Public Function LogToPixX(ByVal X As Double) As Integer
            LogToPixX = (X - EscLogica.Left) * EscPixels.Width / EscLogica.Width + EscPixels.Left
        End Function
        Public Function LogToPixY(ByVal Y As Double) As Integer
            LogToPixY = (Y - EscLogica.Top) * EscPixels.Height / EscLogica.Height + EscPixels.Top
        End Function
        ''' <summary>
        ''' Inverse of LogToPixX; with the same example, pixel 75 gives back 0.75.
        ''' </summary>
        Public Function PixToLogX(ByVal K As Integer) As Double
            PixToLogX = (K - EscPixels.Left) * EscLogica.Width / EscPixels.Width + EscLogica.Left
        End Function
        Public Function PixToLogY(ByVal K As Integer) As Double
            PixToLogY = (K - EscPixels.Top) * EscLogica.Height / EscPixels.Height + EscLogica.Top
        End Function
    End Structure

    Public Function PointFXY(ByVal u As Double, ByVal v As Double) As PointF
        PointFXY.X = u
        PointFXY.Y = v
    End Function

    ''' <summary>
    ''' Returns 0 on success, 1 when a log X axis meets values of zero or below, and 2 for the same
    ''' on Y. X and Y are read from index 1 to N. With Escala False the existing window and bitmaps
    ''' are reused and the curve is drawn over them without a new grid.
    ''' </summary>
    Public Function GrafGral(ByRef GPic As GRAPH_MOS, ByRef GHor As GRAPH_MOS, ByRef GVer As GRAPH_MOS, _
                            ByRef Pic As PictureBox, ByRef Hor As PictureBox, ByRef Ver As PictureBox, _
                            ByVal X() As Double, ByVal Y() As Double, ByVal N As Integer, _
                            ByVal BanLogX As Boolean, ByVal BanLogY As Boolean, _
                            ByVal ColorCurva As Color, ByVal Ancho As Short, ByVal ColorLineas As Color, ByVal Escala As Boolean) As Short
        ' Las escalas logarítmicas son en base 10, pero se pueden generalizar cambiando la base
        ' Escala es True para remuestrear las escalas
        Dim MaxX, MinX As Double
        Dim MaxY, MinY As Double
        Dim W As Short
        Dim Ux, Uy As Double
        Dim j, NX, NY As Integer
        Dim P1, P2 As Point

        Dim S As String
        Dim BrushV As Brush = Brushes.Black
        Dim FormatoX As String = "0.###"
        Dim FormatoY As String = "0.###"
        Dim GP, GV, GH As Graphics
        Dim W2 As SizeF
        Dim K As Integer
        ' Sized N so that indices 1 to N exist.
        Dim XLog(N) As Double
        Dim DX, DY As Double
        Dim YL(N) As Double
        Dim j1, j2 As Double

        ' With no data, each surface is reset to a unit window.
        If N = 0 Then
            ' Define la escala del gráfico principal
            GPic.ScaleMOS(Pic, 0, 1, 1, 0, 100, 100)
            ' Define la escala del histograma horizontal
            GHor.ScaleMOS(Hor, 0, 1, 1, 0, 100, 100)
            ' Define la escala del histograma vertical
            GVer.ScaleMOS(Ver, 0, 1, 1, 0, 100, 100)
            Exit Function
        End If

        W = 0
        ' Log axes hold decade exponents, and their labels show the power of ten in exponent form.
        If BanLogX Then FormatoX = "0E+00"
        If BanLogY Then FormatoY = "0E+00"
        If Escala Then 'Calcula los valores Max y Min 
            ' Sentinels that any real data replaces.
            MinX = 1.0E+20
            MaxX = -1.0E+20
            MinY = 1.0E+20
            MaxY = -1.0E+20
            For j = 1 To N
                If X(j) < MinX Then MinX = X(j)
                If X(j) > MaxX Then MaxX = X(j)
                If Y(j) < MinY Then MinY = Y(j)
                If Y(j) > MaxY Then MaxY = Y(j)
            Next j
            If BanLogX Then 'Verifica que no haya números negativos cuando es escala logarítmica
                If MaxX <= 0 Or MinX <= 0 Then
                    MsgBox("Se encontraron abscisas negativas. La graficación es imposible", MsgBoxStyle.Critical, "MiniGRAPH")
                    W = 1
                    Return W
                End If
                ' After this call MinX and MaxX are whole decade exponents, not data values.
                LimGrafLog(MinX, MaxX, NX, DX)
            Else
                LimGraf(MinX, MaxX, NX, DX)
            End If
            If BanLogY Then 'Verifica que no haya números negativos cuando es escala logarítmica
                If MaxY <= 0 Or MinY <= 0 Then
                    MsgBox("Se encontraron ordenadas negativas. La graficación es imposible", MsgBoxStyle.Critical, "MiniGRAPH")
                    W = 2
                    Return W
                End If
                LimGrafLog(MinY, MaxY, NY, DY)
            Else
                LimGraf(MinY, MaxY, NY, DY)
            End If
            ' Define la escala del gráfico principal
            GPic.ScaleMOS(Pic, MinX, MaxY, MaxX, MinY, 100, 100)
            ' Define la escala del histograma horizontal
            GHor.ScaleMOS(Hor, MinX, MaxY, MaxX, MinY, 100, 100)
            ' Define la escala del histograma vertical
            GVer.ScaleMOS(Ver, MinX, MaxY, MaxX, MinY, 100, 100)
        End If
        'Define el gráfico que se va a crear a partir de la imagen de fondo
        If GPic.Gr IsNot Nothing Then GPic.Gr.Dispose()
        ' Recreated so antialiasing applies to the grid and curve.
        GPic.Gr = Graphics.FromImage(GPic.BM)
        GPic.Gr.SmoothingMode = SmoothingMode.AntiAlias
        'Grafica el histograma horizontal
        If GHor.Gr IsNot Nothing Then GHor.Gr.Dispose()
        GHor.Gr = Graphics.FromImage(GHor.BM)
        'Grafica el histograma vertical
        If GVer.Gr IsNot Nothing Then GVer.Gr.Dispose()
        GVer.Gr = Graphics.FromImage(GVer.BM)
        If Escala Then
            ' Loops from 2 to NY - 1, so the grid lines are interior and skip the window edges.
            ' Example: MinY 0, DY 0.5, NY 6 draws lines at 0.5, 1.0, 1.5 and 2.0.
            For j = 2 To NY - 1
                Uy = (j - 1) * DY + MinY
                P1 = GPic.LogToPix(MinX, Uy)
                GPic.LineaMOS(Pic, MinX, Uy, MaxX, Uy, ColorLineas, 1, DashStyle.Solid)
                P2 = GVer.LogToPix(MinX, Uy)
                ' On a log axis the label shows 10 raised to the exponent, not the exponent
                ' itself.
                If BanLogY Then Uy = CSng(Math.Pow(10, Uy))
                S = Format(Uy, FormatoY)
                W2 = GVer.Gr.MeasureString(S, GVer.Font)
                ' The label is centred across the vertical panel and on its grid line's row.
                GVer.Gr.DrawString(S, Ver.Font, BrushV, (Ver.Width - W2.Width) / 2, P2.Y - W2.Height / 2)
            Next j
            For j = 2 To NX - 1
                Ux = (j - 1) * DX + MinX
                P1 = GPic.LogToPix(Ux, MaxY)
                GPic.LineaMOS(Pic, Ux, MinY, Ux, MaxY, ColorLineas, 1, DashStyle.Solid)
                P2 = GHor.LogToPix(Ux, MaxY)
                If BanLogX Then Ux = CSng(Math.Pow(10, Ux))
                S = Format(Ux, FormatoX)
                W2 = GHor.Gr.MeasureString(S, Hor.Font)
                GHor.Gr.DrawString(S, GHor.Font, BrushV, P2.X - W2.Width / 2, (Hor.Height - W2.Height) / 2)
            Next j
            If BanLogX Then
                ' Minor lines at log10(2) through log10(9) inside each decade, e.g. 1.301 to 1.954
                ' above exponent 1; MinX is a whole number here because LimGrafLog produced it.
                For j1 = MinX To MaxX - 1
                    For j2 = 2 To 9
                        Ux = j1 + CSng(Math.Log10(j2))
                        GPic.LineaMOS(Pic, Ux, MinY, Ux, MaxY, ColorLineas, 1, DashStyle.Solid)
                    Next j2
                Next j1
            End If
            If BanLogY Then
                For j1 = MinY To MaxY - 1
                    For j2 = 2 To 9
                        Uy = j1 + CSng(Math.Log10(j2))
                        GPic.LineaMOS(Pic, MinX, Uy, MaxX, Uy, ColorLineas, 1, DashStyle.Solid)
                    Next j2
                Next j1
            End If
        End If

        ' Grafica la curva
        For K = 1 To N
            ' On log axes the curve is plotted in exponent space so it matches the grid.
            If BanLogX Then XLog(K) = CSng(Math.Log10(X(K))) Else XLog(K) = X(K)
        Next K
        For K = 1 To N
            If BanLogY Then YL(K) = CSng(Math.Log10(Y(K))) Else YL(K) = Y(K)
        Next K
        ' A single point cannot form a line, so it is shown as a 10-pixel dot.
        If N >= 2 Then
            GPic.PolyLineaMOS(Pic, XLog, YL, N, ColorCurva, Ancho) ' Esta línea grafica la curva
        Else
            GPic.CirculoMOS(Pic, XLog(1), YL(1), ColorCurva, 10)
        End If

        ' Muestra las graficas en pantalla
        GP = Pic.CreateGraphics
        GP.DrawImage(GPic.BM, 0, 0)
        GP.Dispose()

        GH = Hor.CreateGraphics
        GH.DrawImage(GHor.BM, 0, 0)
        GH.Dispose()

        GV = Ver.CreateGraphics
        GV.DrawImage(GVer.BM, 0, 0)
        GV.Dispose()

        Return W
    End Function

    ''' <summary>
    ''' Widens the range to whole decades, using a step of 1 in exponent units. Example: 3 to 250
    ''' gives Xmin 0, Xmax 3 and Nx 4. An exact power such as 100 still rises to the next decade
    ''' (3).
    ''' </summary>
    Public Sub LimGrafLog(ByRef Xmin As Double, ByRef Xmax As Double, ByRef Nx As Integer, ByRef Dx As Double)
        Xmax = CInt(Int(Math.Log10(Xmax)) + 1)
        Xmin = CInt(Int(Math.Log10(Xmin)))
        ' When the data falls within one decade, e.g. 3 to 8 giving 0 and 1, Xmin drops to -1 so
        ' two decades are shown.
        If Xmin = Xmax - 1 Then Xmin = Xmin - 1
        Nx = Xmax - Xmin + 1
        Dx = 1
    End Sub
    ''' <summary>
    ''' Rounds the limits outward to multiples of a power-of-ten step, then halves or doubles the
    ''' step until the grid has 5 to 11 values. Example: 3 to 47 gives K 1, Xmin 0, Xmax 50, Dx 10
    ''' and Na 6.
    ''' </summary>
    Public Sub LimGraf(ByRef Xmin As Double, ByRef Xmax As Double, ByRef Na As Integer, ByRef Dx As Double)

        'Define los Limites
        Dim XU As Double = Math.Abs(Xmax)
        Dim XL As Double = Math.Abs(Xmin)
        Dim K As Integer

        ' XU must hold the larger magnitude because it sets the step size.
        If XL > XU Then Call SwapS(XU, XL)
        ' Both limits are zero here; using 1 keeps the logarithm finite.
        If XU = 0 Then XU = XL + 1

        ' The -0.3 bias lowers the step for magnitudes just above a power of ten. Example: XU 15
        ' gives Int(0.876) = 0, so the step is 1, not 10.
        K = Int(Math.Log(XU) / Math.Log(10) - 0.3)
        Xmax = Int(CSng(Xmax / 10 ^ K + 0.9999)) * CSng(10 ^ K)
        Xmin = Int(CSng(Xmin / 10 ^ K)) * CSng(10 ^ K)
        Dx = CSng(10 ^ K)
        ' Equal limits are spread half a step to each side so the range is not empty.
        If Xmax = Xmin Then Xmax = Xmin + Dx / 2 : Xmin = Xmin - Dx / 2
        Do
            ' Na counts the grid values including both ends. Example: 0 to 2 with Dx 1 gives 3, so
            ' Dx is halved and Na becomes 5.
            Na = CShort(1.001 + (Xmax - Xmin) / Dx)
            Xmax = Xmin + (Na - 1) * Dx
            If Na >= 5 And Na <= 11 Then Exit Do
            ' Reached only when Na is below 5 or above 11: fewer values halve the step and more
            ' values double it.
            If Na < 6 Then Dx = Dx / 2 Else Dx = Dx * 2
        Loop
    End Sub
    Public Sub SwapS(ByRef X As Double, ByRef Y As Double)
        Dim AUX As Double
        AUX = X
        X = Y
        Y = AUX
    End Sub
End Module
