Imports System.Xml
Imports System.Text
Imports Microsoft.VisualBasic

''' <summary>
''' Holds configuration as a flat Hashtable of dato entries keyed 1 to Count. Nesting is expressed
''' only through each entry's parent field.
''' </summary>
Public Class xmlRW

    ''' <summary>
    ''' parent holds the GetHashCode of the parent dato, or 0 at top level, and hasChilds marks a
    ''' branch. alreadyWrite is set by WriteXMLBranch or getTxt; writeXML clears it before writing,
    ''' but a later getTxt omits that leaf.
    ''' </summary>
    Public Class dato
        Public key As String
        Public valor As Object
        Public parent As Integer = 0
        Public hasChilds As Boolean = False
        Public alreadyWrite As Boolean = False
    End Class

    ''Mapa donde leeremos las llaves
    Private map As Hashtable

    ''Constructor 
    Public Sub New()
        ''Iniciamos el mapa 
        map = New Hashtable
    End Sub

    ''Lee el xml y lo carga en un mapa
    Public Function readXML(ByVal archivo As String) As String
        ''Limpiamos el mapa
        map.Clear()

        ''Verificamos que exista el archivo
        If archivo = "" Then
            ' An empty name means Config.xml in the current directory.
            archivo = System.IO.Directory.GetCurrentDirectory & "\Config.xml"
        End If

        If System.IO.Path.GetFullPath(archivo) = "" Then
            archivo = System.IO.Directory.GetCurrentDirectory & "\" & archivo
        End If

        ''Le agregamos la extencion del archivo 
        If archivo.EndsWith(".xml") = False Then
            ' EndsWith is case-sensitive, so "app.XML" becomes "app.XML.xml".
            archivo = archivo + ".xml"
        End If

        ''Verificamos que exista el archivo
        Try
            ' Returns "" on success or a message when the file is missing; any other error is
            ' rethrown.
            If System.IO.File.Exists(archivo) Then
                ''lo abrimos como lector de xmls
                Dim reader As New XmlTextReader(archivo)
                Try
                ''No resolvemos entidades externas
                reader.XmlResolver = Nothing

                ''Empezamos la lectura
                readBranch(reader, 0, "")
                Finally
                ''Cerramos el documento
                reader.Close()
                End Try
            Else
                ''Regresamos el error.
                Return "El archivo no existe"
            End If
        Catch e As Exception
            Throw e
        End Try


        Return ""
    End Function

    ''Lee una rama y la manda escribir
    Public Sub readBranch( _
            ByVal reader As XmlTextReader, ByVal parent As Integer, ByVal parentName As String)
        ''Tenemos un nuevo miembro de la rama
        Dim isEmpty As Boolean
        ' reading is True between a start tag and its first text, whitespace or child element.
        Dim reading As Boolean
        Dim chDesc As String = ""
        If reader.NodeType = XmlNodeType.Element Then
            reading = True
            isEmpty = reader.IsEmptyElement
            chDesc = reader.Name
        End If

        ''Leemos el arbol
        While reader.Read

            ''Vemos donde andamos
            If reader.NodeType = XmlNodeType.Element Then
                If reading And Not isEmpty Then
                    ' An element that follows a start tag directly is that tag's first child.
                    Dim padre As New dato
                    padre.hasChilds = True
                    padre.valor = ""
                    padre.key = chDesc
                    padre.parent = parent
                    map.Add(map.Count + 1, padre)
                    readBranch(reader, padre.GetHashCode, padre.key)
                    reading = False
                    Continue While
                End If
                ''en la primer rama, dependiendo de lo que tengamos puede ser un dato o
                ''otra rama 
                reading = True
                ' A branch is recognized when whitespace or a child element follows its start
                ' tag. XmlTextReader reports whitespace nodes by default.
                isEmpty = reader.IsEmptyElement
                chDesc = reader.Name
            ElseIf reader.NodeType = XmlNodeType.Text Or reader.NodeType = XmlNodeType.CDATA Then
                ''Tenemos un dato 
                reading = False

                ''Creamos el dato
                Dim dato As New dato
                ' Attributes and comments are never stored.
                dato.valor = reader.Value
                ' The key is the most recent element name. chDesc is cleared afterwards, so
                ' further text in the same element gets an empty key.
                dato.key = chDesc
                dato.parent = parent

                ''Lo agregamos
                map.Add(map.Count + 1, dato)

                '' Limpiamos
                chDesc = ""
            ElseIf reader.NodeType = XmlNodeType.Whitespace And reading = True Then
                ''es otra rama, creamos el dato y la agregamos al mapa
                Dim nuevo As New dato
                ' An empty element such as <a/> becomes an entry with no children and value "".
                nuevo.hasChilds = IIf(isEmpty, False, True)
                nuevo.valor = ""
                nuevo.key = chDesc
                nuevo.parent = parent

                ''Lo agregamos
                map.Add(map.Count + 1, nuevo)

                ''Revisamos si tiene hijos
                If Not isEmpty Then
                    ' Children link to this entry by its GetHashCode. The recursive call returns
                    ' at the end tag whose name matches this key.
                    readBranch(reader, nuevo.GetHashCode, nuevo.key)
                End If

                ''terminamos de leer 
                reading = False
            ElseIf reader.NodeType = XmlNodeType.EndElement Then
                ' An element closed with no content is kept like an empty element.
                If reading Then isEmpty = True
                ''Verificamos que cerrar que no cerremos una rama anterior
                If reader.Name.Equals(parentName) Then
                    ''Si cerramos la rama ya nos salimos del ciclo
                    Exit While
                End If
            End If
        End While
    End Sub


    ''Escribe un xml con los datos del mapa
    Public Sub writeXML(ByVal archivo As String)
        ''Colocamos el nombre del modulo como elemento principal
        Dim cont As Integer = 0
        Dim name As String = "WELTEZO"

        ''Verificamos que exista el archivo
        If archivo = "" Then
            archivo = System.IO.Directory.GetCurrentDirectory & "\Config.xml"
        End If

        If System.IO.Path.GetFullPath(archivo) = "" Then
            archivo = System.IO.Directory.GetCurrentDirectory & "\" & archivo
        End If

        ''Le agregamos la extencion del archivo 
        If archivo.EndsWith(".xml") = False Then
            archivo = archivo + ".xml"
        End If

        ''Verificamos que exista el archivo
        Try
            If System.IO.File.Exists(archivo) Then
                ''Lo borramos
                Kill(archivo)
            End If

            ''Comienza a escrbir todo en el archivo
            Dim codificacion As System.Text.Encoding = System.Text.Encoding.UTF8

            cont = 0
            ' Leaves marked by an earlier writeXML or getTxt are written again.
            For Each entrada As DictionaryEntry In map
                Dim marcado As dato = DirectCast(entrada.Value, dato)
                marcado.alreadyWrite = False
            Next
            ''Lo abrimos como escritor de xmls
            Dim writer As New XmlTextWriter(archivo, codificacion)
            Try

            '' Indicamos que nuestro xml será editado por el ser humano usado sangria
            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()

            ''Escribimos las llaves en el arbol
            While cont < map.Count
                ' The loop ends only when the written count reaches map.Count. Every entry must
                ' therefore chain up to parent 0;
                ' otherwise each pass adds 0 and the loop never exits. XmlTextWriter accepts one
                ' root element only, so the map should hold a single top-level branch.
                cont = cont + WriteXMLBranch(writer, 0)
            End While

            ''Guardamos el xml
            writer.WriteEndDocument()
            writer.Flush()

            Finally
            ''Cerramos el archivo
            writer.Close()
            End Try

        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''Escribe una rama de xml en el arbol
    Private Function WriteXMLBranch(ByVal writer As XmlTextWriter, ByVal hash As Integer) As Integer
        ''Variable donde regresamos el numero de nodos escritos en esta rama
        Dim escritos As Integer = 0

        ''Iteramos para buscar los que tengan el mismo parent 
        For i As Integer = 1 To map.Count
            ''Tomamos el elemento 
            Dim dato As dato = map(i)

            ''Vemos si es igual la llave,
            If dato.parent = hash Then
                ' Branches are written every time they are reached; only leaves are guarded by
                ' alreadyWrite.
                If dato.hasChilds Then
                    Debug.Print(dato.key)
                    ''Escribimos la etiqueta y el parametro
                    ''Colocamos el xml Tag
                    writer.WriteStartElement(dato.key)

                    ''Le indicamos que ya guardamos un nodo
                    escritos = escritos + 1

                    ''Recorremos de manera recursiva los que le siguen
                    escritos += WriteXMLBranch(writer, dato.GetHashCode)

                    ''Cerramos la etiqueta de datos
                    writer.WriteEndElement()
                Else
                    If dato.alreadyWrite = False Then
                        ''es dato, lo escribimos si no lo hemos hecho 
                        dato.alreadyWrite = True
                        WriteCHildXML(writer, dato.key, dato.valor.ToString)
                        escritos = escritos + 1
                    End If
                End If
            End If
        Next


        ' Counts the nodes of this branch plus all of its descendants.
        Return escritos
    End Function

    ''' <summary>
    ''' Generates VB source that rebuilds the tree through addKE. Each branch becomes a variable
    ''' named after its key, so keys must be valid identifiers, and parentName is inserted as
    ''' written; top level expects a text such as "0". For example, branch Db under Root gives Dim
    ''' Db as Integer = xml.addKE("Db","",Root,True). Leaves are marked written here too, so a later
    ''' getTxt skips them.
    ''' </summary>
    Public Function getTxt(ByVal hash As Integer, ByVal parentName As String) As String
        Dim salida As String = ""

        ''Iteramos para buscar los que tengan el mismo parent 
        For i As Integer = 1 To map.Count
            ''Tomamos el elemento 
            Dim dato As dato = map(i)

            ''Vemos si es igual la llave,
            If dato.parent = hash Then
                If dato.hasChilds Then
                    salida = salida & "Dim " & dato.key & " as Integer = "
                    salida = salida & "xml.addKE(""" & dato.key & """," & """"","
                    salida = salida & parentName & ",True)" & vbNewLine

                    ''Recorremos de manera recursiva los que le siguen
                    salida = salida & getTxt(dato.GetHashCode, dato.key)
                Else
                    If dato.alreadyWrite = False Then
                        ''es dato, lo escribimos si no lo hemos hecho 
                        dato.alreadyWrite = True
                        salida = salida & "xml.addKE(""" & dato.key & """,""" & dato.valor.ToString
                        salida = salida & """," & parentName & ")" & vbNewLine
                    End If
                End If
            End If
        Next

        Return salida
    End Function

    ''Saca el contenido de un dato con sus lllaves
    Private Sub WriteCHildXML( _
        ByVal writer As XmlTextWriter, ByVal etiqueta As String, ByVal info As String)
        ''Agregamos  la etiqueta
        writer.WriteStartElement(etiqueta)
        writer.WriteString(info)
        writer.WriteEndElement()
    End Sub

    ''Agregamos un elemento al mapa
    Public Sub addKE(ByVal value As dato)
        ' Keys stay contiguous from 1 because entries are only appended with Count + 1 or cleared
        ' together. WriteXMLBranch and getTxt index map(1..Count) and depend on that.
        Dim hash As Integer = map.Count + 1
        map.Add(hash, value)
    End Sub

    ''Agregamos elementos directos
    Public Function addKE( _
            ByVal Nombre As String, ByVal valor As String, ByVal parent As Integer, Optional ByVal hasChilds As Boolean = False) As Integer
        ''Camos un nuevo elemento
        Dim ele As New dato
        ele.key = Nombre
        ele.valor = valor
        ele.parent = parent
        ele.hasChilds = hasChilds

        ''Guardamos el elemento
        addKE(ele)

        ' Children pass the returned hash as their parent.
        Return ele.GetHashCode
    End Function

    ''saca el contenido de una llave
    Public Function getValue(ByVal key As String) As String
        Dim item As DictionaryEntry
        Dim result As dato

        ''Iteramos para buscar
        For Each item In map
            ''Convertimos el dato 
            result = item.Value

            ' Comparison is case-sensitive, and Hashtable order is unspecified, so a key repeated
            ' in several branches may return any of them. A missing key gives "", the same as an
            ' empty value.
            If result.key.Equals(key) Then
                ''Lo regresamos
                Return result.valor.ToString
            End If
        Next

        ''no lo encontramos 
        Return ""
    End Function
    ''Limpia el mapa 
    Public Sub clearMap()
        map.Clear()
    End Sub

End Class
