' Lets the user save the vulnerability functions held in the shared FunVuls array, either all
' together as one library file or only the one selected by CurvaEdit, to disk. Four labels act as
' the menu options: Load fills Labs and wires mouse-over highlighting and Escape handling, and the
' two disk labels do the saving. The form is never really closed but hidden through CerrarVentana,
' which also hands focus back to Principal. Progress, status text, Archivo and Cambios are shared
' state read and written on Principal and at module level.
Imports WELTEZO.Capra
Imports WELTEZO.HazardGrid
Imports System.Resources
Imports CAPRAVul
Imports System.Math
Public Class frmGuardar
    ''' <summary>
    ''' The four option labels, filled in Load and recoloured by MouseSobreLabel.
    ''' </summary>
    Private Labs() As System.Windows.Forms.Label
    Private HilBus As System.Threading.Thread
    Private TipEst As Integer

    ''' <summary>
    ''' Load sets Tag to False and this sets it to True, so code outside can see that the window was
    ''' dismissed; the instance is hidden, not disposed, and can be shown again.
    ''' </summary>
    Private Sub CerrarVentana()
        Principal.Activate()
        Me.Tag = True
        Me.Hide()
    End Sub

    Private Sub lbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CerrarVentana()
    End Sub

    Private Sub lbBiblioDisco_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbBiblioDisco.Click
        ' Stays -1 until the first function without a file on disk triggers the prompt; that
        ' single answer is then reused for every remaining such function.
        Dim Sobrescribir As Integer = -1   'Esta variable se emplea para saber que se hace cuando exiten archivos con el mismo nombre
        Dim TempVulnerabilidad As WELTEZO.Capra.VulnerabilidadCAPRA
        With sfdGuardar
            .FileName = ""
            .Title = My.Resources.MultIdioma.String126
            .Filter = My.Resources.MultIdioma.String127
            .CheckPathExists = True
            .AddExtension = True
            .OverwritePrompt = True
            ' The dialog starts in the current library's folder only when that file still exists.
            If Archivo <> "" AndAlso My.Computer.FileSystem.FileExists(Archivo) Then
                .InitialDirectory = NombreDIR(Archivo)
            End If
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Principal.tsslMensaje.Text = My.Resources.MultIdioma.String128 + .FileName
                Dim RutaGuardar As String = .FileName
                TempVulnerabilidad = New WELTEZO.Capra.VulnerabilidadCAPRA
                Dim i As Integer
                Principal.pbCubreProg.Visible = False
                For i = 0 To FunVuls.Length - 1
                    ' Integer progress: with 3 functions and i = 1, 100 * 1 / 3 = 33.33 is
                    ' converted to 33.
                    Principal.tspbProgreso.Value = 100 * i / FunVuls.Length
                    ' The first letter of the hazard type plus an underscore, so a type "Xyz", a
                    ' root name "casa" and units "m" give "<library folder>\X_casa(m).fvu".
                    Dim TipoArch As String = Mid(FunVuls(i).Funcion.HazardType.ToString(), 1, 1) & "_"
                    Dim Unidades As String = "(" + FunVuls(i).Funcion.MetaData.IntensityUnits.ToString() + ")"
                    Dim NombreArch As String = NombreRAIZ(NombreFILE(FunVuls(i).Funcion.FileName))
                    Dim NomArchBase As String = ""
                    NomArchBase = NombreDIR(RutaGuardar) + "\" + TipoArch + NombreArch + Unidades + ".fvu"
                    ' Functions whose file already exists are referenced as they are; only those
                    ' with no file on disk get exported.
                    If Not My.Computer.FileSystem.FileExists(FunVuls(i).Funcion.FileName) Then 'Busco donde esta el archivo
                        If Sobrescribir = -1 Then
                            Sobrescribir = MsgBox(FormatStr(My.Resources.MultIdioma.String129 + NombreRAIZ(NombreFILE(FunVuls(i).Funcion.FileName)) + My.Resources.MultIdioma.String130, 50), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Exclamation, Principal.Text)
                            If Sobrescribir = DialogResult.Cancel Then
                                Principal.tsslMensaje.Text = My.Resources.MultIdioma.String57
                                ' Jumping to Salir skips writing the library and leaves Archivo
                                ' and Cambios unchanged, but still closes the window and resets
                                ' the progress bar.
                                GoTo Salir
                            End If
                        End If
                        ' Yes writes the function to the generated name without a further dialog
                        ' and points the function at that file.
                        If Sobrescribir = DialogResult.Yes Then
                            FunVuls(i).Funcion.ExportToXml(NomArchBase)
                            FunVuls(i).Funcion.FileName = NomArchBase
                        ElseIf Sobrescribir = DialogResult.No Then   'Selecciono un archivo diferente para guardar
                            .FileName = System.IO.Path.GetFileName(NomArchBase)
                            .Title = My.Resources.MultIdioma.String131
                            .Filter = My.Resources.MultIdioma.String132
                            .CheckPathExists = True
                            .AddExtension = True
                            .OverwritePrompt = True
                            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                                FunVuls(i).Funcion.ExportToXml(.FileName)
                                FunVuls(i).Funcion.FileName = .FileName
                            Else 'Cancelo que se guardara con nombre diferente
                                Principal.tsslMensaje.Text = My.Resources.MultIdioma.String57
                                GoTo Salir
                            End If
                        End If
                    End If
                    ' Each library element is keyed by the root name of the function's file, which
                    ' is the newly written one when an export just happened.
                    TempVulnerabilidad.AddVulnerabilityElement(NombreRAIZ(NombreFILE(FunVuls(i).Funcion.FileName)), FunVuls(i).Funcion)
                Next
                ' The library goes to RutaGuardar, captured before the loop because the dialog's
                ' FileName can be overwritten by the per-function dialogs.
                TempVulnerabilidad.ExportToXml(RutaGuardar, True)
                Archivo = .FileName
                Cambios = False
                Principal.tsslMensaje.Text = My.Resources.MultIdioma.String133 + .FileName
                ' Reduces each FileName to the bare name between the type prefix and the units:
                ' "C:\d\X_casa(m).fvu" gives Temp1 "X_casa(m)", p2 = 3, p1 = 7 and Mid(Temp1, 3,
                ' 4) = "casa". Without "_" (p2 = 1) or "(" (p1 = 0) the whole name without
                ' extension is kept.
                For i = 0 To UBound(FunVuls)
                    Dim Temp1 As String = IO.Path.GetFileNameWithoutExtension(FunVuls(i).Funcion.FileName)
                    Dim p2 As Integer = InStr(Temp1, "_") + 1
                    Dim p1 As Integer = InStrRev(Temp1, "(")
                    If (Not p1 <= 0) And (Not p2 <= 1) Then
                        FunVuls(i).Funcion.FileName = Mid(Temp1, p2, p1 - p2)
                    Else
                        FunVuls(i).Funcion.FileName = Temp1
                    End If
                Next
            End If
        End With
' Reached after a normal save, after either cancel inside the loop, and when the first dialog is
' cancelled.
Salir:
        TempVulnerabilidad = Nothing
        CerrarVentana()
        Principal.tspbProgreso.Value = 0
        Principal.pbCubreProg.Visible = True
    End Sub

    ''' <summary>
    ''' Losing focus dismisses the window unless the shared NoDeactive flag is set.
    ''' </summary>
    Private Sub frmGuardar_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If Not NoDeactive Then
            CerrarVentana()
        End If
    End Sub

    Private Sub frmGuardar_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unless Windows shuts down or the application exits, closing is cancelled and the form
        ' is only hidden, so the same instance can be shown again.
        If e.CloseReason <> System.Windows.Forms.CloseReason.WindowsShutDown AndAlso e.CloseReason <> System.Windows.Forms.CloseReason.ApplicationExitCall Then
            e.Cancel = True
        End If
        ' Runs for every close reason, so the form is also hidden when the close is allowed to
        ' proceed.
        CerrarVentana()
    End Sub

    Private Sub frmGuardar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape's character code 27 equals the Keys.Escape value, so the comparison matches the
        ' Escape key.
        If Asc(e.KeyChar) = Keys.Escape Then
            CerrarVentana()
        End If
    End Sub

    ''' <summary>
    ''' Besides the hover handlers, Escape handling is attached to the form's direct controls and to
    ''' controls two levels inside them, since key presses go to the focused control.
    ''' </summary>
    Private Sub frmGuardar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Button2.Visible = False
        Me.Tag = False
        ReDim Labs(3)
        Labs(0) = lbBiblioDisco
        Labs(1) = lbFunRed
        Labs(2) = lbBiblioRed
        Labs(3) = lbFunDisco
        For i = 0 To Labs.Count - 1
            AddHandler Labs(i).MouseMove, AddressOf MouseSobreLabel
        Next
        For h = 0 To Me.Controls.Count - 1
            AddHandler Me.Controls(h).KeyPress, AddressOf frmGuardar_KeyPress
            If Not IsNothing(Me.Controls(h).Controls) Then
                For i = 0 To Me.Controls(h).Controls.Count - 1
                    If Not IsNothing(Me.Controls(h).Controls(i).Controls) Then
                        For j = 0 To Me.Controls(h).Controls(i).Controls.Count - 1
                            AddHandler Me.Controls(h).Controls(i).Controls(j).KeyPress, AddressOf frmGuardar_KeyPress
                        Next
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Disabled labels are grey, the hovered one (sender) is highlighted and the rest use normal
    ''' text colour; called with Nothing, no label matches, which resets every enabled label.
    ''' </summary>
    Private Sub MouseSobreLabel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        For i = 0 To Labs.Count - 1
            If Not Labs(i).Enabled Then
                Labs(i).ForeColor = Drawing.Color.FromKnownColor(KnownColor.GrayText)
            ElseIf Labs(i) Is sender Then
                Labs(i).ForeColor = Drawing.Color.FromKnownColor(KnownColor.MenuHighlight)
            Else
                Labs(i).ForeColor = Drawing.Color.FromKnownColor(KnownColor.ControlText)
            End If
        Next
    End Sub

    Private Sub frmGuardar_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Clears any highlight left from the previous time the window was shown.
        MouseSobreLabel(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' An out-of-range CurvaEdit only shows a status message and leaves the window open; otherwise
    ''' the window closes whether or not a file was saved.
    ''' </summary>
    Private Sub lbFunDisco_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbFunDisco.Click
        If CurvaEdit > FunVuls.Length - 1 Or CurvaEdit < 0 Then
            Principal.tsslMensaje.Text = My.Resources.MultIdioma.String134
        Else
            With sfdGuardar
                .FileName = ""
                .Title = My.Resources.MultIdioma.String135
                .Filter = My.Resources.MultIdioma.String136
                .CheckPathExists = True
                .AddExtension = True
                .OverwritePrompt = True
                ' The dialog starts in the folder of the function's current file when that folder
                ' exists.
                If My.Computer.FileSystem.DirectoryExists(NombreDIR(FunVuls(CurvaEdit).Funcion.FileName)) Then 'Para la ubicacion por defecto de guardar
                    .InitialDirectory = NombreDIR(FunVuls(CurvaEdit).Funcion.FileName)
                End If
                Dim TipoArch As String = Mid(FunVuls(CurvaEdit).Funcion.HazardType.ToString(), 1, 1) & "_"
                Dim Unidades As String = "(" + FunVuls(CurvaEdit).Funcion.MetaData.IntensityUnits.ToString() + ")"
                Dim NombreArch As String = NombreFILE(FunVuls(CurvaEdit).Funcion.FileName)
                ' Default name is prefix, file name and units; AddExtension adds the extension
                ' from the chosen filter.
                .FileName = TipoArch & NombreArch & Unidades
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Principal.tsslMensaje.Text = My.Resources.MultIdioma.String137 + .FileName
                    ' FilterIndex is 1-based; only the XML export updates FileName, so after a
                    ' text export the function keeps pointing at its previous file.
                    If .FilterIndex = 1 Then 'extensión WELTEZO
                        FunVuls(CurvaEdit).Funcion.ExportToXml(.FileName)
                        FunVuls(CurvaEdit).Funcion.FileName = .FileName 'Para actualizar el nombre del archivo
                    Else 'extensión TXT
                        CalcVul.WriteFvuTxt(FunVuls(CurvaEdit).Funcion, .FileName)
                    End If
                    Principal.tsslMensaje.Text = My.Resources.MultIdioma.String138
                End If
            End With
            CerrarVentana()
        End If
    End Sub

    ''' <summary>
    ''' Button2 is hidden in Load. A failure to set the clipboard is swallowed, and the message box
    ''' still shows the path from TutorCLASS.AnimeOBJs.PathControl.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim Temp As New TutorCLASS.AnimeOBJs
        Temp.Ventana = Me
        Dim myTry = Temp.PathControl

        My.Computer.Clipboard.Clear()
        Try
            My.Computer.Clipboard.SetText(myTry)
        Catch ex As Exception

        End Try
        MsgBox("Direccion del control copiada al portapapeles" + vbCrLf + myTry, MsgBoxStyle.Exclamation)
    End Sub
End Class
