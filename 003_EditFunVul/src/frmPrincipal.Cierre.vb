Imports CAPRAVul
Imports TutorCLASS
Imports ZedGraph
Imports XPanderControl

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    Private Sub frmPrincipal_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated

        VetanaActivada = True

    End Sub

    Private Sub frmPrincipal_AutoValidateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.AutoValidateChanged

    End Sub

    Private Sub frmPrincipal_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        'Confirmación para salir del Visor
        Dim resp As Integer
        Dim mens As String = ""

        ' Any open function is enough to ask before closing.
        If FunVuls.Length > 0 Then mens = My.Resources.MultIdioma.String37
        ' Assigned after the FunVuls check, so when Cambios is set its message replaces the other
        ' one.
        If Cambios Then mens = My.Resources.MultIdioma.String38
        ' With no message the form closes without asking.
        If mens <> "" Then
            resp = MsgBox(FormatStr(mens, 50), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Me.Text)
            ' Any answer other than Yes cancels the close and the form stays open.
            If resp <> MsgBoxResult.Yes Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' The timer is stopped before End so it cannot fire while the application shuts down.
        tHelp.Enabled = False
        End

    End Sub

End Class
