' Lets a COM client drive the main application window as a tutor would: it moves and clicks the
' mouse over named controls and triggers actions on the main form, such as ticking a check box,
' pressing the open, save or new buttons, or expanding and collapsing trees. The constructor needs
' Principal to be set already, and it registers the instance in TutorOBJ. Each public action
' method aborts whatever worker is held in the single Hilo field and then starts a new thread.
' That worker marshals back onto the form's UI thread through Invoke, so only the most recent
' request keeps running. The NoDeactive flag stays raised while ClickMouseControl finishes a
' click, and it is cleared afterwards or when ObjBus reports that its animation has ended.
Imports System.Runtime.InteropServices
Imports TutorCLASS
Imports WELTEZO.Capra.CapraVULNTools
Imports WELTEZO.Capra.Variables

<ComClass(Tutoring.ClassId, Tutoring.InterfaceId, Tutoring.EventsId)> _
Partial Public Class Tutoring
    Implements System.IDisposable


#Region "Constantes de GUID de COM"
    ' Se usan los mismos GUIDs que ha definido la versión de Visual Basic 6.0.

    Public Const ClassId As String = "3eb5faf0-6494-414e-904c-eec183f4965f"
    ''' <summary>
    ''' The ComClass attribute above reads these three GUIDs, so changing any of them changes the
    ''' identity that COM clients bind to.
    ''' </summary>
    Public Const InterfaceId As String = "3c437a9e-a07a-4b6e-8112-2b945018c7bc"
    Public Const EventsId As String = "666b96fd-fd62-4088-a515-10a3efab1890"

#End Region

#Region "Seguridad de la instalación de complemento COM"

    ' Estas constantes se usan para implementar la seguridad de la instalación
    '  del complemento COM. Debería acallarse el archivo en el que se 
    '  pretende hacer que esta clase haga que el script sea seguro.

    Private Const INTERFACESAFE_FOR_UNTRUSTED_CALLER As Integer = _
      &H1
    ''' <summary>
    ''' Each flag is a distinct bit, so the values can be combined with Or.
    ''' </summary>
    Private Const INTERFACESAFE_FOR_UNTRUSTED_DATA As Integer = _
      &H2
    Private Const INTERFACE_USES_DISPEX As Integer = _
      &H4
    Private Const INTERFACE_USES_SECURITY_MANAGER As Integer = _
      &H8

#End Region

    'Dependecias
    Private Hilo As Threading.Thread
    Private ClasCon As COMTools

    ''' <summary>
    ''' Fails fast when Principal is Nothing, because every member of this class dereferences it.
    ''' </summary>
    Public Sub New()
        If IsNothing(Principal) Then Throw New Exception("No es posible crear el objecto sin CAPRA-GIS iniciado.")
        TutorOBJ = Me
        ClasCon = New COMTools(Me)
        Try
            Dim Tmp As New InterCONEX
            Dim TmpCs As New COMTools(Tmp)
            ' Uses a separate InterCONEX, wrapped in its own COMTools, to call GetActivo with this
            ' class's name. Any exception is swallowed, so construction still succeeds if that
            ' step fails.
            Tmp.GetActivo("EditFunVul.Tutoring")
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Releases the COMTools created in the constructor, ignoring any error it raises, and then
    ''' suppresses finalization.
    ''' </summary>
    Protected Overloads Sub Dispose()
        Try
            ClasCon.Dispose()
        Catch
        End Try
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Forwards IDisposable.Dispose to the protected Dispose above.
    ''' </summary>
    Private Sub System_IDisposable_Dispose() Implements System.IDisposable.Dispose
        Me.Dispose()
    End Sub


#Region "Temporales"
    'Temporales para control asincrono.
    Delegate Sub TmpMostrarPass()
    ''' <summary>
    ''' Delegates used with Control.Invoke to re-run work on the UI thread. Their signatures must
    ''' match the target method, for example the (sender, e) pair of the button handlers.
    ''' </summary>
    Delegate Sub TmpMostrarNuevo(ByVal Obj1 As Object, ByVal Obj2 As Object)
    Delegate Sub TmpCollNavegar()
    Delegate Sub TmpExpNavegar()
    Delegate Sub TmpMoverMouseControl()
    Delegate Sub TmpFindControls()
    Delegate Sub TmpMostrarArbrir(ByVal Obj1 As Object, ByVal Obj2 As Object)
    Delegate Sub TmpMostrarGuardar(ByVal Obj1 As Object, ByVal Obj2 As Object)
    Delegate Sub TmpMostrarNuevoExp(ByVal Obj1 As Object, ByVal Obj2 As Object)
    Delegate Sub TmpExpMetaData()
    Delegate Sub TmpCollMetaData()
    Delegate Sub TmpExpEdicion()
    Delegate Sub TmpCollEdicion()
    Private Delegate Sub TmpShowPrincipalWIN()
    Private Delegate Function TmpActualAreas() As Boolean
#End Region

#Region "Objetos"
    ''' <summary>
    ''' A single shared locator. Each call to MoverMouseControl resets it to one control and one
    ''' window.
    ''' </summary>
    Private WithEvents ObjBus As New AnimeOBJs

    ''' <summary>
    ''' Raised by ObjBus when its animation ends, and it releases the NoDeactive hold.
    ''' </summary>
    Private Sub FinAnimar() Handles ObjBus.FinalizaAnimacion
        NoDeactive = False
    End Sub
#End Region

#Region "Rutinas Miembro"
    'Indica si el Mouse Actua
    Private ConMous As New MouseControl
    ''' <summary>
    ''' Returns False if the window is not Principal or one of its owned forms, if that window is
    ''' hidden, or if the control areas cannot be computed. Otherwise it returns whatever the mouse
    ''' move returns.
    ''' </summary>
    Public Function MoverMouseControl(ByVal WinClassNAME As String, ByVal Name As String, ByVal Vel As Single) As Boolean
        Dim Resp As Boolean = False
        ' Cancels any animation still running and clears earlier targets, so index 0 below refers
        ' to this control alone.
        ObjBus.Cancel()
        ObjBus.ClearControl()
        ObjBus.AddControl(Name)
        ' The comparison ignores case: a name passed as "frmx" matches a form whose Name is
        ' "FrmX".
        If UCase(WinClassNAME) = UCase(Principal.Name) Then 'Saltamos al Form Principal
            Resp = True
            ObjBus.Ventana = Principal
        Else
            ' Only forms owned directly by Principal are searched, and the first match wins.
            For i = 0 To Principal.OwnedForms.Count - 1
                If UCase(WinClassNAME) = UCase(Principal.OwnedForms(i).Name) Then
                    ObjBus.Ventana = Principal.OwnedForms(i)
                    Resp = True
                    Exit For
                End If
            Next
        End If
        If Not Resp Then Return False
        If Not ObjBus.Ventana.Visible Then Return False

        Application.DoEvents()

        Dim Puntero As Drawing.Point
        ' ActualAreas reads form layout, so from a non-UI thread it runs through Invoke, and the
        ' boxed result is converted with CBool.
        If ObjBus.Ventana.InvokeRequired Then
            Dim Tmp As New TmpActualAreas(AddressOf ObjBus.ActualAreas)
            If Not CBool(ObjBus.Ventana.Invoke(Tmp)) Then Return False
        ElseIf Not ObjBus.ActualAreas Then
            Return False
        End If
        Puntero = ObjBus.CentroControl(0)
        Return ConMous.MouseMove(Puntero, Vel)

    End Function
    ''' <summary>
    ''' Moves the cursor to absolute coordinates at the given speed.
    ''' </summary>
    Public Function MoverMouse(ByVal PunX As Integer, ByVal PunY As Integer, ByVal Vel As Single) As Boolean
        Return ConMous.MouseMove(New Drawing.Point(PunX, PunY), Vel)
    End Function
    Public ReadOnly Property CursorY() As Integer
        Get
            Return ConMous.MousePos.Y
        End Get
    End Property
    Public ReadOnly Property CursorX() As Integer
        Get
            Return ConMous.MousePos.X
        End Get
    End Property
    ''' <summary>
    ''' Moves to the control and left-clicks it. A nonzero Volver, such as 1 or -1, then returns the
    ''' cursor to where it started, while 0 leaves it on the control. Afterwards the window that was
    ''' active before the click is reactivated.
    ''' </summary>
    Public Function ClickMouseControl(ByVal WinClassNAME As String, ByVal Name As String, ByVal Vel As Single, ByVal Volver As Integer) As Boolean
        Dim Resp As Boolean
        Dim Win As New WindowsTools
        Dim Puntero As Drawing.Point
        Dim TmpH As Integer

        ' Saves the starting position before moving, for the optional return trip.
        Puntero = ConMous.MousePos

        'Mover Mouse
        Resp = MoverMouseControl(WinClassNAME, Name, Vel)
        If Not Resp Then Return Resp
        'Memorizar Ventana
        TmpH = Win.HwndVentanaActiva
        'Dar click
        ConMous.MouseClick(MouseControl.BotonMouse.Izquierdo)
        'Esperar antes de cerrar la ventana
        Retardo(0.1, True)
        'Esto es necesario para que no se desactive el modo tutor como cotinuación de CloseTutor
        NoDeactive = True
        ' If the return move fails, the flag is cleared before returning False and the previous
        ' window is not reactivated.
        If Volver <> 0 Then
            Resp = MoverMouse(Puntero.X, Puntero.Y, Vel)
            If Not Resp Then
                NoDeactive = False
                Return Resp
            End If
        End If
        ' Restores focus to the window recorded before the click, which may be the one the click
        ' opened or changed.
        Win.HwndActivarVentana(TmpH)
        NoDeactive = False
        Return True
    End Function
#End Region

#Region "Tareas sincronas"
    'Tareas sincronas
    'Mostrar Pass
    Private Sub MostrarPassDir()

        ' Runs on the worker thread. When called off the UI thread, it re-invokes itself through
        ' Principal.Invoke, and the second pass takes the ElseIf branch. The box is ticked only
        ' when it is enabled and visible.
        Application.DoEvents()

        If Principal.InvokeRequired Then
            Dim Tmp As New TmpMostrarPass(AddressOf MostrarPassDir)
            Principal.Invoke(Tmp)
        ElseIf Principal.cbUserID.Enabled And Principal.cbUserID.Visible Then
            Principal.cbUserID.Checked = True
        End If

    End Sub
    ''' <summary>
    ''' Hilo is Nothing on the first call, so Abort throws and the empty Catch absorbs it. On later
    ''' calls this stops the previous worker before the new one replaces it.
    ''' </summary>
    Public Sub MostrarPass()
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf MostrarPassDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub

    'Mostrar Arbrir
    Private Sub MostrarArbrirDir()

        Application.DoEvents()

        If Principal.InvokeRequired Then
            ' On the Invoke path btOpen_Click is called directly, without the Enabled and Visible
            ' test applied in the same-thread branch.
            Dim Tmp As New TmpMostrarArbrir(AddressOf Principal.btOpen_Click)
            Principal.Invoke(Tmp, New Object() {Nothing, Nothing})
        ElseIf Principal.btOpen.Enabled And Principal.btOpen.Visible Then
            Principal.btOpen_Click(Nothing, Nothing)
        End If

    End Sub
    Public Sub MostrarArbrir()
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf MostrarArbrirDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
    'Mostrar Guardar
    Private Sub MostrarGuardarDir()

        Application.DoEvents()

        If Principal.InvokeRequired Then
            ' Same pattern as the open action, applied to btGuardar_Click.
            Dim Tmp As New TmpMostrarGuardar(AddressOf Principal.btGuardar_Click)
            Principal.Invoke(Tmp, New Object() {Nothing, Nothing})
        ElseIf Principal.btGuardar.Enabled And Principal.btGuardar.Visible Then
            Principal.btGuardar_Click(Nothing, Nothing)
        End If

    End Sub
    Public Sub MostrarGuardar()
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf MostrarGuardarDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
    'Mostrar Nuevo
    Private Sub MostrarNuevoDir()

        Application.DoEvents()

        If Principal.InvokeRequired Then
            Dim Tmp As New TmpMostrarNuevo(AddressOf Principal.btNuevo_Click)
            Principal.Invoke(Tmp, New Object() {Nothing, Nothing})
        ElseIf Principal.btNuevo.Enabled And Principal.btNuevo.Visible Then
            Principal.btNuevo_Click(Nothing, Nothing)
        End If

    End Sub
    'Mostrar NuevoEXP
    Private Sub MostrarNuevoDirExp()

        Application.DoEvents()

        If Principal.InvokeRequired Then
            Dim Tmp As New TmpMostrarNuevo(AddressOf Principal.btNuevo_Click)
            ' The MouseEventArgs describe a left-button event with a click count of 2 at (1,1),
            ' whereas MostrarNuevoDir passes Nothing as the event argument.
            Principal.Invoke(Tmp, New Object() {Nothing, New MouseEventArgs(MouseButtons.Left, 2, 1, 1, 0)})
        ElseIf Principal.btNuevo.Enabled And Principal.btNuevo.Visible Then
            Principal.btNuevo_Click(Nothing, New MouseEventArgs(MouseButtons.Left, 2, 1, 1, 0))
        End If

    End Sub
    ''' <summary>
    ''' Expan = 0 starts the plain variant, and any other value, such as 1, starts the variant that
    ''' passes the double-click arguments.
    ''' </summary>
    Public Sub MostrarNuevo(ByVal Expan As Integer)
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        If Expan = 0 Then
            Hilo = New System.Threading.Thread(AddressOf MostrarNuevoDir)
        Else
            Hilo = New System.Threading.Thread(AddressOf MostrarNuevoDirExp)
        End If
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
    'Expandir Arbol Navegar
    Public Sub ExpNavegar()
        ' This and the five tree methods that follow share the same pattern: abort the current
        ' Hilo, then start the matching ...Dir routine on a new thread at normal priority.
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf ExpNavegarDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
    'Expandir Arbol Metadatos
    Public Sub ExpMetaData()
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf ExpMetaDataDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
    'Expandir Arbol Edicion
    Public Sub ExpEdicion()
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf ExpEdicionDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
    'Colapsar Arbol Navegar
    Public Sub CollNavegar()
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf CollNavegarDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
    'Colapsar Arbol Metadatos
    Public Sub CollMetaData()
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf CollMetaDataDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
    'Colapsar Arbol Edicion
    Public Sub CollEdicion()
        Try
            Hilo.Abort()
        Catch ex As Exception
        End Try
        Hilo = New System.Threading.Thread(AddressOf CollEdicionDir)
        Hilo.Priority = Threading.ThreadPriority.Normal
        Hilo.Start()
    End Sub
#End Region

End Class
