Imports System.Diagnostics
Imports System.Reflection
Imports System.Windows.Forms
Imports EditFunVul

' The login, the database search and open, and the help, tutor and online-explorer calls of the running program.
<Collection("Programa")>
Public Class ConexionTests
    ''' <summary>
    ''' The account the logging-in tests put into frmUserID; the wrong-password test keeps this user
    ''' and changes only the password.
    ''' </summary>
    Private Const Usuario As String = "capravul", Clave As String = "capravul"
    ''' <summary>
    ''' Hazard 3 is used three ways: as the ID_Ame of the rows Filas writes, as the index chosen in
    ''' cbTipoAmen, and as the value TimoAmenaza must hold once the functions are opened.
    ''' </summary>
    Private Const Amenaza As Integer = 3

    ' Rows 1 (read by the login's connection test) and 9101, both of hazard 3, with their points and parameters.
    Friend Shared Sub Filas()
        ' Deleting first, including every other row of hazard 3, lets the inserts run again and
        ' leaves the server search of hazard 3 with exactly these two rows. The second physical
        ' point of 9101 carries 0.8, which the first test reads back as MDR(1).
        CalcVulTests.Ejecuta("DELETE FROM FUNCTIONS WHERE ID_fvu IN (1, 9101) OR ID_Ame = 3; DELETE FROM FUNCTION_POINTS WHERE ID_fvu IN (1, 9101); DELETE FROM FUNCTION_PARAMETERS WHERE ID_fvu IN (1, 9101);" &
                "INSERT INTO FUNCTIONS VALUES (1, 3, 'Tapia', 6, 0, 'D_Tapia(m).fvu', 1, 1, 1, 'ana', NULL), (9101, 3, 'Bahareque', 6, 0, 'D_Bahareque(m).fvu', 1, 1, 1, 'ana', NULL);" &
                "INSERT INTO FUNCTION_POINTS VALUES (1, 'F', 0, 0, 0, 0), (1, 'F', 1, 1, 0.5, 0.1), (9101, 'F', 0, 0, 0, 0), (9101, 'F', 1, 2, 0.8, 0.1), (9101, 'H', 0, 0, 0, 0), (9101, 'H', 1, 2, 0.01, 0);" &
                "INSERT INTO FUNCTION_PARAMETERS VALUES (9101, 'F', 0, 'Iy', 0.1, 'Yield intensity');")
    End Sub

    ' Logs in through the toggle and frmUserID as the user does.
    Friend Shared Sub Entrar(Usu As String, Cla As String)
        Dim P = Programa.Principal
        ' Unchecking first makes the later check a real change: setting Checked to the value it
        ' already has raises no CheckedChanged, so frmUserID would not appear.
        Programa.Ui(Sub() P.cbUserID.Checked = False)
        ' The callback fills and submits the form and returns True, which ends ConVentana's wait
        ' for frmUserID.
        Assert.True(Programa.ConVentana(Of frmUserID)(Sub() P.cbUserID.Checked = True,
            Function(f As frmUserID)
                f.tbUser.Text = Usu
                f.tbPass.Text = Cla
                ' The click starts the connection test; its outcome shows in cbUserID, TipoConex
                ' and the status text, as the tests below check.
                Programa.Clic(f.btConectar)
                Return True
            End Function))
    End Sub

    ' Empties the library; the action returned puts back the library and the panels as they were, logged out.
    Friend Shared Function BibliotecaVacia() As Action
        Dim P = Programa.Principal
        Dim Restaura As Action = Nothing
        Programa.Ui(Sub()
                        ' The state is captured into locals inside the UI call so that Restaura
                        ' can put it back after the test has replaced or emptied it.
                        Dim Funciones = modPrinc.FunVuls, Amen = modPrinc.TimoAmenaza, Edit = modPrinc.CurvaEdit, Ind = modPrinc.IndCurva, Camb = modPrinc.Cambios, Arch = modPrinc.Archivo
                        ' Only the Enabled flags are kept, in the order Restaura reads them back
                        ' by index.
                        Dim Paneles = {P.xpNavegar, P.xpMetaDat, P.xpParametros}.Select(Function(x) x.Enabled).ToArray(), Guardar = P.btGuardar.Enabled
                        Restaura = Sub() Programa.Ui(Sub()
                                                         ' Restoring logs out rather than restoring
                                                         ' credentials: the toggle is unchecked and both user
                                                         ' fields are cleared, whatever the state before.
                                                         P.cbUserID.Checked = False
                                                         modPrinc.PassUser = "" : modPrinc.UserUser = ""
                                                         modPrinc.FunVuls = Funciones : modPrinc.TimoAmenaza = Amen : modPrinc.CurvaEdit = Edit
                                                         modPrinc.IndCurva = Ind : modPrinc.Cambios = Camb : modPrinc.Archivo = Arch
                                                         P.xpNavegar.Enabled = Paneles(0) : P.xpMetaDat.Enabled = Paneles(1) : P.xpParametros.Enabled = Paneles(2)
                                                         P.btGuardar.Enabled = Guardar
                                                     End Sub)
                        ' ReDim with an upper bound of -1 leaves a zero-length array, so
                        ' FunVuls.Length counts only what the test opens.
                        ReDim modPrinc.FunVuls(-1)
                        ' -1 is no hazard value, so the next open finds no hazard fixed; the third
                        ' test sets a real one to take the other path.
                        modPrinc.TimoAmenaza = CType(-1, WELTEZO.HazardGrid.TipoAmenaza)
                        modPrinc.CurvaEdit = -1
                        modPrinc.Cambios = False
                    End Sub)
        Return Restaura
    End Function

    ' Opens frmAbrir from btOpen; with no hazard fixed yet picks hazard 3 and clicks btBuscar, as the user does.
    ' When the search is over, opens the listed rows chosen by Elige, or leaves when none is listed.
    Friend Shared Function AbrirDelServidor(Elige As Func(Of String, Boolean)) As List(Of String)
        Dim P = Programa.Principal
        ' Lista starts empty so a window that never reaches the listing, as in the logged-out
        ' test, returns an empty list.
        Dim Paso As Integer, Lista As New List(Of String)
        Assert.True(Programa.ConVentana(Of frmAbrir)(Sub() Programa.Clic(P.btOpen),
            Function(f As frmAbrir)
                ' Paso makes the first call set up the search and every later call only wait for
                ' it to end.
                If Paso = 0 Then
                    Paso = 1
                    Programa.Clic(f.lbBuscaRed)
                    ' cbTipoAmen is used only when it is enabled; otherwise the form is left to
                    ' search by itself, which the second and third opens rely on.
                    If f.cbTipoAmen.Enabled Then
                        f.cbTipoAmen.SelectedIndex = Amenaza
                        Programa.Clic(f.btBuscar)
                    End If
                    ' False asks to be called again while the search is still running.
                    Return False
                End If
                ' btBuscar's caption going back to String107 is taken as the sign that the search
                ' has finished and lbDispon is filled.
                If f.btBuscar.Text <> EditFunVul.My.Resources.MultIdioma.String107 Then Return False
                Lista = f.lbDispon.Items.Cast(Of String)().ToList()
                ' With nothing listed the form is hidden without btAceptar, so nothing is added to
                ' the library.
                If Lista.Count = 0 Then f.Hide() : Return True
                For i = 0 To Lista.Count - 1
                    f.lbDispon.SetSelected(i, Elige(Lista(i)))
                Next
                ' Lista still holds every listed row, chosen or not, which is why the third test
                ' counts 2 while opening one.
                Programa.Clic(f.btAceptar)
                Return True
            End Function))
        Return Lista
    End Function

    <Fact>
    Public Sub Login_Then_Search_The_Server_And_Open_Functions()
        Filas()
        Dim Restaura = BibliotecaVacia()
        Dim P = Programa.Principal
        Try
            Entrar(Usuario, Clave)
            ' And evaluates both sides, so the toggle and TipoConex must both be true after the
            ' login.
            Assert.True(Programa.Ui(Function() P.cbUserID.Checked And modPrinc.TipoConex))
            ' String41 is the success text; the wrong-password test expects String40 here instead.
            Assert.Equal(EditFunVul.My.Resources.MultIdioma.String41, Programa.Ui(Function() P.tsslMensaje.Text))

            Dim Lista = AbrirDelServidor(Function(l) True)
            ' Sorting by length then text makes the check independent of the server's order: the
            ' row for 1 has 14 characters and the row for 9101 has 18, so Tapia comes first.
            Assert.Equal({"     1 | Tapia", "  9101 | Bahareque"}, Lista.OrderBy(Function(l) l.Length).ThenBy(Function(l) l).ToArray())
            Programa.Ui(Sub()
                            Assert.Equal({1, 9101}, modPrinc.FunVuls.Select(Function(f) f.Origen).OrderBy(Function(o) o).ToArray())
                            Dim B = modPrinc.FunVuls.First(Function(f) f.Origen = 9101)
                            Assert.Equal("Bahareque", B.Funcion.Description)
                            ' 0.8 is the MDR of the second physical point of 9101 inserted by
                            ' Filas.
                            Assert.Equal(0.8, B.Funcion.FVFisica.MDR(1))
                            Assert.NotNull(B.VistaPrevia(0))
                            ' Opening from the server fixes TimoAmenaza to the searched hazard,
                            ' which the second open below depends on.
                            Assert.Equal(Amenaza, CInt(modPrinc.TimoAmenaza))
                        End Sub)

            ' A second open, with the hazard now fixed, searches at once and adds no function twice.
            Assert.Equal(2, AbrirDelServidor(Function(l) True).Count)
            Assert.Equal(2, Programa.Ui(Function() modPrinc.FunVuls.Length))
        Finally
            ' Restaura runs even after a failed assert, so later tests find the library and login
            ' state as before.
            Restaura()
        End Try
    End Sub

    <Fact>
    Public Sub Wrong_Password_Leaves_The_Toggle_Off_With_The_Failure_Message()
        Filas()
        Entrar(Usuario, "mala")
        Dim P = Programa.Principal
        ' Or inside Assert.False requires both the toggle and TipoConex to be false.
        Assert.False(Programa.Ui(Function() P.cbUserID.Checked Or modPrinc.TipoConex))
        Assert.Equal(EditFunVul.My.Resources.MultIdioma.String40, Programa.Ui(Function() P.tsslMensaje.Text))
        Assert.Equal("", modPrinc.PassUser & modPrinc.UserUser)
    End Sub

    <Fact>
    Public Sub First_Open_With_The_Hazard_Fixed_Lists_The_Server_Functions()
        Filas()
        Dim Restaura = BibliotecaVacia()
        Dim P = Programa.Principal
        ' winABRIR is frmPrincipal's private field holding its frmAbrir; swapping in a new one
        ' makes this that form's first open.
        Dim Campo = GetType(frmPrincipal).GetField("winABRIR", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim Viejo = Campo.GetValue(P)
        Dim Lista As List(Of String)
        Try
            Entrar(Usuario, Clave)
            Programa.Ui(Sub()
                            ' With TimoAmenaza set before the open, cbTipoAmen is left alone, so
                            ' this exercises the search the form starts by itself.
                            Campo.SetValue(P, New frmAbrir())
                            modPrinc.TimoAmenaza = CType(Amenaza, WELTEZO.HazardGrid.TipoAmenaza)
                        End Sub)
            ' Elige picks only the Tapia row, so row 9101 is listed but not opened.
            Lista = AbrirDelServidor(Function(l) l.EndsWith("Tapia"))
            Assert.Equal({1}, Programa.Ui(Function() modPrinc.FunVuls.Select(Function(f) f.Origen).ToArray()))
        Finally
            Programa.Ui(Sub()
                            ' The test's form is disposed and the saved one put back on the UI
                            ' thread before Restaura runs.
                            CType(Campo.GetValue(P), Form).Dispose()
                            Campo.SetValue(P, Viejo)
                        End Sub)
            Restaura()
        End Try
        ' Checked after cleanup: both rows were listed although only one was opened.
        Assert.Equal(2, Lista.Count)
    End Sub

    <Fact>
    Public Sub Logged_Out_Search_Without_The_Access_File_Shows_Its_Message_And_The_Program_Stays_Up()
        Dim Restaura = BibliotecaVacia()
        Dim P = Programa.Principal
        Dim Carga = GetType(frmPrincipal).GetField("SisLOAD", BindingFlags.Instance Or BindingFlags.NonPublic)
        Try
            ' As at the start: the designer's toggle checked, nobody logged in.
            Programa.Ui(Sub()
                            Carga.SetValue(P, False) : P.cbUserID.Checked = True : Carga.SetValue(P, True)
                        End Sub)
            Assert.Empty(AbrirDelServidor(Function(l) True))
            ' The message sits on the frmAbrir that was used, found through Programa.Ventana after
            ' it was hidden.
            Assert.Equal(EditFunVul.My.Resources.MultIdioma.String111, Programa.Ui(Function() Programa.Ventana(Of frmAbrir)().lbMensaje.Text))
            ' Collecting and waiting for finalizers runs any finalizer left from the failed search
            ' before checking that the main form is still visible.
            GC.Collect() : GC.WaitForPendingFinalizers()
            Assert.True(Programa.Ui(Function() P.Visible))
        Finally
            Restaura()
        End Try
    End Sub

    <Fact>
    Public Sub Login_Works_On_A_Database_Loaded_From_The_Schema_File()
        ' Row 1 is deleted before the schema file runs, so the login that follows works on the
        ' database as CAPRAVul.sql leaves it.
        CalcVulTests.Ejecuta("DELETE FROM FUNCTIONS WHERE ID_fvu = 1; DELETE FROM FUNCTION_POINTS WHERE ID_fvu = 1; DELETE FROM FUNCTION_PARAMETERS WHERE ID_fvu = 1;" &
                             File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CAPRAVul.sql")))
        Dim Restaura = BibliotecaVacia()
        Try
            Entrar(Usuario, Clave)
            Assert.True(Programa.Ui(Function() Programa.Principal.cbUserID.Checked And modPrinc.TipoConex))
        Finally
            Restaura()
        End Try
    End Sub

    ' Mono hands a help file to the viewer named in MONO_HELP_VIEWER; a script standing in for it records what it gets.
    Private Shared Function ConVisor(Accion As Action) As String
        ' A GUID-named folder keeps each call's script and output apart from earlier runs.
        Dim Dir = Path.Combine(Path.GetTempPath(), "conexion_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        Dim Visor = Path.Combine(Dir, "visor"), Salida = Path.Combine(Dir, "llamada.txt")
        File.WriteAllText(Visor, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Salida & """" & vbLf)
        ' The script needs the execute bit before Mono can start it; WaitForExit makes sure chmod
        ' has finished first.
        Process.Start("chmod", "+x """ & Visor & """").WaitForExit()
        ' If the variable was unset, Antes is Nothing, and setting Nothing in Finally removes it
        ' again.
        Dim Antes = Environment.GetEnvironmentVariable("MONO_HELP_VIEWER")
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", Visor)
        Try
            Accion()
            ' The viewer runs as its own process, so the output is polled up to 50 times at 100
            ' ms, about five seconds.
            For i = 1 To 50
                ' Length > 0 waits past the moment the shell has created the file but not yet
                ' written to it.
                If File.Exists(Salida) AndAlso New FileInfo(Salida).Length > 0 Then Exit For
                Programa.Espera(100)
            Next
        Finally
            Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", Antes)
        End Try
        Return If(File.Exists(Salida), File.ReadAllText(Salida), "")
    End Function

    <Fact>
    Public Sub Help_Hands_Its_Chm_To_The_Host_Viewer()
        Dim P = Programa.Principal
        Dim Llamada = ConVisor(Sub() Assert.True(Programa.ConVentana(Of frmAyuda)(Sub() Programa.Clic(P.btAyuda),
                                                     Function(f As frmAyuda)
                                                         Programa.Clic(f.lbAyuda)
                                                         Return True
                                                     End Function)))
        ' Trim drops echo's trailing newline; EndsWith allows the folder in front of the file
        ' name.
        Assert.EndsWith("Help CAPRA-Vulner.chm", Llamada.Trim())
        Assert.True(Programa.Ui(Function() P.Visible))
    End Sub

    <Fact>
    Public Sub Tutor_Registers_Once_And_Opens_Beside_The_Program()
        Dim P = Programa.Principal
        Dim Registrado = GetSetting("WELTEZO.Vulner", "TUTOR", "REGISTRADO", "")
        Dim Limites = Programa.Ui(Function() P.Bounds)
        Dim Preguntas As New List(Of Integer)
        ' "0" makes the first pass find the tutor unregistered.
        SaveSetting("WELTEZO.Vulner", "TUTOR", "REGISTRADO", "0")
        Try
            For Each Vez In {1, 2}
                Dim Hecho As Boolean = False, Mensajes As Integer = 0
                Assert.True(Programa.ConVentana(Of frmAyuda)(Sub() Programa.Clic(P.btAyuda),
                    Function(f As frmAyuda)
                        ' Hecho makes each pass act only on the first callback.
                        If Hecho Then Return False
                        Hecho = True
                        ' A WinForms Timer ticks on the UI thread even while a modal message box
                        ' runs its loop, so the handler can answer each box Yes and count it.
                        Dim t As New Timer() With {.Interval = 200}
                        AddHandler t.Tick, Sub()
                                               Dim Msg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(v) v.Visible AndAlso v.GetType().Name = "MessageBoxForm")
                                               If Msg IsNot Nothing Then Mensajes += 1 : Msg.DialogResult = DialogResult.Yes
                                           End Sub
                        t.Start()
                        Programa.Clic(f.lbTutor)
                        t.Dispose()
                        Return True
                    End Function))
                Preguntas.Add(Mensajes)
                Assert.Equal("1", GetSetting("WELTEZO.Vulner", "TUTOR", "REGISTRADO"))
                ' The program is moved to the top of the screen, its place beside the tutor.
                Assert.Equal(0, Programa.Ui(Function() P.Top))
            Next
        Finally
            If Registrado = "" Then DeleteSetting("WELTEZO.Vulner", "TUTOR", "REGISTRADO") Else SaveSetting("WELTEZO.Vulner", "TUTOR", "REGISTRADO", Registrado)
            Programa.Ui(Sub() P.Bounds = Limites)
        End Try
        ' The second pass asked nothing, so registration happens once; read after Finally so the
        ' settings are already restored.
        Assert.Equal(0, Preguntas(1))
        Assert.False(Programa.Ui(Function() Programa.Ventana(Of frmAyuda)().Visible))
    End Sub

    <Fact>
    Public Sub Tutor_Show_Login_Opens_The_Login_Form()
        Dim P = Programa.Principal
        ' The Tutoring object is made on the UI thread; MostrarPass is then called from the test
        ' thread.
        Dim Tutor = Programa.Ui(Function() New Tutoring())
        Dim Visto As Boolean
        Programa.Ui(Sub() P.cbUserID.Checked = False)
        Tutor.MostrarPass()
        For i = 1 To 50
            ' Each poll looks for a visible frmUserID on the UI thread and closes it with
            ' btCancelar once found.
            Visto = Programa.Ui(Function()
                                    Dim f = Programa.Ventana(Of frmUserID)()
                                    If f Is Nothing OrElse Not f.Visible Then Return False
                                    Programa.Clic(f.btCancelar)
                                    Return True
                                End Function)
            If Visto Then Exit For
            ' No Espera here: its DoEvents could take in the tutor's call, whose wait for the login form would then hold this thread.
            Threading.Thread.Sleep(100)
        Next
        Assert.True(Visto)
    End Sub

    <Fact>
    Public Sub Online_Explorer_Click_Keeps_The_Program_And_The_Pop_Up()
        Dim P = Programa.Principal
        Dim Abierto As Boolean
        Assert.True(Programa.ConVentana(Of frmAbrir)(Sub() Programa.Clic(P.btOpen),
            Function(f As frmAbrir)
                Programa.Clic(f.lbFunLinea)
                ' Visible is read after the click to check that lbFunLinea left the pop-up open.
                Abierto = f.Visible
                f.Hide()
                Return True
            End Function))
        Assert.True(Abierto)
    End Sub
End Class
