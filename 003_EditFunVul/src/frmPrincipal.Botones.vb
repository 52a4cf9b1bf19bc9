' Runs the toolbar of the main window over the list of vulnerability functions in FunVuls, where
' IndCurva is the selected curve and CurvaEdit the one opened for editing (-1 for none). Drop-down
' windows follow one pattern: CerraVentMenu hides any menu window already open, the button places
' the new window just below itself, and EsperarFinMenu shows it and pumps messages until it
' finishes. The flags VetanaActivada and TomeFoco and each window's Tag are shared between these
' methods to end that wait. After each action VerfEstado recomputes which panels and buttons are
' enabled from FunVuls, the undo snapshots in ArrUndos with their cursor PosUndos, and CurvaEdit.
Imports WELTEZO.Capra
Imports WELTEZO.HazardGrid
Partial Class frmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the new-function window below the button; a double click also shows its gbFunNew
    ''' group. The call blocks in EsperarFinMenu until the window is done, so the refresh and
    ''' VerfEstado run only after the user has finished with it.
    ''' </summary>
    Public Sub btNuevo_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btNuevo.MouseClick
        Dim boxGUARDA As Rectangle
        Dim topEnPantalla As Int32
        Dim leftEnPantalla As Int32
        CerraVentMenu()

        ' The rectangle starts as the button's position inside pBotones and is mapped to screen
        ' coordinates. For example, with Top 4, pBotones.Top 30 and Height 24, Y is 34 before
        ' mapping, and the window's top is the mapped Y plus 24, at the button's lower edge.
        boxGUARDA.X = btNuevo.Left
        boxGUARDA.Y = btNuevo.Top + pBotones.Top
        boxGUARDA.Width = btNuevo.Width
        boxGUARDA.Height = btNuevo.Height
        boxGUARDA = btNuevo.RectangleToScreen(boxGUARDA)
        topEnPantalla = boxGUARDA.Top + boxGUARDA.Height
        ' The horizontal position comes from the form's Left plus the button's Left and a 10 pixel
        ' offset, not from the mapped rectangle.
        leftEnPantalla = btNuevo.Left + Me.Left + 10
        winNUEVO.Left = leftEnPantalla
        winNUEVO.Top = topEnPantalla

        winNUEVO.ConfINI()
        ' e is Nothing when the handler is called from code, so Clicks is read only for real mouse
        ' clicks.
        If Not IsNothing(e) Then
            If e.Clicks = 2 Then
                winNUEVO.gbFunNew.Visible = True
            End If
        End If
        EsperarFinMenu(winNUEVO)
        btAntCurva_Click(Nothing, Nothing)
        VerfEstado()
    End Sub

    ''' <summary>
    ''' Setting VetanaActivada and pumping messages lets any EsperarFinMenu loop that is still
    ''' waiting see the flag and return before its window is hidden here.
    ''' </summary>
    Private Sub CerraVentMenu()
        Dim cuentaFORM, cuentaLISTA As Integer
        Dim arrFormsPermitidos() As String = {"frmAbrir", "frmAyuda", "frmGuardar", "frmNuevo", "frmUserID"}
        Dim arrFormsLocal() As Form

        VetanaActivada = True
        Application.DoEvents()

        ' ReDim to -1 gives an empty array, which grows by one slot for each owned form whose name
        ' matches the list, compared case-insensitively.
        ReDim arrFormsLocal(-1)
        For cuentaFORM = 0 To Me.OwnedForms.Length - 1
            For cuentaLISTA = 0 To arrFormsPermitidos.Length - 1
                If UCase(Me.OwnedForms(cuentaFORM).Name) = UCase(arrFormsPermitidos(cuentaLISTA)) Then
                    ReDim Preserve arrFormsLocal(arrFormsLocal.Length)
                    arrFormsLocal(arrFormsLocal.Length - 1) = Me.OwnedForms(cuentaFORM)
                End If
            Next
        Next

        ' Tag is set to True before Hide because Tag is one of the loop's exit conditions in
        ' EsperarFinMenu. Each step has its own Try so that a failure on one form does not stop
        ' the rest.
        For cuentaFORM = 0 To arrFormsLocal.Length - 1
            Try
                arrFormsLocal(cuentaFORM).Tag = True
            Catch
            End Try
            Application.DoEvents()
            Try
                arrFormsLocal(cuentaFORM).Hide()
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Both exit flags are cleared before showing, or the leftover True values from CerraVentMenu
    ''' would end the loop at once. Show(Me) makes the window an owned form, which is how
    ''' CerraVentMenu finds it later. The loop exits when the window sets its Tag, a button takes
    ''' focus, another menu sets VetanaActivada, or the window is hidden.
    ''' </summary>
    Private Sub EsperarFinMenu(ByVal ObjForm As Form)
        Dim cuenta As Integer

        VetanaActivada = False
        ObjForm.Tag = False
        ObjForm.Show(Me)

        TomeFoco = False
        Do While Not ObjForm.Tag And Not TomeFoco And Not VetanaActivada And ObjForm.Visible
            Application.DoEvents()
        Loop
        ' The window is hidden when the wait ends for a reason other than hiding, and the main
        ' form is reactivated if it lost activation.
        If ObjForm.Visible Then ObjForm.Hide()
        If Me.ActiveForm IsNot Principal Then
            Activate()
        End If
    End Sub

    ''' <summary>
    ''' Setting TomeFoco ends the wait loop in EsperarFinMenu, so a menu window closes when focus
    ''' moves to a button.
    ''' </summary>
    Private Sub Boton_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        TomeFoco = True
    End Sub

    Private Sub VerfEstado()
        Dim ArrItems As Array
        Dim cuenta As Integer

        ' TimoAmenaza is used as a position in this array, so 1 names the second value of
        ' TipoAmenaza in the order GetValues returns.
        ArrItems = System.Enum.GetValues(GetType(TipoAmenaza))

        ' With no functions loaded, the panels are collapsed and disabled and the undo history is
        ' emptied, since it has no curve to belong to.
        If FunVuls.Count > 0 Then
            btGuardar.Enabled = True
            xpNavegar.Enabled = True
            xpMetaDat.Enabled = True
        Else
            xpNavegar.Collapse()
            xpMetaDat.Collapse()
            xpParametros.Collapse()

            btGuardar.Enabled = False
            xpNavegar.Enabled = False
            xpMetaDat.Enabled = False
            xpParametros.Enabled = False
            PosUndos = -1
            ReDim ArrUndos(-1)
        End If

        ' A negative TimoAmenaza means no threat type, so the status label and the window title
        ' drop the type.
        If TimoAmenaza >= 0 Then
            tsslTipoBiblio.Text = ArrItems.GetValue(TimoAmenaza).ToString
            Text = "WELTEZO.Vulnerabilidad v2.0 [" & My.Resources.MultIdioma.String45 & ": " & UCase(tsslTipoBiblio.Text) & "]"
        Else
            tsslTipoBiblio.Text = ""
            Text = "WELTEZO.Vulnerabilidad v2.0"
        End If

        btPunEditMDR.Enabled = False
        btPunEditSTD.Enabled = btPunEditMDR.Enabled
        pbCurva.Cursor = Cursors.Hand
        zgcGrafica.Cursor = Cursors.Cross

        ' Undo needs a snapshot before the current one, and redo needs one after it. With 3
        ' snapshots and PosUndos 2, undo is enabled and redo is not.
        If PosUndos <= 0 Then
            btUndo.Enabled = False
        Else
            btUndo.Enabled = True
        End If
        If PosUndos >= (ArrUndos.Length - 1) Then
            btRedo.Enabled = False
        Else
            btRedo.Enabled = True
        End If
        ' More than one snapshot means the edited curve has changed since editing began, and that
        ' result is stored in its Cambios flag when CurvaEdit is in range.
        btGuardarFun.Enabled = ArrUndos.Length > 1

        If CurvaEdit >= 0 And CurvaEdit < FunVuls.Length Then
            FunVuls(CurvaEdit).Cambios = btGuardarFun.Enabled
        End If

        ' The point-editing and Bezier buttons appear only for the method By_points.
        btPegarPorPuntos.Visible = cbTipoCalc.SelectedIndex = TipoMetodoVul.By_points
        btAjustaBezier.Visible = btPegarPorPuntos.Visible
        btPunEditMDR.Visible = btPegarPorPuntos.Visible
        btPunEditSTD.Visible = btPegarPorPuntos.Visible

    End Sub

    ''' <summary>
    ''' Uses the same placement and wait as btNuevo_Click, with VetanaActivada set again so no
    ''' earlier wait survives the call.
    ''' </summary>
    Public Sub btGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btGuardar.Click
        Dim boxGUARDA As Rectangle
        Dim topEnPantalla As Int32
        Dim leftEnPantalla As Int32
        CerraVentMenu()
        VetanaActivada = True
        Application.DoEvents()

        boxGUARDA.X = btGuardar.Left
        boxGUARDA.Y = btGuardar.Top + pBotones.Top
        boxGUARDA.Width = btGuardar.Width
        boxGUARDA.Height = btGuardar.Height
        boxGUARDA = btGuardar.RectangleToScreen(boxGUARDA)
        topEnPantalla = boxGUARDA.Top + boxGUARDA.Height
        leftEnPantalla = btGuardar.Left + Me.Left + 10
        winGUARDAR.Left = leftEnPantalla
        winGUARDAR.Top = topEnPantalla

        If cbUserID.Checked Then
            winGUARDAR.lbBiblioRed.Enabled = False
            winGUARDAR.lbFunRed.Enabled = False
        Else
            winGUARDAR.lbBiblioRed.Enabled = False
            winGUARDAR.lbFunRed.Enabled = False
        End If

        EsperarFinMenu(winGUARDAR)
        VerfEstado()
    End Sub

    ''' <summary>
    ''' Asks for confirmation with the 1-based index and file name of the selected curve; 6 is the
    ''' Yes result of MsgBox.
    ''' </summary>
    Private Sub btEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btEliminar.Click
        Dim respuesta As Integer
        Dim cuenta As Integer

        If FunVuls.Length = 0 Then Exit Sub
        respuesta = MsgBox(My.Resources.MultIdioma.String46 & (IndCurva + 1) & "[" & FunVuls(IndCurva).Funcion.FileName & "]", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Principal.Text)

        If respuesta <> 6 Then Exit Sub
        ' Removal shifts every later entry down by one. With 4 curves and IndCurva 1, entries 2
        ' and 3 move to 1 and 2, and the ReDim below drops the now duplicated last slot.
        For cuenta = IndCurva To FunVuls.Length - 2
            FunVuls(cuenta) = FunVuls(cuenta + 1)
        Next
        ' If the edited curve sat after the removed one, CurvaEdit would now be stale, so editing
        ' is dropped. If it was the removed curve, its undo history is cleared as well.
        If CurvaEdit > IndCurva Then
            CurvaEdit = -1
        ElseIf CurvaEdit = IndCurva Then
            CurvaEdit = -1
            PosUndos = -1
            ReDim ArrUndos(PosUndos)
        End If
        ' The selection moves to the previous curve; deleting index 0 leaves IndCurva at -1 before
        ' btAntCurva_Click runs.
        IndCurva = IndCurva - 1
        ReDim Preserve FunVuls(FunVuls.Length - 2)

        ' An empty list also clears the threat type, so VerfEstado removes it from the title.
        If FunVuls.Length = 0 Then TimoAmenaza = -1
        btAntCurva_Click(Nothing, Nothing)
        VerfEstado()
        CrearControlesEdicion()
    End Sub

    ''' <summary>
    ''' Fills the pop-up menu with one entry per curve, where each item's Tag holds the curve index
    ''' and the selected curve is drawn bold in the highlight colour.
    ''' </summary>
    Private Sub btSelFun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSelFun.Click
        Dim cuenta As Integer
        Dim tituloBoton As String

        If FunVuls.Length = 0 Then Exit Sub
        cmsMenuEmerg.Items.Clear()

        For cuenta = 0 To FunVuls.Length - 1
            ' Prefixing six spaces and keeping the last four characters right-aligns the number.
            ' Index 0 becomes "   1" and index 11 becomes "  12".
            tituloBoton = Space(6) & cuenta + 1
            tituloBoton = Mid(tituloBoton, Len(tituloBoton) - 3)
            tituloBoton = tituloBoton & "|" & NomDirCorto(NombreFILE(FunVuls(cuenta).Funcion.FileName), 25)
            cmsMenuEmerg.Items.Add(tituloBoton)
            cmsMenuEmerg.Items(cuenta).Tag = cuenta

            If cuenta = IndCurva Then
                cmsMenuEmerg.Items(cuenta).Font = New System.Drawing.Font(cmsMenuEmerg.Items(cuenta).Font, FontStyle.Bold)
                cmsMenuEmerg.Items(cuenta).ForeColor = Color.FromKnownColor(KnownColor.MenuHighlight)
            End If
            AddHandler cmsMenuEmerg.Items(cuenta).Click, AddressOf mnuBotonSel_Click
        Next
        cmsMenuEmerg.Show(btSelFun, New System.Drawing.Point(btSelFun.Width / 2, btSelFun.Height / 2))
    End Sub

    ''' <summary>
    ''' Val turns the Tag back into the index that btSelFun_Click stored, and the display is
    ''' refreshed for that curve.
    ''' </summary>
    Private Sub mnuBotonSel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        IndCurva = Val(sender.tag)
        btAntCurva_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Switches the checkbox look between a dark flat and a standard style, redraws the graph, then
    ''' shows the matching status message.
    ''' </summary>
    Private Sub cbFantasma_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbFantasma.CheckedChanged
        Dim msg As String

        If cbFantasma.Checked Then
            cbFantasma.FlatStyle = FlatStyle.Flat
            cbFantasma.BackColor = Color.FromArgb(&H40, &H40, &H40)
            msg = My.Resources.MultIdioma.String47
        Else
            cbFantasma.FlatStyle = FlatStyle.Standard
            cbFantasma.BackColor = Color.FromKnownColor(KnownColor.ButtonHighlight)
            msg = My.Resources.MultIdioma.String48
        End If
        DibujarFuncion()
        zgcGrafica_SizeChanged(Nothing, Nothing)
        tsslMensaje.Text = msg

    End Sub

    ''' <summary>
    ''' Lists only curves whose IntensityUnits match the edited curve, with the check mark showing
    ''' SelVisual, followed by three fixed entries with Tags -1, -2 and -3. Nothing happens while no
    ''' curve is being edited.
    ''' </summary>
    Private Sub btComparar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btComparar.Click
        Dim cuenta As Integer
        Dim NuevoMenu As ToolStripMenuItem
        Dim TituloFun As String

        If FunVuls.Length = 0 Or CurvaEdit < 0 Then Exit Sub
        cmsMenuEmerg.Items.Clear()
        For cuenta = 0 To FunVuls.Length - 1
            If FunVuls(cuenta).Funcion.MetaData.IntensityUnits = FunVuls(CurvaEdit).Funcion.MetaData.IntensityUnits Then
                TituloFun = Space(6) & cuenta + 1
                TituloFun = Mid(TituloFun, Len(TituloFun) - 3)
                TituloFun = TituloFun & "|" & NomDirCorto(NombreFILE(FunVuls(cuenta).Funcion.FileName), 25)
                NuevoMenu = cmsMenuEmerg.Items.Add(TituloFun)
                NuevoMenu.Tag = cuenta
                If cuenta = CurvaEdit Then
                    NuevoMenu.Font = New System.Drawing.Font(NuevoMenu.Font, FontStyle.Bold)
                    NuevoMenu.ForeColor = Color.FromKnownColor(KnownColor.MenuHighlight)
                End If
                NuevoMenu.Checked = FunVuls(cuenta).SelVisual

                AddHandler NuevoMenu.Click, AddressOf AdicionarFuncion

            End If
        Next
        cmsMenuEmerg.Items.Add("-")
        NuevoMenu = cmsMenuEmerg.Items.Add(My.Resources.MultIdioma.String49)
        NuevoMenu.Tag = -1

        AddHandler NuevoMenu.Click, AddressOf AdicionarFuncion

        NuevoMenu = cmsMenuEmerg.Items.Add(My.Resources.MultIdioma.String50)
        NuevoMenu.Tag = -2

        AddHandler NuevoMenu.Click, AddressOf AdicionarFuncion

        NuevoMenu = cmsMenuEmerg.Items.Add(My.Resources.MultIdioma.String51)
        NuevoMenu.Tag = -3

        AddHandler NuevoMenu.Click, AddressOf AdicionarFuncion

        tsslMensaje.Text = My.Resources.MultIdioma.String52
        cmsMenuEmerg.Show(sender, New System.Drawing.Point(0, 0))
    End Sub

    ''' <summary>
    ''' A Tag of -1 clears SelVisual on every curve, -2 sets it and -3 inverts it, including on
    ''' curves with other units that the menu did not list. Any other Tag toggles that one curve.
    ''' </summary>
    Private Sub AdicionarFuncion(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cuenta As Integer

        If sender.tag = -1 Then
            For cuenta = 0 To FunVuls.Length - 1
                FunVuls(cuenta).SelVisual = False
            Next
        ElseIf sender.tag = -2 Then
            For cuenta = 0 To FunVuls.Length - 1
                FunVuls(cuenta).SelVisual = True
            Next
        ElseIf sender.tag = -3 Then
            For cuenta = 0 To FunVuls.Length - 1
                FunVuls(cuenta).SelVisual = Not FunVuls(cuenta).SelVisual
            Next
        Else
            FunVuls(sender.tag).SelVisual = Not FunVuls(sender.tag).SelVisual
        End If
        ' The edited curve is always left unselected, whichever entry was clicked.
        If CurvaEdit >= 0 And CurvaEdit <= (FunVuls.Length - 1) Then
            FunVuls(CurvaEdit).SelVisual = False
        End If
        DibujarFuncion()
        zgcGrafica_SizeChanged(Nothing, Nothing)
        tsslMensaje.Text = My.Resources.MultIdioma.String53
    End Sub

    ''' <summary>
    ''' A one-shot timer step that pins each PicExp image to the top-right corner of the matching
    ''' panel in xplHerr, 2 pixels down and 27 pixels in from its right edge. PicExp must have an
    ''' entry for each panel index.
    ''' </summary>
    Private Sub tmRedCon_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmRedCon.Tick
        Dim Cuenta As Integer
        Dim GrupoZ As XPanderControl.XPander

        If PicExp.Length = 0 Then Exit Sub
        pnConModi.SuspendLayout()
        For Cuenta = 0 To xplHerr.Controls.Count - 1
            If Not IsNothing(PicExp(Cuenta)) Then
                GrupoZ = xplHerr.Controls(Cuenta)
                PicExp(Cuenta).Top = GrupoZ.Top + 2
                PicExp(Cuenta).Left = GrupoZ.Left + GrupoZ.Width - 27
            End If
        Next
        pnConModi.ResumeLayout()

        tmRedCon.Enabled = False
    End Sub

    ''' <summary>
    ''' Lays out one row for each parameter from 0 to TotParControl and hides the controls beyond
    ''' that count.
    ''' </summary>
    Private Sub pnConModi_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnConModi.MarginChanged, pnConModi.Resize
        Static AnchoXpander As Integer = -1
        Static TotalControles As Integer = -1
        Dim RatioAltura As Single
        Dim totCols As Integer
        Dim DifTop As Int32
        Dim DifLeft As Int32
        Dim totRows As Int32
        Dim idxParam As Integer


        If pnConModi.Controls.Count = 0 Then Exit Sub
        ' While the panel is collapsed, only calls from code, which pass Nothing as sender, redo
        ' the layout.
        If Not xpParametros.IsExpanded And Not IsNothing(sender) Then Exit Sub

        AnchoXpander = xpParametros.Width
        TotalControles = TotParControl

        For idxParam = (TotParControl + 1) To ArrConts.Length - 1
            ArrConts(idxParam).Etiqueta.Visible = False
            ArrConts(idxParam).TextVal.Visible = False
            ArrConts(idxParam).BarraVal.Visible = False
        Next

        idxParam = ArrConts.Length - 1

        totCols = (pnConModi.Width - 10) / (pnConModi.Controls(0).Width + 10)

        If totCols < 1 Then totCols = 1

        DifTop = 5
        DifLeft = 10
        totRows = 0
        pnConModi.SuspendLayout()


        For totRows = 0 To TotParControl
            ' Each row advances by the bar's height, with the text box below the label and the bar
            ' 10 pixels down. With a height of 45, row 2 puts its label at 95 and its bar at 105.
            ArrConts(totRows).Etiqueta.Top = DifTop + totRows * ArrConts(totRows).BarraVal.Height
            ArrConts(totRows).Etiqueta.Height = ArrConts(totRows).TextVal.Height
            ArrConts(totRows).TextVal.Top = DifTop + ArrConts(totRows).Etiqueta.Height + totRows * ArrConts(totRows).BarraVal.Height
            ArrConts(totRows).BarraVal.Top = DifTop + totRows * ArrConts(totRows).BarraVal.Height + 10
        Next

        For totRows = 0 To TotParControl
            ArrConts(totRows).Etiqueta.Left = DifLeft
            ' The label and text box take 30% of the panel width and the bar takes the rest less
            ' 30. A 300 pixel panel gives a 90 pixel label and a 180 pixel bar starting at 100.
            ArrConts(totRows).Etiqueta.Width = 0.3 * pnConModi.Width
            ArrConts(totRows).TextVal.Left = DifLeft
            ArrConts(totRows).TextVal.Width = ArrConts(totRows).Etiqueta.Width
            ArrConts(totRows).BarraVal.Left = DifLeft + ArrConts(totRows).Etiqueta.Width
            ArrConts(totRows).BarraVal.Width = pnConModi.Width - ArrConts(totRows).Etiqueta.Width - 30
            ArrConts(totRows).Etiqueta.Visible = True
            ArrConts(totRows).BarraVal.Visible = True
            ArrConts(totRows).TextVal.Visible = True
        Next

        pnConModi.ResumeLayout()
        pnConModi.Refresh()

    End Sub

    ''' <summary>
    ''' Shared by three panels; the late-bound sender greys the caption when its panel is disabled.
    ''' </summary>
    Private Sub xpParametros_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xpParametros.EnabledChanged, xpMetaDat.EnabledChanged, xpNavegar.EnabledChanged

        If sender.enabled Then
            sender.CaptionTextColor = Color.Black
        Else
            sender.CaptionTextColor = Color.DarkGray
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected curve, IndCurva, for editing from the button or a double click on
    ''' pbCurva. If a curve is already being edited and has changes, the user must confirm first,
    ''' and No leaves everything as it was.
    ''' </summary>
    Public Sub btOkCurva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCurva.DoubleClick, btOkCurva.Click
        Dim respuesta As Integer
        If CurvaEdit >= 0 And CurvaEdit < FunVuls.Length Then
            ' Cambios is recomputed by the same rule VerfEstado uses, so the prompt reflects the
            ' latest undo history.
            btGuardarFun.Enabled = ArrUndos.Length > 1
            If CurvaEdit >= 0 And CurvaEdit < FunVuls.Length Then
                FunVuls(CurvaEdit).Cambios = btGuardarFun.Enabled
            End If
            If FunVuls(CurvaEdit).Cambios Then
                respuesta = MsgBox(FormatStr(My.Resources.MultIdioma.String37, 50), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Text)
                If respuesta <> 6 Then Exit Sub
            End If
        End If

        Cursor.Current = Cursors.WaitCursor
        ' From here the selected curve becomes the edited one, and the graph replaces the
        ' background panel while the parameter panel is enabled.
        CurvaEdit = IndCurva
        If CurvaEdit >= 0 And CurvaEdit < FunVuls.Length Then
            tsslMensaje.Text = My.Resources.MultIdioma.String54 & "[" & NombreFILE(FunVuls(CurvaEdit).Funcion.FileName) & My.Resources.MultIdioma.String55 & "]"
        End If

        IniciaUndos()
        btAntCurva_Click(Nothing, Nothing)
        CrearControlesEdicion()
        zgcGrafica.Visible = True
        pnFondoGraf.Visible = Not zgcGrafica.Visible
        xpParametros.Enabled = True
        btAplicarFun.Enabled = False
        VerfEstado()
        Cursor.Current = Cursors.Default
    End Sub
End Class
