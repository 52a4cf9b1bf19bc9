' Sets up and drives the main window of the vulnerability-curve editor. The load handler shows a
' splash form, stacks the collapsible tool panels with an arrow picture on each, configures the
' graph, creates the shared dialogs and fills the combo boxes from enums. Expanding or collapsing
' a panel lays out the arrows again, rebuilds the pbCurva bitmap and redraws the current curve
' through btAntCurva_Click, which also steps and animates through FunVuls and publishes the
' selected curve to the property grid. The user-ID checkbox and the open button place popup forms
' under themselves and react once EsperarFinMenu returns.
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    Private Sub frmPrincipal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strArg As String = Command()
        Dim frmWELL As New frmWelcome()
        Dim i As Integer
        Dim PosDelY As Integer = 10
        Dim Tmonitor As Single
        ' Start time for the splash screen; the wait near the end of the load handler measures
        ' from here, so setup time counts toward the minimum splash display.
        Tmonitor = CSng(DateAndTime.Timer)
        frmWELL.Show((Me))
        System.Windows.Forms.Application.DoEvents()
        ' The help file is looked up in the folder that holds the executable.
        hpAyuda.HelpNamespace = NombreDIR(Application.ExecutablePath) & "\Help CAPRA-Vulner.chm"

        Button1.Visible = False
        Button2.Visible = False

        xpParametros.BringToFront()
        xpMetaDat.BringToFront()
        xpNavegar.BringToFront()
        xpNavegar.Top = 8
        xpNavegar.Left = 8

        Dim xper As XPanderControl.XPander
        ' Every panel is collapsed before any is positioned, because each top depends on the
        ' collapsed height of the panels above it.
        For i = 0 To xplHerr.Controls.Count - 1
            xper = DirectCast(xplHerr.Controls(i), XPanderControl.XPander)
            xper.Collapse()
        Next
        ' PicExp gets one arrow picture per panel, with the same index as xplHerr.Controls, which
        ' XPanderCollapsed and PicClik rely on.
        ReDim PicExp(0 To xplHerr.Controls.Count - 1)
        For i = 0 To xplHerr.Controls.Count - 1
            xper = DirectCast(xplHerr.Controls(i), XPanderControl.XPander)
            xper.Collapse()
            ' Panels stack downward from 10 px with a 5 px gap; for example, collapsed heights of
            ' 30 give tops of 10, 45 and 80.
            xper.Top = PosDelY
            xper.Left = 8
            AddHandler xper.XPanderCollapsed, AddressOf XPanderCollapsed
            ' Expanding and collapsing both go to the same relayout handler.
            AddHandler xper.XPanderExpanded, AddressOf XPanderCollapsed
            PicExp(i) = New PictureBox()
            PicExp(i).Name = "pbExpCon_" & i
            PicExp(i).Parent = scSeparador.Panel1
            AddHandler PicExp(i).Click, AddressOf PicClik
            PosDelY = PosDelY + xper.Height + 5
        Next
        xpParametros.BringToFront()
        xpMetaDat.BringToFront()
        xpNavegar.BringToFront()
        ' Places the arrows and builds the first pbCurva bitmap before the first curve is drawn.
        XPanderCollapsed(Nothing)

        btAntCurva_Click(Nothing, Nothing)

        migCapraVur = New CAPRAVul.CalcVul()
        pnFondoGraf.Left = zgcGrafica.Left
        pnFondoGraf.Top = zgcGrafica.Top
        pnFondoGraf.Width = zgcGrafica.Width
        pnFondoGraf.Height = zgcGrafica.Height
        pnFondoGraf.SendToBack()

        ' Publishes this form through the shared Principal reference.
        Principal = Me
        winNUEVO = New frmNuevo()
        winABRIR = New frmAbrir()
        winAYUDA = New frmAyuda()
        winUSERID = New frmUserID()
        winGUARDAR = New frmGuardar()
        ' A fresh 24-bit bitmap sized to the picture box; btAntCurva_Click draws every preview
        ' onto it.
        pbCurva.Image = New Bitmap(pbCurva.Width, pbCurva.Height, Imaging.PixelFormat.Format24bppRgb)
        For i = 0 To pBotones.Controls.Count - 1
            ' Each button in pBotones, and the form itself, shares one focus handler.
            AddHandler pBotones.Controls(i).GotFocus, AddressOf Boton_GotFocus
        Next i
        AddHandler Me.GotFocus, AddressOf Boton_GotFocus
        ' From here on cbUserID_CheckedChanged reacts; any change made earlier during loading is
        ' ignored.
        SisLOAD = True

        'Ajustar el grafico
        zgcGrafica.Width = scSeparador.Panel2.Width - zgcGrafica.Left - 8
        ' The background panel follows the graph's new width so it stays exactly behind it.
        pnFondoGraf.Width = zgcGrafica.Width
        zgcGrafica.GraphPane.Title.IsVisible = True
        zgcGrafica.GraphPane.Title.FontSpec.IsBold = True
        zgcGrafica.GraphPane.Title.FontSpec.Size = 14

        ' Set the Titles
        zgcGrafica.GraphPane.XAxis.MajorGrid.IsVisible = True
        zgcGrafica.GraphPane.XAxis.Title.FontSpec.Size = 12

        zgcGrafica.GraphPane.XAxis.Scale.FontSpec.Size = 10
        zgcGrafica.GraphPane.XAxis.IsAxisSegmentVisible = True

        zgcGrafica.GraphPane.YAxis.MajorGrid.IsVisible = True
        zgcGrafica.GraphPane.YAxis.IsVisible = True
        zgcGrafica.GraphPane.YAxis.Title.Text = "MDR"
        zgcGrafica.GraphPane.YAxis.Title.FontSpec.IsBold = True
        zgcGrafica.GraphPane.YAxis.Title.FontSpec.Size = 12

        zgcGrafica.GraphPane.YAxis.Scale.FontSpec.Size = 10
        zgcGrafica.GraphPane.YAxis.IsAxisSegmentVisible = True

        zgcGrafica.GraphPane.Legend.IsVisible = False
        zgcGrafica.GraphPane.Legend.FontSpec.Size = 10

        zgcGrafica.ContextMenuStrip = cmsGrafica
        ' Setting the pan and zoom buttons to None turns off mouse panning and zooming; the graph
        ' is used through cmsGrafica instead.
        zgcGrafica.PanButtons = Windows.Forms.MouseButtons.None
        zgcGrafica.PanModifierKeys = Keys.None
        zgcGrafica.ZoomButtons = Windows.Forms.MouseButtons.None
        zgcGrafica.ZoomModifierKeys = Keys.None

        TutorOBJ = New Tutoring
        CrearControlesEdicion()
        ''cbTipoInten

        cbTipoInten.Items.Clear()
        ' Each item's text is an enum member name, in the order Enum.GetValues returns them, which
        ' is by underlying value.
        Dim MiArray As System.Array = System.Enum.GetValues(GetType(WELTEZO.Capra.TipoIntensidad))
        For i = 0 To MiArray.Length - 1
            Me.cbTipoInten.Items.Add(MiArray.GetValue(i).ToString)
        Next i
        cbTipoInten.DropDownWidth = AjustaAnchoComboList(cbTipoInten)

        ''cbUniInten

        cbUniInten.Items.Clear()
        MiArray = System.Enum.GetValues(GetType(WELTEZO.Capra.TipoUnidad))
        For i = 0 To MiArray.Length - 1
            Me.cbUniInten.Items.Add(MiArray.GetValue(i).ToString)
        Next i
        cbUniInten.DropDownWidth = AjustaAnchoComboList(cbUniInten)

        ''cbTipoCalc

        cbTipoCalc.Items.Clear()
        MiArray = System.Enum.GetValues(GetType(WELTEZO.Capra.TipoMetodoVul))
        For i = 0 To MiArray.Length - 1
            Me.cbTipoCalc.Items.Add(MiArray.GetValue(i).ToString)
        Next i

        ''dgvPuntosMan
        dgvPuntosMan.Left = pnConModi.Left
        dgvPuntosMan.Top = pnConModi.Top
        dgvPuntosMan.Width = pnConModi.Width
        dgvPuntosMan.Height = pnConModi.Height

        If strArg <> "" Then

            ' Double quotes from a quoted path are stripped before the file check and the switch
            ' test.
            strArg = BuscaReemplaza(strArg, Chr(34), "")
            If My.Computer.FileSystem.FileExists(strArg) Then
            End If
        End If

        cbTipoCalc.DropDownWidth = AjustaAnchoComboList(cbTipoCalc)
        ' The switch is matched case-insensitively anywhere in the argument string. Without it,
        ' messages are pumped until at least 3 seconds have passed since the start of the load.
        If InStr(UCase(strArg), "/NOLOGO") <= 0 Then 'no mostrar logo
            Do While Math.Abs(Tmonitor - DateAndTime.Timer) < 3
                System.Windows.Forms.Application.DoEvents()
            Loop
        End If
        frmWELL.Close()
        Focus()
    End Sub
    ''' <summary>
    ''' Arranges the arrow pictures, rebuilds the pbCurva bitmap and redraws the curve. It runs for
    ''' every panel expand or collapse and also when called directly with Nothing.
    ''' </summary>
    Private Sub XPanderCollapsed(ByVal x As XPanderControl.XPander)
        ' Static flag that blocks re-entry; DoEvents below can deliver further expand or collapse
        ' events that would call back in here.
        Static VolverAEditar As Boolean = False
        ' Calls made before the load handler has sized PicExp do nothing.
        If PicExp.Length = 0 Then Return
        Dim G As System.Drawing.Graphics
        Dim i As Integer
        Dim xper As XPanderControl.XPander
        If VolverAEditar = True Then
            Exit Sub
        Else
            VolverAEditar = True
        End If
        System.Windows.Forms.Application.DoEvents()
        pnConModi.SuspendLayout()
        For i = 0 To Me.xplHerr.Controls.Count - 1
            If Not IsNothing(PicExp(i)) Then
                xper = DirectCast(xplHerr.Controls(i), XPanderControl.XPander)
                PicExp(i).BorderStyle = BorderStyle.None
                PicExp(i).Parent = scSeparador.Panel1

                If xper.IsExpanded Then
                    ' The arrow shows UP on an expanded panel and DOWN on a collapsed one, and is
                    ' drawn 22 px square, 27 px from the panel's right edge.
                    PicExp(i).BackgroundImage = ilXpander.Images.Item("UP")
                Else
                    PicExp(i).BackgroundImage = ilXpander.Images.Item("DOWN")
                End If
                PicExp(i).Width = 22
                PicExp(i).Height = 22
                PicExp(i).Top = xper.Top + 2
                PicExp(i).Left = xper.Left + xper.Width - 27
                PicExp(i).BringToFront()
                PicExp(i).Cursor = Cursors.Hand
            End If
        Next

        ' The old bitmap is disposed only after the new one is assigned, so the picture box never
        ' holds a disposed image; the new bitmap takes the box's current size.
        Dim ImgAnt As Image = pbCurva.Image
        pbCurva.Image = New Bitmap(pbCurva.Width, pbCurva.Height, Imaging.PixelFormat.Format24bppRgb)
        If Not IsNothing(ImgAnt) Then ImgAnt.Dispose()
        G = Graphics.FromImage(pbCurva.Image)
        G.Clear(pbCurva.BackColor)
        G.Dispose()

        ' The guard is released before the redraw so that later panel events are handled again.
        VolverAEditar = False

        btAntCurva_Click(Nothing, Nothing)

        pnConModi.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Toggles the panel whose arrow picture raised the click; disabled panels ignore it. The
    ''' resulting expand or collapse event runs XPanderCollapsed.
    ''' </summary>
    Private Sub PicClik(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim xper As XPanderControl.XPander
        For i = 0 To Me.xplHerr.Controls.Count - 1
            xper = DirectCast(xplHerr.Controls(i), XPanderControl.XPander)
            If sender Is PicExp(i) And xper.Enabled Then
                If xper.IsExpanded Then
                    xper.Collapse()
                Else
                    xper.Expand()
                End If
            End If
        Next
    End Sub

    Private Sub xplHerr_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles xplHerr.MouseWheel
        ' Each wheel, scroll or resize event only switches on the tmRedCon timer.
        tmRedCon.Enabled = True
    End Sub

    Private Sub xplHerr_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles xplHerr.Scroll, xplHerr.Resize
        tmRedCon.Enabled = True
    End Sub
    Public Sub cbUserID_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUserID.CheckedChanged
        ' Setting Checked = False inside this handler raises the event again and runs the Else
        ' branch, which resets TipoConex and the checkbox style.
        If Not SisLOAD Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If cbUserID.Checked Then
            CerraVentMenu()

            Dim rect As System.Drawing.Rectangle
            rect.X = cbUserID.Left
            rect.Y = cbUserID.Top + pBotones.Top
            rect.Width = cbUserID.Width
            rect.Height = cbUserID.Height

            rect = cbUserID.RectangleToScreen(rect)
            Dim Yo As Integer = rect.Top + rect.Height
            ' The popup opens just below the checkbox, with its right edge 10 px right of the
            ' checkbox's right edge, measured from the form's left.
            Dim Xo As Integer = (cbUserID.Left + cbUserID.Width + Me.Left + 10) - winUSERID.Width
            winUSERID.Left = Xo
            winUSERID.Top = Yo

            EsperarFinMenu(winUSERID)

            ' Empty user and password after the popup closes mean nothing was entered, so the box
            ' is unchecked again.
            If PassUser = "" And UserUser = "" Then
                cbUserID.Checked = False
                Exit Sub
            Else
                tsslMensaje.Text = My.Resources.MultIdioma.String39
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                cbUserID.FlatStyle = FlatStyle.Flat
                cbUserID.BackColor = Color.FromArgb(64, 64, 64)
                tsslMensaje.Text = My.Resources.MultIdioma.String39
                ' Credentials are stored in shared CalcVul fields before the test read, and both
                ' are cleared again if the network or the read fails.
                CAPRAVul.CalcVul.DB_Pass = PassUser
                CAPRAVul.CalcVul.DB_User = UserUser
                TipoConex = True
                If Not My.Computer.Network.IsAvailable Then
                    tsslMensaje.Text = My.Resources.MultIdioma.String40
                    PassUser = ""
                    UserUser = ""
                    cbUserID.Checked = False
                Else
                    ' Reading record 1 serves as the connection test.
                    If Not IntentarConex(1) Then
                        PassUser = ""
                        UserUser = ""
                        cbUserID.Checked = False
                        tsslMensaje.Text = My.Resources.MultIdioma.String40
                    Else
                        tsslMensaje.Text = My.Resources.MultIdioma.String41
                    End If
                End If
            End If
        Else
            TipoConex = False
            cbUserID.FlatStyle = FlatStyle.Standard
            cbUserID.BackColor = Color.FromKnownColor(KnownColor.ButtonHighlight)
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns True only when ReadFromDatabase returns an item; Nothing or any exception gives
    ''' False. The item created at declaration is replaced by the result.
    ''' </summary>
    Public Function IntentarConex(ByVal Index As Integer) As Boolean
        Dim pItem As New WELTEZO.Capra.VulnerabilityItem
        Try
            pItem = CAPRAVul.CalcVul.ReadFromDatabase(Index, TipoConex)
            If IsNothing(pItem) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub frmPrincipal_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The message label takes the status bar width left after the position labels, the
        ' progress bar and a 120 px margin.
        tsslMensaje.Width = Me.Width - (tsslPosX.Width + tsslPosY.Width + tspbProgreso.Width + 120)
        ' pbCubreProg is slightly larger than the progress bar and sits at the end of the message
        ' label, so it covers the bar except while previews are being built.
        pbCubreProg.Height = tspbProgreso.Height + 5
        pbCubreProg.Width = tspbProgreso.Width + 10
        pbCubreProg.Left = tsslMensaje.Width - 2
    End Sub
#Region "Menu de botones"

    Public Sub btOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOpen.Click 'Abrir
        CerraVentMenu()
        Dim rect As System.Drawing.Rectangle
        rect.X = btOpen.Left
        rect.Y = btOpen.Top + pBotones.Top
        rect.Width = btOpen.Width
        rect.Height = btOpen.Height
        rect = btOpen.RectangleToScreen(rect)
        Dim Yo As Integer = rect.Top + rect.Height
        Dim Xo As Integer = btOpen.Left + Me.Left + 10
        winABRIR.Left = Xo
        winABRIR.Top = Yo
        winABRIR.ConfINI()
        If cbUserID.Checked Then
            ' Network search in the open dialog is enabled only while the user-ID box is checked.
            winABRIR.lbBuscaRed.Enabled = True
        Else
            winABRIR.lbBuscaRed.Enabled = False
        End If
        EsperarFinMenu(winABRIR)
        pbCubreProg.Visible = False
        'Hacer la preconstruccion de las imagenes
        Dim i As Integer
        ' Only missing previews are built: index 0 with True and index 1 with False. Progress is i
        ' out of the count; for example, 4 curves give 0, 25, 50 and 75.
        For i = 0 To FunVuls.Length - 1
            tspbProgreso.Value = CInt(100 * i / FunVuls.Length)
            If IsNothing(FunVuls(i).VistaPrevia(0)) Then FunVuls(i).VistaPrevia(0) = VistaPreviaVuls(FunVuls(i).Funcion, True, pbCurva.Width, pbCurva.Height)
            If IsNothing(FunVuls(i).VistaPrevia(1)) Then FunVuls(i).VistaPrevia(1) = VistaPreviaVuls(FunVuls(i).Funcion, False, pbCurva.Width, pbCurva.Height)
        Next
        tspbProgreso.Value = 0
        pbCubreProg.Visible = True
        btAntCurva_Click(Nothing, Nothing)
        VerfEstado()
        If xpNavegar.Enabled Then
            xpNavegar.Expand()
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Handles both arrow buttons. With sender Nothing it redraws the current curve in place,
    ''' without stepping or animating.
    ''' </summary>
    Private Sub btAntCurva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAntCurva.Click, btSigCurva.Click
        Dim Gw As System.Drawing.Graphics
        Dim PosCur(1) As Integer
        Dim i As Integer
        Dim Di As Integer = 0
        Dim Pincel As Pen = New Pen(Brushes.Black, 1.0)
        Dim XPos As Single
        pgMetadatos.SelectedObject = Nothing
        ' Index 1 of VistaPrevia (the human curve) is shown for rbVerHumana, index 0 (physical) otherwise.
        If rbVerHumana.Checked Then Di = 1

        ' With no curves, the preview is hidden and nothing is drawn or published.
        If FunVuls.Length > 0 Then
            pbCurva.Visible = True
        Else
            pbCurva.Visible = False
            lbMensCurva.Text = My.Resources.MultIdioma.String42
            Exit Sub
        End If

        If sender Is btSigCurva Then
            IndCurva = IndCurva + 1
        ElseIf sender Is btAntCurva Then
            IndCurva = IndCurva - 1
        End If
        ' The index wraps in both directions; for example, with 3 curves, 2 + 1 becomes 0 and 0 -
        ' 1 becomes 2.
        If IndCurva > FunVuls.Length - 1 Then IndCurva = 0
        If IndCurva < 0 Then IndCurva = FunVuls.Length - 1
        ' Shows a 1-based position; index 0 of 3 gives String43, then "1", then String44, then
        ' "3]".
        lbMensCurva.Text = My.Resources.MultIdioma.String43 & IndCurva + 1 & My.Resources.MultIdioma.String44 & FunVuls.Length & "]"


        Gw = Graphics.FromImage(pbCurva.Image)
        Gw.Clear(pbCurva.BackColor)
        Dim Relleno As SolidBrush = New SolidBrush(Color.FromArgb(100, Color.Yellow))
        ' PosCur(1) is the new curve and PosCur(0) the one shown before the step, found by
        ' stepping back the other way with the same wrap.
        PosCur(1) = IndCurva
        If sender Is btSigCurva Then
            PosCur(0) = IndCurva - 1
            If PosCur(0) < 0 Then PosCur(0) = FunVuls.Length - 1
        ElseIf sender Is btAntCurva Then
            PosCur(0) = IndCurva + 1
            If PosCur(0) > FunVuls.Length - 1 Then PosCur(0) = 0
        End If
        ' The slide runs in 20 steps; a 200 px box moves 10 px per step.
        Dim NPasInt As Integer = 20
        Dim Incr As Single = CSng(pbCurva.Width / NPasInt)
        Dim DesRec As Rectangle
        DesRec.Y = 0
        DesRec.X = 0
        XPos = 0
        DesRec.Width = pbCurva.Width
        DesRec.Height = pbCurva.Height

        ' Animation runs only for a real button step with more than one curve; with a single curve
        ' the outgoing and incoming images would be the same.
        If (IsNothing(sender) = False) And (FunVuls.Length > 1) Then
            For i = 1 To NPasInt
                ' During the slide the 10 px gap between the two images shows the parent's back
                ' colour.
                Gw.Clear(pbCurva.Parent.BackColor)
                XPos = XPos + Incr
                If sender Is btSigCurva Then
                    ' Next: the old image slides right from X = XPos, and the new one follows from
                    ' the left at XPos - width - 10. In the 200 px example, step 1 puts them at 10
                    ' and -200.
                    DesRec.X = XPos
                    Gw.DrawImage(FunVuls(PosCur(0)).VistaPrevia(Di), DesRec)
                    Gw.DrawRectangle(Pincel, DesRec)
                    ' The curve being edited gets a translucent yellow overlay (alpha 100).
                    If CurvaEdit = PosCur(0) Then
                        Gw.FillRectangle(Relleno, DesRec)
                    End If
                    DesRec.X = XPos - pbCurva.Width - 10
                    Gw.DrawImage(FunVuls(PosCur(1)).VistaPrevia(Di), DesRec)
                    Gw.DrawRectangle(Pincel, DesRec)
                    If CurvaEdit = PosCur(1) Then
                        Gw.FillRectangle(Relleno, DesRec)
                    End If
                ElseIf sender Is btAntCurva Then
                    ' Previous: the old image slides left from -XPos - 10, and the new one enters
                    ' from the right at width - XPos.
                    DesRec.X = -XPos - 10
                    Gw.DrawImage(FunVuls(PosCur(0)).VistaPrevia(Di), DesRec)
                    Gw.DrawRectangle(Pincel, DesRec)
                    If CurvaEdit = PosCur(0) Then
                        Gw.FillRectangle(Relleno, DesRec)
                    End If
                    DesRec.X = pbCurva.Width - XPos
                    Gw.DrawImage(FunVuls(PosCur(1)).VistaPrevia(Di), DesRec)
                    Gw.DrawRectangle(Pincel, DesRec)
                    If CurvaEdit = PosCur(1) Then
                        Gw.FillRectangle(Relleno, DesRec)
                    End If
                End If
                pbCurva.Refresh()
                Retardo(0.01!, False)
            Next
        End If
        ' The last frame always puts the current curve at X = 0, so the preview ends in the same
        ' place whether or not it slid.
        DesRec.X = 0
        Gw.DrawImage(FunVuls(IndCurva).VistaPrevia(Di), DesRec)
        If CurvaEdit = IndCurva Then
            Gw.FillRectangle(Relleno, DesRec)
        End If
        pbCurva.Refresh()
        Relleno.Dispose()
        Gw.Dispose()
        Pincel = Nothing

        ' The grid was cleared at the start of this method, so setting SelectedObject again makes
        ' it show the curve that was just selected.
        MetaObjEdit.WELTEZOCurva = FunVuls(IndCurva).Funcion

        pgMetadatos.SelectedObject = MetaObjEdit
    End Sub

    Private Sub pbCurva1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles xpNavegar.MouseWheel, pbCurva.MouseWheel
        ' One wheel notch of 120 steps once; a delta of 240 steps twice. Positive deltas go to the
        ' next curve, negative deltas to the previous one, each with its own slide.
        Dim Extra As Integer = e.Delta / 120
        If Extra > 0 Then
            For j As Integer = 1 To Extra
                btAntCurva_Click(btSigCurva, Nothing)
            Next
        ElseIf Extra < 0 Then
            For j As Integer = 1 To Math.Abs(Extra)
                btAntCurva_Click(btAntCurva, Nothing)
            Next
        End If
        ' Rebuilds the bitmap and redraws once the steps are done.
        XPanderCollapsed(Nothing)
    End Sub
    Private Sub pbCurva0_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Redraws the current curve at the new size, without animation.
        btAntCurva_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Switching between the radio buttons raises this for both of them, so the preview is redrawn
    ''' with the other VistaPrevia index.
    ''' </summary>
    Private Sub rbVerHumana_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbVerFisica.CheckedChanged, rbVerHumana.CheckedChanged

        btAntCurva_Click(Nothing, Nothing)

    End Sub

End Class
