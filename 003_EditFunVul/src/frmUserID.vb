''' <summary>
''' Login dialog that copies the typed user name and password into PassUser and UserUser and reports
''' completion by setting Tag to True and hiding itself, rather than closing. Cancel and Escape
''' clear both values instead. Losing focus also hides the form unless NoDeactive is set. Closing is
''' turned into hiding except on Windows shutdown or an Application.Exit call, so the instance can
''' be shown again.
''' </summary>
Public Class frmUserID
    Private Sub btConectar_Click(sender As System.Object, e As System.EventArgs) Handles btConectar.Click
        PassUser = tbPass.Text
        UserUser = tbUser.Text

        ' Tag is the completion flag: Load resets it to False, and the connect, cancel, Escape and
        ' deactivation paths set it to True.
        Me.Tag = True
        Me.Hide()
    End Sub

    Private Sub frmUserID_Deactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        ' Deactivation leaves PassUser and UserUser as they were, so only the connect button
        ' stores the typed text.
        If Not NoDeactive Then
            Me.Tag = True
            Me.Hide()
        End If
    End Sub

    Private Sub frmUserID_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason <> System.Windows.Forms.CloseReason.WindowsShutDown AndAlso e.CloseReason <> System.Windows.Forms.CloseReason.ApplicationExitCall Then
            e.Cancel = True
        End If

        Me.Hide()
    End Sub

    Private Sub frmUserID_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' The Escape key arrives as character code 27, so it is compared by value.
        If CInt(Keys.Escape) = AscW(e.KeyChar) Then
            PassUser = ""
            UserUser = ""
            Me.Tag = True
            Me.Hide()
        End If
    End Sub

    Private Sub frmUserID_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Button2.Visible = False
        Me.Tag = False

        ' Hooks the children and grandchildren, so Escape works in any control at those two
        ' levels; deeper controls are not hooked.
        For i = 0 To Me.Controls.Count - 1
            AddHandler Me.Controls(i).KeyPress, AddressOf frmUserID_KeyPress
            If Not IsNothing(Me.Controls(i).Controls) Then
                For j = 0 To Me.Controls(i).Controls.Count - 1
                    AddHandler Me.Controls(i).Controls(j).KeyPress, AddressOf frmUserID_KeyPress
                Next
            End If
        Next
    End Sub

    Private Sub btCancelar_Click(sender As System.Object, e As System.EventArgs) Handles btCancelar.Click
        PassUser = ""
        UserUser = ""
        Me.Tag = True
        Me.Hide()
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim tutor As New TutorCLASS.AnimeOBJs()
        tutor.Ventana = Me
        Dim strParameter As String = tutor.PathControl()
        My.Computer.Clipboard.Clear()
        Try
            ' A failure to write the clipboard is ignored, and the message box is still shown.
            My.Computer.Clipboard.SetText(strParameter)
        Catch ex As Exception

        End Try
        MsgBox("Direccion del control copiada al portapapeles" & vbCrLf & strParameter, MsgBoxStyle.Exclamation)
    End Sub
End Class
