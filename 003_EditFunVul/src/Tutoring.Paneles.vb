' The thread bodies of the Partial class Tutoring that expand and collapse the main window's panels.
Partial Public Class Tutoring

    ''' <summary>
    ''' Expands Principal.xpNavegar on the thread that owns Principal, whichever thread calls this
    ''' method.
    ''' </summary>
    Private Sub ExpNavegarDir()
        ' InvokeRequired is True off Principal's creating thread. Invoke then runs the call there
        ' and waits for it to finish, so the panel is only touched from its own thread.
        If Principal.InvokeRequired Then
            Principal.Invoke(New TmpExpNavegar(AddressOf Principal.xpNavegar.Expand))
        Else
            Principal.xpNavegar.Expand()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as ExpNavegarDir, for xpMetaDat.
    ''' </summary>
    Private Sub ExpMetaDataDir()
        If Principal.InvokeRequired Then
            Principal.Invoke(New TmpExpMetaData(AddressOf Principal.xpMetaDat.Expand))
        Else
            Principal.xpMetaDat.Expand()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern, expanding xpParametros.
    ''' </summary>
    Private Sub ExpEdicionDir()
        If Principal.InvokeRequired Then
            Principal.Invoke(New TmpExpEdicion(AddressOf Principal.xpParametros.Expand))
        Else
            Principal.xpParametros.Expand()
        End If
    End Sub
    ''' <summary>
    ''' The collapse methods mirror the expand ones, calling Collapse instead.
    ''' </summary>
    Private Sub CollNavegarDir()
        If Principal.InvokeRequired Then
            Principal.Invoke(New TmpCollNavegar(AddressOf Principal.xpNavegar.Collapse))
        Else
            Principal.xpNavegar.Collapse()
        End If
    End Sub
    Private Sub CollMetaDataDir()
        If Principal.InvokeRequired Then
            Principal.Invoke(New TmpCollMetaData(AddressOf Principal.xpMetaDat.Collapse))
        Else
            Principal.xpMetaDat.Collapse()
        End If
    End Sub
    ''' <summary>
    ''' Each delegate given to Invoke is bound by AddressOf to a parameterless Expand or Collapse.
    ''' </summary>
    Private Sub CollEdicionDir()
        If Principal.InvokeRequired Then
            Principal.Invoke(New TmpCollEdicion(AddressOf Principal.xpParametros.Collapse))
        Else
            Principal.xpParametros.Collapse()
        End If
    End Sub

End Class
