''' <summary>
''' A small pop-up form that opens help and the tutor, shows the about box, re-registers the tutor's
''' COM components and picks the interface language. Instead of closing, the form hides itself
''' through CerrarVentana, which reactivates Principal and sets Tag to True; Load sets Tag back to
''' False. The language is kept in the "LENGUAJE" registry setting, and the value "en-US" makes both
''' help buttons open the ".en.chm" variant of their file. The tutor first needs its COM components
''' registered, and a registry flag makes that happen only until it succeeds once.
''' </summary>
Public Class frmAyuda
    ''' <summary>
    ''' Filled in Load with the seven clickable labels; MouseSobreLabel loops over it to colour them
    ''' on hover.
    ''' </summary>
    Dim Labs() As Label
    Dim HilBus As Threading.Thread
    Dim TipEst As Integer
    Private Sub lbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CerrarVentana()
    End Sub
    ''' <summary>
    ''' Every way of leaving the form (cancel, Escape, deactivation, closing) ends here, so
    ''' Principal always gets focus back.
    ''' </summary>
    Private Sub CerrarVentana()

        Call Principal.Activate()
        Me.Tag = True
        Me.Hide()
    End Sub
    Private Sub lbAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbAyuda.Click
        Dim Ayuda As String

        Ayuda = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE")
        If Ayuda <> "en-US" Then
            Ayuda = Principal.hpAyuda.HelpNamespace
        Else
            ' Strips the last four characters (".chm") and inserts the first two letters of the
            ' language, e.g. "C:\App\Ayuda.chm" becomes "C:\App\Ayuda.en.chm".
            Ayuda = Mid(Principal.hpAyuda.HelpNamespace, 1, Len(Principal.hpAyuda.HelpNamespace) - 4) & "." & Mid(Ayuda, 1, 2) & ".chm"
        End If
        Call Help.ShowHelp(Principal, Ayuda)
        Call lbCancel_Click(Nothing, Nothing)
    End Sub

    Private Sub lbTutor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbTutor.Click
        Dim Tut As TutorCLASS.WindowsTools
        Dim Ayuda As String
        Dim Idioma As String
        Dim i As Integer
        Dim wid As Integer

        ' The default "0" means never registered. If the user declines the registration prompt,
        ' the tutor is not opened at all.
        If GetSetting("WELTEZO.Vulner", "TUTOR", "REGISTRADO", CStr(0)) = 0 Then
            If Not RegistrarCOMs() Then Exit Sub
        End If
        '----------------------------
        Principal.WindowState = FormWindowState.Normal
        ' Principal fills the working area's height on the left, leaving a strip on the right for
        ' the help window.
        Principal.Top = 0
        Principal.Left = 0
        Principal.Height = My.Computer.Screen.WorkingArea.Height
        ' The strip is a quarter of the width, at least 380: at 1920 wide, wid = 480 and Principal
        ' = 1440; at 1280, 320 is raised to 380 and Principal = 900, unless that is below its
        ' MinimumSize.
        wid = My.Computer.Screen.WorkingArea.Width / 4
        If wid < 380 Then wid = 380
        If (My.Computer.Screen.WorkingArea.Width - wid) < Principal.MinimumSize.Width Then
            Principal.Width = Principal.MinimumSize.Width
        Else
            Principal.Width = My.Computer.Screen.WorkingArea.Width - wid
        End If

        '----------------------------------------

        Ayuda = NombreDIR(Application.ExecutablePath) & "\Tutor CAPRA-Vulner.chm"
        Idioma = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE")
        If Idioma = "en-US" Then
            Ayuda = Mid(Ayuda, 1, Len(Ayuda) - 4) & "." & Mid(Idioma, 1, 2) & ".chm"
        End If
        ' The pop-up is hidden before the help viewer opens at topic "1000".
        Call lbCancel_Click(Nothing, Nothing)
        Call Help.ShowHelp(Principal, Ayuda, HelpNavigator.TopicId, "1000")
        Tut = New TutorCLASS.WindowsTools

        Call Tut.ActualWIN()
        For i = 0 To Tut.InfoWindows.Length - 1
            If Tut.InfoWindows(i).Visible Then
                ' Case-insensitive caption match; only the first visible matching window is moved
                ' into the right strip, at x = working width − wid and with Principal's height.
                If InStr(UCase(Tut.InfoWindows(i).captionWin), UCase("HTML Help")) > 0 Or InStr(UCase(Tut.InfoWindows(i).captionWin), UCase("WELTEZO.Vulnerabilidad")) > 0 Then
                    Call Tut.MoverVentana(Tut.InfoWindows(i).HwndWin, New Rectangle(New Point(My.Computer.Screen.WorkingArea.Width - wid, 0), New Size(wid, Principal.Height)))
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Private Sub frmAyuda_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' NoDeactive lets other code keep the form open while it loses focus.
        If Not NoDeactive Then
            CerrarVentana()
        End If
    End Sub

    Private Sub frmAyuda_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled, unless Windows shuts down or the application exits, so the form
        ' is only hidden and can be shown again.
        If e.CloseReason <> System.Windows.Forms.CloseReason.WindowsShutDown AndAlso e.CloseReason <> System.Windows.Forms.CloseReason.ApplicationExitCall Then
            e.Cancel = True
        End If
        ' Runs for every close reason, including the ones whose closing is not cancelled.
        CerrarVentana()
    End Sub

    Private Sub frmAyuda_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape arrives as character 27, which equals the value of Keys.Escape.
        If Asc(e.KeyChar) = Keys.Escape Then
            CerrarVentana()
        End If
    End Sub

    Private Sub frmAyuda_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        Dim Ayuda As String

        Button2.Visible = False
        Me.Tag = False


        ' Index 6 is the upper bound, giving seven slots.
        ReDim Labs(6)
        Labs(0) = lbAyuda
        Labs(1) = lbAcercade
        Labs(2) = lbTutor
        Labs(3) = lbIdioma
        Labs(4) = lbRegConex
        Labs(5) = lbEsp
        Labs(6) = lbIng

        For i = 0 To Labs.Count - 1
            AddHandler Labs(i).MouseMove, AddressOf MouseSobreLabel
        Next


        ' KeyPress is hooked on controls down to three levels deep, so Escape closes the form
        ' whichever child has focus; deeper controls are not covered.
        For i = 0 To Me.Controls.Count - 1
            AddHandler Controls.Item(i).KeyPress, AddressOf frmAyuda_KeyPress
            If Not IsNothing(Me.Controls(i).Controls) Then
                For j = 0 To Me.Controls(i).Controls.Count - 1
                    AddHandler Controls.Item(i).Controls.Item(j).KeyPress, AddressOf frmAyuda_KeyPress
                    If Not IsNothing(Me.Controls(i).Controls(j).Controls) Then
                        For k = 0 To Me.Controls(i).Controls(j).Controls.Count - 1
                            AddHandler Controls.Item(i).Controls.Item(j).Controls.Item(k).KeyPress, AddressOf frmAyuda_KeyPress
                        Next
                    End If
                Next j
            End If
        Next i
        Me.Width = 142 + 30 'A: el formulario aparece solo con dos botones de ancho; cuando se activa 
        'la parte de idiomas, aumenta a 4 botones que sirve para seleccionar el idiona


        Ayuda = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE")
        ' Any stored value other than "en-US", including an empty one, marks Spanish as selected.
        If Ayuda = "en-US" Then
            lbEspSel.Visible = False
            lbIngSel.Visible = True
        Else
            lbEspSel.Visible = True
            lbIngSel.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Recolours every label at once: disabled ones grey, the one under the mouse highlighted, the
    ''' rest normal. Passing Nothing as sender matches no label and clears the highlight.
    ''' </summary>
    Private Sub MouseSobreLabel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim I As Integer
        For I = 0 To Labs.Count - 1
            If Not Labs(I).Enabled Then
                Labs(I).ForeColor = Color.FromKnownColor(KnownColor.GrayText)
            ElseIf Labs(I) Is sender Then
                Labs(I).ForeColor = Color.FromKnownColor(KnownColor.MenuHighlight)
            Else
                Labs(I).ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            End If
        Next
    End Sub

    Private Sub frmAyuda_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Dim Ayuda As String
        ' Runs on both showing and hiding, so the form always reappears collapsed, with no label
        ' highlighted and the current-language marker refreshed.
        Call MouseSobreLabel(Nothing, Nothing)

        ''A: el formulario aparece solo con dos botones de ancho; cuando se activa 
        ''la parte de idiomas, aumenta a 4 botones que sirve para seleccionar el idiona
        Me.Width = 142 + 30
        gbIdioma.Visible = False

        Ayuda = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE")
        If Ayuda = "en-US" Then
            lbIngSel.Visible = True
            lbEspSel.Visible = False
        Else
            lbIngSel.Visible = False
            lbEspSel.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The about box is modal and owned by Principal. This path hides the form directly, without
    ''' CerrarVentana, so Tag is not set and Principal is not reactivated here.
    ''' </summary>
    Private Sub lbAcercade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbAcercade.Click
        Dim Acerdade As New vbAcercade
        Call Acerdade.ShowDialog(Principal)

        Acerdade.Dispose()
        Acerdade = Nothing
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Button2 is hidden in Load. The control path goes to the clipboard, and clipboard failures
    ''' are ignored, so the message box appears even if the copy failed.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Animador As New TutorCLASS.AnimeOBJs
        Dim Path As String

        Animador.Ventana = Me
        Path = Animador.PathControl
        My.Computer.Clipboard.Clear() 'Clear the clipboard
        Try   'Try to put something on the clipboard.
            My.Computer.Clipboard.SetText(Path)
        Catch ex As Exception
        End Try
        MsgBox("Direccion del control copiada al portapapeles" & vbCrLf & Path, MsgBoxStyle.Exclamation)

    End Sub

    Private Sub lbRegConex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbRegConex.Click
        RegistrarCOMs()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Returns False only when the user declines the prompt on Windows with major version 6 or
    ''' later. Otherwise it registers both the executable and TutorCLASS.dll, stores the flag 1 that
    ''' lbTutor_Click checks, and returns True.
    ''' </summary>
    Private Function RegistrarCOMs() As Boolean
        Dim RegCOMs As TutorCLASS.COMTools
        Dim Objt As TutorCLASS.WarnEventCls
        Dim Path As String

        Me.Cursor = Cursors.WaitCursor
        frmPrincipal.tsslMensaje.Text = My.Resources.MultIdioma.String121 '"Registrando componentes necesarios para el Tutor..."

        ''''''''''
        If Environment.OSVersion.Version.Major >= 6 Then 'WINDOWS7 POSTERIOR
            ' The three prompt strings are joined with line breaks and passed through FormatStr
            ' with 50; anything but Yes cancels.
            If MsgBox(FormatStr(My.Resources.MultIdioma.String122 & vbCrLf & My.Resources.MultIdioma.String123 & _
                                                                   vbCrLf & My.Resources.MultIdioma.String124, 50), MsgBoxStyle.Information Or vbYesNo) <> vbYes Then
                frmPrincipal.tsslMensaje.Text = "Proceso cancelado.."
                Me.Cursor = Cursors.Default
                RegistrarCOMs = False
                Exit Function
            End If
        End If
        ''''''''''
        RegCOMs = New TutorCLASS.COMTools(Me)
        Call RegCOMs.RegisterEXE_NET(Application.ExecutablePath, "4.", False, False)

        Path = NombreDIR(Application.ExecutablePath) & "\TutorCLASS.dll"
        Call RegCOMs.RegisterEXE_NET(Path, "4.", False, False)


        ' The cursor and status text are reset on both the cancel and success paths, but the wait
        ' cursor stays if a registration call throws.
        RegCOMs.Dispose()
        frmPrincipal.tsslMensaje.Text = My.Resources.MultIdioma.String125 'Componentes registrados exitosamente!"
        SaveSetting("WELTEZO.Vulner", "TUTOR", "REGISTRADO", CStr(1))
        Me.Cursor = Cursors.Default
        RegistrarCOMs = True

    End Function


    ''' <summary>
    ''' Widens the form to 343 to show the language group; VisibleChanged shrinks it back to 172 the
    ''' next time visibility changes.
    ''' </summary>
    Private Sub lbIdioma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbIdioma.Click
        gbIdioma.Visible = True
        Me.Width = 343
    End Sub

    Private Sub lbEsp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbEsp.Click
        Dim Lenguaje As String
        Dim Culture As String
        Dim CultureUI As String

        ' Only the stored setting changes for good; the cultures switched below are restored
        ' before the method ends.
        Lenguaje = "es-CO" 'France(fr-FR) Suecia-Sverige (1053)  'China(zh-CN)  'Alemania(de-DE)  'Japon(ja-JP)
        Culture = System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag
        CultureUI = System.Globalization.CultureInfo.CurrentUICulture.IetfLanguageTag
        SaveSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", Lenguaje)
        ' The culture is switched briefly so the MsgIdioma resource is shown in the newly chosen
        ' language, then the previous culture and UI culture are restored. The running interface
        ' keeps its current language.
        My.Application.ChangeCulture(Lenguaje)
        My.Application.ChangeUICulture(Lenguaje)

        Application.DoEvents()

        MsgBox(FormatStr(My.Resources.MultIdioma.MsgIdioma, 50), MsgBoxStyle.Exclamation)
        Application.DoEvents()

        My.Application.ChangeCulture(Culture)
        My.Application.ChangeUICulture(CultureUI)

        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Same steps as lbEsp_Click with "en-US", the one value the help paths and selection markers
    ''' treat as English.
    ''' </summary>
    Private Sub lbIng_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbIng.Click
        Dim Lenguaje As String
        Dim Culture As String
        Dim CultureUI As String

        Lenguaje = "en-US" 'France(fr-FR) Suecia-Sverige (1053)  'China(zh-CN)  'Alemania(de-DE)  'Japon(ja-JP)
        Culture = System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag
        CultureUI = System.Globalization.CultureInfo.CurrentUICulture.IetfLanguageTag
        SaveSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", Lenguaje)
        My.Application.ChangeCulture(Lenguaje)
        My.Application.ChangeUICulture(Lenguaje)

        Application.DoEvents()

        MsgBox(FormatStr(My.Resources.MultIdioma.MsgIdioma, 50), MsgBoxStyle.Exclamation)
        Application.DoEvents()

        My.Application.ChangeCulture(Culture)
        My.Application.ChangeUICulture(CultureUI)

        Application.DoEvents()

    End Sub
End Class
