' Lets the user add vulnerability functions to the shared FunVuls list, either from a local file
' or from a database of functions, and then hides the window instead of closing it. A file ending
' in fvu is read as a single function. Any other file is read as a collection, and its elements
' are appended one by one, skipping names already loaded from files and items whose hazard type
' differs from TimoAmenaza. The database search runs on a background thread, BuscaFuncionesRED,
' which fills lbDispon through the Invoke-based helpers BuscarNombre, AdicionarItem and Mensaje.
' btAceptar_Click then loads the selected rows by the ID held in their first six characters, while
' TimoAmenaza, FunVuls, Archivo and Cambios carry the result to the rest of the program.
Option Explicit On

Imports WELTEZO.Capra
Imports System.Threading
Imports System.Data.OleDb
Imports System.IO
Imports WELTEZO.HazardGrid

Public Class frmAbrir

    ''' <summary>
    ''' Delegates with the same signature as BuscarNombre, AdicionarItem and Mensaje, so each of
    ''' those helpers can call itself again on the UI thread when it is reached from the search
    ''' thread.
    ''' </summary>
    Private Delegate Sub SetBuscarNombreAtras(ByVal Item As String)
    Private Delegate Sub SetAdicionarItemAtras(ByVal Item As String)
    Private Delegate Sub SetMensajeAtras(ByVal Item As String)

    ''' <summary>
    ''' The three clickable labels whose colour MouseSobreLabel updates; the array is filled in
    ''' Load.
    ''' </summary>
    Dim Labs() As Label
    ''' <summary>
    ''' Background search thread; the three UI helpers return at once while it is Nothing, so
    ''' setting it to Nothing makes them ignore any late calls.
    ''' </summary>
    Dim HilBus As Thread
    ''' <summary>
    ''' Hazard type index taken from the combo on the UI thread before the search starts, so the
    ''' worker thread never reads the combo itself.
    ''' </summary>
    Dim TipEst As Integer

    ''' <summary>
    ''' Gives focus back to the main form, sets Tag to True (Load sets it to False) and hides the
    ''' form, so its controls keep their contents for the next show.
    ''' </summary>
    Private Sub CerrarVentana()

        Principal.Activate()
        Me.Tag = True
        Me.Hide()

    End Sub

    Private Sub lbCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        CerrarVentana()

    End Sub

    Private Sub lbBuscaRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbBuscaRed.Click

        ' Toggles the database panel and repaints at once so the change shows without waiting for
        ' the next paint.
        gbFunRED.Visible = Not (gbFunRED.Visible)
        Refresh()

    End Sub

    Private Sub lbBuscaLocal_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lbBuscaLocal.Click

        Dim Fun As VulnerabilidadCAPRA
        Dim EstaEsta As Boolean
        Dim Item As VulnerabilityItem
        Dim i, j As Integer
        Dim Vezes As Integer

        Fun = New VulnerabilidadCAPRA

        'Configura opciones del buscador de archivos
        opfdBuscar.FileName = ""
        opfdBuscar.Multiselect = False
        opfdBuscar.Title = My.Resources.MultIdioma.String97
        opfdBuscar.Filter = My.Resources.MultIdioma.String98
        opfdBuscar.CheckFileExists = True
        opfdBuscar.CheckPathExists = True
        opfdBuscar.AddExtension = True

        'Abre el buscador de archivos
        If opfdBuscar.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            ' Compares the last three characters in lower case, so a name such as Casa.FVU yields
            ' fvu and is read as a single function, while every other extension goes to the
            ' collection reader.
            If LCase(Mid(opfdBuscar.FileName, Len(opfdBuscar.FileName) - 2)) = "fvu" Then

                ' Marks the single-file path, which writes its own status text, so the summary
                ' after the collection branch is skipped.
                EstaEsta = True

                'Lee el archivo seleccionado
                Item = VulnerabilityItem.LeeFVU(opfdBuscar.FileName)

                If Not (IsNothing(Item)) Then

                    ' A value of -1 means no hazard type is fixed yet; otherwise only a function
                    ' of the fixed type is accepted, and accepting one fixes the type below.
                    If TimoAmenaza = -1 Or TimoAmenaza = Item.HazardType Then

                        'Adiciona la funcion de vulnerabilidad creada al conjunto de funciones existentes
                        ReDim Preserve FunVuls(FunVuls.Length)

                        'Graba los valores de la nueva función abierta
                        FunVuls(FunVuls.Length - 1).Funcion = Item

                        'El nombre de la función es el nombre del archivo, no el de la función
                        Dim ArchiveName As String = Path.GetFileNameWithoutExtension(Item.FileName)
                        ' Keeps the text between the first underscore and the last opening
                        ' parenthesis: for F_Casa(2), Inicio is 3 and Fin is 7, so
                        ' Mid(ArchiveName, 3, 4) gives Casa; when either marker is missing, the
                        ' whole base name is kept.
                        Dim Inicio As Integer = InStr(ArchiveName, "_") + 1
                        Dim Fin As Integer = InStrRev(ArchiveName, "(")

                        If Fin > 0 And Inicio > 1 Then
                            FunVuls(FunVuls.Length - 1).Funcion.FileName = Mid(ArchiveName, Inicio, Fin - Inicio)
                        Else
                            FunVuls(FunVuls.Length - 1).Funcion.FileName = ArchiveName
                        End If

                        ' Origen -1 marks an entry loaded from a file; entries from the database
                        ' store their ID here, and both duplicate checks rely on this field to
                        ' tell the sources apart.
                        FunVuls(FunVuls.Length - 1).Origen = -1

                        ' Two preview images are made at the size of the main form's curve box,
                        ' one with True and one with False passed to VistaPreviaVuls.
                        ReDim FunVuls(FunVuls.Length - 1).VistaPrevia(1)

                        FunVuls(FunVuls.Length - 1).VistaPrevia(0) = VistaPreviaVuls(Item, True, Principal.pbCurva.Width, Principal.pbCurva.Height)
                        FunVuls(FunVuls.Length - 1).VistaPrevia(1) = VistaPreviaVuls(Item, False, Principal.pbCurva.Width, Principal.pbCurva.Height)

                        TimoAmenaza = Item.HazardType
                        Principal.tsslMensaje.Text = My.Resources.MultIdioma.String99

                    Else

                        Principal.tsslMensaje.Text = My.Resources.MultIdioma.String100

                    End If

                Else

                    Principal.tsslMensaje.Text = My.Resources.MultIdioma.String101

                    ' Reached when LeeFVU returns Nothing, so the status bar and a message box
                    ' both report that the file could not be read.
                    MsgBox(FormatStr(My.Resources.MultIdioma.String102, 50), vbCritical + vbOKOnly)

                End If

            Else

                EstaEsta = False

                'Lee el archivo seleccionado
                Fun.Lee(opfdBuscar.FileName)

                Principal.tsslMensaje.Text = My.Resources.MultIdioma.String103

                ' Counts only the functions actually added; the Archivo update and the final
                ' status message both depend on it.
                Vezes = 0
                ' The cover over the progress bar is hidden for the length of the loop and shown
                ' again once every key is processed.
                Principal.pbCubreProg.Visible = False

                'Procesa cada función de vulnerabilidad
                For i = 0 To Fun.Claves.Count - 1

                    ' The percentage is taken before each item, so with four keys it shows 0, 25,
                    ' 50 and 75 and never reaches 100 inside the loop.
                    Principal.tspbProgreso.Value = CInt(100 * i / Fun.Claves.Count)

                    'Lee la función de vulnerabilidad
                    Item = Fun.GetElemento(Fun.Claves(i))

                    If Not (IsNothing(Item)) Then

                        'El nombre de la función es el nombre del archivo, no el de la función
                        Dim ArchiveName As String = Path.GetFileNameWithoutExtension(Item.FileName)
                        ' Same name cleaning as the single-file path, so names from a collection
                        ' compare equal to names loaded from single files.
                        Dim Inicio As Integer = InStr(ArchiveName, "_") + 1
                        Dim Fin As Integer = InStrRev(ArchiveName, "(")

                        'Busca si algún miembro de la lista actual posee la función de vulnerabilidad
                        'actual
                        For j = 0 To FunVuls.Length - 1
                            ' Only entries loaded from files are compared, case-insensitively,
                            ' with the cleaned name; when nothing matches, the loop ends with j
                            ' equal to FunVuls.Length, which the next test reads as a new
                            ' function.
                            If FunVuls(j).Origen = -1 Then
                                If UCase(FunVuls(j).Funcion.FileName) = UCase(If(Fin > 0 And Inicio > 1, Mid(ArchiveName, Inicio, Fin - Inicio), ArchiveName)) Then Exit For
                            End If
                        Next

                        'Si la función de vulnerabilidad es nueva la adiciona a la biblioteca actual
                        If TimoAmenaza = -1 Or (TimoAmenaza = Item.HazardType And j > FunVuls.Length - 1) Then

                            ' Reached when no hazard type is fixed yet, or when the item has the
                            ' fixed type and no loaded name matched; while TimoAmenaza is -1 the
                            ' name check is not applied, but the first added item fixes the type,
                            ' so from then on both tests apply.
                            Vezes = Vezes + 1

                            'Adiciona la funcion de vulnerabilidad creada al conjunto de funciones existentes
                            ReDim Preserve FunVuls(FunVuls.Length)

                            'Graba los valores de la nueva función abierta
                            FunVuls(FunVuls.Length - 1).Funcion = Item

                            If Fin > 0 And Inicio > 1 Then
                                FunVuls(FunVuls.Length - 1).Funcion.FileName = Mid(ArchiveName, Inicio, Fin - Inicio)
                            Else
                                FunVuls(FunVuls.Length - 1).Funcion.FileName = ArchiveName
                            End If

                            FunVuls(FunVuls.Length - 1).Origen = -1

                            ReDim FunVuls(FunVuls.Length - 1).VistaPrevia(1)

                            FunVuls(FunVuls.Length - 1).VistaPrevia(0) = VistaPreviaVuls(Item, True, Principal.pbCurva.Width, Principal.pbCurva.Height)
                            FunVuls(FunVuls.Length - 1).VistaPrevia(1) = VistaPreviaVuls(Item, False, Principal.pbCurva.Width, Principal.pbCurva.Height)

                            ' Fixes the hazard type to that of the item just added, which also
                            ' locks the combo on the next show.
                            TimoAmenaza = Item.HazardType

                        End If

                    End If

                Next

                Principal.pbCubreProg.Visible = True

                If Vezes > 0 Then

                    ' After something was added, an empty Archivo takes this file's path, while a
                    ' path already there is cleared, so the list is not tied to one file once
                    ' another is merged into it.
                    If Archivo = "" Then
                        Archivo = opfdBuscar.FileName
                    Else
                        Archivo = ""
                    End If

                End If

            End If

            ' Only the collection path reports a summary here; the single-file path already set
            ' its message.
            If Not EstaEsta Then

                If Vezes = 0 Then

                    Principal.tsslMensaje.Text = My.Resources.MultIdioma.String104

                Else

                    ' Cambios is raised only when at least one function was added.
                    Cambios = True
                    Principal.tsslMensaje.Text = My.Resources.MultIdioma.String105 & Vezes & My.Resources.MultIdioma.String106

                End If

            End If

        End If

        ' These steps run whether or not a file was chosen, so cancelling the dialog also closes
        ' this window.
        Cursor.Current = Cursors.Default

        Me.Tag = True

        Item = Nothing
        Fun = Nothing
        Me.Hide()

    End Sub

    Private Sub frmAbrir_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        ' Losing focus closes the window unless NoDeactive is set.
        If Not (NoDeactive) Then

            CerrarVentana()

        End If

    End Sub

    Private Sub frmAbrir_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Closing is cancelled, unless Windows shuts down or the application exits, so the form
        ' is not disposed. It is only hidden.
        If e.CloseReason <> System.Windows.Forms.CloseReason.WindowsShutDown AndAlso e.CloseReason <> System.Windows.Forms.CloseReason.ApplicationExitCall Then
            e.Cancel = True
        End If

        ' CerrarVentana runs for every close reason, so the main form is reactivated even when
        ' closing is not cancelled.
        CerrarVentana()

    End Sub

    Public Sub ConfINI()

        ' Only the message and the database panel are reset; the found list and the combo keep
        ' their contents.
        lbMensaje.Text = ""

        gbFunRED.Hide()

    End Sub

    Private Sub frmAbrir_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles Me.KeyPress

        ' The Escape key has code 27 both as a character and as a Keys value, so comparing the Asc
        ' code with Keys.Escape detects it.
        If Asc(e.KeyChar) = Keys.Escape Then

            CerrarVentana()

        End If

    End Sub

    Private Sub frmAbrir_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Item As Array
        Dim Item2 As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer


        ' Button2 is never shown, so its handler is only reachable if other code makes it visible.
        Me.Button2.Visible = False

        'Inicialización de variables de estado
        Me.Tag = False

        'Inicialización de las etiquetas
        ReDim Labs(2)
        Labs(0) = lbBuscaLocal
        Labs(1) = lbBuscaRed
        Labs(2) = lbFunLinea

        ' Every label shares MouseSobreLabel, which recolours all three at once based on which one
        ' is the sender.
        For j = 0 To Labs.Count - 1
            AddHandler Labs(j).MouseMove, AddressOf MouseSobreLabel
        Next

        'Carga los combos
        lbDispon.Items.Clear()
        cbTipoAmen.Items.Clear()

        ' The combo lists the enum values in GetValues order, so a combo index is used directly as
        ' TimoAmenaza and as the ID_Ame filter in the search.
        Item = [Enum].GetValues(GetType(TipoAmenaza))

        For i = 0 To Item.Length - 1
            Item2 = Traducir(Item.GetValue(i).ToString)
            cbTipoAmen.Items.Add(Item2)
        Next

        ' Once a hazard type is fixed, the combo is locked to it. The search, while the database
        ' search is offered, is started by VisibleChanged, which follows Load on the first show.
        If TimoAmenaza >= 0 Then
            cbTipoAmen.SelectedIndex = TimoAmenaza
            cbTipoAmen.Enabled = False

        Else

            ' With no hazard type fixed, index 1, the second entry in enum order, is the default
            ' selection.
            If cbTipoAmen.Items.Count >= 1 Then
                cbTipoAmen.SelectedIndex = 1
            Else
                cbTipoAmen.SelectedIndex = 0
            End If

            cbTipoAmen.Enabled = True

        End If

        'Fija KeyPreview para todos
        For i = 0 To Me.Controls.Count - 1

            ' Attaches frmAbrir_KeyPress to the form's controls, their children and their
            ' grandchildren, so Escape closes the window from any control up to that depth.
            AddHandler Me.Controls(i).KeyPress, AddressOf Me.frmAbrir_KeyPress
            If Not IsNothing(Me.Controls(i).Controls) Then
                For j = 0 To Me.Controls(i).Controls.Count - 1
                    If Not IsNothing(Me.Controls(i).Controls(j).Controls) Then
                        For k = 0 To Me.Controls(i).Controls(j).Controls.Count - 1
                            AddHandler Me.Controls(i).Controls(j).Controls(k).KeyPress, AddressOf Me.frmAbrir_KeyPress
                        Next

                    End If
                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' Recolours the labels: disabled ones in grey, the sender in highlight colour and the rest in
    ''' normal text colour; called with Nothing, every enabled label gets normal colour.
    ''' </summary>
    Private Sub MouseSobreLabel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim i As Integer

        'Para todas las etiquetas
        For i = 0 To Labs.Count - 1

            'Si tiene borde grueso lo limpia
            If Not (Labs(i).Enabled) Then
                Labs(i).ForeColor = Color.FromKnownColor(KnownColor.GrayText)
            Else

                'Si tiene el mouse por encima, pone el borde grueso
                If Labs(i) Is sender Then
                    Labs(i).ForeColor = Color.FromKnownColor(KnownColor.MenuHighlight)
                Else
                    Labs(i).ForeColor = Color.FromKnownColor(KnownColor.ControlText)
                End If

            End If

            'Adicionaleación de Busca Red para mostrar o no el panel correspondiente
            If Not (sender Is lbBuscaRed) Then
                ' The panel stays visible only while the pointer moves over an enabled lbBuscaRed;
                ' moving over either other label, or a call with Nothing, hides it.
                gbFunRED.Visible = False
            Else
                If lbBuscaRed.Enabled Then gbFunRED.Visible = True
            End If

        Next

    End Sub

    Private Sub frmAbrir_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.VisibleChanged

        'Inicializaleación de variables de estado
        If Not (Visible) Then Exit Sub
        ' Resets label colours and hides the database panel each time the window is shown.
        MouseSobreLabel(Nothing, Nothing)

        'Carga los combos
        If TimoAmenaza >= 0 Then
            ' With a fixed hazard type the combo is locked to it, and when the database search is
            ' available the list is filled for that type straight away.
            cbTipoAmen.SelectedIndex = TimoAmenaza
            cbTipoAmen.Enabled = False

            'Realiza la búsqueda
            If lbBuscaRed.Enabled Then btBuscar_Click(Nothing, Nothing)

        Else

            If cbTipoAmen.Items.Count >= 1 Then
                cbTipoAmen.SelectedIndex = 1
            Else
                cbTipoAmen.SelectedIndex = 0
            End If

            cbTipoAmen.Enabled = True

        End If

    End Sub

    Private Sub btBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btBuscar.Click

        ' Any running search thread is aborted and cleared first, so the helpers ignore calls from
        ' it from then on.
        If Not (HilBus Is Nothing) Then

            HilBus.Abort()
            HilBus = Nothing

        End If

        ' The button works as a toggle: the String108 caption means a search is running, so a
        ' click then only restores the idle caption; any other caption starts a fresh search.
        If btBuscar.Text <> My.Resources.MultIdioma.String108 Then
            lbDispon.Items.Clear()

            btBuscar.Text = My.Resources.MultIdioma.String108
            lbMensaje.Text = My.Resources.MultIdioma.String109

            ' Copied here so the worker uses the type chosen when the search started, even if the
            ' combo changes later.
            TipEst = cbTipoAmen.SelectedIndex

            HilBus = New Thread(AddressOf BuscaFuncionesRED)

            ' The thread takes the application's cultures so resource strings it reads come out in
            ' the same language as the form.
            HilBus.CurrentCulture = My.Application.Culture
            HilBus.CurrentUICulture = My.Application.UICulture

            HilBus.Priority = ThreadPriority.AboveNormal
            HilBus.Start()
        Else
            btBuscar.Text = My.Resources.MultIdioma.String107
            lbMensaje.Text = My.Resources.MultIdioma.String110
        End If

    End Sub

    Private Sub BuscaFuncionesRED()

        Dim i As Integer
        Dim NumFun As Integer
        Dim Selec As String

        NumFun = 0

        Dim Table As DataTable = Nothing

        Try

            ' TipoConex selects the MySql reader, which also takes the user credentials, or the
            ' Access reader; both run the same query on FUNCTIONS filtered by ID_Ame.
            If TipoConex Then
                Table = CAPRAVul.CalcVul.Read_from_MySqlDB("SELECT * FROM FUNCTIONS WHERE ID_Ame = " & TipEst, UserUser, PassUser)
            Else
                Table = CAPRAVul.CalcVul.Read_from_AccessDB("SELECT * FROM FUNCTIONS WHERE ID_Ame = " & TipEst)
            End If

        Catch ex As Exception

            Mensaje(My.Resources.MultIdioma.String111)

            ' On a read failure the loop is skipped and control goes to the cleanup, so the button
            ' caption is still restored.
            GoTo SalirBuscaFuncionesRED

        End Try

        'Selecciona las funciones de acuerdo al tipo de amenaza
        For i = 0 To Table.Rows.Count - 1

            Selec = Table.Rows(i)("ID_fvu").ToString

            ' Pads the ID on the left to six characters, so ID 42 becomes four spaces then 42, and
            ' btAceptar_Click can read the ID back from the first six characters of the row.
            Selec = Space(6 - Len(Selec)) & Selec
            Selec = Selec & " | " & Table.Rows(i)("Description").ToString

            AdicionarItem(Selec)
            NumFun += 1
            Mensaje(My.Resources.MultIdioma.String112 & NumFun & My.Resources.MultIdioma.String113)

        Next

        If Table.Rows.Count = 0 Then
            Mensaje(My.Resources.MultIdioma.String148)
        End If

SalirBuscaFuncionesRED:

        If Not IsNothing(Table) Then Table.Dispose()
        Table = Nothing

        ' Restores the idle caption on the UI thread once the search ends or fails.
        BuscarNombre(My.Resources.MultIdioma.String107)

    End Sub

    Private Sub BuscarNombre(ByVal Item As String)

        If HilBus Is Nothing Then Exit Sub

        ' From the worker thread this re-enters itself through Invoke, which waits until the UI
        ' thread has updated the button.
        If lbDispon.InvokeRequired Then
            Dim d As New SetBuscarNombreAtras(AddressOf BuscarNombre)
            Me.Invoke(d, New Object() {Item})
        Else
            btBuscar.Text = Item
        End If

    End Sub

    Private Sub AdicionarItem(ByVal Item As String)

        If HilBus Is Nothing Then Exit Sub

        ' Adds each row on the UI thread; Invoke blocks the worker until the row is in the list,
        ' so rows appear in query order.
        If lbDispon.InvokeRequired Then
            Dim d As New SetAdicionarItemAtras(AddressOf AdicionarItem)
            Me.Invoke(d, New Object() {Item})
        Else
            lbDispon.Items.Add(Item)
        End If

    End Sub

    Private Sub Mensaje(ByVal Item As String)

        If HilBus Is Nothing Then Exit Sub

        ' Same pattern as AdicionarItem, for the status label.
        If lbMensaje.InvokeRequired Then
            Dim d As New SetMensajeAtras(AddressOf Mensaje)
            Me.Invoke(d, New Object() {Item})
        Else
            lbMensaje.Text = Item
        End If

    End Sub

    Private Sub lbDispon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lbDispon.DoubleClick

        ' A double click adds the selected rows just as the accept button does.
        btAceptar_Click(Nothing, Nothing)

    End Sub

    Private Sub btAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles btAceptar.Click

        Dim FVU As VulnerabilityItem
        Dim Vezes As Integer
        Dim i, j As Integer
        Dim ItemFuncion As Integer

        Vezes = 0

        Cursor.Current = Cursors.WaitCursor

        'Evalúa si hay algo seleccionado
        If lbDispon.SelectedItems.Count = 0 Then
            lbMensaje.Text = My.Resources.MultIdioma.String114
            Exit Sub
        End If

        Principal.tsslMensaje.Text = My.Resources.MultIdioma.String115
        Principal.pbCubreProg.Visible = False

        'Procesa las funciones seleccionadas
        Application.DoEvents()
        For i = 0 To lbDispon.SelectedItems.Count - 1

            ' Format with a percent pattern multiplies by 100, so the second of four items shows
            ' 25.0%.
            lbMensaje.Text = My.Resources.MultIdioma.String116 & Format(i / lbDispon.SelectedItems.Count, "00.0%") & ")"
            Principal.tsslMensaje.Text = lbMensaje.Text

            Principal.tspbProgreso.Value = CInt(100 * i / lbDispon.SelectedItems.Count)

            FVU = Nothing

            Try
                'Carga el archivo fvu
                ItemFuncion = Val(Mid(lbDispon.SelectedItems(i), 1, 6))

                ' Any exception while loading leaves FVU as Nothing, and that row is skipped
                ' without a message.
                FVU = CAPRAVul.CalcVul.ReadFromDatabase(ItemFuncion, TipoConex)

            Catch

            End Try

            If Not IsNothing(FVU) Then

                'Procesa la lista actual para determinar si ya estaba anteriormente
                For j = 0 To FunVuls.Length - 1

                    ' Duplicates are detected by ID in Origen; entries from files hold -1 there
                    ' and do not match a database ID.
                    If ItemFuncion = FunVuls(j).Origen Then Exit For

                Next

                'Si la función seleccionada no existe en la lista actual la adiciona al conjunto
                'actual
                If j > FunVuls.Length - 1 Then

                    Vezes = Vezes + 1

                    'Adiciona la funcion de vulnerabilidad creada al conjunto de funciones existentes
                    ReDim Preserve FunVuls(FunVuls.Length)

                    'Graba los valores de la nueva función abierta
                    FunVuls(FunVuls.Length - 1).Funcion = FVU

                    ' No previews are made for database functions; the two slots keep their
                    ' default values.
                    ReDim FunVuls(FunVuls.Length - 1).VistaPrevia(1)

                    FunVuls(FunVuls.Length - 1).Origen = ItemFuncion

                End If

            End If
        Next

        Principal.pbCubreProg.Visible = True

        'Indica que cerró normalmente
        Cursor.Current = Cursors.Default

        ' The window is hidden before the final status is written to the main form.
        CerrarVentana()

        FVU = Nothing

        If Vezes > 0 Then
            Principal.tsslMensaje.Text = My.Resources.MultIdioma.String117 & Vezes & My.Resources.MultIdioma.String118

            'Activa las funciones disponibles de acuerdo a la amenaza seleccionada
            TimoAmenaza = cbTipoAmen.SelectedIndex

        Else
            Principal.tsslMensaje.Text = My.Resources.MultIdioma.String119
        End If

    End Sub

    Private Sub btInvSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles btInvSel.Click

        Dim VecInd() As Integer
        Dim i As Integer

        'Busca las selecciones actuales
        ReDim VecInd(lbDispon.SelectedItems.Count - 1)

        For i = 0 To lbDispon.SelectedItems.Count - 1
            VecInd(i) = lbDispon.SelectedIndices(i)
        Next

        'Selecciona todos las funciones disponibles
        For i = 0 To lbDispon.Items.Count - 1
            lbDispon.SetSelected(i, True)
        Next

        'Desselecciona las que estaban seleccionadas
        For i = 0 To VecInd.Length - 1
            ' Inverts the selection: with four rows and row 1 selected, all rows are selected and
            ' row 1 is then cleared, leaving 0, 2 and 3.
            lbDispon.SetSelected(VecInd(i), False)
        Next

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim ADetSel As New TutorCLASS.AnimeOBJs
        ADetSel.Ventana = Me

        ' Copies the string PathControl returns for this window to the clipboard; clipboard errors
        ' are ignored, and the message box shows the string either way.
        Dim path As String = ADetSel.PathControl()

        My.Computer.Clipboard.Clear()

        Try
            My.Computer.Clipboard.SetText(path)

        Catch ex As Exception

        End Try

        MsgBox("Dirección del control copiada al portapapeles" & vbNewLine & path, MsgBoxStyle.Exclamation)

    End Sub

    Private Sub lbFunLinea_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFunLinea.Click
        'Conecta a la base de datos de funciones para activar el proceso de selección
        Dim url As String = "http://functions-explorer.example/VulExplorer/"
        Dim pr As Process

        Try
            ' Opens the address through the system's default handler; any failure to start it is
            ' ignored.
            pr = Process.Start(url)
            pr.Refresh()
        Catch ex As Exception

        End Try

        pr = Nothing
    End Sub
End Class
