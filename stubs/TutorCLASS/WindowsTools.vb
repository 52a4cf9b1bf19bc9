' Stand-in for TutorCLASS.WindowsTools (Windows-only tutor helper): lists, activates and moves the program's own windows (other programs' windows are not reachable here).
Public Class WindowsTools
    Public Structure InfoWin
        Public HwndWin As Integer
        Public captionWin As String
        Public Visible As Boolean
    End Structure

    Private mInfo() As InfoWin = {}

    Public ReadOnly Property InfoWindows() As InfoWin()
        Get
            Return mInfo
        End Get
    End Property

    Public ReadOnly Property HwndVentanaActiva() As Integer
        Get
            Dim activa As Form = Form.ActiveForm
            Return If(activa Is Nothing, 0, activa.Handle.ToInt32())
        End Get
    End Property

    Public Sub ActualWIN()
        mInfo = (From f In Application.OpenForms.Cast(Of Form)()
                 Select New InfoWin With {.HwndWin = f.Handle.ToInt32(), .captionWin = f.Text, .Visible = f.Visible}).ToArray()
    End Sub

    Public Sub HwndActivarVentana(ByVal Hwnd As Integer)
        Dim f As Form = BuscarVentana(Hwnd)
        If f IsNot Nothing Then f.Activate()
    End Sub

    Public Sub MoverVentana(ByVal Hwnd As Integer, ByVal Area As Rectangle)
        Dim f As Form = BuscarVentana(Hwnd)
        If f IsNot Nothing Then f.Bounds = Area
    End Sub

    Private Shared Function BuscarVentana(ByVal Hwnd As Integer) As Form
        Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Handle.ToInt32() = Hwnd)
    End Function
End Class
