' Keeps an undo/redo history of edits to the vulnerability function being edited and hosts the
' form's related button handlers. ArrUndos holds the snapshots and PosUndos the index of the one
' shown. The undo and redo buttons and the history menu move PosUndos, rebuild the editors with
' CrearControlesEdicion and refresh the button states. Paste, Bezier fit and Apply add entries
' through GuardaUndo. Saving writes the current snapshot back into FunVuls(CurvaEdit) and then
' IniciaUndos cuts the history back to one "Original" entry.
Imports System.Resources
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form


#Region "Manejo de Undo/Redo"
    ''' <summary>
    ''' Shared by both buttons: a left click steps one entry, and any other button opens a menu of
    ''' the entries on that side of the current one.
    ''' </summary>
    Private Sub btUndo_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btRedo.MouseUp, btUndo.MouseUp
        Dim i As Integer
        ' Undo lists indices 0 to PosUndos-1 and redo lists PosUndos+1 to the end, so the current
        ' entry is never listed; with PosUndos = 0 the undo range is 0 to -1 and no menu opens.
        If e.Button <> Windows.Forms.MouseButtons.Left Then
            ' Salio con otro boton
            cmsUndosRedos.Close()
            cmsUndosRedos.Items.Clear()
            Dim PosIni As Integer
            Dim PosFin As Integer
            If sender Is btUndo Then
                PosIni = 0
                PosFin = PosUndos - 1
            Else
                PosIni = PosUndos + 1
                PosFin = ArrUndos.Length - 1
            End If
            For i = PosIni To PosFin
                ' Right-aligns the 1-based number in four characters: for i = 4, "      5" has
                ' length 7 and Mid from 4 gives "   5".
                Dim txmnu As String = Space(6) & (i + 1)
                txmnu = Mid(txmnu, Len(txmnu) - 3)
                txmnu += "|" & ArrUndos(i).ResCambio
                Dim mnu As ToolStripMenuItem = cmsUndosRedos.Items.Add(txmnu)
                ' Tag carries the history index for mnuSelUndo_Click; since Items was just
                ' cleared, position i - PosIni is the item just added.
                mnu.Tag = i
                AddHandler cmsUndosRedos.Items(i - PosIni).Click, AddressOf mnuSelUndo_Click
            Next
            If cmsUndosRedos.Items.Count > 0 Then
                cmsUndosRedos.Show(sender, New Point(sender.Width / 2, sender.Height / 2))
            End If
            Exit Sub
        End If
        ' Left click moves by one; an out-of-range target only disables the button that asked, and
        ' a sender that is neither button leaves.
        Dim NewPos As Integer = PosUndos
        If sender Is btUndo Then NewPos -= 1 : Else If sender Is btRedo Then NewPos += 1 : Else Exit Sub
        If NewPos < 0 Then btUndo.Enabled = False : Exit Sub
        If NewPos > ArrUndos.Length - 1 Then btRedo.Enabled = False : Exit Sub
        If NewPos = PosUndos Then Exit Sub
        PosUndos = NewPos
        CrearControlesEdicion()
        If PosUndos <= 0 Then btUndo.Enabled = False : Else btUndo.Enabled = True
        If PosUndos >= ArrUndos.Length - 1 Then btRedo.Enabled = False : Else btRedo.Enabled = True
        ' Saving is possible once any edit exists beyond the first entry, and that flag is
        ' mirrored as the change mark of the curve being edited when CurvaEdit is in range.
        btGuardarFun.Enabled = (ArrUndos.Length > 1)
        If CurvaEdit >= 0 And CurvaEdit < FunVuls.Length Then FunVuls(CurvaEdit).Cambios = btGuardarFun.Enabled
        ' Paste, Bezier fit and point-edit buttons are shown only for the method By_points.
        btPegarPorPuntos.Visible = (cbTipoCalc.SelectedIndex = WELTEZO.Capra.TipoMetodoVul.By_points)
        btAjustaBezier.Visible = btPegarPorPuntos.Visible
        btPunEditMDR.Visible = btPegarPorPuntos.Visible
        btPunEditSTD.Visible = btPegarPorPuntos.Visible
        ' The point-edit buttons always start disabled after moving through the history.
        btPunEditMDR.Enabled = False
        btPunEditSTD.Enabled = btPunEditMDR.Enabled

    End Sub
#End Region
    ''' <summary>
    ''' Copies the points of the current snapshot, for the physical or human function per the radio
    ''' button, as one tab-separated line per point: intensity, MDR, STD for indices 0 to TotPun
    ''' inclusive.
    ''' </summary>
    Private Sub btCopiarPorPuntos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCopiarPorPuntos.Click
        If PosUndos >= ArrUndos.Length Then
        Else
            If PosUndos < 0 Then Exit Sub
            ' Copiar al clipboard
            Try
                My.Computer.Clipboard.Clear()
                Dim vul As FunVulner
                If rbVulnerFis.Checked Then vul = ArrUndos(PosUndos).Fisica : Else vul = ArrUndos(PosUndos).Humana
                Dim txCp As String = ""
                For i As Integer = 0 To vul.TotPun
                    txCp += vul.PuntInt(i) & vbTab & vul.PuntMDR(i) & vbTab & vul.PuntSTD(i) & vbCrLf
                Next
                My.Computer.Clipboard.SetText(txCp)
                tsslMensaje.Text = My.Resources.MultIdioma.String77
            Catch ex As Exception
                tsslMensaje.Text = My.Resources.MultIdioma.String78
            End Try
        End If
    End Sub

    Private Sub btPegarPorPuntos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btPegarPorPuntos.Click
        ' Leer del clipboard
        Dim buf(,) As Double
        Dim txPeg As String
        Dim i As Integer = 1
        Try
            txPeg = My.Computer.Clipboard.GetText()
        Catch ex As Exception
            tsslMensaje.Text = My.Resources.MultIdioma.String79
            Exit Sub
        End Try
        ' i serves as a validity flag: the text must be non-empty and contain both a carriage
        ' return and a tab.
        If txPeg = "" Then i = 0
        If InStr(txPeg, vbCr) = 0 Then i = 0
        If InStr(txPeg, vbTab) = 0 Then i = 0
        If i = 0 Then tsslMensaje.Text = My.Resources.MultIdioma.String80 : Exit Sub
        i = MsgBox(FormatStr(My.Resources.MultIdioma.String81, 50), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Text)
        If i <> vbYes Then Exit Sub
        ' One column of three values per grid row; extra clipboard lines are ignored and missing
        ' ones leave zeros.
        ReDim buf(2, dgvPuntosMan.RowCount - 1)
        ' The added line end makes the last line parse like the others.
        txPeg &= vbCrLf
        i = 0
        While InStr(txPeg, vbCr) > 0 And i <= dgvPuntosMan.RowCount - 1
            ' The added tab lets the last field end like the others; up to three fields are read,
            ' so "0.5<tab>0.1<tab>0.02" gives 0.5, 0.1 and 0.02 for this row.
            Dim lPeg As String = Mid(txPeg, 1, InStr(txPeg, vbCr) - 1) & vbTab
            Dim j As Integer = 0
            While InStr(lPeg, vbTab) > 0 And j <= 2
                buf(j, i) = ValNum(Trim(Mid(lPeg, 1, InStr(lPeg, vbTab) - 1)))
                lPeg = Trim(Mid(lPeg, InStr(lPeg, vbTab) + 1))
                j += 1
            End While
            txPeg = Trim(Mid(txPeg, InStr(txPeg, vbCr) + 1))
            i += 1
        End While
        ' Compares the pasted intensities with grid column 1 at Single precision and asks only
        ' once, at the first mismatch.
        For i = 0 To dgvPuntosMan.RowCount - 1
            If CSng(dgvPuntosMan.Rows(i).Cells(1).Value) <> CSng(buf(0, i)) Then
                i = MsgBox(FormatStr(My.Resources.MultIdioma.String82, 50), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Text)
                If i <> vbYes Then Exit Sub
                Exit For
            End If
        Next
        ' Writes the pasted values into grid columns 1 to 3, replacing the intensities as well.
        For i = 0 To dgvPuntosMan.RowCount - 1
            For j As Integer = 0 To 2
                dgvPuntosMan.Rows(i).Cells(j + 1).Value = buf(j, i)
            Next
        Next
        ' Guarda Undo
        GuardaUndo()
        tsslMensaje.Text = My.Resources.MultIdioma.String83
    End Sub

    Private Sub btAjustaBezier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAjustaBezier.Click
        ' Resamples MDR and STD with ReajustaCurva at 21 evenly spaced intensities from 0 to the
        ' last point's intensity, e.g. step 0.1 when that intensity is 2.0.
        Const MaxPun As Integer = 20
        Dim CSpline As New BezierCurve()
        Dim ArrX(MaxPun), ArrYMDR(MaxPun), ArrYSTD(MaxPun) As Double
        Dim RPMDR(MaxPun), RPSTD(MaxPun) As Double
        Dim vul As FunVulner
        If rbVulnerFis.Checked Then vul = ArrUndos(PosUndos).Fisica : Else vul = ArrUndos(PosUndos).Humana
        For i As Integer = 0 To MaxPun
            ArrX(i) = (i / MaxPun) * vul.PuntInt(vul.TotPun)
            ArrYMDR(i) = ReajustaCurva(vul.PuntInt, vul.PuntMDR, ArrX(i))
            ArrYSTD(i) = ReajustaCurva(vul.PuntInt, vul.PuntSTD, ArrX(i))
        Next
        ' Bezier2D gets MaxPun / 2 = 10; the last value is then set back to the resampled end so
        ' the fitted curve keeps the original endpoint.
        CSpline.Bezier2D(ArrYMDR, MaxPun / 2, RPMDR) ' Ajusta curva de Bezier
        RPMDR(MaxPun) = ArrYMDR(MaxPun)
        CSpline.Bezier2D(ArrYSTD, MaxPun / 2, RPSTD) ' Ajusta curva de Bezier
        RPSTD(MaxPun) = ArrYSTD(MaxPun)
        ' Each existing grid row gets new MDR and STD read off the fitted curve at its own
        ' intensity; indices past the grid's row count are skipped.
        For i As Integer = 0 To vul.TotPun
            If dgvPuntosMan.RowCount - 1 >= i Then
                dgvPuntosMan.Rows(i).Cells(2).Value = ReajustaCurva(ArrX, RPMDR, dgvPuntosMan.Rows(i).Cells(1).Value)
                dgvPuntosMan.Rows(i).Cells(3).Value = ReajustaCurva(ArrX, RPSTD, dgvPuntosMan.Rows(i).Cells(1).Value)
            End If
        Next
        GuardaUndo()
        tsslMensaje.Text = My.Resources.MultIdioma.String84
    End Sub

    Private Sub mnuSelUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Jumps straight to the index stored in the item's Tag, then refreshes the buttons the
        ' same way a left click on undo or redo does.
        PosUndos = Val(CStr(CType(sender, ToolStripMenuItem).Tag))
        CrearControlesEdicion()
        If PosUndos <= 0 Then btUndo.Enabled = False : Else btUndo.Enabled = True
        If PosUndos >= ArrUndos.Length - 1 Then btRedo.Enabled = False : Else btRedo.Enabled = True
        btGuardarFun.Enabled = (ArrUndos.Length > 1)
        If CurvaEdit >= 0 And CurvaEdit < FunVuls.Length Then FunVuls(CurvaEdit).Cambios = btGuardarFun.Enabled
        btPegarPorPuntos.Visible = (cbTipoCalc.SelectedIndex = WELTEZO.Capra.TipoMetodoVul.By_points)
        btAjustaBezier.Visible = btPegarPorPuntos.Visible
        btPunEditMDR.Visible = btPegarPorPuntos.Visible
        btPunEditSTD.Visible = btPegarPorPuntos.Visible
        btPunEditMDR.Enabled = False
        btPunEditSTD.Enabled = btPunEditMDR.Enabled
    End Sub

    ''' <summary>
    ''' Needs CurvaEdit to index FunVuls; the single entry is built from that curve's stored
    ''' function.
    ''' </summary>
    Public Sub IniciaUndos()
        PosUndos = 0
        ReDim ArrUndos(PosUndos)
        ArrUndos(PosUndos) = VulnerabilityItem2Undo(FunVuls(CurvaEdit).Funcion, "", "Original")
    End Sub
    Private Sub btGuardarFun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btGuardarFun.Click
        ' A snapshot with error text is never saved; the text is shown instead.
        If ArrUndos(PosUndos).ConError <> "" Then
            tsslMensaje.Text = ArrUndos(PosUndos).ConError
            Beep()
            Exit Sub
        End If
        Cambios = True
        ' Description and creator are kept aside because the converted snapshot replaces the whole
        ' function object.
        Dim Descrip As String = FunVuls(CurvaEdit).Funcion.Description
        Dim Autor As String = FunVuls(CurvaEdit).Funcion.MetaData.Creator
        FunVuls(CurvaEdit).Funcion = Undo2VulnerabilityItem(ArrUndos(PosUndos))
        FunVuls(CurvaEdit).Funcion.Description = Descrip
        FunVuls(CurvaEdit).Funcion.MetaData.Creator = Autor
        FunVuls(CurvaEdit).Cambios = False
        tsslMensaje.Text = My.Resources.MultIdioma.String85
        ' Regenerates both previews, for the True and False forms, at the picture box's current
        ' size.
        FunVuls(CurvaEdit).VistaPrevia(0) = VistaPreviaVuls(FunVuls(CurvaEdit).Funcion, True, pbCurva.Width, pbCurva.Height)
        FunVuls(CurvaEdit).VistaPrevia(1) = VistaPreviaVuls(FunVuls(CurvaEdit).Funcion, False, pbCurva.Width, pbCurva.Height)
        btAntCurva_Click(Nothing, Nothing)
        ' Resetting the history after saving means undo cannot go back past a save.
        IniciaUndos()
        VerfEstado()
        DibujarFuncion()
        tsslMensaje.Text = My.Resources.MultIdioma.String86
    End Sub
    Private Sub btAplicarFun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAplicarFun.Click
        GuardaUndo()
    End Sub
    ''' <summary>
    ''' Copies the PathControl of an AnimeOBJs bound to this form; clipboard errors are ignored and
    ''' the message box still shows the path.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim AniOBJ As New TutorCLASS.AnimeOBJs
        AniOBJ.Ventana = Me
        Dim txError As String = AniOBJ.PathControl
        My.Computer.Clipboard.Clear()
        Try
            My.Computer.Clipboard.SetText(txError)
        Catch ex As Exception
        End Try
        MsgBox("Direccion del control copiada al portapapeles" & vbCrLf & txError, MsgBoxStyle.Exclamation)
    End Sub
    Private Sub btAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAyuda.Click
        CerraVentMenu()
        Dim Ubic As Rectangle
        ' Builds the help button's rectangle with the panel offset added and converts it to screen
        ' coordinates through cbUserID, so the help window opens just below the button with its
        ' right edge about 10 pixels past the button's.
        Ubic.X = btAyuda.Left
        Ubic.Y = btAyuda.Top + pBotones.Top
        Ubic.Width = btAyuda.Width
        Ubic.Height = btAyuda.Height
        Ubic = Me.cbUserID.RectangleToScreen(Ubic)
        Dim YVent As Integer = Ubic.Top + Ubic.Height
        Dim XVent As Integer = btAyuda.Left + btAyuda.Width + Me.Left + 10 - winAYUDA.Width
        winAYUDA.Left = XVent
        winAYUDA.Top = YVent
        EsperarFinMenu(winAYUDA)
    End Sub

    Private Sub tsslMensaje_Click(sender As System.Object, e As System.EventArgs) Handles tsslMensaje.Click
        Dim TipMsg As MsgBoxStyle = MsgBoxStyle.Information
        If tsslMensaje.Text = "" Then
        Else
            ' Any status text containing "error", in any case, is shown with the critical icon.
            If InStr(LCase(tsslMensaje.Text), "error") > 0 Then TipMsg = MsgBoxStyle.Critical
            MsgBox(FormatStr(tsslMensaje.Text, 50), TipMsg, Text)
        End If

    End Sub

    'NUEVO BOTÓN PARA REGISTRAR EN EL SISTEMA LAS APPs
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Cursor = Cursors.WaitCursor
        tsslMensaje.Text = My.Resources.MultIdioma.String87
        ' Registers the running executable and the TutorCLASS.dll in its folder through
        ' RegisterEXE_NET, then disposes the helper; the wait cursor stays until both calls
        ' return.
        Dim AniOBJ As New TutorCLASS.COMTools(Me)

        AniOBJ.RegisterEXE_NET(Application.ExecutablePath, "4.", False, True)
        Dim dir As String = NombreDIR(Application.ExecutablePath)
        AniOBJ.RegisterEXE_NET(dir + "\TutorCLASS.dll", "4.", False, True)
        AniOBJ.Dispose()
        tsslMensaje.Text = My.Resources.MultIdioma.String88
        Cursor = Cursors.Default
    End Sub

    Private Sub tHelp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tHelp.Tick

        ' Keys.F1 is the Win32 virtual-key code of F1 (112); any non-zero state opens the help window
        ' from this timer.
        Dim Aux As Short = GetAsyncKeyState(Keys.F1)
        ' Since the key state is polled on every tick, holding F1 can call the help handler again
        ' on each tick.
        If Aux <> 0 Then
            btAyuda_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub pbCurva_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCurva.SizeChanged
        ' Each resize replaces the image with a new 24-bit bitmap of the new size, clears it to
        ' the back color, and btAntCurva_Click draws the curve again.
        pbCurva.Image = New Bitmap(pbCurva.Width, pbCurva.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        Dim grafObj As Graphics = Graphics.FromImage(pbCurva.Image)
        grafObj.Clear(pbCurva.BackColor)
        grafObj = Nothing
        btAntCurva_Click(Nothing, Nothing)
    End Sub

    Private Sub btVerLeyenda_Click(sender As System.Object, e As System.EventArgs) Handles btVerLeyenda.Click
        ' The button stays disabled while the legend is toggled.
        btVerLeyenda.Enabled = False
        If Not pbLeyenda.Visible Then
            ' The legend is made visible behind the graph and the graph's size handler runs before
            ' the legend is brought to the front.
            pbLeyenda.SendToBack()
            pbLeyenda.Visible = True
            Me.zgcGrafica_SizeChanged(Nothing, Nothing)
            pbLeyenda.BringToFront()
            tsslMensaje.Text = My.Resources.MultIdioma.String89
        Else
            pbLeyenda.Visible = False
            tsslMensaje.Text = My.Resources.MultIdioma.String90
        End If
        btVerLeyenda.Enabled = True
    End Sub

End Class
