Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms
Imports EditFunVul

' The language choice, the program in English, and the question asked before leaving with functions open.
<Collection("Programa")>
Public Class IdiomaTests
    ' Runs Accion on the UI thread and answers Mono's first MessageBox with Respuesta; gives back its text.
    Private Shared Function ConMensaje(Accion As Action, Respuesta As DialogResult) As String
        ' Stays Nothing if no message box is answered while Accion runs, so the caller's text
        ' check then fails instead of hanging.
        Dim Texto As String = Nothing
        Programa.ConVentana(Of Form)(Accion,
            Function(f As Form)
                ' The form handed in by ConVentana is ignored because it is simply the first
                ' visible form, often the main window. The search goes through all open forms for
                ' Mono's visible MessageBoxForm instead.
                Dim Msg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(v) v.Visible AndAlso v.GetType().Name = "MessageBoxForm")
                ' Returning False keeps ConVentana's timer polling until the box appears.
                If Msg Is Nothing Then Return False
                ' The box's text is read from Mono's private msgbox_text field by reflection,
                ' since the box does not show it as its Text.
                Texto = CStr(Msg.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Msg))
                ' Setting DialogResult closes the modal box with Respuesta, which lets the blocked
                ' Accion return. Returning True then stops the timer, so only the first box is
                ' answered.
                Msg.DialogResult = Respuesta
                Return True
            End Function)
        Return Texto
    End Function

    <Fact>
    Public Sub English_Is_Saved_And_The_Restart_Message_Shows_In_English()
        Dim P = Programa.Principal
        ' The empty default marks that no language was saved, so the Finally block knows whether
        ' to delete the key or restore the old value.
        Dim Antes = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", "")
        Dim Texto As String = Nothing, Panel As Boolean, Hecho As Boolean
        Try
            Assert.True(Programa.ConVentana(Of frmAyuda)(Sub() Programa.Clic(P.btAyuda),
                Function(f As frmAyuda)
                    ' The timer can tick again while the nested message box runs its own loop, so
                    ' Hecho makes sure the help window is handled only once.
                    If Hecho Then Return False
                    Hecho = True
                    Programa.Clic(f.lbIdioma)
                    ' Read right after the click, so it shows whether clicking lbIdioma made the
                    ' language group visible.
                    Panel = f.gbIdioma.Visible
                    ' Clicking lbIng is expected to save en-US and show the restart message. OK
                    ' answers that message, and its text is kept for the check after the settings
                    ' are restored.
                    Texto = ConMensaje(Sub() Programa.Clic(f.lbIng), DialogResult.OK)
                    f.Hide()
                    Return True
                End Function))
            Assert.True(Panel)
            Assert.Equal("en-US", GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE"))
        Finally
            ' Puts back the earlier language, or removes the key if none was saved, even when an
            ' assertion fails.
            If Antes = "" Then DeleteSetting("CAPRASIG", "CAPRAVul", "LENGUAJE") Else SaveSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", Antes)
        End Try
        ' The NotEqual check below makes sure a distinct English resource exists, so the
        ' comparison cannot pass on the neutral text.
        Dim Ingles = EditFunVul.My.Resources.MultIdioma.ResourceManager.GetString("MsgIdioma", New CultureInfo("en-US"))
        Assert.NotEqual(Of String)(EditFunVul.My.Resources.MultIdioma.ResourceManager.GetString("MsgIdioma", CultureInfo.InvariantCulture), Ingles)
        Assert.Equal(FormatStr(Ingles, 50), Texto)
    End Sub

    <Fact>
    Public Sub Choosing_A_Language_Keeps_The_Running_Language_Where_The_Formats_Differ()
        Dim P = Programa.Principal
        Dim Antes = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", "")
        Dim Despues As String = Nothing, Hecho As Boolean
        Try
            Assert.True(Programa.ConVentana(Of frmAyuda)(Sub() Programa.Clic(P.btAyuda),
                Function(f As frmAyuda)
                    If Hecho Then Return False
                    Hecho = True
                    ' The formatting culture is set to es-CO and the UI culture to en-US so that
                    ' the two differ. The checks can then tell which one is saved and which one
                    ' the program keeps running.
                    Dim Hilo = Threading.Thread.CurrentThread
                    Dim Cultura = Hilo.CurrentCulture, CulturaUI = Hilo.CurrentUICulture
                    Hilo.CurrentCulture = New CultureInfo("es-CO")
                    Hilo.CurrentUICulture = New CultureInfo("en-US")
                    Try
                        Programa.Clic(f.lbIdioma)
                        ' The clicks run on this same UI thread, so the overridden cultures are
                        ' the ones the program sees.
                        ConMensaje(Sub()
                                       Programa.Clic(f.lbEsp)
                                       ' Read after the click returns, once the message box has
                                       ' been answered, while the overrides are still in place.
                                       Despues = Hilo.CurrentUICulture.Name
                                   End Sub, DialogResult.OK)
                    Finally
                        ' Both cultures are restored even if a click throws, because this thread
                        ' is the program's UI thread and later tests share it.
                        Hilo.CurrentCulture = Cultura
                        Hilo.CurrentUICulture = CulturaUI
                    End Try
                    f.Hide()
                    Return True
                End Function))
            Assert.Equal("es-CO", GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE"))
        Finally
            If Antes = "" Then DeleteSetting("CAPRASIG", "CAPRAVul", "LENGUAJE") Else SaveSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", Antes)
        End Try
        ' The UI culture must still be en-US after choosing Spanish: the choice is saved but not
        ' applied to the running program.
        Assert.Equal("en-US", Despues)
    End Sub

    <Fact>
    Public Sub In_English_Each_Hazard_Type_Has_Its_Own_Name()
        Dim Antes = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", "")
        Try
            ' The saved language is set before translating, since Traducir is called directly here
            ' without the UI.
            SaveSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", "en-US")
            Dim Nombres = [Enum].GetNames(GetType(WELTEZO.HazardGrid.TipoAmenaza)).Select(Function(n) modPrinc.Traducir(n)).ToList()
            Assert.Equal("Seismic", Nombres(1))
            ' Equal counts before and after Distinct mean no two hazard types share an English
            ' name.
            Assert.Equal(Nombres.Count, Nombres.Distinct().Count())
        Finally
            If Antes = "" Then DeleteSetting("CAPRASIG", "CAPRAVul", "LENGUAJE") Else SaveSetting("CAPRASIG", "CAPRAVul", "LENGUAJE", Antes)
        End Try
    End Sub

    <Fact>
    Public Sub In_English_The_Search_Button_Starts_The_Server_Search()
        Dim P = Programa.Principal
        ConexionTests.Filas()
        ' Restaura is called in Finally, so whatever BibliotecaVacia changed is put back even if
        ' the search fails.
        Dim Restaura = ConexionTests.BibliotecaVacia()
        Dim Paso As Integer, Boton As String = "", Fin As String = ""
        Try
            ConexionTests.Entrar("capravul", "capravul")
            ' The UI thread runs in English from the first tick (a culture set through Invoke would not stay).
            Assert.True(Programa.ConVentana(Of frmAbrir)(Sub() Programa.Clic(P.btOpen),
                Function(f As frmAbrir)
                    Dim Cultura = Threading.Thread.CurrentThread.CurrentUICulture
                    Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
                    Try
                        ' On the first tick, the server search is chosen, hazard type index 3 is
                        ' picked and the search starts. Returning False keeps polling for the
                        ' search to end.
                        If Paso = 0 Then
                            Paso = 1
                            Programa.Clic(f.lbBuscaRed)
                            f.cbTipoAmen.SelectedIndex = 3
                            Programa.Clic(f.btBuscar)
                            ' Read right after the click while the search is still running, when
                            ' the button is expected to read Stop.
                            Boton = f.btBuscar.Text
                            Return False
                        End If
                        ' String108 is looked up under the en-US UI culture set above. While the
                        ' button still shows that text, the search counts as unfinished and the
                        ' tick keeps waiting.
                        If f.btBuscar.Text = EditFunVul.My.Resources.MultIdioma.String108 Then Return False
                        Fin = f.lbMensaje.Text
                        f.Hide()
                        Return True
                    Finally
                        ' Restored on every tick so the English culture covers only this handling
                        ' and does not leak into the rest of the program's loop.
                        Threading.Thread.CurrentThread.CurrentUICulture = Cultura
                    End Try
                End Function))
        Finally
            Restaura()
        End Try
        Assert.Equal("Stop", Boton)
        Assert.Equal("Found: 2 functions", Fin)
    End Sub

    <Fact>
    Public Sub Leaving_With_Functions_Open_Asks_And_No_Keeps_The_Program()
        Dim P = Programa.Principal
        ' Both fields are saved because the test replaces them, and Finally puts them back on the
        ' UI thread.
        Dim Funciones = modPrinc.FunVuls, Cambios = modPrinc.Cambios
        Dim Textos As New List(Of String)
        Try
            For Each ConCambios In {False, True}
                Programa.Ui(Sub()
                                ' One function is installed. The loop closes once without and once
                                ' with unsaved changes, expecting the String37 question and then
                                ' the String38 one.
                                modPrinc.FunVuls = {New modPrinc.FunVUL With {.Funcion = New WELTEZO.Capra.VulnerabilityItem, .Origen = -1}}
                                modPrinc.Cambios = ConCambios
                            End Sub)
                Textos.Add(ConMensaje(Sub() P.Close(), DialogResult.No))
                ' And evaluates both sides, so the window must be both visible and not disposed
                ' after the No answer.
                Assert.True(Programa.Ui(Function() P.Visible And Not P.IsDisposed))
            Next
        Finally
            Programa.Ui(Sub()
                            modPrinc.FunVuls = Funciones
                            modPrinc.Cambios = Cambios
                        End Sub)
        End Try
        Assert.Equal({FormatStr(EditFunVul.My.Resources.MultIdioma.String37, 50), FormatStr(EditFunVul.My.Resources.MultIdioma.String38, 50)}, Textos)
    End Sub
End Class
