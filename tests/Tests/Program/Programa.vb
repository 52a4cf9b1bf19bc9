Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports EditFunVul

<CollectionDefinition("Programa")>
Public Class ProgramaColeccion
    Implements ICollectionFixture(Of Programa)
End Class

' Starts the program once per test run as My.Application does, on its own UI thread, and drives its controls there.
Public Class Programa
    Implements IDisposable

    ' At the end of the run the windows are disposed and the UI thread's loop ends, without closing the program.
    Public Sub Dispose() Implements IDisposable.Dispose
        If modPrinc.Principal Is Nothing Then Return
        Ui(Sub()
               For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                   f.Dispose()
               Next
               Application.ExitThread()
           End Sub)
    End Sub
    Private Shared ReadOnly Bloqueo As New Object
    Private Shared Hilo As Thread

    Public Shared ReadOnly Property Principal As frmPrincipal
        Get
            SyncLock Bloqueo
                If modPrinc.Principal Is Nothing Then
                    Hilo = New Thread(Sub() EditFunVul.My.MyProject.Application.Run(New String() {}))
                    Hilo.SetApartmentState(ApartmentState.STA)
                    Hilo.IsBackground = True
                    Hilo.Start()
                    Dim Limite = Date.Now.AddSeconds(60)
                    Do Until Date.Now > Limite OrElse (modPrinc.Principal IsNot Nothing AndAlso modPrinc.Principal.IsHandleCreated AndAlso
                        Ui(Function() modPrinc.Principal.Visible AndAlso Not Application.OpenForms.OfType(Of frmWelcome)().Any()))
                        Thread.Sleep(200)
                    Loop
                End If
            End SyncLock
            Return modPrinc.Principal
        End Get
    End Property

    ' Not Invoke: Mono's Invoke runs the call on the calling thread whenever the form's InvokeRequired says False, as seen
    ' early in the program's life; a pop-up first shown there belongs to the test's thread, and a later Show from the program's thread waits forever.
    Public Shared Function Ui(Of T)(f As Func(Of T)) As T
        If Thread.CurrentThread Is Hilo Then Return f()
        Return CType(Principal.EndInvoke(Principal.BeginInvoke(f)), T)
    End Function

    Public Shared Sub Ui(a As Action)
        If Thread.CurrentThread Is Hilo Then a() : Return
        Principal.EndInvoke(Principal.BeginInvoke(a))
    End Sub

    ' A click as the user makes it: the control's Click and MouseClick events.
    Public Shared Sub Clic(c As Control, Optional Veces As Integer = 1)
        Dim Tipo = GetType(Control)
        Tipo.GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty})
        Tipo.GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New MouseEventArgs(MouseButtons.Left, Veces, 1, 1, 0)})
    End Sub

    Public Shared Function Ventana(Of F As Form)() As F
        Return Application.OpenForms.OfType(Of F)().FirstOrDefault()
    End Function

    ' Runs Accion on the UI thread; while it waits, Responder gets each visible form of type F until it answers True.
    Public Shared Function ConVentana(Of F As Form)(Accion As Action, Responder As Func(Of F, Boolean)) As Boolean
        Dim Respondio As Boolean
        Ui(Sub()
               Dim t As New System.Windows.Forms.Timer() With {.Interval = 100}
               AddHandler t.Tick, Sub()
                                      Dim v = Application.OpenForms.OfType(Of F)().FirstOrDefault(Function(x) x.Visible)
                                      If v IsNot Nothing AndAlso Not Respondio AndAlso Responder(v) Then Respondio = True : t.Stop()
                                  End Sub
               t.Start()
               Accion()
               t.Stop()
           End Sub)
        Return Respondio
    End Function

    ' Pumps the UI thread for a while.
    Public Shared Sub Espera(ms As Integer)
        Dim Fin = Date.Now.AddMilliseconds(ms)
        Do While Date.Now < Fin
            Ui(Sub() Application.DoEvents())
            Thread.Sleep(20)
        Loop
    End Sub
End Class
