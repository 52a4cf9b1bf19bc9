' A vulnerability library: structural-system name -> VulnerabilityItem; its file is the XmlSerializer document of VulnerabilidadCapraRW.
Imports System.Xml.Serialization
Imports WELTEZO.HazardGrid

Public Class VulnerabilidadCAPRA
    ''' <summary>
    ''' Empty after Clear; set by SetFileName, by Lee from the object it reads, and by ExportToXml
    ''' only once the file has been written.
    ''' </summary>
    Private mvarFileName As String = ""
    ''' <summary>
    ''' mvarClaves holds the names in order of first addition and drives the export order, while
    ''' mvarElementos gives the lookup; AddVulnerabilityElement keeps every name of one present in
    ''' the other.
    ''' </summary>
    Private mvarClaves As New List(Of String)
    Private mvarElementos As New Dictionary(Of String, VulnerabilityItem)

    Public Property [Abstract] As String = ""
    Public Property HazardType As TipoAmenaza

    Public ReadOnly Property FileName As String
        Get
            Return mvarFileName
        End Get
    End Property

    Public ReadOnly Property Claves As List(Of String)
        Get
            ' Hands out the internal list itself, not a copy; after Clear or Lee the field points
            ' to a new list, and a reference taken earlier no longer follows the library.
            Return mvarClaves
        End Get
    End Property

    Public Sub SetFileName(file As String)
        mvarFileName = file
    End Sub

    ''' <summary>False when the file is unreadable or one of its functions is; the readable functions are kept.</summary>
    Public Function Lee(file As String) As Boolean
        ' Emptied first, so a file that cannot be opened or deserialised leaves an empty library
        ' with no file name and returns False.
        Clear()
        Dim rw As VulnerabilidadCapraRW
        Try
            Using s As New System.IO.FileStream(file, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                rw = DirectCast(New XmlSerializer(GetType(VulnerabilidadCapraRW)).Deserialize(s), VulnerabilidadCapraRW)
            End Using
        Catch ex As Exception
            Return False
        End Try
        Dim errores As ArrayList = Nothing
        Dim leida As VulnerabilidadCAPRA = rw.ToVulnerabilidadCapra(file, errores)
        ' The read object's fields are taken over instead of replacing Me, so callers keep their
        ' reference; the name list and dictionary are adopted as they are.
        mvarFileName = leida.mvarFileName
        [Abstract] = leida.Abstract
        HazardType = leida.HazardType
        mvarClaves = leida.mvarClaves
        mvarElementos = leida.mvarElementos
        ' True only when the conversion reported no error.
        Return errores.Count = 0
    End Function

    ''' <summary>With relativo, a function file in the library's folder is written by its bare name.</summary>
    Public Sub ExportToXml(file As String, relativo As Boolean)
        Dim rw As New VulnerabilidadCapraRW
        rw.Abstract = [Abstract]
        rw.HazardType = HazardType
        For Each clave As String In mvarClaves
            Dim item As VulnerabilityItem = mvarElementos(clave)
            Dim nombre As String = item.FileName
            ' Example: library C:\lib\v.xml and function C:\lib\c1.xml share the folder C:\lib, so
            ' c1.xml is written; a function in another folder keeps its full path.
            If relativo AndAlso Carpeta(nombre) = Carpeta(file) Then nombre = nombre.Substring(nombre.LastIndexOfAny({"\"c, "/"c}) + 1)
            rw.StructuralSystems.Add(New StructuralItem With {.Name = clave, .FileName = nombre, .IntensityMeasure = item.IntensityMeasure})
        Next
        ' Overwrites any existing file, writing UTF-8 without a byte-order mark.
        Using s As New System.IO.StreamWriter(file, False, New System.Text.UTF8Encoding(False))
            Call New XmlSerializer(GetType(VulnerabilidadCapraRW)).Serialize(s, rw)
        End Using
        mvarFileName = file
    End Sub

    Private Shared Function Carpeta(file As String) As String
        ' With no separator LastIndexOfAny gives -1 and Max turns it into 0, so a bare name has
        ' the empty folder.
        Return file.Substring(0, Math.Max(0, file.LastIndexOfAny({"\"c, "/"c})))
    End Function

    Public Sub AddVulnerabilityElement(name As String, item As VulnerabilityItem)
        ' A repeated name replaces its item but keeps its original place in the order.
        If Not mvarElementos.ContainsKey(name) Then mvarClaves.Add(name)
        mvarElementos(name) = item
    End Sub

    Public Function GetElemento(name As String) As VulnerabilityItem
        Dim item As VulnerabilityItem = Nothing
        ' Nothing when the name is absent.
        mvarElementos.TryGetValue(name, item)
        Return item
    End Function

    Public Sub Clear()
        mvarFileName = ""
        ' New instances rather than emptying the old ones, so lists obtained earlier through
        ' Claves are left intact.
        mvarClaves = New List(Of String)
        mvarElementos = New Dictionary(Of String, VulnerabilityItem)
    End Sub
End Class
