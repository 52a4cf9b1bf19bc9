Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' Datos referentes al modelo de riesgo evaluado
''' </summary>
<Serializable(), XmlType(AnonymousType:=True), CLSCompliant(True), DesignerCategory("code"), _
 XmlRoot([Namespace]:="", IsNullable:=False), _
CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")> _
Public Class MetaDatosCAPRA

#Region "Definición de datos"

    Public MDVersion As String = "MDVersion2"

    Public Title As String
    Public CreationDateNew As Date
    Public Version As String
    Public Abstract As String
    Public IndividualName As String
    Public Organization As String
    Public PositionName As String
    Public Phone As String
    Public Fax As String
    Public Address As String
    Public City As String
    Public AdministrativeArea As String
    Public ZipCode As String
    Public Country As String
    Public Email As String
    Public KeyWord As String
    Public AccessConstrains As String
    Public UseConstrains As String
    Public Language As String
    Public CharacterSet As String

    Public NorthBound As Double
    Public SouthBound As Double
    Public WestBound As Double
    Public EastBound As Double
    Public Url As String

    Public NumInt As Integer

    <XmlArrayItem("MDIntensidades", IsNullable:=False)> _
    Public mvarIntensidades() As MDIntensidades

    ''' <summary>
    ''' Constructor por defecto
    ''' </summary>
    Public Sub New()
        Dim a As String = "-"
        NumInt = 0
        ReDim mvarIntensidades(NumInt - 1) ' a 0 al principio
        ' Especificamos la version y se la predeterminamos a MDVersion2
        Me.MDVersion = "MDVersion2"

        ' la fecha la dejamos a fecha de hoy, las demás cadenas las ponemos a "-" y la infinito a 1.0E+20

        Title = "AME file"
        CreationDateNew = Date.Now
        Version = "1.0"
        Abstract = "AME file created by program "
        IndividualName = " "
        Organization = My.Application.Info.CompanyName
        PositionName = "Put here the position of the author"
        Phone = a
        Fax = a
        Address = a
        City = a
        AdministrativeArea = a
        ZipCode = a
        Country = a
        Email = a
        KeyWord = a
        AccessConstrains = a
        UseConstrains = a
        Language = a
        CharacterSet = a
        NorthBound = -1.0E+20
        SouthBound = 1.0E+20
        WestBound = 1.0E+20
        EastBound = -1.0E+20
        Url = a

    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Vacia el contenido de una estructura de uso compartido, como su nombre indica.
    ''' </summary>
    Public Sub Clear()
        NumInt = 0
        ReDim mvarIntensidades(NumInt - 1) ' a 0 al principio

        Title = ""
        CreationDateNew = Date.Now
        Version = ""
        Abstract = ""
        IndividualName = ""
        Organization = ""
        PositionName = ""
        Phone = ""
        Fax = ""
        Address = ""
        City = ""
        AdministrativeArea = ""
        ZipCode = ""
        Country = ""
        Email = ""
        KeyWord = ""
        AccessConstrains = ""
        UseConstrains = ""
        Language = ""
        CharacterSet = ""
        NorthBound = 0.0
        SouthBound = 0.0
        WestBound = 0.0
        EastBound = 0.0
        Url = ""
    End Sub

    ''' <summary>
    ''' Carga el contenido de una estructura de uso compartido desde un fichero AME de metadatos
    ''' </summary>
    ''' <param name="binReader">Flujo binario abierto en formato *.AME</param>
    ''' <returns>True si pudo leer el archivo o False en caso contrario</returns>
    Public Function leerBinario(ByVal binReader As BinaryReader) As Boolean
        Try
            ' Para saber si es un archivo AME con el nuevo formato
            ' Leemos el inicio del metaDatos
            mvarByteInicial = binReader.BaseStream.Position
            Dim locTitle As String = binReader.ReadString
            If locTitle = "MDVersion2" Then
                ' Es una nueva versión de un metadatos
                ' Leemos todos los valores de intensidades
                NumInt = binReader.ReadInt32
                ReDim mvarIntensidades(NumInt - 1)
                For i As Integer = 0 To NumInt - 1
                    mvarIntensidades(i).Descripcion = binReader.ReadString
                    mvarIntensidades(i).Unidades = binReader.ReadString()
                    mvarIntensidades(i).id = i
                Next i
            Else
                NumInt = 1
                ReDim mvarIntensidades(0)
                mvarIntensidades(0).Descripcion = "Undefined"
                mvarIntensidades(0).Unidades = "Undefined"
                binReader.BaseStream.Position = mvarByteInicial
            End If
            Title = binReader.ReadString
            CreationDateNew = StringToDate(binReader.ReadString())
            Version = binReader.ReadString
            Abstract = binReader.ReadString
            IndividualName = binReader.ReadString
            Organization = binReader.ReadString
            PositionName = binReader.ReadString
            Phone = binReader.ReadString
            Fax = binReader.ReadString
            Address = binReader.ReadString
            City = binReader.ReadString
            AdministrativeArea = binReader.ReadString
            ZipCode = binReader.ReadString
            Country = binReader.ReadString
            Email = binReader.ReadString
            KeyWord = binReader.ReadString
            AccessConstrains = binReader.ReadString
            UseConstrains = binReader.ReadString
            Language = binReader.ReadString
            CharacterSet = binReader.ReadString
            NorthBound = binReader.ReadDouble
            SouthBound = binReader.ReadDouble
            WestBound = binReader.ReadDouble
            EastBound = binReader.ReadDouble
            Url = binReader.ReadString
            mvarByteFinal = binReader.BaseStream.Position

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Vuelca el contenido de una estructura de uso compartido en un fichero binario AME de metadatos
    ''' </summary>
    ''' <param name="binWriter">Flujo binario abierto en formato *.AME</param>
    ''' <returns>True si pudo escribir el archivo o False en caso contrario</returns>
    Public Function escribirBinario(ByVal binWriter As BinaryWriter) As Boolean
        Try
            ' Escribimos la versión y todos los valores de intensidades
            binWriter.Write(MDVersion)
            binWriter.Write(NumInt)
            For i As Integer = 0 To NumInt - 1
                binWriter.Write(mvarIntensidades(i).Descripcion)
                binWriter.Write(mvarIntensidades(i).Unidades)
            Next i
            binWriter.Write(Title)
            binWriter.Write(DateToString())
            binWriter.Write(Version)
            binWriter.Write(Abstract)
            binWriter.Write(IndividualName)
            binWriter.Write(Organization)
            binWriter.Write(PositionName)
            binWriter.Write(Phone)
            binWriter.Write(Fax)
            binWriter.Write(Address)
            binWriter.Write(City)
            binWriter.Write(AdministrativeArea)
            binWriter.Write(ZipCode)
            binWriter.Write(Country)
            binWriter.Write(Email)
            binWriter.Write(KeyWord)
            binWriter.Write(AccessConstrains)
            binWriter.Write(UseConstrains)
            binWriter.Write(Language)
            binWriter.Write(CharacterSet)
            binWriter.Write(NorthBound)
            binWriter.Write(SouthBound)
            binWriter.Write(WestBound)
            binWriter.Write(EastBound)
            binWriter.Write(Url)

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Vuelca el contenido de una estructura de uso compartido en un fichero de texto
    ''' </summary>
    ''' <param name="sw">Flujo de texto</param>
    ''' <returns>Siempre retorna nada</returns>
    Public Function EscribirTexto(ByVal sw As StreamWriter) As Boolean
        Dim locComment As String = "# : "
        Dim locNoComment As String = ""

        sw.WriteLine(IIf(Title.Length = 0, locComment, locNoComment).ToString + "Title" & " : " & Title)
        sw.WriteLine(IIf(DateToString.Length = 0, locComment, locNoComment).ToString + "CreationDate" & " : " & DateToString)
        sw.WriteLine(IIf(Version.Length = 0, locComment, locNoComment).ToString + "Version" & " : " & Version)
        sw.WriteLine(IIf(Abstract.Length = 0, locComment, locNoComment).ToString + "Abstract" & " : " & "Converted to AMETortuga. " + Abstract)
        sw.WriteLine(IIf(IndividualName.Length = 0, locComment, locNoComment).ToString + "IndividualName" & " : " & IndividualName)
        sw.WriteLine(IIf(Organization.Length = 0, locComment, locNoComment).ToString + "Organization" & " : " & Organization)
        sw.WriteLine(IIf(PositionName.Length = 0, locComment, locNoComment).ToString + "PositionName" & " : " & PositionName)
        sw.WriteLine(IIf(Phone.Length = 0, locComment, locNoComment).ToString + "Phone" & " : " & Phone)
        sw.WriteLine(IIf(Fax.Length = 0, locComment, locNoComment).ToString + "Fax" & " : " & Fax)
        sw.WriteLine(IIf(Address.Length = 0, locComment, locNoComment).ToString + "Address" & " : " & Address)
        sw.WriteLine(IIf(City.Length = 0, locComment, locNoComment).ToString + "City" & " : " & City)
        sw.WriteLine(IIf(AdministrativeArea.Length = 0, locComment, locNoComment).ToString + "AdministrativeArea" & " : " & AdministrativeArea)
        sw.WriteLine(IIf(ZipCode.Length = 0, locComment, locNoComment).ToString + "ZipCode" & " : " & ZipCode)
        sw.WriteLine(IIf(Country.Length = 0, locComment, locNoComment).ToString + "Country" & " : " & Country)
        sw.WriteLine(IIf(Email.Length = 0, locComment, locNoComment).ToString + "Email" & " : " & Email)
        sw.WriteLine(IIf(KeyWord.Length = 0, locComment, locNoComment).ToString + "KeyWord" & " : " & KeyWord)
        sw.WriteLine(IIf(AccessConstrains.Length = 0, locComment, locNoComment).ToString + "AccessConstrains" & " : " & AccessConstrains)
        sw.WriteLine(IIf(UseConstrains.Length = 0, locComment, locNoComment).ToString + "UseConstrains" & " : " & UseConstrains)
        sw.WriteLine(IIf(Language.Length = 0, locComment, locNoComment).ToString + "Language" & " : " & Language)
        sw.WriteLine(IIf(CharacterSet.Length = 0, locComment, locNoComment).ToString + "CharacterSet" & " : " & CharacterSet)
        sw.WriteLine("NorthBound : " & NorthBound)
        sw.WriteLine("SouthBound : " & SouthBound)
        sw.WriteLine("WestBound : " & WestBound)
        sw.WriteLine("EastBound : " & EastBound)
        sw.WriteLine(IIf(Url.Length = 0, locComment, locNoComment).ToString + "Url" & " : " & Url)

    End Function

    ''' <summary>
    ''' Permite que se muestre una ventana con los datos de la estructura
    ''' </summary>
    ''' <returns>True si se permitía editar y se aceptaron los cambios</returns>
    ''' <remarks>Los nuevos datos se copian en la estructura actual</remarks>
    Public Function Display(ByVal allowEdit As Boolean) As Boolean
        Dim frmDatos As New frmDisplay
        Try
            If Not allowEdit Then frmDatos.desHabilitarControles()

            ' Simplemente llamamos al método del formulario para que se muestre tal cual
            frmDatos.mostrarDatosFormulario(Me)
            frmDatos.ShowDialog()
            ' devolvemos el resultado
            If allowEdit And frmDatos.DialogResult = System.Windows.Forms.DialogResult.OK Then
                IgualaCon(frmDatos.locMetaDatos)
                ' Si se quiere editar y se ha pulsado OK se devuelve VERDADERO
                ' Por tanto ya está actualizado el valor.
                frmDatos.Dispose()
                Return True
            Else
                frmDatos.Dispose()
                Return False
            End If

        Catch ex As Exception
            frmDatos.Dispose()
            ' En caso de error se retorna falso y no se cambia la estructura que hubiera
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Permite obtener una copia profunda de la estructura de datos actual
    ''' </summary>
    ''' <returns>Una nueva estructura idéntica a la actual</returns>
    ''' <remarks>Método mejorado que permite una copia profunda de un objeto</remarks>
    Public Function SuperClon() As MetaDatosCAPRA
        Return CopiaProfunda.CopiaProfunda.SuperClon(Of MetaDatosCAPRA)(Me)
    End Function

    ''' <summary>
    ''' Iguala a otra estructura de uso compartido.
    ''' </summary>
    ''' <param name="newMD">Estructura recurso que posee los datos que se quieren copiar</param>
    ''' <remarks>Este método está obsoleto: debe emplearse el método superClon</remarks>
    <Obsolete("This method has been replaced by function SuperClon")> _
    Public Sub IgualaCon(ByVal newMD As MetaDatosCAPRA)

        NumInt = newMD.NumInt
        ReDim mvarIntensidades(NumInt - 1)
        For i As Integer = 0 To NumInt - 1
            mvarIntensidades(i).IgualaCon(newMD.mvarIntensidades(i))
        Next i


        Title = newMD.Title
        CreationDateNew = newMD.CreationDateNew
        Version = newMD.Version
        Abstract = newMD.Abstract
        IndividualName = newMD.IndividualName
        Organization = newMD.Organization
        PositionName = newMD.PositionName
        Phone = newMD.Phone
        Fax = newMD.Fax
        Address = newMD.Address
        City = newMD.City
        AdministrativeArea = newMD.AdministrativeArea
        ZipCode = newMD.ZipCode
        Country = newMD.Country
        Email = newMD.Email
        KeyWord = newMD.KeyWord
        AccessConstrains = newMD.AccessConstrains
        UseConstrains = newMD.UseConstrains
        Language = newMD.Language
        CharacterSet = newMD.CharacterSet

        NorthBound = newMD.NorthBound
        SouthBound = newMD.SouthBound
        WestBound = newMD.WestBound
        EastBound = newMD.EastBound
        Url = newMD.Url

    End Sub

    ''' <summary>
    ''' Pasa una cadena de caracteres a una fecha
    ''' </summary>
    Public Shared Function StringToDate(ByVal nuestraFecha As String) As Date
        Dim resultado As Boolean
        Dim fecha As Date
        resultado = Date.TryParseExact(nuestraFecha, "dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, fecha) OrElse Date.TryParse(nuestraFecha, fecha)
        If resultado Then
            Return fecha
        Else
            Return Date.Now
        End If
    End Function

    ''' <summary>
    ''' Función que devuelve la fecha con el formato adecuado para copiar 
    ''' </summary>
    Function DateToString() As String
        DateToString = CreationDateNew.ToString("dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture)
    End Function

    Default Public Property Intensidades(ByVal index As Integer) As MDIntensidades

        Get
            If index <= 0 Or index > mvarIntensidades.Length Then
                Return Nothing
            Else
                Return mvarIntensidades(index - 1)
            End If
        End Get
        Set(ByVal value As MDIntensidades)
            If index > 0 Then
                If index > mvarIntensidades.Length Then ReDim Preserve mvarIntensidades(index - 1)
                mvarIntensidades(index - 1).IgualaCon(value)
            End If
        End Set

    End Property
#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Devuelve el byte inicial de definición de la estructura
    ''' </summary>
    ''' <returns>El ByteInicial</returns>
    ''' <remarks>Empleado para una inserción/ modificación en frío</remarks>
    Public ReadOnly Property ByteInicial() As Long
        Get
            Return mvarByteInicial
        End Get
    End Property

    Public ReadOnly Property ByteFinal() As Long
        Get
            Return mvarByteFinal
        End Get
    End Property

    Public ReadOnly Property LongitudEnBytes() As Long
        Get
            Return mvarByteFinal - mvarByteInicial

        End Get
    End Property

    Private mvarByteInicial As Long = 0
    Private mvarByteFinal As Long = 0

#End Region

#Region "ExportImportXML"


    ''' <summary> Exports these metadata to an XML file.
    ''' </summary>
    ''' <param name="fileName"> The name of the file to be created.</param>
    Public Sub ExportToXml(ByVal fileName As String)
        Dim newXML As New XmlSerializer(GetType(WELTEZO.MetadatosCAPRA.MetaDatosCAPRA))
        Dim recordFile As New StreamWriter(fileName)
        newXML.Serialize(recordFile, Me)
        recordFile.Close()
    End Sub


    ''' <summary> Imports a XML into a MetaDatosCAPRA object.
    ''' </summary>
    ''' <param name="fileName"> The name of the file to be imported.</param>
    ''' <returns> A MetaDatosCAPRA object.</returns>
    Public Shared Function ImportFromXml(ByVal fileName As String) As WELTEZO.MetadatosCAPRA.MetaDatosCAPRA
        If IO.File.Exists(fileName) = False Then
            Return Nothing
        End If

        Dim recordFile As New StreamReader(fileName)
        Try
            Dim newXML As New XmlSerializer(GetType(WELTEZO.MetadatosCAPRA.MetaDatosCAPRA))
            Dim result As WELTEZO.MetadatosCAPRA.MetaDatosCAPRA
            result = CType(newXML.Deserialize(recordFile), WELTEZO.MetadatosCAPRA.MetaDatosCAPRA)
            result.Abstract = result.Abstract.Replace(Chr(10), vbNewLine)
            Return result
        Catch ex As Exception
            Return Nothing
        Finally
            recordFile.Close()
        End Try
    End Function

#End Region

End Class
