''' <summary>
''' Dialog for adding a new vulnerability function to the shared FunVuls list, or for starting an
''' empty library. Load fills the threat-type combo from the TipoAmenaza enum, wires hover and
''' Escape handlers, and prefills the author with the Windows user name. VisibleChanged picks or
''' locks the threat type each time the dialog appears. btAceptar_Click validates the fields,
''' rejects duplicate names, appends the new entry with its previews, and may hand it to Principal
''' for parameter editing. Every exit path goes through CerrarVentana, which hides the same instance
''' instead of disposing it.
''' </summary>
Public Class frmNuevo

    ''' <summary>
    ''' The two menu-style labels that MouseSobreLabel recolours on hover.
    ''' </summary>
    Private Labs() As Label
    Private HilBus As System.Threading.Thread
    Private TipEst As Int32

    ''' <summary>
    ''' Reactivates the main window and hides this one. Tag is set to True to mark the dialog as
    ''' dismissed; Load resets it to False.
    ''' </summary>
    Private Sub CerrarVentana()
        Principal.Activate()
        Me.Tag = True
        Me.Hide()
    End Sub
    Private Sub lbCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CerrarVentana()
    End Sub
    Private Sub frmNuevo_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Losing focus closes the dialog unless NoDeactive is set, for example while a message box
        ' is open.
        If Not NoDeactive Then
            CerrarVentana()
        End If
    End Sub
    ''' <summary>
    ''' Clears the status message and collapses the new-function group before the dialog is shown.
    ''' </summary>
    Public Sub ConfINI()
        lbMensaje.Text = ""
        gbFunNew.Hide()
    End Sub
    Private Sub frmNuevo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled, unless Windows shuts down or the application exits, so the same
        ' instance, with its handlers and combo items, can be shown again.
        If e.CloseReason <> System.Windows.Forms.CloseReason.WindowsShutDown AndAlso e.CloseReason <> System.Windows.Forms.CloseReason.ApplicationExitCall Then
            e.Cancel = True
        End If
        ' Runs even when the close is allowed, so Principal is reactivated in both cases.
        CerrarVentana()
    End Sub
    Private Sub frmAbrir_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If Asc(e.KeyChar) = Keys.Escape Then CerrarVentana()
    End Sub
    Private Sub frmNuevo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.Button2.Visible = False
        Me.Tag = False
        ReDim Labs(1)
        Labs(0) = lbBiblioteca
        Labs(1) = lbFuncion
        ' Hovering either label updates the colours of both labels and the visibility of gbFunNew.
        For i = 0 To Labs.Count - 1
            AddHandler Labs(i).MouseMove, AddressOf MouseSobreLabel
        Next


        Dim Arr As Array
        cbTipoAmen.Items.Clear()
        Arr = System.Enum.GetValues(GetType(WELTEZO.HazardGrid.TipoAmenaza))
        For i = 0 To Arr.Length - 1
            Dim Str As String
            Str = Traducir(Arr.GetValue(i).ToString)
            cbTipoAmen.Items.Add(Str)
        Next

        ' Escape handling is attached to the form's controls down to three levels of nesting, so
        ' Escape closes the dialog wherever focus is within that depth.
        For i = 0 To Me.Controls.Count - 1
            AddHandler Me.Controls(i).KeyPress, AddressOf frmAbrir_KeyPress
            If Not IsNothing(Me.Controls(i).Controls) Then
                For k = 0 To Me.Controls(i).Controls.Count - 1
                    If Not IsNothing(Me.Controls(i).Controls(k).Controls) Then
                        For z = 0 To Me.Controls(i).Controls(k).Controls.Count - 1
                            AddHandler Me.Controls(i).Controls(k).Controls(z).KeyPress, AddressOf frmAbrir_KeyPress
                        Next
                    End If

                Next

            End If

        Next

        Dim Part As String
        Part = System.Security.Principal.WindowsIdentity.GetCurrent().Name
        Part = Mid(Part, InStrRev(Part, "\", , CompareMethod.Binary) + 1)
        tbAutor.Text = Part

    End Sub

    Private Sub MouseSobreLabel(ByVal sender As Object, ByVal e As MouseEventArgs)
        For i = 0 To Labs.Count - 1
            If Not Labs(i).Enabled Then
                Labs(i).ForeColor = Color.FromKnownColor(KnownColor.GrayText)
            ElseIf Labs(i) Is sender Then
                Labs(i).ForeColor = Color.FromKnownColor(KnownColor.MenuHighlight)
            Else
                Labs(i).ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            End If
            ' gbFunNew opens only while an enabled lbFuncion is hovered. Hovering a disabled
            ' lbFuncion leaves its visibility unchanged.
            If sender IsNot Me.lbFuncion Then
                gbFunNew.Visible = False
            ElseIf lbFuncion.Enabled Then
                gbFunNew.Visible = True
            End If
        Next
    End Sub

    Private Delegate Sub SetMensajeAtras(ByVal [Item] As String)

    Private Sub Mensaje(ByVal Item As String)

        ' Messages are posted only while HilBus holds a thread. Calls from another thread are
        ' re-invoked on the UI thread through the delegate.
        If HilBus Is Nothing Then Exit Sub


        If lbMensaje.InvokeRequired Then
            Dim d As New SetMensajeAtras(AddressOf Mensaje)

            Me.Invoke(d, New Object() {[Item]})
        Else
            Me.lbMensaje.Text = [Item]
        End If

    End Sub

    Private Sub lbFuncion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFuncion.Click
        gbFunNew.Visible = Not gbFunNew.Visible
    End Sub

    Private Sub btAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btAceptar.Click
        Dim i As Integer
        ' All four fields are required; otherwise a resource message is shown and nothing is
        ' added.
        If tbDescrip.Text = "" Or tbAutor.Text = "" Or tbNombre.Text = "" Or cbTipoAmen.SelectedIndex < 0 Then
            lbMensaje.Text = My.Resources.MultIdioma.String139
            Exit Sub
        End If
        ' If no match is found, the For loop leaves i equal to Length, so i <= Length - 1 means a
        ' duplicate exists. Names are compared case-insensitively after NombreFILE and NombreRAIZ.
        For i = 0 To FunVuls.Length - 1
            If UCase(NombreRAIZ(NombreFILE(FunVuls(i).Funcion.FileName))) = UCase(NombreRAIZ(NombreFILE(tbNombre.Text))) Then Exit For
        Next
        If i <= FunVuls.Length - 1 Then
            lbMensaje.Text = My.Resources.MultIdioma.String140
            Exit Sub
        End If
        Dim Ruta As String
        Try
            ' A temporary file is created only to locate the temp folder. A file named after the
            ' function is then opened and closed there, to check that the name gives a usable
            ' path. The file is removed again if it did not exist before.
            Dim Temporal As String = My.Computer.FileSystem.GetTempFileName
            Ruta = My.Computer.FileSystem.GetParentPath(Temporal) & "\" & NombreRAIZ(NombreFILE(tbNombre.Text)) & ".fvu"
            My.Computer.FileSystem.DeleteFile(Temporal)
            Dim Existia As Boolean = My.Computer.FileSystem.FileExists(Ruta)
            i = FreeFile()
            FileOpen(i, Ruta, OpenMode.Output)
            FileClose(i)
            If Not Existia Then My.Computer.FileSystem.DeleteFile(Ruta)
        Catch ex As Exception
            lbMensaje.Text = My.Resources.MultIdioma.String141
            ' The handle number from FreeFile is closed here in case opening failed after
            ' allocation.
            FileClose(i)
            Exit Sub
        End Try


        ' The combo index is cast straight to the enum, so the item order from GetValues must
        ' match the enum's underlying values.
        TimoAmenaza = CType(cbTipoAmen.SelectedIndex, WELTEZO.HazardGrid.TipoAmenaza)

        ' This grows the array by one: with a length of 3, the upper bound becomes 3, and the new
        ' entry sits at index 3.
        ReDim Preserve FunVuls(FunVuls.Length)
        FunVuls(FunVuls.Length - 1).Origen = ORIGEN.Virgen
        FunVuls(FunVuls.Length - 1).Cambios = False

        FunVuls(FunVuls.Length - 1).Funcion = New WELTEZO.Capra.VulnerabilityItem
        FunVuls(FunVuls.Length - 1).Funcion.FileName = tbNombre.Text
        FunVuls(FunVuls.Length - 1).Funcion.Description = tbDescrip.Text
        FunVuls(FunVuls.Length - 1).Funcion.HazardType = TimoAmenaza
        FunVuls(FunVuls.Length - 1).Funcion.MetaData.CreationDate = Now
        FunVuls(FunVuls.Length - 1).Funcion.MetaData.Creator = tbAutor.Text
        FunVuls(FunVuls.Length - 1).Funcion.MetaData.HumanParameters = New WELTEZO.Capra.ParameterGroup
        FunVuls(FunVuls.Length - 1).Funcion.MetaData.PhysicalParameters = New WELTEZO.Capra.ParameterGroup
        ' Two previews are rendered at the size of Principal.pbCurva: index 0 with True and index
        ' 1 with False.
        ReDim FunVuls(FunVuls.Length - 1).VistaPrevia(1)
        FunVuls(FunVuls.Length - 1).VistaPrevia(0) = VistaPreviaVuls(FunVuls(FunVuls.Length - 1).Funcion, True, Principal.pbCurva.Width, Principal.pbCurva.Height)
        FunVuls(FunVuls.Length - 1).VistaPrevia(1) = VistaPreviaVuls(FunVuls(FunVuls.Length - 1).Funcion, False, Principal.pbCurva.Width, Principal.pbCurva.Height)

        Principal.tsslMensaje.Text = My.Resources.MultIdioma.String142
        ' If no entry has Cambios set, the loop ends with i past the end. The parameters panel is
        ' then expanded, and the new curve is passed to btOkCurva_Click through IndCurva. DoEvents
        ' lets the UI repaint between these steps.
        For i = 0 To FunVuls.Length - 1
            If FunVuls(i).Cambios Then Exit For
        Next
        If i > FunVuls.Length - 1 Then
            Application.DoEvents()
            Principal.xpParametros.Expand()

            Application.DoEvents()
            IndCurva = FunVuls.Length - 1
            Principal.btOkCurva_Click(Nothing, Nothing)
        End If
        CerrarVentana()
        Cambios = True
    End Sub


    Private Sub lbBiblioteca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbBiblioteca.Click
        ' Confirmation is asked only when there are entries never saved to a file, or there are
        ' pending changes.
        If (FunVuls.Count > 0 And Archivo = "") Or Cambios Then
            Dim Print As Integer
            Print = MsgBox(FormatStr(My.Resources.MultIdioma.String143 & vbNewLine _
                                     & My.Resources.MultIdioma.String144, 60), _
                                            vbYesNo + vbQuestion, Principal.Text)

            If Not Print = vbYes Then Exit Sub
        End If

        ' Starts an empty library: it clears entries, file name and changes, and unlocks the
        ' threat type (-1). The graph is swapped for the background panel.
        FunVuls = New FunVUL() {}
        Cambios = False
        Archivo = ""
        TimoAmenaza = -1
        CurvaEdit = -1
        Principal.zgcGrafica.Visible = False
        Principal.pnFondoGraf.Visible = Not Principal.zgcGrafica.Visible
        Principal.tsslMensaje.Text = My.Resources.MultIdioma.String145
        CerrarVentana()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Button2 is hidden at Load. It copies the helper's control path to the clipboard, and
        ' clipboard errors are ignored.
        Dim Ayuda As New TutorCLASS.AnimeOBJs
        Ayuda.Ventana = Me

        Dim PathObj As String
        PathObj = Ayuda.PathControl

        My.Computer.Clipboard.Clear()
        Try
            My.Computer.Clipboard.SetText(PathObj)
        Catch ex As Exception

        End Try
        MsgBox("Direccion del control copiada al portapapeles" & vbNewLine & PathObj, MsgBoxStyle.Exclamation)
    End Sub

    Private Sub frmNuevo_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        ' Once a threat type is fixed for the library, the combo is locked to it, so new functions
        ' share that type. Otherwise item 1 is preselected and the user may change it.
        If TimoAmenaza >= 0 Then
            cbTipoAmen.SelectedIndex = TimoAmenaza
            cbTipoAmen.Enabled = False
        ElseIf cbTipoAmen.Items.Count >= 1 Then
            cbTipoAmen.SelectedIndex = 1
            cbTipoAmen.Enabled = True
        Else
            cbTipoAmen.SelectedIndex = 0
            cbTipoAmen.Enabled = True
        End If
    End Sub

    Private Sub cbTipoAmen_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTipoAmen.SelectedIndexChanged

    End Sub

End Class
