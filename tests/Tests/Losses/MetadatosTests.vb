Imports System.Windows.Forms
Imports WELTEZO.MetadatosCAPRA

Public Class MetadatosTests
    Private Shared Function Ejemplo() As MetaDatosCAPRA
        ' The sample fills a multi-line abstract, an afternoon time with seconds, fractional
        ' bounds and two intensities, so each round trip has text, dates and numbers it could
        ' lose.
        Dim md As New MetaDatosCAPRA()
        md.Title = "Sismo Costa"
        md.Abstract = "linea 1" & vbNewLine & "linea 2"
        md.Organization = "ERN"
        md.IndividualName = "Ana"
        md.Url = "http://x/y"
        md.CreationDateNew = New Date(2021, 7, 25, 14, 30, 15)
        md.NorthBound = 12.5 : md.SouthBound = -3.25 : md.WestBound = -80 : md.EastBound = -70.125
        md.NumInt = 2
        ' NumInt agrees with the array length. The default property is indexed from 1, so md(1) is
        ' the element at 0.
        md.mvarIntensidades = {New MDIntensidades With {.Descripcion = "PGA", .Unidades = "gal", .id = 0}, New MDIntensidades With {.Descripcion = "Sa(1.0)", .Unidades = "gal", .id = 1}}
        Return md
    End Function

    Private Shared Sub Iguales(a As MetaDatosCAPRA, b As MetaDatosCAPRA)
        ' Every public non-array field is compared with Equals. Arrays are left to the next line,
        ' because Equals on arrays compares references.
        For Each f In GetType(MetaDatosCAPRA).GetFields().Where(Function(x) Not x.FieldType.IsArray)
            Assert.True(Equals(f.GetValue(a), f.GetValue(b)), f.Name & ": " & Convert.ToString(f.GetValue(b)))
        Next
        ' Intensities are compared by description and units only; their ids are not.
        Assert.Equal(a.mvarIntensidades.Select(Function(i) i.Descripcion & "|" & i.Unidades), b.mvarIntensidades.Select(Function(i) i.Descripcion & "|" & i.Unidades))
    End Sub

    <Fact>
    Public Sub Binary_RoundTrip_And_Old_Format()
        Dim md = Ejemplo()
        ' An intensity set through the default property replaces the one at its index.
        md(2) = New MDIntensidades With {.Descripcion = "Sa(0.5)", .Unidades = "cm/s2", .id = 1}
        ' Written where the afternoon reads "p. m." and read where it reads "PM".
        Dim Cultura = Threading.Thread.CurrentThread.CurrentCulture
        Dim ms As New MemoryStream()
        Dim leido As New MetaDatosCAPRA()
        ' The Finally puts the thread's culture back even when an assertion fails, so later tests
        ' keep theirs.
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
            Assert.True(md.escribirBinario(New BinaryWriter(ms)))
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            ms.Position = 0
            Assert.True(leido.leerBinario(New BinaryReader(ms)))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Cultura
        End Try
        ' The afternoon date written under es-ES must read back equal under en-US.
        Iguales(md, leido)
        Assert.Equal("Sa(0.5)|cm/s2", leido(2).Descripcion & "|" & leido(2).Unidades)
        ' LongitudEnBytes after reading matches the bytes the writer produced.
        Assert.Equal(ms.Length, leido.LongitudEnBytes)
        ' Old layout: no version tag, no intensities; it reads as one "Undefined" intensity.
        md.NumInt = 0
        md.mvarIntensidades = {}
        ms = New MemoryStream()
        md.escribirBinario(New BinaryWriter(ms))
        Dim viejo As New MemoryStream(ms.ToArray().Skip(11 + 4).ToArray())
        leido = New MetaDatosCAPRA()
        Assert.True(leido.leerBinario(New BinaryReader(viejo)))
        Assert.Equal("Sismo Costa", leido.Title)
        ' The reader then supplies a single intensity named "Undefined", reached as leido(1).
        Assert.Equal(1, leido.NumInt)
        Assert.Equal("Undefined", leido(1).Descripcion)
        ' A stream of just two bytes is rejected with False rather than an exception.
        Assert.False(New MetaDatosCAPRA().leerBinario(New BinaryReader(New MemoryStream({1, 65}))))
    End Sub

    <Fact>
    Public Sub Xml_RoundTrip()
        ' A fresh GUID-named folder keeps runs from meeting each other's files.
        Dim carpeta = Path.Combine(Path.GetTempPath(), "md_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        Dim archivo = Path.Combine(carpeta, "md.xml")
        Dim md = Ejemplo()
        md.ExportToXml(archivo)
        Iguales(md, MetaDatosCAPRA.ImportFromXml(archivo))
        ' A missing file yields Nothing.
        Assert.Null(MetaDatosCAPRA.ImportFromXml(Path.Combine(carpeta, "no.xml")))
    End Sub

    <Fact>
    Public Sub SuperClon_Is_Independent()
        Dim md = Ejemplo()
        ' The copy is deep: changing its title and one of its intensity objects leaves the
        ' original's untouched.
        Dim copia = md.SuperClon()
        Iguales(md, copia)
        copia.Title = "otro"
        copia.mvarIntensidades(0).Descripcion = "PGV"
        Assert.Equal("Sismo Costa", md.Title)
        Assert.Equal("PGA", md(1).Descripcion)
    End Sub

    <Fact>
    Public Sub Display_Shows_Fields_And_Ok_Applies_Edits()
        Dim md = Ejemplo()
        Dim vistos As New List(Of String)
        ' Display shows a modal form, so the test acts from Application.Idle, which fires while
        ' that form's message loop runs.
        Dim alAbrir As EventHandler =
            Sub(s, e)
                Dim frm = Application.OpenForms.OfType(Of frmDisplay)().FirstOrDefault()
                ' Idle may fire before the form is up, so the handler waits until the form is
                ' visible.
                If frm Is Nothing OrElse Not frm.Visible Then Return
                ' The handler is unhooked before acting, so it works on one showing only; it is
                ' hooked again for the second call.
                RemoveHandler Application.Idle, alAbrir
                Dim titulo = DirectCast(frm.Controls.Find("Title", True)(0), TextBox)
                vistos.Add(titulo.Text)
                vistos.Add(frm.Controls.Find("NorthBound", True)(0).Text)
                ' Row 1 of the grid is the second intensity, Sa(1.0).
                vistos.Add(CStr(DirectCast(frm.Controls.Find("Intensidades", True)(0), DataGridView).Rows(1).Cells(0).Value))
                vistos.Add(titulo.ReadOnly.ToString())
                titulo.Text &= "+"
                frm.Controls.Find("EastBound", True)(0).Text = "-71.5"
                ' Clicking the accept button is what lets Display return.
                DirectCast(frm.AcceptButton, Button).PerformClick()
            End Sub
        AddHandler Application.Idle, alAbrir
        ' In editable mode the title box is not read-only, and the accepted edits reach md.
        Assert.True(md.Display(True))
        Assert.Equal({"Sismo Costa", "12.5", "Sa(1.0)", "False"}, vistos)
        Assert.Equal("Sismo Costa+", md.Title)
        Assert.Equal(-71.5, md.EastBound)
        Assert.Equal(2, md.NumInt)
        Assert.Equal("gal", md(2).Unidades)

        vistos.Clear()
        AddHandler Application.Idle, alAbrir
        ' Read-only mode returns False and drops the appended "+", even though Accept was clicked.
        Assert.False(md.Display(False))
        Assert.Equal("True", vistos(3))
        Assert.Equal("Sismo Costa+", md.Title)
    End Sub
End Class
