' Holds an XML configuration as a flat table of nodes, each linked to its parent by the parent
' node's hash code, with zero marking the top level. readXML fills the table through the recursive
' readBranch. writeXML rebuilds an indented UTF-8 file from it through WriteXMLBranch. getTxt
' turns it into Visual Basic statements that rebuild the same table through addKE. The writers
' scan entries by key from 1 to Count, so keys must stay contiguous, and they share the
' alreadyWrite flag on leaves.
Option Explicit On

Imports System.Xml
Imports System.IO
Imports System.Text

Public Class xmlRW
    ''' <summary>
    ''' Keys are consecutive integers from 1 and values are dato nodes; readXML and clearMap are
    ''' what empty it.
    ''' </summary>
    Dim map As New Hashtable
    ''' <summary>
    ''' Returns an empty string on success and a message when the file does not exist; errors while
    ''' reading are rethrown.
    ''' </summary>
    Public Function readXML(ByVal archivo As String) As String
        map.Clear()
        ' An empty name means Config.xml in the current directory, and a name without the
        ' extension gets it appended, so "datos" becomes "datos.xml".
        If archivo = "" Then archivo = IO.Directory.GetCurrentDirectory & "\Config.xml"
        If IO.Path.GetFullPath(archivo) = "" Then archivo = IO.Directory.GetCurrentDirectory & "\" & archivo
        If archivo.EndsWith(".xml") = False Then archivo = archivo & ".xml"
        Try
            If File.Exists(archivo) Then

                Dim leer As New XmlTextReader(archivo)
                Try
                ' With no resolver the reader does not fetch external DTDs or entities.
                leer.XmlResolver = Nothing
                readBranch(leer, 0, "")

                Finally
                    leer.Close()
                End Try

            Else
                Return "El archivo no existe"
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Each start tag is held in name, letra and vacio until the next node shows whether it holds
    ''' text, children or nothing. For &lt;a&gt;&lt;b&gt;1&lt;/b&gt;&lt;/a&gt; read under parent 0,
    ''' the &lt;b&gt; start makes a a container with parent 0. The recursive call gets a's hash, and
    ''' the text 1 becomes leaf b under it.
    ''' </summary>
    Public Sub readBranch(ByVal reader As XmlTextReader, ByVal parent As Integer, ByVal parentName As String)
        Dim letra As Boolean
        Dim name As String = ""
        Dim vacio As Boolean
        Dim DatoK As dato
        Dim DatoP As dato
        If reader.NodeType = XmlNodeType.Element Then
            letra = True
            vacio = reader.IsEmptyElement
            name = reader.Name
        End If
        While Reader.Read()

            If Reader.NodeType = XmlNodeType.Element Then
                If letra = True And vacio = False Then
                    ' An element that follows a start tag directly is that tag's first child.
                    DatoP = New dato
                    DatoP.hasChilds = True
                    DatoP.key = name
                    DatoP.parent = parent
                    ' Count + 1 keeps keys contiguous for the index scans in WriteXMLBranch and
                    ' getTxt.
                    map.Add(map.Count + 1, DatoP)
                    readBranch(reader, DatoP.GetHashCode, DatoP.key)
                    letra = False
                    Continue While
                End If
                letra = True
                vacio = Reader.IsEmptyElement
                name = Reader.Name
            ElseIf Reader.NodeType = System.Xml.XmlNodeType.Text Or Reader.NodeType = System.Xml.XmlNodeType.CDATA Then
                letra = False
                DatoK = New dato
                DatoK.valor = Reader.Value
                DatoK.key = name
                DatoK.parent = parent
                map.Add(map.Count + 1, DatoK)
                name = ""
            ElseIf Reader.NodeType = System.Xml.XmlNodeType.Whitespace And letra = True Then


                ' Whitespace right after a start tag, as in indented files, means the element
                ' either holds children or is self-closing; a self-closing one becomes a childless
                ' entry with no value and is not descended into.
                DatoP = New dato
                DatoP.hasChilds = IIf(vacio, False, True)
                DatoP.key = name
                DatoP.parent = parent
                map.Add(map.Count + 1, DatoP)

                If vacio = False Then
                    readBranch(reader, DatoP.GetHashCode, DatoP.key)
                End If
                letra = False

            ElseIf Reader.NodeType = XmlNodeType.EndElement Then
                ' An element closed with no content is kept like an empty element.
                If letra Then vacio = True
                ' Returning at the parent's end tag hands the reader back to the caller's loop
                ' just past that tag.
                If Reader.Name.Equals(parentName) Then
                    Exit Sub
                End If
            End If
        End While
    End Sub
    ''' <summary>
    ''' Deletes any existing file first, then resets every alreadyWrite flag so leaves emitted by an
    ''' earlier call or by getTxt are written again.
    ''' </summary>
    Public Sub writeXML(ByVal archivo As String)
        Dim raizid As String = "WELTEZO"
        If archivo = "" Then archivo = IO.Directory.GetCurrentDirectory & "\Config.xml"
        If IO.Path.GetFullPath(archivo) = "" Then archivo = IO.Directory.GetCurrentDirectory & "\" & archivo
        If archivo.EndsWith(".xml") = False Then archivo = archivo & ".xml"
        Try
            If File.Exists(archivo) Then
                Kill(archivo)
            End If
            Dim Codificador = System.Text.Encoding.UTF8
            Dim i As Integer = 0
            Dim escritor As New XmlTextWriter(archivo, Codificador)
            Try
            For Each DE As DictionaryEntry In map
                CType(DE.Value, dato).alreadyWrite = False
            Next
            escritor.Formatting = Formatting.Indented
            escritor.WriteStartDocument()

            ' Each pass starts from the top level (parent 0) and returns how many entries it
            ' wrote; passes repeat until the total reaches the number of entries.
            While i < map.Count
                i = i + WriteXMLBranch(escritor, 0)
            End While


            escritor.WriteEndDocument()

            escritor.Flush()
            Finally
                escritor.Close()
            End Try
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Containers whose parent is hash open an element and recurse with their own hash, and leaves
    ''' become text elements once. Returns the count of entries written, children included.
    ''' </summary>
    Private Function WriteXMLBranch(ByVal writer As XmlTextWriter, ByVal hash As Integer) As Integer
        Dim totalwriter As Integer = 0
        Dim totalDato As Integer = map.Count
        For index = 1 To totalDato
            With CType(map(index), dato)
                If .parent = hash Then
                    If .hasChilds = True Then
                        Debug.Print(.key)
                        writer.WriteStartElement(.key)
                        totalwriter += 1
                        totalwriter += WriteXMLBranch(writer, .GetHashCode)
                        writer.WriteEndElement()
                    Else
                        ' alreadyWrite is cleared at the start of writeXML; a getTxt after it on
                        ' the same map skips these leaves.
                        If .alreadyWrite = False Then
                            .alreadyWrite = True
                            WriteCHildXML(writer, .key, .valor)
                            totalwriter += 1
                        End If
                    End If
                End If
            End With
        Next
        Return totalwriter
    End Function
    ''' <summary>
    ''' For a container A holding leaf B with value x, getTxt(0, "0") yields Dim A as Integer =
    ''' xml.addKE("A","",0,True) and then xml.addKE("B","x",A). The variable named after each
    ''' container carries its hash into its children's calls. Leaves are marked written, so a second
    ''' call omits them.
    ''' </summary>
    Public Function getTxt(ByVal hash As Integer, ByVal parentName As String) As String
        Dim txt As String = ""

        Dim totalDato As Integer = map.Count
        For index = 1 To totalDato
            With CType(map(index), dato)
                If .parent = hash Then
                    If .hasChilds = True Then
                        txt = txt & "Dim " & .key & " as Integer = "
                        txt += "xml.addKE(""" & .key & """,""""," & parentName & ",True)" & vbCrLf
                        txt = txt & getTxt(.GetHashCode, .key)
                    Else
                        If .alreadyWrite = False Then
                            .alreadyWrite = True
                            txt += ("xml.addKE(""" & .key & """" & "," & """" & .valor & """" & "," & parentName & ")") & vbCrLf
                        End If
                    End If
                End If
            End With
        Next
        Return txt
    End Function
    Private Sub WriteCHildXML(ByVal writer As XmlTextWriter, ByVal etiqueta As String, ByVal info As String)
        writer.WriteStartElement(etiqueta)
        writer.WriteString(info)
        writer.WriteEndElement()
    End Sub
    Public Sub addKE(ByVal value As dato)
        ' The index scans assume keys 1 to Count with no gaps.
        Dim keyed As Integer = map.Count + 1
        map.Add(keyed, value)
    End Sub
    Public Function addKE(ByVal Nombre As String, ByVal valor As String, ByVal parent As Integer, Optional ByVal hasChilds As Boolean = False) As Integer
        Dim Nuevo As New dato
        Nuevo.key = Nombre
        Nuevo.valor = valor
        Nuevo.parent = parent
        Nuevo.hasChilds = hasChilds
        addKE(Nuevo)
        ' Children pass this hash as their parent to be linked under this node.
        Return Nuevo.GetHashCode
    End Function
    ''' <summary>
    ''' Searches every branch. When several entries share the key, Hashtable enumeration order
    ''' decides which one is returned. Returns an empty string when none match.
    ''' </summary>
    Public Function getValue(ByVal key As String) As String

        For Each DE As DictionaryEntry In map
            Dim dato As dato = CType(DE.Value, dato)
            If dato.key.Equals(key) Then
                Return dato.valor
            End If
        Next
        Return ""
    End Function
    Public Sub clearMap()
        map.Clear()
    End Sub
    ''' <summary>
    ''' key is the tag name, valor the text of a leaf, parent the containing node's hash or 0, and
    ''' hasChilds marks a container.
    ''' </summary>
    Public Class dato
        Public key As String
        Public valor As Object
        Public parent As Integer = 0
        Public hasChilds As Boolean = False
        Public alreadyWrite As Boolean = False
    End Class
End Class
