' Stand-in for TutorCLASS.COMTools (Windows-only COM registration helper): there is no COM on Mono, so registering does nothing.
Public Class COMTools
    Implements IDisposable

    Private mDueno As Object

    Public Sub New(ByVal Dueno As Object)
        mDueno = Dueno
    End Sub

    Public Sub RegisterEXE_NET(ByVal Ruta As String, ByVal VersionNET As String, ByVal Opcion1 As Boolean, ByVal Opcion2 As Boolean)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mDueno = Nothing
    End Sub
End Class
