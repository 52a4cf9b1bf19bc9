' Builds the editing controls for the current undo state of a vulnerability function and handles
' mouse and key input on the ZedGraph chart, both for picking point values and for zooming or
' panning. CrearControlesEdicion reads ArrUndos at PosUndos and shows either slider and number
' pairs held in ArrConts or the point grid dgvPuntosMan. CambioValor keeps each slider and number
' in step, and a later Enter key or left mouse release saves an undo state. Picking a point
' follows a fixed order: btPunEdit_Click sets CancelPunto to 1 and waits, then the chart's
' MouseUp, KeyUp or LostFocus handler ends the wait. Zooming and panning share LastPunto,
' LastPunto2 and PunDow between MouseDown and MouseUp.
Imports System.Windows.Forms
Imports CAPRAVul
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

  '' Uso de ratoneda para introducir puntos

  Private Sub CrearControlesEdicion()
    ' BVis becomes False only when there is no undo state, and then every editing control except
    ' the edit buttons and "pBotones" is disabled.
    Dim BVis As Boolean = True
    Dim I, K As Integer
    Dim TmpLim(,) As Double

    Dim TmpParam As FunVulner

    '' Crear Botones para poder modificar la funcion
    If ArrUndos.Length <= 0 Then BVis = False

    ' Saving needs more than one undo state, meaning at least one edit after the first state. The
    ' same flag marks the edited function as changed, but only when CurvaEdit is a valid index.
    btGuardarFun.Enabled = ArrUndos.Length > 1
    If CurvaEdit >= 0 And CurvaEdit < FunVuls.Length Then FunVuls(CurvaEdit).Cambios = btGuardarFun.Enabled

    ' At the first undo state, apply, undo and redo are disabled. When there is data, undo and
    ' redo are worked out again near the end of this method.
    If PosUndos <= 0 Then
      btAplicarFun.Enabled = False
      btUndo.Enabled = False
      btRedo.Enabled = False
    End If

    '' #########################################
    '' Inhabilitar los botones del panel izquierdo.
    For I = 0 To xpParametros.Controls.Count - 1
      ' The empty branches skip the four edit buttons so they keep the state set above. Every
      ' other control in the left panel follows BVis.
      If btAplicarFun Is xpParametros.Controls(I) Then

      ElseIf btGuardarFun Is xpParametros.Controls(I) Then

      ElseIf btUndo Is xpParametros.Controls(I) Then

      ElseIf btRedo Is xpParametros.Controls(I) Then

      Else
        xpParametros.Controls(I).Enabled = BVis
      End If
    Next
    For I = 0 To scSeparador.Panel2.Controls.Count - 1
      ' "pBotones" stays enabled in every case. All other controls in the right panel follow BVis.
      If Not (scSeparador.Panel2.Controls(I).Name = "pBotones") Then
        scSeparador.Panel2.Controls(I).Enabled = BVis
      Else
        scSeparador.Panel2.Controls(I).Enabled = True
      End If
    Next

    ' With no undo state, the fields are cleared, the chart is hidden and its background panel is
    ' shown. The method returns before ArrUndos(PosUndos) is read.
    If Not BVis Then
      tbNomFunc.Text = ""
      nudPuntosCal.Value = 2
      cbTipoCalc.SelectedIndex = -1
      cbTipoInten.SelectedIndex = -1
      cbUniInten.SelectedIndex = -1
      tbMaxInten.Text = ""
      zgcGrafica.Visible = False
      pnFondoGraf.Visible = Not (zgcGrafica.Visible)
      Exit Sub
    End If

    '' #########################################
    ActualControles = True
    ' Every value comes from the undo state at PosUndos. rbVulnerFis decides whether the physical
    ' or the human parameter set supplies the point count and the method.
    cbTipoInten.SelectedIndex = ArrUndos(PosUndos).TipoInt
    cbUniInten.SelectedIndex = ArrUndos(PosUndos).TipoUnd
    If rbVulnerFis.Checked Then
      nudPuntosCal.Value = ArrUndos(PosUndos).Fisica.TotPun
      cbTipoCalc.SelectedIndex = ArrUndos(PosUndos).Fisica.Metodo
    Else
      nudPuntosCal.Value = ArrUndos(PosUndos).Humana.TotPun
      cbTipoCalc.SelectedIndex = ArrUndos(PosUndos).Humana.Metodo
    End If
    ' An infinite or NaN TipoDelta shows "0". Otherwise the maximum intensity is points times
    ' delta, rounded to 5 decimals, for example 20 × 0.25 = 5.
    If Single.IsInfinity(ArrUndos(PosUndos).TipoDelta) Or
      Single.IsNaN(ArrUndos(PosUndos).TipoDelta) Then
      tbMaxInten.Text = "0"
    Else
      tbMaxInten.Text = Math.Round(Convert.ToSingle(nudPuntosCal.Value) * ArrUndos(PosUndos).TipoDelta, 5)
    End If
    tbNomFunc.Text = NombreFILE(ArrUndos(PosUndos).Nombre)

    Me.Cursor = Cursors.WaitCursor


    If rbVulnerFis.Checked Then TmpParam = ArrUndos(PosUndos).Fisica Else TmpParam = ArrUndos(PosUndos).Humana

    ' By_points uses the point grid. Every other method above Empty uses slider and number pairs.
    ' Empty shows neither.
    If cbTipoCalc.SelectedIndex > WELTEZO.Capra.TipoMetodoVul.Empty And cbTipoCalc.SelectedIndex <> WELTEZO.Capra.TipoMetodoVul.By_points Then
      ' The point grid is hidden and cut to one row while the slider panel is in use.
      dgvPuntosMan.Visible = False
      dgvPuntosMan.RowCount = 1

      TmpLim = CalcVul.GetParamLimits("Calc_method_" & cbTipoCalc.SelectedIndex)

      pnConModi.SuspendLayout()

      TotParControl = TmpParam.ParmCalVal.Length - 1

      If Not IsNothing(TmpParam) Then
        ' ArrConts only grows and never shrinks. The loop creates only the controls that are
        ' missing and reuses the ones that already exist.
        If ArrConts.Length <= TotParControl Then
          ReDim Preserve ArrConts(0 To TmpParam.ParmCalVal.Length - 1)
          For I = 0 To ArrConts.Length - 1

            If IsNothing(ArrConts(I).BarraVal) Then
              ArrConts(I).BarraVal = New TrackBar
              AddHandler ArrConts(I).BarraVal.ValueChanged, AddressOf CambioValor
              AddHandler ArrConts(I).BarraVal.MouseUp, AddressOf CambioValor_MOUSE
              ArrConts(I).BarraVal.Parent = pnConModi
              ArrConts(I).BarraVal.Tag = "TraVAL_" & I
              ArrConts(I).BarraVal.Name = "TraVAL_" & I
              ArrConts(I).BarraVal.Anchor = AnchorStyles.Top Or AnchorStyles.Right
              ArrConts(I).BarraVal.Width = 80
              ArrConts(I).BarraVal.Height = 45

              ArrConts(I).BarraVal.Maximum = 100
              ArrConts(I).BarraVal.Minimum = 0
              ArrConts(I).BarraVal.SmallChange = 0
              ArrConts(I).BarraVal.TickFrequency = 5
              ArrConts(I).BarraVal.LargeChange = 10
            End If

            If IsNothing(ArrConts(I).TextVal) Then
              ArrConts(I).TextVal = New NumericUpDown
              AddHandler ArrConts(I).TextVal.ValueChanged, AddressOf CambioValor
              AddHandler ArrConts(I).TextVal.KeyUp, AddressOf CambioValor_ENTER
              AddHandler ArrConts(I).TextVal.MouseUp, AddressOf CambioValor_MOUSE
              ArrConts(I).TextVal.Parent = pnConModi
              ArrConts(I).TextVal.Tag = "NumVAL_" & I
              ArrConts(I).TextVal.Name = "NumVAL_" & I
              ArrConts(I).TextVal.Anchor = AnchorStyles.Top Or AnchorStyles.Left
              ArrConts(I).TextVal.Height = ArrConts(I).BarraVal.Height / 2
              ArrConts(I).TextVal.DecimalPlaces = 3
            End If
            ' With an empty Tag, CambioValor returns at once for this control.
            ArrConts(I).TextVal.Tag = ""
            ArrConts(I).TextVal.Top = 0

            If IsNothing(ArrConts(I).Etiqueta) Then
              ArrConts(I).Etiqueta = New Label
              ArrConts(I).Etiqueta.Name = "EtDAT_" & I
              ArrConts(I).Etiqueta.Parent = pnConModi
              ArrConts(I).Etiqueta.Anchor = AnchorStyles.Top Or AnchorStyles.Left
              ArrConts(I).Etiqueta.TextAlign = ContentAlignment.MiddleLeft
              ArrConts(I).Etiqueta.Height = ArrConts(I).BarraVal.Height / 2
            End If
            ArrConts(I).Etiqueta.Tag = ""
            ArrConts(I).Etiqueta.Top = 0

          Next
        End If

        For I = 0 To TotParControl
          ' A bound is rewritten only when it differs from the limits table or the row is missing.
          ' A missing row, or an upper limit not above the lower, gives 0 to 100.
          If I >= TmpLim.GetLength(0) OrElse ArrConts(I).TextVal.Minimum <> TmpLim(I, 0) Then
            ' A row missing from the limits, or whose upper limit is not above its lower, gives 0 to 100.
            If I < TmpLim.GetLength(0) AndAlso TmpLim(I, 1) > TmpLim(I, 0) Then
              ArrConts(I).TextVal.Minimum = TmpLim(I, 0)
            Else
              ArrConts(I).TextVal.Minimum = 0
            End If
            ArrConts(I).TextVal.Increment = (ArrConts(I).TextVal.Maximum - ArrConts(I).TextVal.Minimum) / 100
          End If
          If I >= TmpLim.GetLength(0) OrElse ArrConts(I).TextVal.Maximum <> TmpLim(I, 1) Then
            If I < TmpLim.GetLength(0) AndAlso TmpLim(I, 1) > TmpLim(I, 0) Then
              ArrConts(I).TextVal.Maximum = TmpLim(I, 1)
            Else
              ArrConts(I).TextVal.Maximum = 100
            End If
            ArrConts(I).TextVal.Increment = (ArrConts(I).TextVal.Maximum - ArrConts(I).TextVal.Minimum) / 100
          End If
          ' The increment is set again for every control so it is one hundredth of the range even
          ' when neither bound changed, for example 0.02 for a range of 0 to 2.
          ArrConts(I).TextVal.Increment = (ArrConts(I).TextVal.Maximum - ArrConts(I).TextVal.Minimum) / 100
        Next
      End If
      pnConModi.ResumeLayout()
      pnConModi.Refresh()
      ' The panel's resize handler is called directly so the new controls are positioned before
      ' the panel is shown.
      pnConModi_Resize(Nothing, Nothing)
      pnConModi.Visible = True

    ElseIf cbTipoCalc.SelectedIndex = WELTEZO.Capra.TipoMetodoVul.By_points Then 'Particular Points
      ' The grid takes the exact place and size of the slider panel, which is hidden in its place.
      dgvPuntosMan.Top = pnConModi.Top
      dgvPuntosMan.Left = pnConModi.Left
      dgvPuntosMan.Width = pnConModi.Width
      dgvPuntosMan.Height = pnConModi.Height
      pnConModi.Visible = False

      dgvPuntosMan.RowHeadersWidth = 25
      dgvPuntosMan.AllowUserToAddRows = False
      dgvPuntosMan.AllowUserToDeleteRows = True
      dgvPuntosMan.AllowUserToOrderColumns = False

      ' There are TotPun + 1 rows for points 0 to TotPun. The columns hold the index (read-only),
      ' the intensity, the MDR and the STD.
      dgvPuntosMan.RowCount = TmpParam.TotPun + 1
      dgvPuntosMan.Columns(0).Frozen = True
      dgvPuntosMan.Columns(0).ReadOnly = True
      dgvPuntosMan.ColumnCount = 4
      dgvPuntosMan.Columns(0).Width = 35

      For I = 1 To dgvPuntosMan.ColumnCount - 1
        dgvPuntosMan.Columns(I).Width = 50
        dgvPuntosMan.Columns(I).SortMode = DataGridViewColumnSortMode.NotSortable
      Next

      For I = 0 To TmpParam.TotPun
        dgvPuntosMan.Rows(I).Cells(0).Value = I
        dgvPuntosMan.Rows(I).Cells(1).Value = TmpParam.PuntInt(I)
        dgvPuntosMan.Rows(I).Cells(2).Value = TmpParam.PuntMDR(I)
        dgvPuntosMan.Rows(I).Cells(3).Value = TmpParam.PuntSTD(I)
      Next
      dgvPuntosMan.Visible = True

    End If
    ActualControles = False

    ' After the redraw, undo needs a position above 0 and redo needs a position below the last
    ' undo state.
    DibujarFuncion()
    If PosUndos <= 0 Then
      btUndo.Enabled = False
    Else
      btUndo.Enabled = True
    End If
    If PosUndos >= ArrUndos.Length - 1 Then
      btRedo.Enabled = False
    Else
      btRedo.Enabled = True
    End If
    btGuardarFun.Enabled = ArrUndos.Length > 1
    If CurvaEdit >= 0 And CurvaEdit < FunVuls.Length Then FunVuls(CurvaEdit).Cambios = btGuardarFun.Enabled

    Me.Cursor = Cursors.Default
  End Sub


  ''' <summary>
  ''' Column 2 takes the MDR and column 3 the STD. A vertical guide is drawn at the selected row's
  ''' intensity, one click is awaited, and the clicked Y becomes the cell's value.
  ''' </summary>
  Private Sub btPunEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btPunEditMDR.Click, btPunEditSTD.Click
    Dim ColCel As Integer

    If sender Is btPunEditMDR Then
      ColCel = 2
    ElseIf sender Is btPunEditSTD Then
      ColCel = 3
    Else
      Exit Sub
    End If
    '' Delta de Maximo minimo
    Dim PuntoScaleDownX, PuntoScaleUpX, PuntoScaleDownY, PuntoScaleUpY As Single
    Dim TotDEL As Single
    ' The axis ranges are saved here and restored after AddCurve, so adding the guide line does
    ' not rescale the chart.
    PuntoScaleUpX = zgcGrafica.GraphPane.XAxis.Scale.Max
    PuntoScaleDownX = zgcGrafica.GraphPane.XAxis.Scale.Min
    PuntoScaleUpY = zgcGrafica.GraphPane.YAxis.Scale.Max
    PuntoScaleDownY = zgcGrafica.GraphPane.YAxis.Scale.Min

    '' Creamos los vectores
    Dim VectY(0 To 1) As Double
    Dim VectX(0 To 1) As Double

    '' Rellenar los vectores con los puntos ya introducidos
    VectX(0) = Val(dgvPuntosMan.Rows(FilaSEL).Cells(1).Value)
    VectX(1) = VectX(0)
    VectY(0) = PuntoScaleDownY
    VectY(1) = PuntoScaleUpY

    zgcGrafica.SuspendLayout()
    Dim TMP As ZedGraph.LineItem
    If sender Is btPunEditSTD Then
      TMP = zgcGrafica.GraphPane.AddCurve("CORX-CLICK", VectX, VectY, Drawing.Color.OrangeRed, ZedGraph.SymbolType.None)
    Else
      TMP = zgcGrafica.GraphPane.AddCurve("CORX-CLICK", VectX, VectY, Drawing.Color.Orange, ZedGraph.SymbolType.None)
    End If
    TMP.Line.Width = 2

    zgcGrafica.GraphPane.XAxis.Scale.Max = PuntoScaleUpX
    zgcGrafica.GraphPane.XAxis.Scale.Min = PuntoScaleDownX
    zgcGrafica.GraphPane.YAxis.Scale.Max = PuntoScaleUpY
    zgcGrafica.GraphPane.YAxis.Scale.Min = PuntoScaleDownY
    zgcGrafica.ResumeLayout()
    zgcGrafica.GraphPane.AxisChange()
    zgcGrafica.Refresh()

    tsslMensaje.Text = My.Resources.MultIdioma.String56
    zgcGrafica.Focus()

    ' CancelPunto 1 means waiting. MouseUp sets it to 0 for the left button and -1 for any other,
    ' and Escape or lost focus set -1. DoEvents lets those handlers run during the loop.
    CancelPunto = 1
    While CancelPunto = 1
      Application.DoEvents()
    End While

    If CancelPunto = 0 Then
      Dim RectGraf As RectangleF = zgcGrafica.GraphPane.Chart.Rect
      ' A click outside the plot rectangle is treated as a cancel.
      If LastPunto.X < RectGraf.Left Or LastPunto.Y < RectGraf.Top Then
        CancelPunto = -1
      ElseIf LastPunto.X > RectGraf.Right Or LastPunto.Y > RectGraf.Bottom Then
        CancelPunto = -1

      Else
        PuntoScaleUpX = zgcGrafica.GraphPane.XAxis.Scale.Max
        PuntoScaleDownX = zgcGrafica.GraphPane.XAxis.Scale.Min
        PuntoScaleUpY = zgcGrafica.GraphPane.YAxis.Scale.Max
        PuntoScaleDownY = zgcGrafica.GraphPane.YAxis.Scale.Min

        Dim ScalX, ScalY As Single
        ' This gives axis units per pixel, with Y measured up from the bottom edge. For a Y axis
        ' of 0 to 1, height 200, bottom 250 and a click at Y 200, the value is 0.005 × 50 = 0.25.
        ScalX = (PuntoScaleUpX - PuntoScaleDownX) / RectGraf.Width
        ScalY = (PuntoScaleUpY - PuntoScaleDownY) / RectGraf.Height

        Dim TmpD As Double = ScalY * (RectGraf.Bottom - LastPunto.Y) + zgcGrafica.GraphPane.YAxis.Scale.Min

        dgvPuntosMan.Rows(FilaSEL).Cells(ColCel).Value = TmpD
        ' Each accepted point saves its own undo state.
        GuardaUndo()
      End If
    End If

    ' A cancel redraws the function, which removes the guide line. Otherwise the next row is
    ' selected and the method calls itself, so clicks fill the column downward until the last row
    ' or a cancel.
    If CancelPunto = -1 Then
      DibujarFuncion()
      tsslMensaje.Text = My.Resources.MultIdioma.String57
    Else
      tsslMensaje.Text = My.Resources.MultIdioma.String58
      FilaSEL = FilaSEL + 1
      If FilaSEL < dgvPuntosMan.RowCount Then
        dgvPuntosMan.Rows(FilaSEL).Selected = True
        btPunEdit_Click(sender, e)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Outside the plot rectangle this returns False and the coordinates are left unchanged. For an X
  ''' axis of 0 to 10, width 500, left 50 and mouse X 300, it shows X:5.0000.
  ''' </summary>
  Private Function zgcGrafica_MouseMoveEvent(ByVal sender As ZedGraph.ZedGraphControl, ByVal e As MouseEventArgs) As Boolean Handles zgcGrafica.MouseMoveEvent
    '' Visualiza las coordenadas actuales del raton
    Dim ScaleX, ScaleY As Single
    Dim RectGraf As RectangleF = zgcGrafica.GraphPane.Chart.Rect
    '' Corroboramos que este dentro de la Grafica
    If e.X < RectGraf.Left Or e.Y < RectGraf.Top Then Return False
    If e.X > RectGraf.Right Or e.Y > RectGraf.Bottom Then Return False

    If zgcGrafica.Cursor <> Cursors.Cross Then zgcGrafica.Cursor = Cursors.Cross
    ScaleX = (zgcGrafica.GraphPane.XAxis.Scale.Max - zgcGrafica.GraphPane.XAxis.Scale.Min) / RectGraf.Width
    ScaleY = (zgcGrafica.GraphPane.YAxis.Scale.Max - zgcGrafica.GraphPane.YAxis.Scale.Min) / RectGraf.Height

    tsslPosX.Text = "X:" & Format(ScaleX * (e.X - RectGraf.Left) + zgcGrafica.GraphPane.XAxis.Scale.Min, "0.0000")
    tsslPosY.Text = "Y:" & Format(ScaleY * (RectGraf.Bottom - e.Y) + zgcGrafica.GraphPane.YAxis.Scale.Min, "0.0000")
    Return True
  End Function

  ''' <summary>
  ''' The left button records the click and releases the wait loop with 0. Any other button gives
  ''' -1.
  ''' </summary>
  Private Function zgcGrafica_MouseUpEvent(ByVal sender As ZedGraph.ZedGraphControl, ByVal e As MouseEventArgs) As Boolean Handles zgcGrafica.MouseUpEvent
    '' Si soltamos el botonIzquierdo del raton
    If e.Button = Windows.Forms.MouseButtons.Left Then
      LastPunto.X = e.X
      LastPunto.Y = e.Y
      CancelPunto = 0
    Else
      CancelPunto = -1
    End If

    If PunDow Then
      If e.Button = Windows.Forms.MouseButtons.Left Then
        ' The axes take the dragged rectangle (Zoom) or shift by the drag (Mover).
        Dim X1, Y1, X2, Y2 As Double
        ' ReverseTransform turns both pixel points into axis values. Zoom needs a drag with
        ' nonzero width and height. Move shifts the axes by minus the drag, so a drag from X 2 to
        ' X 3 lowers both X bounds by 1.
        zgcGrafica.GraphPane.ReverseTransform(LastPunto2, X1, Y1)
        zgcGrafica.GraphPane.ReverseTransform(LastPunto, X2, Y2)
        With zgcGrafica.GraphPane
          If tsmiZoomWin.Checked Then
            If X1 <> X2 And Y1 <> Y2 Then
              .XAxis.Scale.Min = Math.Min(X1, X2) : .XAxis.Scale.Max = Math.Max(X1, X2)
              .YAxis.Scale.Min = Math.Min(Y1, Y2) : .YAxis.Scale.Max = Math.Max(Y1, Y2)
            End If
          Else
            .XAxis.Scale.Min -= X2 - X1 : .XAxis.Scale.Max -= X2 - X1
            .YAxis.Scale.Min -= Y2 - Y1 : .YAxis.Scale.Max -= Y2 - Y1
          End If
        End With
        zgcGrafica.AxisChange()
        zgcGrafica.Invalidate()
      End If
      ' The drag snapshot is hidden and released whichever button ended the drag.
      pnFondoGraf.Visible = False
      pnFondoGraf.Image = Nothing
      pnFondoGraf.SendToBack()
      PunDow = False
    End If
    Return True
  End Function

  ''' <summary>
  ''' In zoom or move mode, this records the drag start and shows a still image of the chart in
  ''' front of it until MouseUp.
  ''' </summary>
  Private Function zgcGrafica_MouseDownEvent(ByVal sender As ZedGraph.ZedGraphControl, ByVal e As MouseEventArgs) As Boolean Handles zgcGrafica.MouseDownEvent
    If tsmiZoomWin.Checked Or tsmiMovWin.Checked Then
      LastPunto2.X = e.X
      LastPunto2.Y = e.Y
      PunDow = True
      pnFondoGraf.Image = zgcGrafica.GetImage
      pnFondoGraf.Visible = True
      pnFondoGraf.BringToFront()
    End If
    Return True
  End Function

  Private Sub zgcGrafica_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles zgcGrafica.KeyUp
    ' Escape cancels a pending point pick.
    If e.KeyCode = Keys.Escape Then CancelPunto = -1
  End Sub

  Private Sub zgcGrafica_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles zgcGrafica.LostFocus
    ' Losing focus cancels a pending point pick, so the wait loop cannot hang after the user
    ' leaves the chart.
    CancelPunto = -1
  End Sub


  '' #######################################################
  '' Procedimientos de Control de Cambio de las barras
  Private Sub CambioValor(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Bucle blocks re-entry. Setting the partner control raises ValueChanged again, and that
    ' nested call returns without any effect.
    Static Bucle As Boolean
    If sender.tag = "" Then Exit Sub
    Dim Converx As String
    Dim NumBarr As Integer
    Dim NumBarrT As Single
    ' The index starts at character 8, after the 7-character prefix, so "TraVAL_12" gives 12.
    Converx = Mid(sender.tag, 8)
    NumBarr = CInt(Converx)
    If Bucle Then Exit Sub
    Bucle = True

    If InStr(sender.tag, "NumVAL") > 0 Then
      If ArrConts(NumBarr).TextVal.Maximum > ArrConts(NumBarr).TextVal.Minimum Then
        ' This converts the number to a slider percent. For a range of 0 to 2 and a value of 0.5
        ' it gives 25, and a zero range gives 0.
        NumBarrT = Convert.ToSingle(100 * (ArrConts(NumBarr).TextVal.Value - ArrConts(NumBarr).TextVal.Minimum) / (ArrConts(NumBarr).TextVal.Maximum - ArrConts(NumBarr).TextVal.Minimum))
      Else
        NumBarrT = 0
      End If
      If Not (ArrConts(NumBarr).BarraVal.Value = NumBarrT) Then
        ArrConts(NumBarr).BarraVal.Value = NumBarrT
        NuevoValor = True
      End If
    Else

      ' This converts the slider percent to a value, so 25 on a range of 0 to 2 gives 0.5.
      ' NuevoValor marks a change that has not been saved.
      NumBarrT = Convert.ToSingle((ArrConts(NumBarr).TextVal.Maximum - ArrConts(NumBarr).TextVal.Minimum) * ArrConts(NumBarr).BarraVal.Value / 100 + ArrConts(NumBarr).TextVal.Minimum)
      If Not (Convert.ToSingle(ArrConts(NumBarr).TextVal.Value) = NumBarrT) Then
        ArrConts(NumBarr).TextVal.Value = NumBarrT
        NuevoValor = True
      End If
    End If
    Bucle = False
  End Sub

  Private Sub CambioValor_ENTER(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    ' An undo state is saved only when Enter follows a change. The flag is cleared after any key.
    If e.KeyCode = Keys.Enter And NuevoValor Then
      GuardaUndo()
    End If
    NuevoValor = False
  End Sub
  Private Sub CambioValor_MOUSE(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ' An undo state is saved only when a left mouse release follows a change. The flag is cleared
    ' after any button.
    If e.Button = MouseButtons.Left And NuevoValor Then
      GuardaUndo()
    End If
    NuevoValor = False
  End Sub

End Class
