' The program's start: My.Application applies the saved language and opens frmPrincipal as its main form.
Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Dim Lenguaje As String = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE")
            If Lenguaje <> "" Then Me.ChangeUICulture(Lenguaje)
            Me.MainForm = Global.EditFunVul.frmPrincipal
        End Sub

    End Class

End Namespace
