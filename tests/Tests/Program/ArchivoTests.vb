Imports System.Drawing
Imports System.Windows.Forms
Imports EditFunVul
Imports WELTEZO.Capra
Imports WELTEZO.HazardGrid
Imports MI = EditFunVul.My.Resources.MultIdioma

' The file jobs of the program: new library and function, open, browse, save; driven through the pop-ups and Mono's dialogs.
<Collection("Programa")>
Public Class ArchivoTests
    ''' <summary>
    ''' All tests share one main window from Programa; the collection attribute keeps xUnit from
    ''' running them in parallel with other tests of the "Programa" collection.
    ''' </summary>
    Private Shared ReadOnly P As frmPrincipal = Programa.Principal

    Private Shared Function Carpeta() As String
        ' Each call gives a new, empty folder, so file names never collide between tests.
        Dim d As String = Path.Combine(Path.GetTempPath(), "archivo_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' A function as the 013 classes write it: physical MDR = pendiente * intensity, human MDR = intensity / 2000.
    Private Shared Function Funcion(Carp As String, Nombre As String, pendiente As Double, Optional Amenaza As TipoAmenaza = TipoAmenaza.Sismo) As String
        Dim it As New VulnerabilityItem With {.Description = "d_" & Nombre, .HazardType = Amenaza}
        it.MetaData.Creator = "ana"
        it.MetaData.IntensityType = TipoIntensidad.Peak_ground_acceleration_PGA
        it.MetaData.IntensityUnits = TipoUnidad.Gal
        it.MetaData.PhysicalParameters.Method = TipoMetodoVul.By_points
        it.MetaData.HumanParameters.Method = TipoMetodoVul.By_points
        ' With pendiente 0.0005 the physical MDRs are 0, 0.15, 0.3 and 0.5, the values later tests
        ' read back.
        it.FVFisica.Llena(3, {0, 300, 600, 1000}, {0, 300 * pendiente, 600 * pendiente, 1000 * pendiente}, {0, 0.1, 0.1, 0})
        it.FVHumana.Llena(2, {0, 500, 1000}, {0, 0.25, 0.5}, {0, 0.01, 0})
        ' The file name is the hazard's first letter, the name and the units, e.g. S_Muro(Gal).fvu
        ' for Sismo. The program shows the function's FileName as Muro after opening it.
        Dim f As String = Path.Combine(Carp, Amenaza.ToString().Substring(0, 1) & "_" & Nombre & "(Gal).fvu")
        it.ExportToXml(f)
        Return f
    End Function

    Private Shared Function Biblioteca(Carp As String, ParamArray Fvus() As String) As String
        Dim b As New VulnerabilidadCAPRA
        For Each f In Fvus
            ' Each function is keyed by its file name without extension.
            b.AddVulnerabilityElement(Path.GetFileNameWithoutExtension(f), VulnerabilityItem.LeeFVU(f))
        Next
        Dim r As String = Path.Combine(Carp, "lib.xml")
        ' The library always goes to lib.xml in the given folder, so one folder holds one library.
        b.ExportToXml(r, True)
        Return r
    End Function

    ' Runs Accion on the UI thread; meanwhile each responder answers the visible forms whose type it names.
    Private Shared Sub Durante(Accion As Action, ParamArray Respuestas() As (Tipo As String, Responder As Action(Of Form), UnaVez As Boolean))
        Programa.Ui(Sub()
                        ' The timers are created inside Ui, so they tick on the UI thread,
                        ' including during the modal loops that Accion opens.
                        Dim Relojes As New List(Of Timer)
                        For Each r In Respuestas
                            ' Ocupado and Hecho belong to one responder. Ocupado stops a tick from
                            ' re-entering while that responder is still running, and Hecho retires
                            ' a one-time responder.
                            Dim Ocupado As Boolean = False, Hecho As Boolean = False
                            Dim t As New Timer With {.Interval = 100}
                            AddHandler t.Tick, Sub()
                                                   ' Forms are matched by type name, which also reaches
                                                   ' Mono's MessageBoxForm and DialogForm.
                                                   Dim v = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name = r.Tipo)
                                                   If v Is Nothing OrElse Ocupado OrElse Hecho Then Return
                                                   Ocupado = True
                                                   r.Responder(v)
                                                   ' Both statements belong to the single-line If. A
                                                   ' one-time form still up after its answer is hidden
                                                   ' so the action can go on.
                                                   If r.UnaVez Then Hecho = True : If v.Visible Then v.Hide()
                                                   Ocupado = False
                                               End Sub
                            Relojes.Add(t)
                            t.Start()
                        Next
                        Try
                            Accion()
                        Finally
                            ' The timers are disposed even if Accion throws, so no responder
                            ' outlives its call.
                            Relojes.ForEach(Sub(t) t.Dispose())
                        End Try
                    End Sub)
    End Sub

    ' The pop-up F is answered once and then hidden if it is still up.
    Private Shared Function Una(Of F As Form)(Accion As Action(Of F)) As (String, Action(Of Form), Boolean)
        Return (GetType(F).Name, Sub(v) Accion(CType(v, F)), True)
    End Function

    ' Every message box is answered with the button so labelled; Vistos collects their titles.
    Private Shared Function Mensajes(Boton As String, Optional Vistos As List(Of String) = Nothing) As (String, Action(Of Form), Boolean)
        Return ("MessageBoxForm", Sub(m)
                                      Vistos?.Add(m.Text)
                                      ' Mnemonic ampersands are stripped before matching the
                                      ' label. This responder stays active and answers every box
                                      ' shown.
                                      m.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = Boton).PerformClick()
                                  End Sub, False)
    End Function

    ' Mono's file dialog: the path goes into the file-name box, the filter is picked by index, then Open/Save.
    Private Shared Function Dialogo(Ruta As String, Optional Filtro As Integer = 0) As (String, Action(Of Form), Boolean)
        Return ("DialogForm", Sub(d)
                                  Dim Cajas = d.Controls.OfType(Of ComboBox)().ToList()
                                  ' The first combo box takes the filter index, the second the
                                  ' path.
                                  Cajas(0).SelectedIndex = Filtro
                                  Cajas(1).Text = Ruta
                                  d.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" Or b.Text = "Save").PerformClick()
                              End Sub, False)
    End Function

    Private Shared Sub NuevaBiblioteca()
        Programa.Ui(Sub() P.cbUserID.Checked = False)
        ' Every message shown on the way is answered Yes.
        Durante(Sub() Programa.Clic(P.btNuevo), Una(Of frmNuevo)(Sub(f) Programa.Clic(f.lbBiblioteca)), Mensajes("Yes"))
        Assert.Empty(FunVuls)
    End Sub

    Private Shared Sub Abrir(Ruta As String, ParamArray Mas() As (String, Action(Of Form), Boolean))
        ' Extra responders in Mas run alongside the open pop-up and the file dialog.
        Durante(Sub() Programa.Clic(P.btOpen), {Una(Of frmAbrir)(Sub(f) Programa.Clic(f.lbBuscaLocal)), Dialogo(Ruta)}.Concat(Mas).ToArray())
    End Sub

    Private Shared Function NuevaFuncion(Nombre As String, Optional Descripcion As String = "casa de madera") As String
        Dim Mensaje As String = ""
        Durante(Sub() Programa.Clic(P.btNuevo), Una(Of frmNuevo)(Sub(f)
                                                                      Programa.Clic(f.lbFuncion)
                                                                      f.tbNombre.Text = Nombre
                                                                      f.tbDescrip.Text = Descripcion
                                                                      Programa.Clic(f.btAceptar)
                                                                      ' The message is read right after Aceptar; it stays
                                                                      ' empty when the name is taken.
                                                                      Mensaje = f.lbMensaje.Text
                                                                  End Sub))
        Return Mensaje
    End Function

    ' Compares every third pixel of two same-sized images.
    Private Shared Function Iguales(a As Image, b As Image) As Boolean
        Dim x = CType(a, Bitmap), y = CType(b, Bitmap)
        For i = 0 To x.Width - 1 Step 3
            For j = 0 To x.Height - 1 Step 3
                If x.GetPixel(i, j) <> y.GetPixel(i, j) Then Return False
            Next
        Next
        Return True
    End Function

    <Fact>
    Public Sub New_Function_Is_Appended_And_Opened_For_Editing()
        NuevaBiblioteca()
        Abrir(Funcion(Carpeta(), "Muro", 0.0005))
        ' The new function lands after the opened one, at index 1. It starts as Virgen and is
        ' opened for editing at once.
        NuevaFuncion("Madera")
        Programa.Ui(Sub()
                        Assert.Equal(2, FunVuls.Length)
                        Assert.Equal("Madera", FunVuls(1).Funcion.FileName)
                        Assert.Equal("casa de madera", FunVuls(1).Funcion.Description)
                        Assert.Equal(CInt(ORIGEN.Virgen), FunVuls(1).Origen)
                        Assert.Equal(TipoAmenaza.Sismo, FunVuls(1).Funcion.HazardType)
                        Assert.Equal(1, CurvaEdit)
                        Assert.True(P.xpParametros.IsExpanded And P.zgcGrafica.Visible)
                        Assert.Equal("Madera", P.tbNomFunc.Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub New_Function_Refuses_Empty_Repeated_And_Unusable_Names_And_Keeps_The_Hazard()
        NuevaBiblioteca()
        ' An empty name or an empty description gives String139, a name with an extension
        ' String140, and a 300-character name String141; only "Adobe" is added.
        Assert.Equal(MI.String139, NuevaFuncion(""))
        Assert.Equal(MI.String139, NuevaFuncion("Adobe", ""))
        Assert.Equal("", NuevaFuncion("Adobe"))
        Assert.Equal(MI.String140, NuevaFuncion("adobe.fvu"))
        Assert.Equal(MI.String141, NuevaFuncion(New String("x"c, 300)))
        Programa.Ui(Sub()
                        Assert.Equal(1, FunVuls.Length)
                        ' Once the library holds a function, the hazard choice is locked.
                        Assert.False(Programa.Ventana(Of frmNuevo)().cbTipoAmen.Enabled)
                    End Sub)
        Dim Vistos As New List(Of String)
        ' Declining the New prompt keeps the library and its single function.
        Durante(Sub() Programa.Clic(P.btNuevo), Una(Of frmNuevo)(Sub(f) Programa.Clic(f.lbBiblioteca)), Mensajes("No", Vistos))
        Assert.Single(Vistos)
        Assert.Equal(1, FunVuls.Length)
    End Sub

    <Fact>
    Public Sub Open_Function_File_Adds_It_With_Previews_And_Refuses_Another_Hazard()
        Dim d = Carpeta()
        NuevaBiblioteca()
        Abrir(Funcion(d, "Muro", 0.0005))
        Programa.Ui(Sub()
                        Assert.Equal(1, FunVuls.Length)
                        Assert.Equal("Muro", FunVuls(0).Funcion.FileName)
                        ' A function opened from a file has origin -1, and its MDR at 600 is 600 ×
                        ' 0.0005 = 0.3.
                        Assert.Equal(-1, FunVuls(0).Origen)
                        Assert.Equal(0.3, FunVuls(0).Funcion.FVFisica.MDR(2), 9)
                        Assert.True(FunVuls(0).VistaPrevia.All(Function(i) i IsNot Nothing))
                        Assert.Equal(TipoAmenaza.Sismo, TimoAmenaza)
                        Assert.True(P.xpNavegar.Enabled And P.btGuardar.Enabled)
                    End Sub)
        ' A wind function cannot join an earthquake library: nothing is added and String100 is
        ' shown.
        Abrir(Funcion(d, "Techo", 0.001, TipoAmenaza.Viento))
        Programa.Ui(Sub()
                        Assert.Equal(1, FunVuls.Length)
                        Assert.Equal(MI.String100, P.tsslMensaje.Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Open_Library_File_Adds_Its_Functions_Of_The_Same_Hazard()
        Dim d = Carpeta()
        NuevaBiblioteca()
        Abrir(Funcion(d, "Muro", 0.0005))
        ' Of the four functions, Techo is wind and Muro is already loaded. So only Losa and Viga
        ' are added, hence the count of 2 in the message.
        Dim Lib1 = Biblioteca(d, Funcion(d, "Muro", 0.0005), Funcion(d, "Losa", 0.0008), Funcion(d, "Techo", 0.001, TipoAmenaza.Viento), Funcion(d, "Viga", 0.0009))
        Abrir(Lib1)
        Programa.Ui(Sub()
                        Assert.Equal({"Muro", "Losa", "Viga"}, FunVuls.Select(Function(f) f.Funcion.FileName))
                        ' Losa's MDR at 1000 is 1000 × 0.0008 = 0.8.
                        Assert.Equal(0.8, FunVuls(1).Funcion.FVFisica.MDR(3), 9)
                        Assert.True(FunVuls.All(Function(f) f.VistaPrevia(0) IsNot Nothing And f.VistaPrevia(1) IsNot Nothing))
                        ' The opened library becomes the current file, and the session is marked
                        ' changed.
                        Assert.Equal(Lib1, Archivo)
                        Assert.True(Cambios)
                        Assert.Equal(MI.String105 & 2 & MI.String106, P.tsslMensaje.Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Browse_Curves_Shows_Previews_And_Metadata_Of_The_Current_One()
        Dim d = Carpeta()
        NuevaBiblioteca()
        Abrir(Biblioteca(d, Funcion(d, "Muro", 0.0005), Funcion(d, "Losa", 0.0008), Funcion(d, "Viga", 0.0009)))
        Programa.Ui(Sub()
                        Programa.Clic(P.btSelFun)
                        ' The curve menu lists one item per function. Item 2 is the third curve,
                        ' as IndCurva is 0-based.
                        Assert.Equal(3, P.cmsMenuEmerg.Items.Count)
                        P.cmsMenuEmerg.Items(2).PerformClick()
                        P.cmsMenuEmerg.Close()
                        Assert.Equal(2, IndCurva)
                        Assert.Equal(MI.String43 & 3 & MI.String44 & 3 & "]", P.lbMensCurva.Text)
                        ' Next from the last curve wraps to 0, and two steps back go 0 → 2 → 1.
                        Programa.Clic(P.btSigCurva)
                        Assert.Equal(0, IndCurva)
                        Programa.Clic(P.btAntCurva)
                        Programa.Clic(P.btAntCurva)
                        Assert.Equal(1, IndCurva)
                        Dim Meta = CType(P.pgMetadatos.SelectedObject, MetaDATAVulner)
                        Assert.Equal({"Losa", "d_Losa", "ana"}, {Meta.Nombre, Meta.Descripcion, Meta.Creador})
                        ' The property grid's display name comes from the resource strings.
                        Assert.Equal(MI.String4, System.ComponentModel.TypeDescriptor.GetProperties(Meta)("Nombre").DisplayName)
                        P.rbVerFisica.Checked = True
                        ' The picture box switches between the physical (0) and human (1) previews
                        ' of the current curve.
                        Assert.True(Iguales(FunVuls(1).VistaPrevia(0), P.pbCurva.Image))
                        Assert.False(Iguales(FunVuls(1).VistaPrevia(1), P.pbCurva.Image))
                        P.rbVerHumana.Checked = True
                        Assert.True(Iguales(FunVuls(1).VistaPrevia(1), P.pbCurva.Image))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Save_Library_Writes_Each_Function_And_Opens_Again()
        Dim d = Carpeta(), Destino = Carpeta()
        NuevaBiblioteca()
        Abrir(Funcion(d, "Muro", 0.0005))
        NuevaFuncion("Nueva")
        Dim Vistos As New List(Of String)
        Dim Lib1 = Path.Combine(Destino, "mia.xml")
        ' Saving a library to disk answers one message with Yes.
        Durante(Sub() Programa.Clic(P.btGuardar), Una(Of frmGuardar)(Sub(f) Programa.Clic(f.lbBiblioDisco)), Dialogo(Lib1), Mensajes("Yes", Vistos))
        Assert.Single(Vistos)
        Assert.Equal(Lib1, Archivo)
        ' Each function is written beside the library. The new function's units part is not fixed
        ' by this test, hence the wildcard.
        Assert.True(File.Exists(Path.Combine(Destino, "S_Muro(Gal).fvu")))
        Assert.Single(Directory.GetFiles(Destino, "S_Nueva(*).fvu"))
        NuevaBiblioteca()
        Abrir(Lib1)
        Programa.Ui(Sub()
                        Assert.Equal({"Muro", "Nueva"}, FunVuls.Select(Function(f) f.Funcion.FileName))
                        ' Reopening restores the physical MDRs 0, 0.15, 0.3 and 0.5 of pendiente
                        ' 0.0005.
                        Assert.Equal({0, 0.15, 0.3, 0.5}, FunVuls(0).Funcion.FVFisica.MDR)
                        Assert.Equal("casa de madera", FunVuls(1).Funcion.Description)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Save_Edited_Function_As_Xml_Opens_Again_And_As_Text()
        Dim d = Carpeta()
        NuevaBiblioteca()
        Abrir(Funcion(d, "Muro", 0.0005))
        Programa.Ui(Sub() Programa.Clic(P.btOkCurva))
        Dim Xml = Path.Combine(d, "S_Copia(Gal).fvu"), Texto = Path.Combine(d, "muro.txt")
        Durante(Sub() Programa.Clic(P.btGuardar), Una(Of frmGuardar)(Sub(f) Programa.Clic(f.lbFunDisco)), Dialogo(Xml))
        Durante(Sub() Programa.Clic(P.btGuardar), Una(Of frmGuardar)(Sub(f) Programa.Clic(f.lbFunDisco)), Dialogo(Texto, 1))
        Assert.Equal({"Physical" & vbTab & "By_points" & vbTab & "4", "0" & vbTab & "0" & vbTab & "0"}, File.ReadAllLines(Texto).Skip(7).Take(2))
        NuevaBiblioteca()
        Abrir(Xml)
        Programa.Ui(Sub()
                        ' The name Copia comes from the file S_Copia(Gal).fvu.
                        Assert.Equal("Copia", FunVuls.Single().Funcion.FileName)
                        Assert.Equal({0, 0.15, 0.3, 0.5}, FunVuls(0).Funcion.FVFisica.MDR)
                        Assert.Equal({0, 0.25, 0.5}, FunVuls(0).Funcion.FVHumana.MDR)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Save_Library_Clears_The_Unsaved_Changes()
        NuevaBiblioteca()
        NuevaFuncion("Tapia")
        Assert.True(Cambios)
        Durante(Sub() Programa.Clic(P.btGuardar), Una(Of frmGuardar)(Sub(f) Programa.Clic(f.lbBiblioDisco)), Dialogo(Path.Combine(Carpeta(), "mia.xml")), Mensajes("Yes"))
        ' Saving the library clears the unsaved-changes flag that the new function set.
        Assert.False(Cambios)
    End Sub

    <Fact>
    Public Sub Save_Function_As_Text_Takes_The_Txt_Extension()
        Dim d = Carpeta()
        NuevaBiblioteca()
        NuevaFuncion("Tapia")
        ' The path has no extension, and the text filter adds .txt.
        Durante(Sub() Programa.Clic(P.btGuardar), Una(Of frmGuardar)(Sub(f) Programa.Clic(f.lbFunDisco)), Dialogo(Path.Combine(d, "tapia"), 1))
        Assert.True(File.Exists(Path.Combine(d, "tapia.txt")))
    End Sub

    <Fact>
    Public Sub Save_Function_As_Xml_Under_A_New_Name_Is_Then_Used_By_The_Library()
        Dim d = Carpeta(), Vistos As New List(Of String)
        NuevaBiblioteca()
        NuevaFuncion("Tapia")
        Dim Xml = Path.Combine(d, "S_TapiaReforzada(Gal).fvu")
        Durante(Sub() Programa.Clic(P.btGuardar), Una(Of frmGuardar)(Sub(f) Programa.Clic(f.lbFunDisco)), Dialogo(Xml))
        ' After the function was saved under a new name, saving the library shows no message, and
        ' the library refers to that file.
        Durante(Sub() Programa.Clic(P.btGuardar), Una(Of frmGuardar)(Sub(f) Programa.Clic(f.lbBiblioDisco)), Dialogo(Path.Combine(d, "mia.xml")), Mensajes("Yes", Vistos))
        Assert.Empty(Vistos)
        Assert.Contains("<FileName>S_TapiaReforzada(Gal).fvu</FileName>", File.ReadAllText(Path.Combine(d, "mia.xml")))
    End Sub
End Class
