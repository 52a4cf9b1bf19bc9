Imports WELTEZO.Herramientas

Public Class HerramientasTests
    <Fact>
    Public Sub Fecha_RoundTrip_And_BadDate()
        Dim d As New Date(987, 3, 5)
        ' FechaToString gives day/month/year with a four-digit, zero-padded year: 5 March 987
        ' becomes "05/03/0987".
        Assert.Equal("05/03/0987", CHerramientas.FechaToString(d))
        Assert.Equal(d, CHerramientas.StringToDate(CHerramientas.FechaToString(d)))
        ' A day that does not exist in its month is rejected with a Win32Exception rather than
        ' rolled over into the next month.
        Dim ex = Assert.Throws(Of System.ComponentModel.Win32Exception)(Function() CHerramientas.StringToDate("31/02/2020"))
        Assert.StartsWith("9007 ", ex.Message)
    End Sub

    <Fact>
    Public Sub XmlRW_Writes_And_Reads_Nested_Map()
        ' A Guid in the name keeps runs from sharing or clobbering a file.
        Dim archivo = Path.Combine(Path.GetTempPath(), "xmlrw_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim xml As New xmlRW()
        ' Each addKE returns a handle that later calls use as parent; 0 is the parent of the root,
        ' and True is passed for nodes that get children.
        Dim raiz = xml.addKE("Config", "", 0, True)
        Dim db = xml.addKE("Db", "", raiz, True)
        xml.addKE("Servidor", "127.0.0.1", db)
        xml.addKE("Idioma", "es", raiz)
        xml.writeXML(archivo)
        Dim leido As New xmlRW()
        ' readXML returns "" on success and "El archivo no existe" for a missing file. getValue
        ' finds a leaf by its name under nested branches and gives "" for an unknown name.
        Assert.Equal("", leido.readXML(archivo))
        Assert.Equal("127.0.0.1", leido.getValue("Servidor"))
        Assert.Equal("es", leido.getValue("Idioma"))
        Assert.Equal("", leido.getValue("NoExiste"))
        Assert.Equal("El archivo no existe", leido.readXML(archivo & ".no"))
        File.Delete(archivo)
    End Sub

    <Fact>
    Public Sub XmlRW_Reads_And_Writes_Empty_Value()
        Dim archivo = Path.Combine(Path.GetTempPath(), "xmlrw_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim xml As New xmlRW()
        xml.addKE("Vacio", "", xml.addKE("Config", "", 0, True))
        xml.writeXML(archivo)
        Dim leido As New xmlRW()
        leido.readXML(archivo)
        Assert.Equal("", leido.getValue("Vacio"))
        ' Rewriting what was read must keep the empty leaf, written as a self-closing element.
        leido.writeXML(archivo)
        Assert.Contains("<Vacio />", File.ReadAllText(archivo))
        File.Delete(archivo)
    End Sub

    <Fact>
    Public Sub XmlRW_Reads_Element_Without_Content_As_Empty_Leaf()
        Dim archivo = Path.Combine(Path.GetTempPath(), "xmlrw_" & Guid.NewGuid().ToString("N") & ".xml")
        ' A hand-written file with an explicit empty open/close pair must read as an empty leaf,
        ' and it is written back in the self-closing form.
        File.WriteAllText(archivo, "<Config>" & vbLf & "  <Vacio></Vacio>" & vbLf & "  <Idioma>es</Idioma>" & vbLf & "</Config>")
        Dim leido As New xmlRW()
        leido.readXML(archivo)
        leido.writeXML(archivo)
        Assert.Contains("<Vacio />", File.ReadAllText(archivo))
        File.Delete(archivo)
    End Sub
End Class
