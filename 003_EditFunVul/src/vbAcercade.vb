' The About box that frmAyuda opens: the program's name, version, copyright and description.
Public Class vbAcercade
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Dim Info = My.Application.Info
        Dim lbInfo As New Label()
        Dim btAceptar As New Button()
        Text = Info.Title
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(360, 160)
        lbInfo.SetBounds(12, 12, 336, 100)
        lbInfo.Text = Info.ProductName & vbCrLf & Info.Version.ToString() & vbCrLf & Info.Copyright & vbCrLf & Info.Description
        btAceptar.SetBounds(268, 122, 80, 26)
        btAceptar.Text = "OK"
        ' A button with a DialogResult of OK closes the form when it is shown with ShowDialog, and
        ' AcceptButton lets Enter press it too.
        btAceptar.DialogResult = Windows.Forms.DialogResult.OK
        Controls.Add(lbInfo)
        Controls.Add(btAceptar)
        AcceptButton = btAceptar
    End Sub

End Class
