' Draws the legend for the vulnerability chart, lets the user drag it, copies the chart with its
' legend, handles the chart's context menu and applies a sigma adjustment as a new undo step. The
' legend is drawn into a bitmap held by the picture box pbLeyenda, which floats over the ZedGraph
' control zgcGrafica. The resize, drag and copy handlers all work from the chart rectangle and the
' control offsets to place it. They share form state: FunVuls, CurvaEdit, cbFantasma, the drag
' start points PosINILey and PosINIMouse, and the undo list ArrUndos with its cursor PosUndos.
Imports CAPRAVul.CalcVul
Imports WELTEZO.Capra
Imports WELTEZO.Capra.CargaDatos
Imports WELTEZO.Capra.Mathem
Imports ZedGraph
Imports System.Drawing.Imaging

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    Private Structure ContVar
        Dim BarraVal As System.Windows.Forms.TrackBar
        Dim TextVal As System.Windows.Forms.NumericUpDown
        Dim Etiqueta As System.Windows.Forms.Label
    End Structure

    ''' <summary>
    ''' One vulnerability curve: its method, the parameter values with a two-dimensional table of
    ''' parameter names, and the point arrays for intensity, MDR and standard deviation.
    ''' </summary>
    Private Structure FunVulner
        Dim Metodo As TipoMetodoVul
        Dim ParmCalVal() As Double
        Dim ParmCalNom(,) As String
        Dim PuntInt() As Double
        Dim PuntMDR() As Double
        Dim PuntSTD() As Double
        Dim TotPun As Integer
    End Structure

    ''' <summary>
    ''' One snapshot in ArrUndos, holding both the Fisica and Humana curves together with the
    ''' intensity type, unit, delta and two status strings.
    ''' </summary>
    Private Structure TipUndo
        Dim Nombre As String
        Dim Fisica As FunVulner
        Dim Humana As FunVulner
        Dim TipoInt As TipoIntensidad
        Dim TipoUnd As TipoUnidad
        Dim TipoDelta As Single
        Dim ConError As String
        Dim ResCambio As String
    End Structure

    ''' <summary>
    ''' Rebuilds the legend only while it is visible, so a hidden legend costs nothing on resize.
    ''' </summary>
    Private Sub zgcGrafica_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles zgcGrafica.SizeChanged
        Dim AltoNum As Integer = 10
        Dim AnchoString As Integer = 10
        Dim CadenaAdic As String = ""
        Dim Tamano As SizeF
        Dim zgcGraphics As Graphics
        Dim NumFun As Integer
        Dim lapPluma As Pen = New Pen(Brushes.Blue)
        Dim Etiqueta As Font
        ' The legend font follows the chart's own scaling divided by 1.5. For example, a scale
        ' factor of 1.5 gives the X-axis title size unchanged, and 3.0 doubles it.
        Dim ScaleFactor As Single = zgcGrafica.MasterPane.CalcScaleFactor / 1.5

        Dim RectCont As RectangleF
        ' Borramos el fondo y componemos el texto e iconos identificativos de funciones
        Dim TmpVis As Boolean = pbLeyenda.Visible
        If TmpVis Then
            pbLeyenda.Refresh()
            ' Escalamos el tamaño original de la fuente al factor de escalado de la gráfica
            Etiqueta = New Font(zgcGrafica.GraphPane.XAxis.Title.FontSpec.Family, zgcGrafica.GraphPane.XAxis.Title.FontSpec.Size * ScaleFactor)
            ' The bitmap is a fixed 400x300 pixels, and any text beyond that is cut off. The
            ' picture box is then shrunk to the measured rows.
            pbLeyenda.Image = New Bitmap(400, 300, PixelFormat.Format24bppRgb)
            zgcGraphics = Graphics.FromImage(pbLeyenda.Image)
            zgcGraphics.Clear(pbLeyenda.BackColor)
            ' Finds the first visible curve other than the one being edited. If none is found, the
            ' For loop leaves NumFun at FunVuls.Length, so the test NumFun <= FunVuls.Length - 1
            ' below means "a comparison curve is shown".
            For NumFun = 0 To FunVuls.Length - 1
                If FunVuls(NumFun).SelVisual And NumFun <> CurvaEdit Then Exit For
            Next
            ' The " - Actual" suffix is added only when ghost or comparison rows will also appear,
            ' to tell the current curve apart from them.
            If cbFantasma.Checked Or NumFun <= FunVuls.Length - 1 Then CadenaAdic = " - Actual"

            Tamano = zgcGraphics.MeasureString("MDR" & CadenaAdic, Etiqueta)
            lapPluma.Color = Color.Blue
            lapPluma.Width = 3
            lapPluma.DashStyle = Drawing2D.DashStyle.Solid
            ' Each row's sample line is drawn at half the text height below the row top (5 here,
            ' AltoNum later), nudged by a pixel, so it lines up with the text.
            zgcGraphics.DrawLine(lapPluma, New Point(5, (Tamano.Height / 2) + 4), New Point(40, (Tamano.Height / 2) + 4))
            zgcGraphics.DrawString("MDR" & CadenaAdic, Etiqueta, Brushes.Black, New PointF(45, 5))
            ' The row width is the text start (45) plus the measured width with 10% slack plus a 5
            ' px margin. For example, a width of 100 gives 45 + 110 + 5 = 160. AltoNum becomes the
            ' top of the next row, with 10% slack and 5 px spacing.
            AnchoString = 45 + 1.1 * Tamano.Width + 5
            AltoNum = 5 + 1.1 * Tamano.Height + 5

            Tamano = zgcGraphics.MeasureString("StdDev" & CadenaAdic, Etiqueta)
            lapPluma.Color = Color.Red
            lapPluma.Width = 3
            lapPluma.DashStyle = Drawing2D.DashStyle.Solid
            zgcGraphics.DrawLine(lapPluma, New Point(5, (Tamano.Height / 2) + AltoNum - 1), New Point(40, (Tamano.Height / 2) + AltoNum - 1))
            zgcGraphics.DrawString("StdDev" & CadenaAdic, Etiqueta, Brushes.Black, New PointF(45, AltoNum))
            ' AnchoString keeps the widest row seen so far, so the box fits the longest label.
            If AnchoString < 45 + 1.1 * Tamano.Width + 5 Then AnchoString = 45 + 1.1 * Tamano.Width + 5
            AltoNum = AltoNum + 1.1 * Tamano.Height + 5
            ' Ghost rows are dark gray: solid for MDR and dotted for StdDev.
            If cbFantasma.Checked Then
                CadenaAdic = "MDR - " & My.Resources.MultIdioma.String91
                Tamano = zgcGraphics.MeasureString(CadenaAdic, Etiqueta)
                lapPluma.Color = Color.DarkGray
                lapPluma.Width = 2
                lapPluma.DashStyle = Drawing2D.DashStyle.Solid
                zgcGraphics.DrawLine(lapPluma, New Point(5, (Tamano.Height / 2) + AltoNum - 1), New Point(40, (Tamano.Height / 2) + AltoNum - 1))
                zgcGraphics.DrawString(CadenaAdic, Etiqueta, Brushes.Black, New PointF(45, AltoNum))
                If AnchoString < 45 + 1.1 * Tamano.Width + 5 Then AnchoString = 45 + 1.1 * Tamano.Width + 5
                AltoNum = AltoNum + 1.1 * Tamano.Height + 5

                CadenaAdic = "StdDev - " & My.Resources.MultIdioma.String91
                Tamano = zgcGraphics.MeasureString(CadenaAdic, Etiqueta)
                lapPluma.Color = Color.DarkGray
                lapPluma.Width = 2
                lapPluma.DashStyle = Drawing2D.DashStyle.Dot
                zgcGraphics.DrawLine(lapPluma, New Point(5, (Tamano.Height / 2) + AltoNum - 1), New Point(40, (Tamano.Height / 2) + AltoNum - 1))
                zgcGraphics.DrawString(CadenaAdic, Etiqueta, Brushes.Black, New PointF(45, AltoNum))
                If AnchoString < 45 + 1.1 * Tamano.Width + 5 Then AnchoString = 45 + 1.1 * Tamano.Width + 5
                AltoNum = AltoNum + 1.1 * Tamano.Height + 5
            End If
            ' Comparison rows use dark green with the same solid/dotted pattern.
            If NumFun <= FunVuls.Length - 1 Then
                CadenaAdic = "MDR - " & My.Resources.MultIdioma.String92
                Tamano = zgcGraphics.MeasureString(CadenaAdic, Etiqueta)
                lapPluma.Color = Color.DarkGreen
                lapPluma.Width = 2
                lapPluma.DashStyle = Drawing2D.DashStyle.Solid
                zgcGraphics.DrawLine(lapPluma, New Point(5, (Tamano.Height / 2) + AltoNum - 1), New Point(40, (Tamano.Height / 2) + AltoNum - 1))
                zgcGraphics.DrawString(CadenaAdic, Etiqueta, Brushes.Black, New PointF(45, AltoNum))
                If AnchoString < 45 + 1.1 * Tamano.Width + 5 Then AnchoString = 45 + 1.1 * Tamano.Width + 5
                AltoNum = AltoNum + 1.1 * Tamano.Height + 5

                CadenaAdic = "StdDev - " & My.Resources.MultIdioma.String92
                Tamano = zgcGraphics.MeasureString(CadenaAdic, Etiqueta)
                lapPluma.Color = Color.DarkGreen
                lapPluma.Width = 2
                lapPluma.DashStyle = Drawing2D.DashStyle.Dot
                zgcGraphics.DrawLine(lapPluma, New Point(5, (Tamano.Height / 2) + AltoNum - 1), New Point(40, (Tamano.Height / 2) + AltoNum - 1))
                zgcGraphics.DrawString(CadenaAdic, Etiqueta, Brushes.Black, New PointF(45, AltoNum))
                If AnchoString < 45 + 1.1 * Tamano.Width + 5 Then AnchoString = 45 + 1.1 * Tamano.Width + 5
                AltoNum = AltoNum + 1.1 * Tamano.Height + 5
            End If
            ' Sizes the picture box to the accumulated width and height. Only this top-left part
            ' of the bitmap is shown.
            pbLeyenda.Width = AnchoString
            pbLeyenda.Height = AltoNum
            ' Chart.Rect is read only after the chart has been repainted twice and pending
            ' messages have been processed.
            zgcGrafica.Refresh()
            Application.DoEvents()
            zgcGrafica.Refresh()
            Application.DoEvents()

            ' Chart.Rect is relative to zgcGrafica, so the chart's Left and Top are added to
            ' compare it with the legend's position in the shared parent.
            RectCont = zgcGrafica.GraphPane.Chart.Rect

            ' Si se sale del área de la gráfica la metemos dentro
            If pbLeyenda.Left < RectCont.Left + zgcGrafica.Left + 5 Then pbLeyenda.Left = RectCont.Left + zgcGrafica.Left + 5
            If pbLeyenda.Top < RectCont.Top + zgcGrafica.Top + 5 Then pbLeyenda.Top = RectCont.Top + zgcGrafica.Top + 5
            ' The right and bottom rules run after the left and top ones. If the legend is larger
            ' than the chart, it ends up aligned to the right and bottom margins.
            If pbLeyenda.Left + pbLeyenda.Width > RectCont.Left + zgcGrafica.Left + RectCont.Width - 5 Then
                pbLeyenda.Left = RectCont.Left + zgcGrafica.Left + RectCont.Width - 5 - pbLeyenda.Width
            End If
            If pbLeyenda.Top + pbLeyenda.Height > RectCont.Top + zgcGrafica.Top + RectCont.Height - 5 Then
                pbLeyenda.Top = RectCont.Top + zgcGrafica.Top + RectCont.Height - 5 - pbLeyenda.Height
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the start positions of the legend and the cursor. Cursor.Position is in screen
    ''' coordinates, so only differences from it are used when dragging.
    ''' </summary>
    Private Sub pbLeyenda_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbLeyenda.MouseDown
        PosINILey = pbLeyenda.Location
        PosINIMouse = Cursor.Position
    End Sub

    ''' <summary>
    ''' Moves the legend by the cursor's offset from the drag start. For example, a legend at
    ''' (100,50) with the mouse going from (400,300) to (430,290) goes to (130,40). It is then
    ''' clamped 5 px inside the chart rectangle.
    ''' </summary>
    Private Sub pbLeyenda_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbLeyenda.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim PosiMouse As Point
            Dim RectCont As RectangleF
            Dim x, y As Integer
            PosiMouse = Cursor.Position
            RectCont = zgcGrafica.GraphPane.Chart.Rect
            x = PosINILey.X + (PosiMouse.X - PosINIMouse.X)
            y = PosINILey.Y + (PosiMouse.Y - PosINIMouse.Y)
            If x < RectCont.Left + zgcGrafica.Left + 5 Then x = RectCont.Left + zgcGrafica.Left + 5
            If y < RectCont.Top + zgcGrafica.Top + 5 Then y = RectCont.Top + zgcGrafica.Top + 5
            If x + pbLeyenda.Width > RectCont.Left + zgcGrafica.Left + RectCont.Width - 5 Then _
                    x = RectCont.Left + zgcGrafica.Left + RectCont.Width - 5 - pbLeyenda.Width
            If y + pbLeyenda.Height > RectCont.Top + zgcGrafica.Top + RectCont.Height - 5 Then _
                    y = RectCont.Top + zgcGrafica.Top + RectCont.Height - 5 - pbLeyenda.Height
            pbLeyenda.Left = x
            pbLeyenda.Top = y
        End If
    End Sub

    Private Sub pbLeyenda_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbLeyenda.MouseUp
        PosINILey.X = -10
        PosINILey.Y = -10
    End Sub

    ''' <summary>
    ''' The legend is not part of the ZedGraph image, so it is painted onto the captured image at
    ''' its offset from the chart control and given a black border.
    ''' </summary>
    Private Sub btCopiarGrafica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btCopiarGrafica.Click
        Dim Imagen As Image
        Dim Grafico As Graphics

        Imagen = zgcGrafica.GetImage
        If pbLeyenda.Visible Then
            Grafico = Graphics.FromImage(Imagen)
            ' The source rectangle takes only the used width×height corner of the 400x300 legend
            ' bitmap.
            Grafico.DrawImage(pbLeyenda.Image, New Rectangle(New Point(pbLeyenda.Left - zgcGrafica.Left, pbLeyenda.Top - zgcGrafica.Top), New Size(pbLeyenda.Width, pbLeyenda.Height)), New Rectangle(New Point(0, 0), New Size(pbLeyenda.Width, pbLeyenda.Height)), GraphicsUnit.Pixel)
            Grafico.DrawRectangle(Pens.Black, New Rectangle(New Point(pbLeyenda.Left - zgcGrafica.Left, pbLeyenda.Top - zgcGrafica.Top), New Size(pbLeyenda.Width, pbLeyenda.Height)))
            Grafico.Save()
            Grafico.Dispose()
            Grafico = Nothing
        End If
        Clipboard.SetImage(Imagen)
        tsslMensaje.Text = My.Resources.MultIdioma.String93
    End Sub

    ''' <summary>
    ''' One handler serves all the chart menu items and dispatches on the late-bound sender.Name.
    ''' </summary>
    Private Sub MenuEmergenteGrafica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiVerUndos.Click, tsmiComparar.Click, tsmiVerLeyenda.Click, tsmiCopiarGraf.Click, tsmiRedibujar.Click, tsmiMovWin.Click, tsmiZoomWin.Click
        If sender Is Nothing Then Exit Sub
        Select Case sender.Name
            Case "tsmiVerUndos"
                ' Toggles the ghost checkbox and mirrors its state on the menu item, keeping both
                ' in step.
                cbFantasma.Checked = Not cbFantasma.Checked
                sender.Checked = cbFantasma.Checked
            Case "tsmiComparar"
                btComparar_Click(cmsGrafica, Nothing)
            Case "tsmiVerLeyenda"
                btVerLeyenda_Click(Nothing, Nothing)
            Case "tsmiRedibujar"
                DibujarFuncion()
            Case "tsmiCopiarGraf"
                btCopiarGrafica_Click(Nothing, Nothing)
            Case "tsmiZoomWin"
                ' Zoom and move are exclusive: turning one on clears the other, and both may be
                ' off.
                tsmiZoomWin.Checked = Not tsmiZoomWin.Checked
                tsmiMovWin.Checked = False
            Case "tsmiMovWin"
                tsmiZoomWin.Checked = False
                tsmiMovWin.Checked = Not tsmiMovWin.Checked
        End Select
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then adjusts sigma on a copy of the current undo entry and pushes the
    ''' result as a new entry.
    ''' </summary>
    Private Sub btAjusCur0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btAjusCur0.Click
        If MsgBox(FormatStr(My.Resources.MultIdioma.String94, 25), vbYesNo + vbExclamation) <> vbYes Then Exit Sub

        Dim NewVul As VulnerabilityItem

        NewVul = Undo2VulnerabilityItem(ArrUndos(PosUndos))
        ' If Adjust_Sigma throws, the message is shown and execution still goes on to push NewVul
        ' as a new undo entry.
        Try
            Adjust_Sigma(NewVul)
        Catch ex As Exception
            MsgBox(FormatStr(My.Resources.MultIdioma.String95 & ex.Message, 50), vbExclamation)
        End Try

        ' ReDim Preserve to PosUndos + 1 drops any entries past the cursor before appending. For
        ' example, with entries 0..4 and PosUndos = 2, entries 3 and 4 are replaced by the new
        ' snapshot at index 3.
        ReDim Preserve ArrUndos(PosUndos + 1)
        PosUndos = PosUndos + 1
        ' The previous entry's ConError is carried into the new snapshot.
        ArrUndos(PosUndos) = VulnerabilityItem2Undo(NewVul, ArrUndos(PosUndos - 1).ConError, "")

        ' The redraw and the state check run after the new entry is in place, so they reflect the
        ' adjusted curve.
        DibujarFuncion()
        VerfEstado()
        tsslMensaje.Text = My.Resources.MultIdioma.String96
    End Sub

    ''' <summary>
    ''' The legend is hidden whenever pnFondoGraf becomes visible.
    ''' </summary>
    Private Sub pnFondoGraf_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnFondoGraf.VisibleChanged
        If pnFondoGraf.Visible Then
            pbLeyenda.Visible = False
        End If
    End Sub

End Class
