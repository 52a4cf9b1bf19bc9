Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class ProgramExitTests
    <DllImport("libX11.so.6")> Private Shared Function XOpenDisplay(ByVal Nombre As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XInternAtom(ByVal Pantalla As IntPtr, ByVal Nombre As String, ByVal SoloSiExiste As Boolean) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XSendEvent(ByVal Pantalla As IntPtr, ByVal Ventana As IntPtr, ByVal Propagar As Boolean, ByVal Mascara As IntPtr, ByVal Evento As Byte()) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XCloseDisplay(ByVal Pantalla As IntPtr) As Integer
    End Function

    ' Asks the window to close as a window manager does: a WM_DELETE_WINDOW client message.
    Private Shared Sub CerrarVentana(ByVal Ventana As Long)
        ' IntPtr.Zero opens the display named by the environment. Its pointer is also written into
        ' the event buffer.
        Dim Pantalla = XOpenDisplay(IntPtr.Zero)
        ' The event is built by hand as 192 zeroed bytes. Values are copied in at fixed offsets,
        ' and any bytes not written stay zero.
        Dim Evento(191) As Byte
        BitConverter.GetBytes(33).CopyTo(Evento, 0)
        BitConverter.GetBytes(Pantalla.ToInt64()).CopyTo(Evento, 24)
        BitConverter.GetBytes(Ventana).CopyTo(Evento, 32)
        BitConverter.GetBytes(XInternAtom(Pantalla, "WM_PROTOCOLS", False).ToInt64()).CopyTo(Evento, 40)
        BitConverter.GetBytes(32).CopyTo(Evento, 48)
        BitConverter.GetBytes(XInternAtom(Pantalla, "WM_DELETE_WINDOW", False).ToInt64()).CopyTo(Evento, 56)
        ' With propagation off and an empty event mask, X delivers the event to the client that
        ' created the window, here the program.
        XSendEvent(Pantalla, New IntPtr(Ventana), False, IntPtr.Zero, Evento)
        XCloseDisplay(Pantalla)
    End Sub

    <Fact>
    Public Sub Closing_With_Nothing_Open_Asks_Nothing()
        Dim Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EditFunVul.exe")
        ' A separate mono process with /NOLOGO is used, apart from the shared test instance, so
        ' its exit can be awaited without ending the other tests' program.
        Using Programa = Process.Start(New ProcessStartInfo("mono", """" & Exe & """ /NOLOGO") With {.UseShellExecute = False})
            Dim Ventana As String = ""
            ' Polls xdotool every half second for a visible window titled Vulnerabilidad, giving
            ' up after 60 tries, about 30 seconds.
            For i = 1 To 60
                Thread.Sleep(500)
                Using Busca = Process.Start(New ProcessStartInfo("xdotool", "search --onlyvisible --name ""Vulnerabilidad""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                    Ventana = Busca.StandardOutput.ReadToEnd().Trim()
                End Using
                If Ventana <> "" Then Exit For
            Next
            Assert.NotEqual("", Ventana)
            ' A further pause lets the window finish starting before the close request is sent.
            Thread.Sleep(1500)
            Assert.False(Programa.HasExited)
            ' xdotool prints one decimal window id per line, and only the first is used.
            CerrarVentana(CLng(Ventana.Split(CChar(vbLf))(0)))
            ' Exiting within ten seconds shows that no question held the program open.
            Assert.True(Programa.WaitForExit(10000))
        End Using
    End Sub
End Class
