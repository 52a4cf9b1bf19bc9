Option Explicit On 
Option Strict On

Imports System.IO
Imports System.Net.IPAddress
Imports WELTEZO.CopiaProfunda
Imports Crisis.Geometry
Imports WELTEZO.FileTypes.Enumeraciones

''' <summary>
''' Clase abstracta que facilita el trabajo con archivos Shape ESRI en formato
''' vectorial (no ráster) y con las tablas de atributos en formato dBase III 
''' asociadas a ellos
''' </summary>
<System.Serializable(), CLSCompliant(True)> Public Class Shape
#Region "Variables"
    'Estructura de encabezado de cada archivo
    Private HeaderSHP As New SHPHeader(0)
    Private HeaderSHX As New SHPHeader(0)
    Private HeaderDBF As New DBFHeader()
    'Estructura de campos de un archivo DBF
    Private Campos() As DBFFieldDescriptor
    'Estructura conteniendo el puntero a la ubicación de cada registro
    'en orden secuencial en el archivo SHP
    Private Pointer As New Hashtable()
    'Archivos asociados
    Private fsSHP As FileStream, fsSHX As FileStream, fsDBF As FileStream
    'Base de los nombres de archivo
    Private BaseFile As String
    'Número del registro seleccionado para lectura
    Private mvarCurrentRecord As Integer
    Private mvarRecordSHP As ShapeRecord
    Private mvarRecordDBF As DBFRecord
    'Modo de apertura del conjunto Shape
    Private OpenMode As OpenMode
    'Contendrá un índice de campos disponibles por nombre de campo
    Private mvarIndex As New Hashtable()
#End Region

    ''' <summary>
    ''' Evento lanzado cada vez que se produce un avance en el procesamiento. avance
    ''' representa el porcentaje de avance
    ''' </summary>
    ''' <param name="avanceEnPorc"></param>
    ''' <remarks></remarks>
    Public Shared Event Avance(ByVal avanceEnPorc As Double)

    Public Enum nCrisisShp
        POLYGON = 5
        POLYGON25D = 15
        POLYGONM = 25
    End Enum

    ''' <summary>
    ''' No file is open until OpenRead, OpenReadWrite or OpenCreate is called. Until then
    ''' NumCampos is 0.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' El nombre base del archivo, sin extensiones y sin indicación del directorio
    ''' de colocación de los archivos.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileName() As String
        Get
            Return BaseFile
        End Get
    End Property

    ''' <summary>
    ''' Características del campo en la posición index
    ''' </summary>
    ''' <param name="index">Indice del campo (>0 y menor o igual que el número de campos)</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Nunca asignable</remarks>
    Default Public ReadOnly Property Field(ByVal index As Integer) As DBFFieldDescriptor
        Get
            ' Field numbers are 1-based, and an out-of-range number returns Nothing instead of
            ' throwing.
            If index <= Me.NumCampos And index >= 1 Then
                Return Campos(index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Tipo de Shape asociado al archivo
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShapeType() As Integer
        Get
            Return HeaderSHP.ShapeType
        End Get
    End Property

    ''' <summary>
    ''' Último registro leído del SHP
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>La lectura del registro modificado en esta clase Shape
    ''' no modificaría el valor de esta propiedad</remarks>
    Public ReadOnly Property RecordSHP() As ShapeRecord
        Get
            ' Every LeeRecordSHP reads into this same object, so a reference taken earlier
            ' shows later reads.
            Return mvarRecordSHP
        End Get
    End Property

    ''' <summary>
    ''' Último registro leído del BD
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>La lectura del registro modificado en esta clase Shape
    ''' no modificaría el valor de esta propiedad</remarks>
    Public ReadOnly Property RecordDBF() As DBFRecord
        Get
            ' LeeRecordDBF refills this object, and ReplaceCurrentDBFRecord replaces it with
            ' the record passed in.
            Return mvarRecordDBF
        End Get
    End Property

    ''' <summary>
    ''' Longitud de cada registro DBF
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>El permitido es el máximo valor que se puede expresar
    ''' en dos bytes (32767)</remarks>
    Public ReadOnly Property RecordLength() As Integer
        Get
            ' The length includes the deletion-flag byte.
            Return HeaderDBF.RecordLength
        End Get
    End Property

    ''' <summary>
    ''' Número del registro actual</summary>
    ''' <remarks>Sólo lectura. Se cambia con las lecturas y con las llamadas a AddRecord</remarks>
    Public ReadOnly Property CurrentRecord() As Integer
        Get
            Return mvarCurrentRecord
        End Get
    End Property

    ''' <summary>
    ''' Númedo de campos por registro
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumCampos() As Integer
        Get
            If Campos Is Nothing Then
                Return 0
            Else
                ' Slot 0 is unused, so UBound equals the field count.
                Return UBound(Campos)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Número total de registros según el archivo DBF
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumRecords() As Integer
        Get
            ' On open, this count must equal the number of SHX entries. While creating, it
            ' grows with each AddRecord.
            Return HeaderDBF.NumRecords
        End Get
    End Property

    ''' <summary>
    ''' Abre el conjunto Shape para su lectura y actualización. SHP, SHX y DBF
    ''' </summary>
    ''' <param name="ArchivoBase">Situación y nombre base de los archivos a 
    ''' abrir, sin extensión. Puede tener extensión, siendo ésta .shp, .shx
    ''' o .dbf
    ''' </param>
    ''' <returns>True si la completó exitósamente, False en caso contrario.
    ''' </returns>
    ''' <remarks>Al abrir para lectura no es necesario que (Me).CurrentRecord sea mayor que cero
    ''' para leer cualquier registro</remarks>
    Public Function OpenReadWrite(ByVal ArchivoBase As String) As Boolean
        Return OpenReadOpenWrite(ArchivoBase, FileAccess.ReadWrite)
    End Function

    ''' <summary>
    ''' Abre el conjunto Shape para su lectura. SHP, SHX y DBF
    ''' </summary>
    ''' <param name="ArchivoBase">Situación y nombre base de los archivos a 
    ''' abrir, sin extensión. Puede tener extensión, siendo ésta .shp, .shx
    ''' o .dbf
    ''' </param>
    ''' <returns>True si la completó exitósamente, False en caso contrario.
    ''' </returns>
    ''' <remarks>Al abrir para lectura no es necesario que (Me).CurrentRecord sea mayor que cero
    ''' para leer cualquier registro</remarks>
    Public Function OpenRead(ByVal ArchivoBase As String) As Boolean
        Return OpenReadOpenWrite(ArchivoBase, FileAccess.Read)
    End Function

    ''' <summary>
    ''' Abre el conjunto Shape para su lectura. SHP, SHX y DBF
    ''' </summary>
    ''' <param name="Archivo">Situación y nombre base de los archivos a 
    ''' abrir, sin extensión. Puede tener extensión, siendo ésta .shp, .shx
    ''' o .dbf
    ''' </param>
    ''' <returns>True si la completó exitósamente, False en caso contrario.
    ''' </returns>
    Private Function OpenReadOpenWrite(ByVal Archivo As String, ByVal Modo As System.IO.FileAccess) As Boolean
        Dim ArchDBF As String, ArchSHP As String, ArchSHX As String
        Dim ArchivoBase As String = ""
        ' Only .dbf, .shp and .shx are stripped from the name. Any other extension stays part of the
        ' base.
        Dim ExtFile As String = LCase(System.IO.Path.GetExtension(Archivo))
        If ExtFile = ".dbf" Or ExtFile = ".shp" Or ExtFile = ".shx" Then
            ArchivoBase = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Archivo), _
                    System.IO.Path.GetFileNameWithoutExtension(Archivo))
        Else
            ArchivoBase = Archivo
        End If
        ArchSHP = ArchivoBase & ".shp"
        ArchSHX = ArchivoBase & ".shx"
        ArchDBF = ArchivoBase & ".dbf"

        ' Each file is checked before any stream opens, so a False here leaves nothing open.
        If Not (IO.File.Exists(ArchSHP)) Then
            Return False
        End If
        If Not (IO.File.Exists(ArchSHX)) Then
            Return False
        End If
        If Not (IO.File.Exists(ArchDBF)) Then
            Return False
        End If

        ' SHP and SHX are always opened read-only, and only the DBF follows Modo.
        ' OpenReadWrite therefore lets ReplaceCurrentDBFRecord change attributes but not
        ' geometry.
        fsSHP = New FileStream(ArchSHP, FileMode.Open, FileAccess.Read)
        fsSHX = New FileStream(ArchSHX, FileMode.Open, FileAccess.Read)
        fsDBF = New FileStream(ArchDBF, FileMode.Open, Modo)
        Try


        'Lectura de cabeceras y del campo
        HeaderDBF.Lee(fsDBF)
        HeaderSHP.Lee(fsSHP)
        HeaderSHX.Lee(fsSHX)

        'Para saber si hay correspondencia entre SHP y DBF
        Dim NumRecords2 As Integer = (HeaderSHX.FileLength - 50) \ 4
        Dim NumRecords1 As Integer = HeaderDBF.NumRecords

        ' On a mismatch the streams are closed and False is returned, but the headers already
        ' read stay in this object.
        If NumRecords2 <> NumRecords1 Then
            fsSHP.Close() : fsSHX.Close() : fsDBF.Close()
            Return False
        End If

        ' The mode is switched to Input before records are read, because the read methods
        ' refuse Output, the mode an earlier OpenCreate on this object leaves.
        OpenMode = OpenMode.Input
        ' The DBF header is a 32-byte file header, 32 bytes per field descriptor and one
        ' terminator byte. Example: HeaderStructureLength 97 gives (97 - 32 - 1) \ 32 = 2
        ' fields.
        Dim NCampos As Integer = (HeaderDBF.HeaderStructureLength - 32 - 1) \ 32
        Dim i As Integer

        'Inicializamos el Hashtable donde se guarda la correspondencia
        'nombre de campo-posición
        mvarIndex = New Hashtable()
        ReDim Campos(NCampos)
        ' HeaderDBF.Lee leaves the stream at byte 32, where the first field descriptor starts.
        ' Each Lee below reads on from there, so the header must be read first.
        For i = 1 To NCampos
            'El tipo CTipo lo inicializamos en una clase ficticia
            Campos(i) = New DBFFieldDescriptor(" ", "C"c, 1, 0)
            Campos(i).Lee(fsDBF)
            'Añade el nombre del campo y su correspondencia en la tabla
            'de contenidos
            mvarIndex.Add(Campos(i).Nombre, i)
        Next i

        'Lee el arreglo de indices
        Dim RecordSHX As New SHPIndexRecord
        'Movemos los datos en el arreglo de punteros de Registro a 
        'Desplazamiento
        Pointer.Clear()

        ' HeaderSHX.Lee leaves the SHX stream just after its 100-byte header, so entries are
        ' read in record order.
        For i = 1 To NumRecords2
            RecordSHX.Lee(fsSHX)
            Pointer.Add(i, RecordSHX.Offset)
        Next i
        'Reserva espacio en mvarRecordSHP y mvarRecordDBF
        mvarRecordSHP = New ShapeRecord(0)
        mvarRecordDBF = New DBFRecord(True, 0)
        'Los lee
        Me.LeeRecordSHP(1)
        Me.LeeRecordDBF(1)
        Catch
            fsSHP.Close() : fsSHX.Close() : fsDBF.Close()
            Throw
        End Try

        ' FileName returns this base, directory included.
        BaseFile = ArchivoBase

        If Modo = FileAccess.Read Then
            OpenMode = OpenMode.Input
        Else
            ' Append is the mode ReplaceCurrentDBFRecord requires.
            OpenMode = OpenMode.Append
        End If

        'Apertura con éxito
        Return True
    End Function

    ''' <summary>
    ''' Abre el conjunto Shape para su escritura. SHP, SHX y DBF
    ''' </summary>
    ''' <param name="ArchBase">Ubicación y nombre base de los archivos a abrir, sin 
    ''' extensión, a crear</param>
    ''' <param name="TipoShape">Tipo de archivo Shape a crear</param>
    ''' <param name="newCampo">Arreglo de objetos DBFCampo conteniendo los 
    ''' datos acerca de cada campo</param>
    ''' <remarks>Estos archivo se pueden abrir para lectura y actualización siempre
    ''' que lo hagamos después con la propiedad CurrentRecord igual a cero.
    ''' Cada llamada a AddRecord incrementará la propiedad CurrentRecord en uno</remarks>
    Public Sub OpenCreate(ByVal ArchBase As String, ByVal TipoShape As Int32, _
                            ByVal newCampo() As DBFFieldDescriptor)
        OpenCreateBase(ArchBase, TipoShape, newCampo)
    End Sub

    ''' <summary>
    ''' Abre el conjunto Shape para su escritura. SHP, SHX y DBF
    ''' </summary>
    ''' <param name="ArchBase">Ubicación y nombre base de los archivos a abrir, sin 
    ''' extensión, a crear</param>
    ''' <param name="TipoShape">Tipo de archivo Shape a crear</param>
    ''' <param name="arrayCampo">ArrayList conteniendo DBFCampo conteniendo los 
    ''' datos acerca de cada campo</param>
    ''' <remarks>Estos archivo se pueden abrir para lectura y actualización siempre
    ''' que lo hagamos después con la propiedad CurrentRecord igual a cero.
    ''' Cada llamada a AddRecord incrementará la propiedad CurrentRecord en uno</remarks>
    Public Sub OpenCreate(ByVal ArchBase As String, ByVal TipoShape As Int32, _
                            ByVal arrayCampo As ArrayList)
        Dim i As Integer
        ' The 0-based list is copied into a 1-based array. Each descriptor is rebuilt from its
        ' name, type, length and decimal count.
        Dim newCampo(arrayCampo.Count) As DBFFieldDescriptor
        Dim tempCampo As DBFFieldDescriptor


        For i = 1 To arrayCampo.Count
            tempCampo = CType(arrayCampo(i - 1), DBFFieldDescriptor)
            newCampo(i) = New DBFFieldDescriptor(tempCampo.Nombre, tempCampo.FieldType, tempCampo.FieldLength, tempCampo.DecimalCount)
        Next
        OpenCreateBase(ArchBase, TipoShape, newCampo)
    End Sub

    ''' <summary>
    ''' Abre el conjunto Shape para su escritura. SHP, SHX y DBF
    ''' </summary>
    ''' <param name="ArchBase">Ubicación y nombre base de los archivos a abrir, sin 
    ''' extensión, a crear</param>
    ''' <param name="TipoShape">Tipo de archivo Shape a crear</param>
    ''' <param name="newCampo">Arreglo de objetos DBFCampo conteniendo los 
    ''' datos acerca de cada campo</param>
    ''' <remarks>Estos archivo se pueden abrir para lectura y actualización siempre
    ''' que lo hagamos después con la propiedad CurrentRecord igual a cero.
    ''' Cada llamada a AddRecord incrementará la propiedad CurrentRecord en uno</remarks>
    Private Sub OpenCreateBase(ByVal ArchBase As String, ByVal TipoShape As Int32, _
                            ByVal newCampo() As DBFFieldDescriptor)

        ' newCampo is 1-based. Element 0 is ignored, and UBound gives the field count.
        Dim NCampos As Integer = UBound(newCampo)
        Dim i As Integer
        Dim LongCampo As Integer
        Dim HeaderStructureLength As Integer

        'Nombre de archivos
        Dim ArchDBF As String = ArchBase & ".dbf"
        Dim ArchSHP As String = ArchBase & ".shp"
        Dim ArchSHX As String = ArchBase & ".shx"

        'Inicializamos el Hashtable donde se guarda la correspondencia
        'nombre de campo-posición
        mvarIndex = New Hashtable()
        Campos = Nothing

        For i = 1 To NCampos
            AddCampo(newCampo(i).Nombre, newCampo(i).FieldType, _
            newCampo(i).FieldLength, newCampo(i).DecimalCount)
            mvarIndex.Add(newCampo(i).Nombre, i)
        Next i
        ' A record is one deletion-flag byte plus the field lengths. Example: fields of 10 and
        ' 15 give 26.
        LongCampo = ComputeRecordLength()
        ' This is the same layout as in OpenReadOpenWrite, run the other way. Example: 2
        ' fields give 3 * 32 + 1 = 97 bytes.
        HeaderStructureLength = (NumCampos + 1) * 32 + 1
        'La fecha de creación del archivo (DBase) es la del día
        HeaderDBF = New DBFHeader(CByte(Today.Year - 1900), CByte(Today.Month), _
                                  CByte(Today.Day), 0, _
                                  CShort(HeaderStructureLength), CShort(LongCampo))

        HeaderSHP = New SHPHeader(TipoShape)
        HeaderSHX = New SHPHeader(TipoShape)

        ' Old files are removed first. File.Delete does nothing when a file is missing.
        File.Delete(ArchSHP) : File.Delete(ArchSHX) : File.Delete(ArchDBF)
        fsSHP = New FileStream(ArchSHP, FileMode.Create, FileAccess.Write)
        fsSHX = New FileStream(ArchSHX, FileMode.Create, FileAccess.Write)
        fsDBF = New FileStream(ArchDBF, FileMode.Create, FileAccess.Write)

        ' These are placeholder headers; Close writes the real counts, lengths and box. The
        ' DBF gets only its 32-byte part here, and its field descriptors are also written by
        ' Close.
        HeaderDBF.Escribe(fsDBF)
        HeaderSHP.Escribe(fsSHP)
        HeaderSHX.Escribe(fsSHX)

        BaseFile = ArchBase
        ' CurrentRecord starts at 0, so the first AddRecord writes record 1.
        mvarCurrentRecord = 0

        mvarRecordSHP = New ShapeRecord(TipoShape)
        mvarRecordDBF = New DBFRecord(True, NCampos)
        OpenMode = OpenMode.Output

        'Limpia por si acaso
        Pointer.Clear()
    End Sub

    ''' <summary>
    ''' Cierra el conjunto Shape.
    ''' </summary>
    ''' <remarks>Al cerrar deja inaccesibles el archivo DBF, el SHP y el SHX</remarks>
    Public Sub Close()
        ' Only files opened with OpenCreate get their headers rewritten. After OpenRead or
        ' OpenReadWrite the streams are just closed, since DBF replacements were already
        ' written in place.
        If OpenMode = OpenMode.Output Then
            Dim Bw As BinaryWriter
            Dim i As Integer, NCampos As Integer
            Dim EOF_ As Byte = Convert.ToByte("1A", 16)
            Dim CR As Byte = Convert.ToByte("0D", 16)

            Bw = New BinaryWriter(fsDBF)
            'Pone marca de EOF
            'Escribe la cabecera del archivo DBF
            fsDBF.Position = 0
            HeaderDBF.Escribe(fsDBF)
            'Ahora los campos
            NCampos = NumCampos
            For i = 1 To NCampos
                Campos(i).Escribe(fsDBF)
            Next i
            'Pone marca del encabezado de campos
            'con la línea CR
            Bw.Write(CR)

            'EOF
            fsDBF.Position = OffsetRecordDBF(NumRecords + 1)
            Bw.Write(EOF_)

            'Escribe el encabezado actualizado en los archivos SHP y SHX
            HeaderSHP.Escribe(fsSHP)
            HeaderSHX.Escribe(fsSHX)
        End If
        fsSHP.Close()
        fsSHX.Close()
        fsDBF.Close()

        OpenMode = CType(0, OpenMode)
    End Sub

    ''' <summary>
    ''' Reemplaza el registro DBF actual por el nuevo entrado como parámetro.
    ''' Requiere que el conjunto esté abierto con OpenReadWrite
    ''' </summary>
    ''' <param name="DBFRec"></param>
    ''' <returns></returns>
    ''' <remarks>Deja inalterables las propiedades NumRecords, FileLength y BoundingBox del archivo 
    ''' ShapeFile que contiene, si se lleva a cabo la operación. El cambio de dimensión del archivo 
    ''' se producirá al realizar la operación (Me).Close</remarks>
    Public Function ReplaceCurrentDBFRecord(ByVal DBFRec As DBFRecord) As Boolean
        Dim PosRec As Long

        ' Only sets opened with OpenReadWrite are accepted. Otherwise a message box is shown
        ' and False returned.
        If OpenMode <> OpenMode.Append Then
            MsgBox("Trying to replace a dbf record file not opened in append mode. No record was replaced", MsgBoxStyle.Critical)
            Return False
        End If

        'Comprueba que el número de campos de ambos registros sea el mismo
        If DBFRec.NumCampos <> Me.NumCampos Then
            Return False
        End If

        'Mira la posición del puntero en el archivo
        PosRec = OffsetRecordDBF(mvarCurrentRecord)

        'Escribe el registro
        Me.fsDBF.Position = PosRec
        WriteRecordDBF(DBFRec)

        'Copia de registro
        mvarRecordDBF = DBFRec
        Return True
    End Function

    ''' <summary>
    ''' Añade un registro DBF + shape record al conjunto shape
    ''' </summary>
    ''' <param name="DBFRec">Registro de tipo dBase</param>
    ''' <param name="SHPRec">Registro de tipo ShapeRecord</param>
    ''' <remarks>Los encabezados de los archivos se escribirán actualizados al realizar
    ''' la operación (Me).Close</remarks>
    Public Sub AddRecord(ByVal DBFRec As DBFRecord, ByVal SHPRec As ShapeRecord)
        Dim PosRec As Long, PosSHXRecord As Long
        Dim Bw As BinaryWriter
        Dim SHXRecord As New SHPIndexRecord
        Dim offset As Integer

        ' Only Input mode is refused. Output, after OpenCreate, is the mode whose headers
        ' Close rewrites.
        If OpenMode = OpenMode.Input Then
            Throw New Exception("Trying to write in a SHP file opened in read mode. No record was added")
        End If
        Bw = New BinaryWriter(fsDBF)
        ' The count is raised before any write, so numbering starts at 1. The DBF slot, the
        ' SHX entry and the number inside the SHP record all use the same value.
        mvarCurrentRecord += 1

        PosRec = OffsetRecordDBF(mvarCurrentRecord)
        fsDBF.Position = PosRec
        WriteRecordDBF(DBFRec)

        ' The new record's offset is the SHP length in words, read before the length grows, so
        ' it points to the end of the data written so far.
        offset = HeaderSHP.FileLength
        PosSHXRecord = OffsetRecordSHX(mvarCurrentRecord)
        SHXRecord.Offset = offset
        'El de Content-length está expresado en 16-bit words
        SHXRecord.ContentLength = SHPRec.ContentLength
        ' Each SHX entry has a fixed slot at 100 + 8 * (n - 1) bytes.
        fsSHX.Position = PosSHXRecord
        SHXRecord.Escribe(fsSHX)
        'El offset está expresado en palabras de 16 bits y la posición
        'en bytes
        PosRec = CInt(2 * offset)
        fsSHP.Position = PosRec

        'Escribimos el registro
        SHPRec.Escribe(fsSHP, mvarCurrentRecord)
        'Anotamos el puntero de posición para lectura aleatoria
        Try
            Pointer.Add(mvarCurrentRecord, offset)
        Catch ex As Exception
            Try
                GC.WaitForPendingFinalizers()
                GC.Collect()
            Catch
            End Try
            Pointer.Add(mvarCurrentRecord, offset)
        End Try

        ' These headers change only in memory and are written by Close. Files never closed
        ' keep the placeholder headers from OpenCreate.
        HeaderDBF.NumRecords = mvarCurrentRecord
        ' Each SHP record adds an 8-byte (4-word) record header plus its content, all counted
        ' in words. Example: a first record of 20 words gets offset 50 (byte 100), and
        ' FileLength becomes 74.
        HeaderSHP.FileLength += 4 + SHPRec.ContentLength
        HeaderSHP.Box.JoinWith(SHPRec.Box)

        HeaderSHX.FileLength += 4

        HeaderSHX.Box.JoinWith(SHPRec.Box)

        ' The buffers are updated so that RecordSHP and RecordDBF show the last added record.
        mvarRecordSHP.Iguala(SHPRec)
        mvarRecordDBF.Iguala(DBFRec)
    End Sub


    ''' <summary>
    ''' Crea un nuevo registro para la escritura
    ''' </summary>
    ''' <param name="newValores">Arreglo de valores a introducir en el registro</param>
    ''' <param name="DeletionFlag">1 para borrado, 32 para activado</param>
    ''' <param name="NCampos">Número de campos del registro</param>
    ''' <returns>Un objeto dBaseRecord</returns>
    ''' <remarks>Hay que tener en cuenta que el tamaño de los valores que se introduzcan
    ''' debe de coincidir necesariamente con el tamaño del campo al que van destinados.</remarks>
    Public Function CreateDBFRecord(ByVal DeletionFlag As Byte, ByVal newValores() As Object, ByVal NCampos As Integer) As DBFRecord
        Dim i As Integer
        Dim r As DBFRecord

        'El número 1 o 0 que indica que el registro ha sido borrado
        r = New DBFRecord(DeletionFlag, NCampos)
        ' Me.NumCampos values are copied from newValores(1) on. newValores is 1-based and
        ' needs at least NumCampos + 1 elements, while NCampos only sizes the new record.
        ' Values stay unformatted until WriteRecordDBF passes them through Formatea.
        For i = 1 To Me.NumCampos
            r.mvarValor(i) = newValores(i)
        Next i
        Return r
    End Function

    ''' <summary>
    ''' Lee el registro número index, tanto el shape como el DBase 
    ''' </summary>
    ''' <param name="index">Número del registro a leer</param>
    ''' <remarks>El registro se lee en los boxes (Me).RecordDBF y (Me).RecordSHP</remarks>
    Public Sub LeeRecord(ByVal index As Integer)
        ' The DBF record is read first, then the SHP record, and both calls set CurrentRecord
        ' to index.
        LeeRecordDBF(index)
        LeeRecordSHP(index)
    End Sub


    Public Sub LeeRecordDBF(ByVal index As Integer)
        Dim Offset As Integer
        Dim LongitudRegistro As Integer
        Dim Bw As BinaryReader
        Dim Cadena() As Char
        Dim CadenaConversor As String
        Dim NumCampo As Integer

        ' In Output mode this shows a message and returns, leaving RecordDBF and CurrentRecord
        ' unchanged.
        If OpenMode = OpenMode.Output Then
            MsgBox("Trying to read in a DB file opened in create mode. No record was read", MsgBoxStyle.Critical)
            Return
        End If
        ' Whatever the language driver byte, text is read one byte per character with the
        ' culture's ANSI code page, as WriteRecordDBF writes it.
        Bw = New BinaryReader(fsDBF, Text.Encoding.GetEncoding(Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage))
        ' A new array of NumCampos + 1 slots replaces the previous values, with slot 0 unused.
        mvarRecordDBF.mvarValor = New Object(NumCampos) {}
        mvarCurrentRecord = index
        fsDBF.Position = OffsetRecordDBF(index)
        ' RecordLength includes the leading deletion-flag byte, which is read separately.
        LongitudRegistro = HeaderDBF.RecordLength - 1
        ReDim Cadena(LongitudRegistro - 1)
        mvarRecordDBF.DeletionFlag = Bw.ReadByte
        Cadena = Bw.ReadChars(LongitudRegistro)
        CadenaConversor = New String(Cadena)
        Offset = 0
        ' Fields lie back to back in descriptor order. Example: lengths 10 and 5 give
        ' substrings at 0..9 and 10..14. Values stay raw padded strings, and
        ' GetCurrentValueOfField does any conversion.
        For NumCampo = 1 To NumCampos
            mvarRecordDBF.mvarValor(NumCampo) = CadenaConversor.Substring(Offset, Campos(NumCampo).FieldLength)
            Offset += Campos(NumCampo).FieldLength
        Next NumCampo
    End Sub
    ''' <summary>
    ''' Lee un registro del archivo SHP en la posición index
    ''' </summary>
    ''' <param name="index">Posición del registro a leer</param>
    ''' <remarks>El registro leído pasa a ser el CurrentRecord</remarks>
    Public Sub LeeRecordSHP(ByVal index As Integer)
        Dim Posicion As Long

        If OpenMode = OpenMode.Output Then
            Throw New Exception("Trying to read in a SHP file opened in create mode. No record was added")
        End If

        ' Pointer keeps offsets in 16-bit words as the SHX file stores them, and the stream
        ' needs bytes. Example: offset 50 is byte 100, just past the header.
        Posicion = OffsetRecordSHP(index) * 2

        fsSHP.Position = Posicion
        mvarCurrentRecord = index
        ' The shape type from the file header picks the reader. Types 3, 5, 23 and 25 share one
        ' reader, and 13 and 15 share another.
        Select Case HeaderSHP.ShapeType
            Case TiposShape.Point
                mvarRecordSHP.LeePoint(fsSHP)
            Case TiposShape.PolyLine, TiposShape.Polygon, TiposShape.PolyLineM, TiposShape.PolygonM
                mvarRecordSHP.LeePolygonPolyLine(fsSHP)
            Case TiposShape.MultiPoint
                mvarRecordSHP.LeeMultiPoint(fsSHP)
            Case TiposShape.PointZ
                mvarRecordSHP.LeePointZ(fsSHP)
            Case TiposShape.PolyLineZ, TiposShape.PolygonZ
                mvarRecordSHP.LeePolygonPolylineZ(fsSHP)
            Case TiposShape.MultiPointZ
                mvarRecordSHP.LeeMultiPointZ(fsSHP)
            ' For any other shape type, RecordSHP becomes Nothing.
            Case Else
                mvarRecordSHP = Nothing
        End Select

    End Sub

    Private Sub AddCampo(ByVal Name As String, ByVal Tipo As Char, _
                        ByVal Longitud As Byte, ByVal DC As Byte)
        Dim NumCampo As Integer

        ' NumCampos is read before the array grows, so the new field takes the next slot and
        ' slot 0 stays unused.
        NumCampo = NumCampos
        ReDim Preserve Campos(NumCampo + 1)
        Campos(NumCampo + 1) = New DBFFieldDescriptor(Name, Tipo, Longitud, DC)
    End Sub

    ''' <summary>
    ''' Writing starts at the stream's current position, so callers first set it to
    ''' OffsetRecordDBF.
    ''' </summary>
    Private Sub WriteRecordDBF(ByVal Rec As DBFRecord)
        Dim Bw As New BinaryWriter(fsDBF)
        Dim BytesSalida As Byte
        Dim NumCampo As Integer
        Dim cc As Integer, CadenaCampo As String = ""

        Bw.Write(Rec.DeletionFlag)
        'Para cada valor
        For NumCampo = 1 To NumCampos
            ' Formatea returns exactly FieldLength characters and each becomes one byte, so a
            ' record takes RecordLength bytes.
            CadenaCampo = Formatea(Rec.mvarValor(NumCampo), NumCampo)
            'cc = 1 hasta longitud del campo
            For cc = 1 To Campos(NumCampo).FieldLength
                BytesSalida = CType(Asc(Mid(CadenaCampo, cc, 1)), Byte)
                Bw.Write(BytesSalida)
            Next cc
        Next NumCampo
    End Sub

    ''' <summary>
    ''' Extrae el valor del campo nombrado al visitar el registro
    ''' CurrentRecord. Sólo lectura.
    ''' </summary>
    ''' <param name="fieldName">Nombre del campo</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCurrentValueOfField(ByVal fieldName As String, Optional ByVal forceNumericResult As Boolean = False) As Object
        ' The name is looked up exactly as stored when the file was opened or created.
        Dim index As Integer = CInt(mvarIndex(fieldName))
        Dim cadena As String = CStr(Me.mvarRecordDBF(index))

        ' For numeric types, or when forced, a blank value returns Integer 0 and any other
        ' value returns a Double parsed with the invariant culture. Callers should
        ' pass the result through CDbl rather than cast it. Other types return the raw padded
        ' string.
        If (Campos(index).FieldType = "N"c Or Campos(index).FieldType = "F"c) Or forceNumericResult Then
            If Trim(cadena) = "" Then
                Return 0
            Else
                Return Double.Parse(cadena, Globalization.CultureInfo.InvariantCulture)
            End If
        Else
            Return cadena
        End If
    End Function

    ''' <summary>
    ''' Extrae el valor del campo situado en la posición index al visitar el registro
    ''' RecordDBF. Sólo lectura.
    ''' </summary>
    ''' <param name="index">Posición del campo</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCurrentValueOfField(ByVal index As Integer, Optional ByVal forceNumericResult As Boolean = False) As Object
        Dim cadena As String
        ' A negative index, or one above the field count, throws IndexOutOfRangeException.
        If index < 0 Or index > (Me.NumCampos) Then
            Throw New System.IndexOutOfRangeException("Desde GetCurrentValueOfField; index= " & index)
        End If

        cadena = CStr(Me.mvarRecordDBF(index))
        If (Campos(index).FieldType = "N"c Or Campos(index).FieldType = "F"c) Or forceNumericResult Then
            If Trim(cadena) = "" Then
                Return 0
            Else
                Return Double.Parse(cadena, Globalization.CultureInfo.InvariantCulture)
            End If
        Else
            Return cadena
        End If
    End Function

    ''' <summary>
    ''' Devuelve la envolvente del archico shape abierto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Asume que el archivo está ya abierto</remarks>
    Public Function Bounds() As Crisis.Geometry.BoundingBox
        ' While creating, AddRecord joins each record's box into this one. Before the first
        ' record it holds the start values set by SHPHeader.New.
        Return HeaderSHP.Box
    End Function
    ''' <summary>
    ''' Esta función supone que el shape contiene todo un conjunto
    ''' de areas sin interrupción, es decir, que se puede pasar
    ''' a formato coverage o topológico, no simple. Devuelve
    ''' el área total para los objetos NumObject y part NumPart.
    ''' Si NumObject es 0 y numPart es cero, el área es calculada
    ''' para todos los polígonos y partes. Si NumObject=0 y numPart
    ''' es positivo, toma todos los objetos y la parte indicada.
    ''' Si NumObject = k>0 y NumPart es cero, hace un cálculo
    ''' puntual para el objeto k. Si NumObject=k>0 y 
    ''' numPart = p>0, hace un cálculo puntual para la parte p
    ''' del objeto k.
    ''' Las unidades de salida son las unidades de los datos
    ''' del objeto shape.
    ''' Supone Hecha la apertura del archivo con ::OpenRead y que
    ''' la propiedad (Me).CurrentRecord está por encima del valor
    ''' 0.
    ''' </summary>
    ''' <param name="numObject">Número del registro del shape. Si es inferior a 0 o mayor
    ''' que el número de registros, no hace nada.
    ''' Si es cero, calcula el área para todos los registros shape
    ''' </param>
    ''' <param name="numPart">Número de la parte del registro shape que calcula. Si es inferior
    ''' a 0 o mayor que List(i).NumParts retorna cero.
    ''' Si es cero, calcula el área para la totalidad de las partes del
    ''' registro numObject.
    ''' </param>
    ''' <returns>El área agrupada de las partes del shape. No hace
    ''' control de posibles ecesos por regiones adyacentes u objetos que
    ''' estén situados en un dominio semicerrado o abierto. No se le
    ''' etran Polígonos en formato ArcInfo y sale algo anómalo. Entre en coverage.</returns>
    ''' <remarks></remarks>
    Public Function Area(ByVal numObject As Integer, ByVal numPart As Integer, Optional ByVal degreesToKm2 As Boolean = False) As Double
        Dim i, j As Integer
        Dim MiPoligono() As Poligono
        Dim Origen As PointType, MiVertice As PointType
        Dim salida As Double
        Dim s As Boolean = False
        ' Only types 5, 15 and 25 give an area; every other type returns 0.
        Select Case Me.ShapeType
            Case TiposShape.Polygon, TiposShape.PolygonM, TiposShape.PolygonZ
                s = True
        End Select

        If s Then
            MiPoligono = Me.ConvertToPolygons(numObject, numPart)
            ' ConvertToPolygons returns only the unused slot 0 for invalid numbers or on
            ' error, so that case yields 0.
            If UBound(MiPoligono) <= 0 Then
                Return 0.0#
            End If

            'Calcula normalizaciones si es necesario
            If degreesToKm2 Then
                ' Each vertex is replaced by KiloNormaliza relative to its own polygon's first
                ' vertex.
                For i = 1 To UBound(MiPoligono)
                    Origen = MiPoligono(i).Vertice(1)
                    For j = 1 To MiPoligono(i).Nver
                        MiVertice = MiPoligono(i).Vertice(j)
                        MiPoligono(i).AddVertice(j, MiVertice.KiloNormaliza(Origen))
                    Next
                Next
            End If

            'Accumula el área
            salida = 0.0#
            ' Parts are summed as they come, with no handling of overlaps or holes here.
            For i = 1 To UBound(MiPoligono)
                salida += MiPoligono(i).Area()
            Next i

            Return salida
        Else
            Return 0.0#
        End If

    End Function


    ''' <summary>
    ''' Convierte el objeto NumObject en un poligono. El shape original
    ''' puede tener varios polígonos o partes asociadas. La posición de cada
    ''' vértice está convertida al welt, de modo que, por ejemplo, el área
    ''' venga dada en grados cuadrados en vez de en metros cuadrados.
    ''' Los Polígonos vienen nombrados como Polygon i.Part j, la primera en orden,
    ''' por orden de sus partes
    ''' </summary>
    ''' <param name="numObject">Número de objeto que se va a cargar en memoria.
    ''' Si numObject=0, convierte todos los objetos con todas sus partes.
    ''' Si numObject>0, convierte el objeto numObject con todas sus partes
    ''' . En el resto de casos incloyendo numObject=0, abandona el proceso
    ''' y retorna un array con un único polígono con un vértice nulo.
    ''' </param>
    ''' <param name="numPart">Parte deseada. En el caso de que numPart = 0
    ''' el sub retorna todas las partes del objeto numObject. Si numPart
    ''' es positivo y el shape es tipo PolygonZ o PolygonM, la coordenada Z en primer orden
    ''' va retransformada en la coordenada z del polígono convertido
    ''' </param>
    ''' <returns></returns>
    ''' <remarks>Los números internos de los objetos de salida coinciden con los números de parte
    ''' . El 0 si es shape simple no tiene ninguna importancia.</remarks>
    Public Function ConvertToPolygons(ByVal numObject As Integer, ByVal numPart As Integer) As Poligono()
        Dim i, j As Integer
        Dim NumPartInf, NumPartSup, NumObjectInf, NumObjectSup As Integer
        Dim NumVerSup, NumVerInf As Integer
        Dim m As Integer
        Dim salida(0) As Poligono, MiPoligono As Poligono
        Dim k As Integer
        Try
            ' If numObject is below 0 or above NumRecords, the array comes back with only slot
            ' 0. Slot 0 of the output is always unused.
            Select Case numObject
                Case 0
                    NumObjectInf = 1
                    NumObjectSup = Me.NumRecords
                Case Is > 0
                    If numObject > Me.NumRecords Then
                        Return salida
                    Else
                        NumObjectInf = numObject
                        NumObjectSup = numObject
                    End If
                Case Is < 0
                    Return salida
            End Select

            For i = NumObjectInf To NumObjectSup
                ' Reading moves CurrentRecord and RecordSHP.
                Me.LeeRecordSHP(i)
                Select Case numPart
                    Case 0
                        NumPartInf = 1
                        NumPartSup = Me.RecordSHP.NumParts
                    Case Is > 0
                        If numPart > Me.RecordSHP.NumParts Then
                            NumPartInf = 0 : NumPartSup = 0
                        Else
                            NumPartInf = numPart : NumPartSup = numPart
                        End If

                    Case Is < 0
                        NumPartInf = 0 : NumPartSup = 0
                End Select
                For j = NumPartInf To NumPartSup
                    'Extrae el número de vértices del polígono
                    k = Me.RecordSHP(j)
                    ' The last point of each part is left out, because a closed ring repeats
                    ' its first point at the end. Example: a square stored as 5 points gives 4
                    ' vertices.
                    MiPoligono = New Poligono(k - 1)
                    For m = 1 To k - 1
                        MiPoligono.AddVertice(m, Me.RecordSHP.GetPoint(m, j))
                    Next m
                    ' Every polygon gets the direct orientation, whatever the ring direction
                    ' in the file.
                    MiPoligono.PonSentido(TipoSentido.Directo)
                    MiPoligono.Nombra("Polygon " + CStr(i) + "  Part " + CStr(j))
                    ' One slot is appended per part, so output follows record order, then part
                    ' order.
                    NumVerInf = UBound(salida) + 1 : NumVerSup = NumVerInf
                    ReDim Preserve salida(NumVerSup)
                    salida(NumVerInf) = New Poligono(k - 1)
                    salida(NumVerInf).IgualaCon(MiPoligono)
                Next j
            Next i
            Return salida
        Catch ex As System.Exception
            ' Any exception returns only slot 0.
            ReDim salida(0)
            Return salida
        End Try
    End Function


    ''' <summary>
    ''' Devuelve el número de campo que contiene el archivo dbf asociado
    ''' </summary>
    ''' <param name="Nombre">Nombre del campo buscado</param>
    ''' <returns>El número de campo. 0 si no lo encuentra</returns>
    ''' <remarks></remarks>
    Public Function GetFieldIndex(ByVal Nombre As String) As Integer
        ' Returns 0 when the name is absent. The match is exact.
        If mvarIndex.ContainsKey(Nombre) Then
            Return CInt(mvarIndex(Nombre))
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Alinea a izquierda o derecha, según su tipo, un campo del archivo dbf
    ''' asociado. Reserva los decimales
    ''' </summary>
    ''' <param name="Value">Cadena de salida</param>
    ''' <param name="NCampo">Campo a formatear</param>
    ''' <returns>La cadena de salida</returns>
    ''' <remarks></remarks>
    Public Function Formatea(ByVal Value As Object, ByVal NCampo As Integer) As String
        Dim NumCampo As Integer
        Dim cadenaSalida As String
        Dim inicio As Integer, longitud As Integer
        Dim cadenaRelleno As String = Space(Campos(NCampo).FieldLength)
        Dim ceros As String = ""
        Dim numericValue As Double

        Select Case Me.Campos(NCampo).FieldType
            Case "C"c
                'Elimina los blancos de ambos lados
                cadenaSalida = Trim(CStr(Value))
            Case "N"c
                ' Blank values are written as 0 in every type but C, where blanks stay blank.
                If Trim(CStr(Value)) = "" Then
                    Value = "0"
                End If
                ' N fields are rounded to DecimalCount but written with only the digits
                ' ToString gives, so 2.5 with 2 decimals is written as 2.5. Math.Round rounds
                ' halves to even, so 0.125 with 2 decimals becomes 0.12. Here and below the
                ' decimal separator is a point whatever the culture, as GetCurrentValueOfField
                ' reads it.
                numericValue = Math.Round(CDbl(Value), Me.Campos(NCampo).DecimalCount)
                cadenaSalida = Trim(numericValue.ToString(Globalization.CultureInfo.InvariantCulture))
            Case "F"c
                If Trim(CStr(Value)) = "" Then
                    Value = "0"
                End If
                ' The pattern holds exactly DecimalCount zeros after the point. DecimalCount 3
                ' gives "0.000", so 2.5 becomes 2.500.
                ceros = "0."
                For NumCampo = 1 To CInt(Campos(NCampo).DecimalCount)
                    ceros &= "0"
                Next NumCampo
                cadenaSalida = CDbl(Value).ToString(ceros, Globalization.CultureInfo.InvariantCulture)
            Case Else
                If Trim(CStr(Value)) = "" Then
                    Value = "0"
                End If
                cadenaSalida = Trim(CStr(Value))
        End Select

        ' Every field type ends right-aligned, because the text goes to position FieldLength -
        ' longitud + 1. Example: FieldLength 8 and "12.5" start at position 5, giving four
        ' spaces then 12.5. Text longer than the field keeps only its first FieldLength
        ' characters, and an empty result leaves the field all spaces.
        longitud = Math.Min(Len(cadenaSalida), Campos(NCampo).FieldLength)
        inicio = Math.Min(Campos(NCampo).FieldLength, Campos(NCampo).FieldLength - longitud + 1)
        Mid$(cadenaRelleno, inicio, longitud) = cadenaSalida

        Return cadenaRelleno
    End Function

    ''' <summary>
    ''' Indica si el punto cuyas coordenadas vienen en X,Y está en algún
    ''' polígono del archivo SHP. Hace una exploración detallada por todos los
    ''' registros del conjunto hasta encontrar la posición que le corresponda.
    ''' El código SitioInside ha sido tomado de 
    ''' D.C.  Fishing the Line:  A Point Inside an Non-Self Intersecting 
    ''' Polygon.  Texas A&amp;M Regional Forum on the Geographic Information Systems 
    ''' (GIS) Connection.  GeoContents Vol. 24, Spring 1994, p. 23.
    ''' </summary>
    ''' <param name="Sitio">Coordenadas del punto a estudiar</param>
    ''' <returns></returns>
    ''' <remarks>No toma en cuanta la anisotropía porque la trata como si
    ''' fuera un plano métrico en el que se trabajaba con una métrica
    ''' euclídea pitagórica.
    ''' También asume que los 3 primeros vértices del polígono o los otros
    ''' grupos de vértices deia más de 2 y está debidamente cerrado.</remarks>
    Public Function InsideShape(ByVal Sitio As PointType) As Boolean
        Dim i As Integer, j As Integer, J1 As Integer, J2 As Integer
        Dim NumVertices As Integer
        Dim k As Integer, sum As Integer
        Dim MiVertice As PointType
        Dim X() As Double, Y() As Double, N_Cl As Double
        Dim InsidePol As Integer, LeftSide As Integer
        Dim TIPO As Integer


        Select Case HeaderSHP.ShapeType
            Case TiposShape.Polygon, TiposShape.PolygonZ, TiposShape.PolygonM
                TIPO = 1
        End Select

        ' Non-polygon types always return False.
        If TIPO = 0 Then Return False
        ' The bounds test runs first, so points outside the box skip the scan over all
        ' records.
        If Not InsideShapeBounds(Sitio) Then Return False
        ReDim X(0)
        ReDim Y(0)

        'Hasta que encuentre un primer grupo de vértices o polígono
        'donde se encuentre
        MiVertice = New PointType()
        sum = 0
        For k = 1 To NumRecords
            LeeRecordSHP(k)
            For j = 1 To RecordSHP.NumParts
                NumVertices = RecordSHP(j)
                ' InsidePol is reset for each part, and parts with fewer than 3 points add
                ' nothing.
                InsidePol = 0

                'Si hay mas de dos vertices originales contados en la parte j
                If NumVertices >= 3 Then
                    'Desplaza los valores hacia la posición del punto a examinar
                    'y los ubica en un vector X e Y

                    ReDim X(NumVertices - 1)
                    ReDim Y(NumVertices - 1)
                    For i = 1 To NumVertices
                        MiVertice = RecordSHP.GetPoint(i, j)
                        ' Vertices are shifted so the point sits at the origin, and the ray is
                        ' the positive X axis.
                        X(i - 1) = MiVertice.x - Sitio.x
                        Y(i - 1) = MiVertice.y - Sitio.y
                    Next


                    'I = Total des intersections avec l'axe de X positifs 
                    LeftSide = 0
                    For i = 0 To NumVertices - 1
                        J1 = i
                        J2 = (i + NumVertices - 1) Mod NumVertices
                        ' One end must have Y > 0 and the other Y <= 0. A vertex lying on the
                        ' axis is therefore counted with only one of its two edges, so a ray
                        ' through a vertex is not counted twice.
                        If (Y(J1) > 0 And Y(J2) <= 0) Or _
                            (Y(J2) > 0 And Y(J1) <= 0) Then
                            ' N_Cl is where the edge from vertex J2 to vertex J1 crosses the X
                            ' axis, after the point was moved to the origin: x = (X1*Y2 -
                            ' X2*Y1) / (Y2 - Y1). The guard above puts the two Y values on
                            ' opposite sides, so the divisor is never zero. Example: J1 =
                            ' (1,1), J2 = (1,-1) gives (1*(-1) - 1*1) / (-1 - 1) = 1, a
                            ' crossing to the right.
                            N_Cl = (X(J1) * Y(J2) - X(J2) * Y(J1)) / (Y(J2) - Y(J1))
                            If N_Cl > 0 Then LeftSide += 1
                        End If
                    Next
                    If LeftSide Mod 2 = 1 Then InsidePol = 1 Else InsidePol = 0
                End If
                sum += InsidePol
            Next j
        Next k
        ' The parity is summed over every part of every record, so the point is inside when it
        ' lies in an odd number of rings. A hole inside its outer ring cancels it, and a point
        ' covered by two overlapping records also comes out False.
        If sum Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Determina si el punto está encerrado en el envolvente
    ''' del polígono shape asignado
    ''' </summary>
    ''' <param name="Sitio">Coordenadas del punto</param>
    ''' <returns>True si se encuentra dentro del envolvente o si padece la condición de frontera, False en caso contrario</returns>
    ''' <remarks></remarks>
    Public Function InsideShapeBounds(ByVal Sitio As PointType) As Boolean
        ' The product is positive only when the point lies beyond both limits on the same
        ' side. A point on the edge gives zero and counts as inside. Example: Xmin 0, Xmax 10,
        ' x 12 gives (10 - 12) * (0 - 12) = 24, so outside.
        If (HeaderSHP.Box.Xmax - Sitio.x) * (HeaderSHP.Box.Xmin - Sitio.x) > 0 Then Return False
        If (HeaderSHP.Box.Ymax - Sitio.y) * (HeaderSHP.Box.Ymin - Sitio.y) > 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Extrae un registro DBF de un archivo de tipo ShapeFile 
    ''' que contenga el arco, o el ríbulo. En el caso de que hay varios polígonos imbricados
    ''' (no parece ser el caso de los archivos de USGS en este caso),
    ''' habría que pedir que nos diera la parte Nº p del objeto Nº k.
    ''' </summary>
    ''' <param name="Sitio">Ubicación del punto cuyo atributo se extraerá</param>
    ''' <returns>Dicho objeto puede o no existir, en cuyo caso se devuelve NOTHING.
    ''' </returns>
    ''' <remarks>Supone que el punto Sitio está dentro del correspondiente shape.
    ''' Y en caso de que esté fuera del envolvente del archivo, devuelve Nothing</remarks>
    Public Function SacaAtributo(ByVal Sitio As PointType) As DBFRecord
        Dim i As Integer
        Dim TIPO As Integer

        Select Case HeaderSHP.ShapeType
            Case TiposShape.Polygon, TiposShape.PolygonZ, TiposShape.PolygonM
                TIPO = 1
        End Select

        If TIPO = 0 Then Return Nothing
        If Not InsideShapeBounds(Sitio) Then Return Nothing

        'Hasta que encuentre un primer grupo de vértices o polígono
        'donde se encuentre
        For i = 1 To NumRecords
            LeeRecordSHP(i)
            If RecordSHP.InsideShapePolygon(Sitio) Then
                LeeRecordDBF(i)
                ' This is the internal buffer, so the next read overwrites it.
                Return RecordDBF
            End If
        Next i
        Return Nothing
    End Function

    ''' <summary>
    ''' Extrae un registro DBF de un archivo de tipo ShapeFile que contenga el punto Sitio.
    ''' ordenado de acuerdo con la tabla Indicador, que son los valores del campo
    ''' CODE_2 del archivo en dichas capas de USGS que lo tienen.
    ''' Para agilizar las búsquedas sucesivas, hacemos el primer vértice estático.
    ''' Esto sólo vale cuando la agrupación de elementos próximos al punto Sitio
    ''' es bastante fuerte en su distribución espacial. Además, no siempre las marcas
    ''' provenientes de CODE_2 tienen la propiedad de dividir la superficie en zonas
    ''' más o menos homogéneas.
    ''' Funciona bien en determinadas partes del territorio
    ''' </summary>
    ''' <param name="Sitio">Ubicación del punto cuyo atributo se extraerá</param>
    ''' <param name="Indicador">Arreglo de indicadores de usos/coberturas ordenadas</param>
    ''' <returns>El registo del bcd</returns>
    ''' <remarks>Otra opción alternativa hubiera consistido en clasificar los objetos cuyo
    ''' registro DBF visitara, pero no lo vamos a hacer así. Mejor, mucho mejor 
    ''' mantener las refencias externas. Entre otras cosas, es más claro.
    ''' Otra posible alternativa consiste en extraer el puntero
    ''' tiene cuatro partes: Ubicación del primer byte en el
    ''' archivo, Ubicación del primer byte del registro en el
    ''' archivo DBF, Posición del Registro DBF, Puntero a los 
    ''' atributos del objeto ShapeRecord extraído en la búsqueda (ahora para gastarla tanta memoria es mejor hacerse un puntero folíolo</remarks>
    Public Function SacaAtributoPoligonosOrdenados(ByVal Sitio As PointType, ByVal Indicador() As Integer) As DBFRecord
        ' Static locals in an instance method keep their values per Shape object between
        ' calls. Opening another file with the same object does not reset them.
        Static CurrentSPRecord As Integer
        Static RecOrdSHP As New ShapeRecord(TiposShape.Polygon)
        Static RecOrdDBF As New DBFRecord(True, Me.NumCampos)
        Dim i As Integer
        Dim j As Integer, k As Integer
        Dim TIPO As Boolean = False
        Select Case Me.HeaderSHP.ShapeType
            Case TiposShape.Polygon, TiposShape.PolygonM, TiposShape.PolygonZ
                TIPO = True
        End Select

        If Not TIPO Then Return Nothing

        If Not InsideShapeBounds(Sitio) Then Return Nothing

        ' Indicador must have upper bound NumRecords. Slots 1 to NumRecords hold record
        ' numbers in the search order, and slot 0 is unused.
        If UBound(Indicador) <> NumRecords Then
            Throw New System.IndexOutOfRangeException("El arreglo de indicadores no tiene el tamaño correcto")
        End If

        If CurrentSPRecord = 0 Then
            CurrentSPRecord = 1
            LeeRecord(1)
            RecOrdSHP.Iguala(RecordSHP)
            RecOrdDBF.Iguala(RecordDBF)
        End If

        'Los objetos que tengan interrupciones no van en este apartado.
        'Vamos a asumir que se cumple esta asunción (caso de las
        'capas USGS)
        If RecOrdSHP.InsideShapePolygon(Sitio) Then Return RecOrdDBF

        Dim Digo As Boolean

        i = 1 : Digo = False
        ' The search spreads out from the last position: c-1, c+1, c-2, c+2, and so on. It
        ' stops once both positions fall outside 1..NumRecords. Example: c = 5 with 8 records
        ' tries 4, 6, 3, 7, 2, 8, 1, then stops.
        Do
            Digo = False
            j = CurrentSPRecord - i
            k = CurrentSPRecord + i
            If j > 0 And j <= NumRecords Then
                Me.LeeRecordSHP(Indicador(j))
                'Verifica si se sale del encerramiento del polígono
                If RecordSHP.InsideShapePolygon(Sitio) Then
                    LeeRecordDBF(Indicador(j))
                    ' CurrentSPRecord holds a position in Indicador, not a record number.
                    CurrentSPRecord = j
                    RecOrdDBF.Iguala(RecordDBF)
                    RecOrdSHP.Iguala(RecordSHP)
                    Return RecordDBF
                Else
                    Digo = True
                End If
            End If
            If k > 0 And k <= NumRecords Then
                Me.LeeRecordSHP(Indicador(k))
                'Verifica si se sale del encerramiento del polígono
                If RecordSHP.InsideShapePolygon(Sitio) Then
                    LeeRecordDBF(Indicador(k))
                    CurrentSPRecord = k
                    RecOrdDBF.Iguala(RecordDBF)
                    RecOrdSHP.Iguala(RecordSHP)
                    Return RecordDBF
                Else
                    Digo = True
                End If
            End If
            i += 1
        Loop While Digo
        Return Nothing
    End Function



    ''' <summary>
    ''' This is the 100-byte main header of the SHP and SHX files. It holds seven big-endian
    ''' integers, then Version and ShapeType little-endian, the box, and the Z and M ranges as
    ''' doubles.
    ''' </summary>
    Private Class SHPHeader
        Private FileCode As Integer
        Private Unused_1 As Integer, Unused_2 As Integer
        Private Unused_3 As Integer, Unused_4 As Integer
        Private Unused_5 As Integer
        Public FileLength As Integer
        Private Version As Integer
        Public ShapeType As Integer
        Public Box As Crisis.Geometry.BoundingBox
        Private Zmin As Double, Zmax As Double
        Private Mmin As Double, Mmax As Double

        Public Sub IgualaCon(ByVal newShapeHeader As SHPHeader)
            With newShapeHeader
                Me.FileCode = .FileCode
                Me.Unused_1 = .Unused_1 : Me.Unused_2 = .Unused_2
                Me.Unused_3 = .Unused_3 : Me.Unused_4 = .Unused_4
                Me.Unused_5 = .Unused_5 : Me.FileLength = .FileLength
                Me.Version = .Version : Me.ShapeType = .ShapeType
                Me.Box.Iguala(.Box)
                Me.Zmin = .Zmin : Me.Zmax = .Zmax
                Me.Mmin = .Mmin : Me.Mmax = .Mmax
            End With
        End Sub

        'Grabación directa del encabezado
        Public Sub Escribe(ByVal fs As FileStream)
            'Clase que se usa para escribir
            Dim Bw As New BinaryWriter(fs)

            'Lo sitúa al principio
            fs.Position = 0
            ' NetworkToHostOrder swaps the bytes on a little-endian host. The same swap turns
            ' host order into file order, so it serves for writing as well as reading.
            Bw.Write(NetworkToHostOrder(Me.FileCode))
            Bw.Write(NetworkToHostOrder(Me.Unused_1))
            Bw.Write(System.Net.IPAddress.NetworkToHostOrder(Me.Unused_2))
            Bw.Write(NetworkToHostOrder(Me.Unused_3))
            Bw.Write(NetworkToHostOrder(Me.Unused_4))
            Bw.Write(NetworkToHostOrder(Me.Unused_5))
            Bw.Write(NetworkToHostOrder(Me.FileLength))
            Bw.Write(Me.Version)
            Bw.Write(Me.ShapeType)
            Me.Box.Escribe(fs)
            Bw.Write(Me.Zmin)
            Bw.Write(Me.Zmax)
            Bw.Write(Me.Mmin)
            Bw.Write(Me.Mmax)
        End Sub

        Public Sub New(ByVal newShapeType As Integer)
            Me.FileCode = 9994
            Me.Unused_1 = 0
            Me.Unused_2 = 0
            Me.Unused_3 = 0
            Me.Unused_4 = 0
            Me.Unused_5 = 0
            'La longitud FileLength tiene que tomar 50 de inicio
            'porque este header ocupa 100 Bytes que son 50 Word
            Me.FileLength = 50
            Me.Version = 1000
            Me.ShapeType = newShapeType
            ' Minimums start at 1e20 and maximums at -1e20, so any real coordinate is smaller
            ' or larger than them.
            Me.Box = New Crisis.Geometry.BoundingBox(1.0E+20, -1.0E+20, 1.0E+20, -1.0E+20)
            Me.Zmin = 0.0#
            Me.Zmax = 0.0#
            Me.Mmin = 0.0#
            Me.Mmax = 0.0#
        End Sub

        Public Sub Clear()
            Me.FileCode = 0
            Me.FileLength = 0
            Me.Version = 0
            Me.ShapeType = TiposShape.NullShape
            Me.Box.Clear()
            Me.Zmin = 0.0#
            Me.Zmax = 0.0#
            Me.Mmin = 0.0#
            Me.Mmax = 0.0#
        End Sub

        Public Sub Lee(ByVal fs As FileStream)
            'Clase que se usa para leer
            Dim Br As New BinaryReader(fs)

            'Lo sitúa al principio
            fs.Position = 0

            Me.FileCode = NetworkToHostOrder(Br.ReadInt32)
            Me.Unused_1 = NetworkToHostOrder(Br.ReadInt32)
            Me.Unused_2 = NetworkToHostOrder(Br.ReadInt32)
            Me.Unused_3 = NetworkToHostOrder(Br.ReadInt32)
            Me.Unused_4 = NetworkToHostOrder(Br.ReadInt32)
            Me.Unused_5 = NetworkToHostOrder(Br.ReadInt32)
            Me.FileLength = NetworkToHostOrder(Br.ReadInt32)
            'Son 4 Word iguales, no necesitan reverso
            Me.Version = Br.ReadInt32
            Me.ShapeType = Br.ReadInt32
            Me.Box.Lee(fs)
            Me.Zmin = Br.ReadDouble
            Me.Zmax = Br.ReadDouble
            Me.Mmin = Br.ReadDouble
            Me.Mmax = Br.ReadDouble
        End Sub
    End Class


    ''' <summary>
    ''' This is the 32-byte dBase file header, all little-endian: 4 one-byte fields, NumRecords
    ''' (4), two lengths (2 each), Reserved_1 (2), two flags (1 each), 4, 8, two bytes and 2.
    ''' Field order must match the file.
    ''' </summary>
    Private Class DBFHeader
        Private Version As Byte, YY As Byte, MM As Byte, DD As Byte
        'Número total de registros cargados
        Public NumRecords As Integer
        Public HeaderStructureLength As Short
        'Longitud de cada registro de la estructura en Bytes
        Public RecordLength As Short
        Private Reserved_1 As Short, IncTransaction As Byte, EncrFlag As Byte
        Private FreeRecordThread As Integer, MultiUser As Long
        Private MDXFlag As Byte
        ''' <summary>
        ''' Kept as read and written back; LeeRecordDBF reads text the same way whatever it holds.
        ''' </summary>
        Friend LangDriver As Byte
        Private Reserved_2 As Short

        Public Sub IgualaCon(ByVal newDBFHeader As DBFHeader)
            With newDBFHeader
                Me.Version = .Version : Me.YY = .YY : Me.MM = .MM
                Me.DD = .DD : Me.NumRecords = .NumRecords
                Me.HeaderStructureLength = .HeaderStructureLength
                Me.RecordLength = .RecordLength
                Me.Reserved_1 = .Reserved_1 : Me.Reserved_2 = .Reserved_2
                Me.IncTransaction = .IncTransaction : Me.EncrFlag = .EncrFlag
                Me.FreeRecordThread = .FreeRecordThread
                Me.MultiUser = .MultiUser : Me.MDXFlag = .MDXFlag
                Me.LangDriver = .LangDriver
            End With
        End Sub

        'Grabación directa del encabezado
        Public Sub Escribe(ByVal fs As FileStream)
            'Clase que se usa para escribir
            Dim Bw As New BinaryWriter(fs)

            'Lo sitúa al principio
            fs.Position = 0
            Bw.Write(Me.Version)
            Bw.Write(Me.YY)
            Bw.Write(Me.MM)
            Bw.Write(Me.DD)
            Bw.Write(Me.NumRecords)
            Bw.Write(Me.HeaderStructureLength)
            Bw.Write(Me.RecordLength)
            Bw.Write(Me.Reserved_1)
            Bw.Write(Me.IncTransaction)
            Bw.Write(Me.EncrFlag)
            Bw.Write(Me.FreeRecordThread)
            Bw.Write(Me.MultiUser)
            Bw.Write(Me.MDXFlag)
            Bw.Write(Me.LangDriver)
            Bw.Write(Me.Reserved_2)
        End Sub

        Public Sub New()
            Me.Version = 3 : Me.YY = 0 : Me.MM = 0 : Me.DD = 0
            Me.NumRecords = 0 : Me.HeaderStructureLength = 0
            Me.RecordLength = 0 : Me.Reserved_1 = 0 : Me.IncTransaction = 0
            Me.EncrFlag = 0 : Me.FreeRecordThread = 0 : Me.MultiUser = 0
            ' &H59 is 89, the language driver byte every file made here carries.
            Me.MDXFlag = 0 : Me.LangDriver = &H59 : Me.Reserved_2 = 0
        End Sub

        Public Sub New(ByVal newYY As Byte, ByVal newMM As Byte, ByVal newDD As Byte, _
                    ByVal newNumRecords As Integer, ByVal newHeaderStructureLength As Short, _
                    ByVal newRecordLength As Short)
            Me.Version = 3
            Me.YY = newYY : Me.MM = newMM
            Me.DD = newDD : Me.NumRecords = newNumRecords
            Me.HeaderStructureLength = newHeaderStructureLength
            Me.RecordLength = newRecordLength
            Me.Reserved_1 = 0 : Me.IncTransaction = 0
            Me.EncrFlag = 0 : Me.FreeRecordThread = 0 : Me.MultiUser = 0
            Me.MDXFlag = 0 : Me.LangDriver = &H59 : Me.Reserved_2 = 0
        End Sub

        Public Sub Lee(ByVal fs As FileStream)
            'Clase que se usa para leer
            Dim Bw As New BinaryReader(fs)

            'Lo sitúa al principio
            fs.Position = 0
            Me.Version = Bw.ReadByte
            Me.YY = Bw.ReadByte
            Me.MM = Bw.ReadByte
            Me.DD = Bw.ReadByte
            Me.NumRecords = Bw.ReadInt32
            Me.HeaderStructureLength = Bw.ReadInt16
            Me.RecordLength = Bw.ReadInt16
            Me.Reserved_1 = Bw.ReadInt16
            Me.IncTransaction = Bw.ReadByte
            Me.EncrFlag = Bw.ReadByte
            Me.FreeRecordThread = Bw.ReadInt32
            Me.MultiUser = Bw.ReadInt64
            Me.MDXFlag = Bw.ReadByte
            Me.LangDriver = Bw.ReadByte
            Me.Reserved_2 = Bw.ReadInt16
        End Sub
    End Class

    ''' <summary>
    ''' An 8-byte SHX entry: the record offset and content length, both in 16-bit words and
    ''' big-endian.
    ''' </summary>
    Private Class SHPIndexRecord
        Public Offset As Integer
        Public ContentLength As Integer

        Public Sub Lee(ByVal fs As FileStream)
            'Clase que se usa para leer
            Dim Bw As New BinaryReader(fs)
            'Los números se recogen en el formato mas significativo a la izda (big endian)
            'Si cae sobre el sistema alpha, que le cambie el camino
            Offset = NetworkToHostOrder(Bw.ReadInt32)
            ContentLength = NetworkToHostOrder(Bw.ReadInt32)
        End Sub

        Public Sub Escribe(ByVal fs As FileStream)
            Dim Bw As New BinaryWriter(fs)

            'Los números pasan al formato MSBF (big endiand)
            Bw.Write(NetworkToHostOrder(Offset))
            Bw.Write(NetworkToHostOrder(ContentLength))
        End Sub
    End Class



    Private Function OffsetRecordSHP(ByVal index As Integer) As Long
        ' The value is in 16-bit words; multiply by 2 for bytes.
        Return CLng(Pointer(index))
    End Function

    Private Function OffsetRecordDBF(ByVal index As Integer) As Long
        ' Example: header 97, record length 26, record 3 gives 97 + 2 * 26 = 149.
        Return HeaderDBF.HeaderStructureLength + (index - 1) * HeaderDBF.RecordLength
    End Function

    Private Function OffsetRecordSHX(ByVal index As Integer) As Long
        ' Example: record 3 gives 100 + 2 * 8 = 116.
        Return 100 + (index - 1) * 8
    End Function


    Private Function ComputeRecordLength() As Integer
        Dim i As Integer
        ' The sum starts at 1 for the deletion-flag byte.
        Dim Suma As Integer = 1
        For i = 1 To NumCampos
            Suma += Campos(i).FieldLength
        Next i
        Return Suma
    End Function


    ''' <summary>
    ''' Sums this file's field values onto accumulationPolygon's records and writes a new
    ''' shapefile named resultingPolBaseFileName &amp; "_AC". The returned list holds messages,
    ''' and an empty list means the file was written.
    ''' </summary>
    Public Function AcumulaEnPoligono(ByVal nombreCampos As ArrayList, _
                                    ByVal resultingPolBaseFileName As String, ByVal accumulationPolygon As Shape) As ArrayList

        Dim respuesta As New ArrayList
        Select Case Me.ShapeType
            Case TiposShape.Point, TiposShape.PolyLine, TiposShape.Polygon, TiposShape.PointM, TiposShape.PolyLineM, TiposShape.PolygonM
            Case Else
                respuesta.Add("El archivo shape no es del tipo adecuado")
                Return respuesta
        End Select


        Dim shOut As Shape
        'Campos de entrada y salida
        Dim indCampo() As Integer
        Dim outCampo() As DBFFieldDescriptor, rec As DBFRecord
        Dim i, j As Integer, nombre As String, k As Integer
        Dim NPx, NPy As Short
        Dim ObjSUB As ObjectSubdivision
        Dim Epsn As Double, DY As Double, DX As Double
        Dim Xmin, Ymin, Xmax, Ymax As Double, p As Integer
        'Total acumulados para cada registro Y en cada campo


        'Accumulated result
        Dim total(,) As Double
        Dim valor, PesoNormalizado As Double

        If nombreCampos.Count = 0 Then
            respuesta.Add("La lista de campos está vacía")
            Return respuesta
        End If

        'Chequeo consistencia
        ReDim indCampo(nombreCampos.Count), outCampo(nombreCampos.Count)
        For i = 1 To nombreCampos.Count
            nombre = Trim(nombreCampos(i - 1).ToString())
            indCampo(i) = Me.GetFieldIndex(nombre)
            If indCampo(i) = 0 Then respuesta.Add("No existe el campo " + nombre)
            ' Output fields are type F, 15 wide with 5 decimals, named as given without
            ' trimming.
            outCampo(i) = New DBFFieldDescriptor(nombreCampos(i - 1).ToString(), "F"c, 15, 5)
        Next i
        If respuesta.Count > 0 Then Return respuesta

        Xmin = Me.Bounds.Xmin : Ymin = Me.Bounds.Ymin
        Xmax = Me.Bounds.Xmax : Ymax = Me.Bounds.Ymax
        ' The 50 by 50 grid only sizes the subdivision step: half the smaller cell, never
        ' below 0.005. Example: bounds 98 by 49 give DX 2 and DY 1, so Epsn is 0.5.
        NPx = 50 : NPy = 50
        'Sólo para calcular un valor de epsilon
        DX = (Xmax - Xmin) / (NPx - 1) : DY = (Ymax - Ymin) / (NPy - 1)
        Epsn = Math.Min(DX, DY) / 2.0#
        If Epsn < 0.005 Then Epsn = 0.005

        ' total(p, k) is indexed by target record and field, with slot 0 unused in both.
        ReDim total(accumulationPolygon.NumRecords, nombreCampos.Count)
        ObjSUB = New ObjectSubdivision()

        'Itera para todos los campos
        RaiseEvent Avance(0.0#)
        For i = 1 To Me.NumRecords
            Me.LeeRecord(i)
            'Hace una subdivisión fina
            ObjSUB.Initialize(Epsn)
            ObjSUB.Subdivide(Me.RecordSHP, 0)

            'Itera por cada punto
            For j = 1 To ObjSUB.NumPoints
                'Pondremos una puerta de seguridad que sólo sale de la iteración
                'cuando el punto está cerrado dentro del envolvente
                If accumulationPolygon.InsideShapeBounds(ObjSUB.Point(j).Posicion) Then
                    For p = 1 To accumulationPolygon.NumRecords
                        accumulationPolygon.LeeRecordSHP(p)
                        ' Each point goes to the first target record that contains it, and
                        ' Exit For keeps overlapping targets from counting it twice. Points
                        ' outside every target record are dropped.
                        If accumulationPolygon.RecordSHP.InsideShapePolygon(ObjSUB.Point(j).Posicion) Then
                            For k = 1 To nombreCampos.Count
                                PesoNormalizado = ObjSUB.Point(j).Peso
                                ' Blank fields count as 0 through the forced numeric read, and
                                ' each value is scaled by the point's weight.
                                valor = CDbl(Me.GetCurrentValueOfField(nombreCampos(k - 1).ToString(), True)) * PesoNormalizado
                                total(p, k) += valor
                            Next k
                            Exit For
                        End If
                    Next p
                End If
            Next j

            RaiseEvent Avance(i / Me.NumRecords * 100.0#)
        Next i
        RaiseEvent Avance(100.0#)

        'Los escribe los valores en la salida
        'Abre los campos de salida e inserta los valores por registro de salida
        shOut = New Shape()
        nombre = resultingPolBaseFileName & "_AC"
        shOut.OpenCreate(nombre, accumulationPolygon.ShapeType, outCampo)
        'Modifica los valores del shape
        For p = 1 To accumulationPolygon.NumRecords
            accumulationPolygon.LeeRecordSHP(p)
            rec = New DBFRecord(True, nombreCampos.Count)
            For k = 1 To nombreCampos.Count
                rec(k) = total(p, k)
            Next k
            shOut.AddRecord(rec, accumulationPolygon.RecordSHP)
        Next


        'Cierra el archivo shape de salida
        shOut.Close()
        Return respuesta
    End Function

    ''' <summary>
    ''' Acumula valores en el shape sobre una grilla regular. No hay trucos con el contorno
    ''' Las unidades de Dx y Dy van en función de las del archivo shape de entrada (si son
    ''' grados los ángulos de longitud, latitud); si los ángulos son UTM Norte y Este, en
    ''' unidades métricas.
    ''' </summary>
    ''' <param name="nombreCampos"></param>
    ''' <param name="rasterBaseFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 20100201
    ''' </history>
    Public Function AcumulaEnRaster(ByVal nombreCampos As ArrayList, _
                                    ByVal rasterBaseFileName As String, _
                                    ByVal Nx As Short, ByVal Ny As Short) As ArrayList
        Dim respuesta As New ArrayList
        Select Case Me.ShapeType
            Case TiposShape.Point, TiposShape.PolyLine, TiposShape.Polygon, TiposShape.PointM, TiposShape.PolyLineM, TiposShape.PolygonM
            Case Else
                respuesta.Add("El archivo shape no es del tipo adecuado")
                Return respuesta
        End Select

        'Cadenas auxiliares
        Dim Temp As String

        'DimensionesMapaRaster
        Dim Xmin, Ymin, Xmax, Ymax As Double, Dx, Dy As Double
        'Índice que apunta al campo que se va a explorar
        Dim indCampo() As Integer
        'Variables de lectura/escritura
        Dim Punto As System.Drawing.Point
        Dim i, j, k, NumPuntos As Integer

        'Mapas raster de salida
        Dim Raster() As ModGRN

        Dim ObjSUB As ObjectSubdivision
        Dim ZSI, ZSI_1 As Double

        If nombreCampos.Count = 0 Then
            respuesta.Add("La lista de campos está vacía")
            Return respuesta
        Else
            ReDim indCampo(nombreCampos.Count)
            For i = 1 To nombreCampos.Count
                Temp = Trim(nombreCampos(i - 1).ToString())
                indCampo(i) = Me.GetFieldIndex(Temp)
                If indCampo(i) = 0 Then respuesta.Add("No existe el campo " + Temp)
            Next
            If respuesta.Count > 0 Then
                Return respuesta
            End If

            Xmin = Me.Bounds().Xmin : Ymin = Me.Bounds().Ymin
            Xmax = Me.Bounds().Xmax : Ymax = Me.Bounds().Ymax
            ' Nx and Ny count nodes including both edges, so each must be at least 2. Example:
            ' a span of 0 to 100 with Nx 11 gives Dx 10.
            Dx = (Xmax - Xmin) / (Nx - 1)
            Dy = (Ymax - Ymin) / (Ny - 1)
            'Resetea la capa Raster conteniendo el mapa de acumulación
            NumPuntos = nombreCampos.Count
            ReDim Raster(NumPuntos)
            For k = 1 To NumPuntos
                ' All rasters share the same extent and size, so indices taken from Raster(1)
                ' serve every field.
                Raster(k) = New ModGRN(TipoVariable.TipoSingle, Nx, Ny, Xmin, Xmax, Ymin, Ymax, 1.0E+20, -1.0E+20)
            Next
            Dim Epsi As Double
            Epsi = Math.Min(Dx, Dy) / 2.0#
            If Epsi < 0.005 Then Epsi = 0.005

            RaiseEvent Avance(0.0#)
            ObjSUB = New ObjectSubdivision()
            'Abre los campos
            For i = 1 To Me.NumRecords
                Me.LeeRecord(i)
                ObjSUB.Initialize(Epsi)
                ObjSUB.Subdivide(Me.RecordSHP, 0)
                For j = 1 To ObjSUB.NumPoints
                    Punto = Raster(1).SacaIndices(ObjSUB.Point(j).Posicion, TipoInterpolacion.LowerBounds)
                    For k = 1 To NumPuntos
                        ZSI = CDbl(Me.GetCurrentValueOfField(indCampo(k), True)) * ObjSUB.Point(j).Peso
                        ZSI_1 = CDbl(Raster(k).GetZ(Punto.X, Punto.Y))
                        ' Each weighted value is added to what the node already holds.
                        Raster(k).SetZValue(Punto.X, Punto.Y, ZSI + ZSI_1)
                    Next

                Next
                RaiseEvent Avance(i / Me.NumRecords * 100.0#)
            Next
            RaiseEvent Avance(100)

            'Escribe cada una de las variables segregadas de Raster
            For k = 1 To NumPuntos
                ' Each field gets its own file: base, underscore, trimmed field name and .grd.
                Temp = rasterBaseFileName & "_" & Trim(nombreCampos(k - 1).ToString()) & ".grd"
                Raster(k).WriteToFile(Temp, VersionesGRNSoportadas.Surfer6Binario)
            Next k
            Return respuesta
        End If
    End Function

    ''' <summary>
    ''' Crea un archivo grilla version 6 con el campo rasterizado denominado
    ''' igual que di campo, la x asignda a la variable (lon) e y (lat)
    ''' </summary>
    ''' <param name="datosgeo"></param>
    ''' <param name="nombreCampos">Num campos del archivo</param>
    ''' <returns></returns>
    ''' <remarks>Escribe un archivo grilla 6 por cada variable cargada.</remarks>
    Public Shared Function RasterizaShape(ByVal datosgeo As String, ByVal nombreCampos As ArrayList, _
                       ByVal Dx As Double, ByVal Dy As Double, ByVal tipoVar As TipoVariable) As ArrayList
        Dim respuesta As New ArrayList
        Dim nombre As String, InDir As String

        Dim indCampo() As Integer

        'Objetos Transformación y Ráster
        Dim Grilla() As ModGRN
        Dim i, j, CNT, a As Integer
        Dim sh As New Shape()
        Dim Xmin, Ymin, Xmax, Ymax As Double, N_X, N_Y As Integer
        Dim MiError As Exception
        Dim Punto As PointType, Rec As DBFRecord, valor As Double
        Dim arcFIN As String, NX_1, NY_1 As Short
        ' After a successful open, every return path closes this Shape.
        If Not sh.OpenRead(datosgeo) Then
            respuesta.Add("Archivo shape incorrecto. El proceso termina")
            Return respuesta
        End If

        'Sólo admite shapes de tipo polígono
        Select Case CType(sh.ShapeType, TiposShape)
            Case TiposShape.Polygon, TiposShape.PolygonM, TiposShape.PolygonZ
            Case Else
                sh.Close()
                respuesta.Add("El archivo shape no es tipo polígono")
                Return respuesta
        End Select

        'Vincula las variables con los campos del archivo origen
        ReDim indCampo(nombreCampos.Count)
        For i = 1 To nombreCampos.Count
            nombre = Trim(nombreCampos(i - 1).ToString())
            indCampo(i) = sh.GetFieldIndex(nombre)
            If indCampo(i) = 0 Then
                respuesta.Add("No existe el campo " & nombre)
            End If
        Next i

        If respuesta.Count > 0 Then
            sh.Close() : Return respuesta
        End If

        'Calcula los números de filas y columnas del archivo ráster
        Xmin = sh.Bounds.Xmin : Ymin = sh.Bounds.Ymin
        Xmax = sh.Bounds.Xmax : Ymax = sh.Bounds.Ymax

        ' Nodes include both edges, and CType rounds to the nearest integer. Example: a span
        ' of 0 to 100 with Dx 10 gives 11.
        N_X = CType((Xmax - Xmin) / Dx + 1, Integer)
        N_Y = CType((Ymax - Ymin) / Dy + 1, Integer)
        Try
            ' A count above 32767 throws OverflowException, which is caught; the message is
            ' returned and the file closed.
            NX_1 = CType(N_X, Short) : NY_1 = CType(N_Y, Short)
        Catch MiError
            respuesta.Add(MiError.Message)
            sh.Close() : Return respuesta
        End Try

        ReDim Grilla(nombreCampos.Count)
        'Inicializa las grillas ráster para rasterizar los datos
        For i = 1 To nombreCampos.Count
            ' Grids start at 0, and nodes outside every polygon keep that value.
            Grilla(i) = New ModGRN(tipoVar, NX_1, NY_1, Xmin, Xmax, Ymin, Ymax, 0.0#, 0.0#)
        Next i

        CNT = 0
        For i = 1 To NX_1
            For j = 1 To NY_1
                Punto = New PointType()
                Punto = Grilla(1).GetCoordinates(i, j)
                'Si se mete en el interior del polígono, hace el cálculo de
                'extracción del atributo correspondiente a ese punto
                If sh.InsideShape(Punto) Then
                    Rec = New DBFRecord(True, sh.NumCampos)
                    Rec = sh.SacaAtributo(Punto)
                    For a = 1 To nombreCampos.Count
                        valor = CDbl(sh.GetCurrentValueOfField(indCampo(a), True))
                        Grilla(a).SetZValue(i, j, valor)
                    Next
                End If
                CNT = CNT + 1
                ' Progress is the share of nodes visited, CNT / (NX_1 * NY_1).
                RaiseEvent Avance(CNT / (CDbl(NX_1) * CDbl(NY_1)) * 100.0#)
            Next j
        Next i

        'Escribe los archivos grilla con los datos rasterizados
        'en la carpeta origen del archivo shape fuente
        InDir = System.IO.Path.GetDirectoryName(datosgeo)
        For j = 1 To nombreCampos.Count
            arcFIN = ""
            If tipoVar = TipoVariable.TipoSingle Then
                arcFIN = InDir & "\" & Trim(nombreCampos(j - 1).ToString()) & ".grd"
            Else
                'No hace ni puñetisma ilusión rotular una variable con un número
                'o crea confusión. Mejor usar .grn
                arcFIN = InDir & "\" & Trim(nombreCampos(j - 1).ToString()) & ".grn"
            End If
            Grilla(j).WriteToFile(arcFIN, VersionesGRNSoportadas.Surfer6Binario)
        Next j
        sh.Close()
        Return respuesta
    End Function

    'Versión antigua
    Public Function RasterizaViejo(ByVal ArchBase As String, ByVal Dx As Single, _
                            ByVal DY As Single, ByVal Campo As String, _
                            ByVal Operacion As String, _
                            ByVal FactorDivisivo As Single) As MapaBIL
        Dim NumCampo As Integer

        Dim Salida As New MapaBIL, TempSingle As Single, Indices As New System.Drawing.Point()
        Dim procesa(0, 0) As Integer

        Dim Operac As String = UCase(Operacion)
        Dim MiPunto As PointType, NumXMAX As Integer, NumYMAX As Integer, i As Integer
        Dim ValorLeidoSingle As Single, ValorAcumulado As Single
        Dim TotaleraX As Double, TotaleraY As Double
        Dim DejaX As Double, DejaY As Double

        ' Only shape type 1 is accepted.
        If Me.ShapeType <> TiposShape.Point Then
            Return Nothing
        End If

        ' The operation name is compared after UCase, so case does not matter.
        Select Case Operac
            Case "SUMA", "PROMEDIO"
            Case Else
                Return Nothing
        End Select

        'Buscando campo
        NumCampo = 0
        For i = 1 To Me.NumCampos
            If Campos(i).Nombre = Campo Then
                NumCampo = i : Exit For
            End If
        Next i
        If NumCampo = 0 Then
            Return Nothing
        End If
        'Creando capa vacia
        Salida.OpenCreate(ArchBase) : TotaleraX = Bounds.Xmin
        TotaleraY = Bounds.Ymax : DejaX = Bounds.Xmax : DejaY = Bounds.Ymin
        ' Two extra cells are added per axis, and the far edge is moved to fit. Example: a
        ' span of 10 with Dx 2 gives 7 columns, and DejaX becomes Xmin + 12.
        NumXMAX = CType((DejaX - TotaleraX) / Dx + 2, Integer)
        NumYMAX = CType((TotaleraY - DejaY) / DY + 2, Integer)
        DejaX = TotaleraX + (NumXMAX - 1) * Dx
        DejaY = TotaleraY - (NumYMAX - 1) * DY
        ' The origin is the top-left corner, Xmin and Ymax, so rows step by -DY going down.
        Salida.LlenaHeaders("I", NumYMAX, NumXMAX, 32, TotaleraX, _
                            TotaleraY, Dx, -DY)

        If Operac = "PROMEDIO" Then
            ReDim procesa(NumXMAX, NumYMAX)
        End If
        For i = 1 To NumRecords
            LeeRecordSHP(i) : LeeRecordDBF(i)

            ' The first point of each record sets its cell.
            MiPunto = RecordSHP.GetPoint(1, 0)
            Indices = Salida.SacaIndices(CSng(MiPunto.x), CSng(MiPunto.y), TipoInterpolacion.Closest)
            'Hace el rebanado de la fórmula. Tiene en cuenta que el
            'campo cargado en ColRegDBF es vat
            ValorLeidoSingle = CSng(GetCurrentValueOfField(NumCampo, True)) / FactorDivisivo

            Select Case Operac
                Case "SUMA" : Salida.AddToPoint(Indices.X, Indices.Y, ValorLeidoSingle)
                Case "PROMEDIO"
                    ValorAcumulado = CSng(Salida.GetPoint(Indices.X, Indices.Y))
                    TempSingle = (ValorAcumulado * procesa(Indices.X, Indices.Y) + ValorLeidoSingle) / (procesa(Indices.X, Indices.Y) + 1)
                    Salida.AddToPoint(Indices.X, Indices.Y, TempSingle - ValorAcumulado)
                    procesa(Indices.X, Indices.Y) = procesa(Indices.X, Indices.Y) + 1
            End Select
        Next i
        Return Salida
    End Function

End Class
