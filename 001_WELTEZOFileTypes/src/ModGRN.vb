Imports WELTEZO.FileTypes.Enumeraciones
Imports Crisis.Geometry
Imports System.Drawing
Imports System.IO
Imports System.Text

''' <summary>
''' Holds one surface grid. Exactly one of the six typed arrays, the one matching mvarTipo, is
''' dimensioned; ResizeGrid empties the other five. Nodes use indices 1..Nx and 1..Ny; index 0
''' is allocated, but no loop here reads or writes it.
''' </summary>
<Serializable()>
<CLSCompliant(True)>
Public Class ModGRN

#Region "Declaraciones"
    Private mvarTipo As TipoVariable = TipoVariable.TipoVacio
    Friend mvarHeader As GridHeader
    Private mvarArchivo As String

    ''' <summary>
    ''' ReDim (Nx, Ny) gives bounds 0..Nx and 0..Ny. Example: Nx = 3, Ny = 2 allocates 4 x 3
    ''' cells, of which 6 hold data.
    ''' </summary>
    Private ZByte(,) As Byte
    Private ZShort(,) As Int16
    Private ZInteger(,) As Int32
    Private ZSingle(,) As Single
    Private ZDouble(,) As Double
    Private ZLong(,) As Long

    ''' <summary>
    ''' porcAvance runs from 0 to 100. It is raised once per row, then once more at 100 when the
    ''' loop ends. Handlers run synchronously inside the read or write.
    ''' </summary>
    Public Event Avance(mensaje As String, porcAvance As Double)
#End Region

#Region "Constructores"
    ''' <summary>
    ''' Crea un ModGRN nuevo de tamaño dado
    ''' </summary>
    ''' <param name="newType">TipoVariable del nuevo modGRN</param>
    ''' <param name="newNx">Número de columnas del nuevo modGRN</param>
    ''' <param name="newNy">Número de filas del nuevo modGRN</param>
    ''' <param name="newXlo">X mínima</param>
    ''' <param name="newXhi">X máxima</param>
    ''' <param name="newYlo">Y mínima</param>
    ''' <param name="newYhi">Y máxima</param>
    ''' <param name="newZlo">Z mínima</param>
    ''' <param name="newZhi">Z máxima</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal newType As TipoVariable, ByVal newNx As Short, ByVal newNy As Short, ByVal newXlo As Double, ByVal newXhi As Double, ByVal newYlo As Double, ByVal newYhi As Double, ByVal newZlo As Double, ByVal newZhi As Double)
        ' Order matters: ResizeGrid reads Nx, Ny and Tipo, so the header and mvarTipo must be
        ' set before it runs.
        mvarHeader = New GridHeader(newNx, newNy, newXlo, newXhi, newYlo, newYhi, newZlo, newZhi)
        mvarTipo = newType
        mvarHeader.mvarVersion = ModGRN.TipoToVersion(newType)
        ResizeGrid() 'Calcula y dimensiona la matriz del modGRN para que quepa el header que se acaba de definir
    End Sub

    ''' <summary>
    ''' Inicia un grid vacio sin header
    ''' </summary>
    ''' <param name="newType"></param>
    ''' <remarks></remarks>
    Public Sub New()
        Me.New(TipoVariable.TipoSingle)
    End Sub

    Public Sub New(newType As TipoVariable)
        'Inicia la dimension del grid a su dimension actual: 0! porque los índices de las matrices se inician a cero
        mvarHeader = New GridHeader
        ' No arrays are dimensioned here. A read method or ResizeGrid must run before
        ' SetZValue is used.
        mvarTipo = newType
        mvarHeader.mvarVersion = ModGRN.TipoToVersion(newType)
    End Sub

    ''' <summary>
    ''' Crea un nuevo modGRN con las características del header
    ''' </summary>
    ''' <param name="newTipo">Tipo de variable</param>
    ''' <param name="header">Header del nuevo modGRN</param>
    ''' <remarks></remarks>
    Public Sub New(newTipo As TipoVariable, header As GridHeader)
        ' The cloned header's version is overwritten to match newTipo.
        mvarHeader = header.SuperClon
        mvarTipo = newTipo
        mvarHeader.mvarVersion = ModGRN.TipoToVersion(newTipo)
        ResizeGrid()
    End Sub
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Limpia el grid en memoria
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ' The arrays become zero-length and the type becomes TipoVacio, so GetZ returns
        ' Nothing for any index.
        mvarHeader = New GridHeader
        mvarArchivo = ""
        mvarTipo = TipoVariable.TipoVacio
        ReDim ZByte(-1, -1)
        ReDim ZShort(-1, -1)
        ReDim ZInteger(-1, -1)
        ReDim ZSingle(-1, -1)
        ReDim ZDouble(-1, -1)
        ReDim ZLong(-1, -1)
    End Sub

    ''' <summary>
    ''' Escala por factor multiplicador
    ''' </summary>
    ''' <param name="factor"></param>
    ''' <remarks></remarks>
    Public Sub Escala(ByVal factor As Double)

        If factor = 1 Then Exit Sub

        ' Integer types round each product to the nearest value, with ties to even, and a
        ' product outside the type's range throws, for example a Byte 200 with factor 2. That
        ' error is rethrown as a plain Exception, and rows already done stay scaled. Only the
        ' live array changes; the header Zlo and Zhi keep their values.
        Try
            Select Case Me.mvarTipo
                Case TipoVariable.TipoByte
                    Dim ZmincB As Byte = CType(Me.Zhi * factor, Byte)
                    Dim ZmaxcB As Byte = CType(Me.Zlo * factor, Byte)
                    For I As Integer = 1 To Me.Nx
                        For j As Integer = 1 To Me.Ny
                            ZByte(I, j) = CType(ZByte(I, j) * factor, Byte)
                        Next j
                    Next I
                Case TipoVariable.TipoShort
                    Dim ZminS As Short = CType(Me.Zhi * factor, Int16)
                    Dim ZmaxS As Short = CType(Me.Zlo * factor, Int16)
                    For I As Integer = 1 To Me.Nx
                        For j As Integer = 1 To Me.Ny
                            ZShort(I, j) = CType(ZShort(I, j) * factor, Int16)
                        Next j
                    Next I
                Case TipoVariable.TipoInteger
                    Dim ZminI As Integer = CType(Me.Zhi * factor, Int32)
                    Dim ZmaxI As Integer = CType(Me.Zlo * factor, Int32)
                    For I As Integer = 1 To Me.Nx
                        For j As Integer = 1 To Me.Ny
                            ZInteger(I, j) = CType(ZInteger(I, j) * factor, Int32)
                        Next j
                    Next I
                Case TipoVariable.TipoLong
                    Dim ZminL As Long = CType(Me.Zhi * factor, Long)
                    Dim ZmaxL As Long = CType(Me.Zlo * factor, Long)
                    For I As Integer = 1 To Me.Nx
                        For j As Integer = 1 To Me.Ny
                            ZLong(I, j) = CType(ZLong(I, j) * factor, Long)
                        Next j
                    Next I
                Case TipoVariable.TipoSingle
                    Dim ZminSng As Single = CType(Me.Zhi * factor, Single)
                    Dim ZmaxSng As Single = CType(Me.Zlo * factor, Single)
                    For I As Integer = 1 To Me.Nx
                        For j As Integer = 1 To Me.Ny
                            ZSingle(I, j) = CType(ZSingle(I, j) * factor, Single)
                        Next j
                    Next I
                Case TipoVariable.TipoDouble
                    Dim ZminD As Double = CType(Me.Zhi * factor, Double)
                    Dim ZmaxD As Double = CType(Me.Zlo * factor, Double)

                    For I As Integer = 1 To Me.Nx
                        For j As Integer = 1 To Me.Ny
                            ZDouble(I, j) = CType(ZDouble(I, j) * factor, Double)
                        Next j
                    Next I
            End Select
        Catch e As Exception
            Throw New Exception("Scaling of modGRN failed")
        End Try
    End Sub

    ''' <summary>
    ''' Lee y valida el header de un archivo modGRN
    ''' </summary>
    ''' <param name="Archivo">Nombre del archivo modGRN</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadValidateHeaderFromFile(ByVal Archivo As String) As String
        ' Returns "" on success, otherwise a message; a blank or missing name does not throw.
        ' Only the header and file name change. mvarTipo and the arrays are untouched, so they
        ' may not match the new header until a full read.
        If Archivo = "" Then Return "El nombre del archivo GRN es nulo"
        If Not File.Exists(Archivo) Then Return "No existe el archivo GRN" & Archivo
        ' Created outside the Try, so errors opening the file, such as access denied,
        ' propagate instead of becoming a message.
        Dim fs As New FileStream(Archivo, FileMode.Open, FileAccess.Read)
        Try
            mvarHeader = GridHeader.Read(fs)
            If mvarHeader Is Nothing Then Return "No se reconoce la versión del encabezado del archivo " & Archivo
            mvarArchivo = Archivo
            Return ""
        Catch e As Exception
            Return "Error abriendo archivo GRN: " & e.Message
        Finally
            If Not IsNothing(fs) Then fs.Close()
        End Try
    End Function

    ''' <summary>
    ''' Lee un archivo modGRN desde archivo y llena el header de la clase
    ''' </summary>
    ''' <param name="Arch">Archivo asociado</param>
    ''' <remarks></remarks>
    Public Function ReadGRNFromFile(ByVal Arch As String) As String
        If Arch = "" Then Return "El nombre del archivo GRN está en blanco"
        If Not File.Exists(Arch) Then Return "No existe el archivo " & Arch
        Dim fs As New FileStream(Arch, FileMode.Open, FileAccess.Read)
        ' The header is read here only to choose the reader. The stream is rewound because
        ' every reader reads the header again itself.
        Dim header = GridHeader.Read(fs)
        fs.Position = 0
        Try
            ' NoSoportada returns a message, and Finally still closes the stream. Every other
            ' binary version, Surfer7Binario included, goes to ReadNextBinaryGRN.
            Select Case header.Version
                Case VersionesGRNSoportadas.Surfer6ASCII
                    readGRNASCIIFile(fs)
                Case VersionesGRNSoportadas.Colombia
                    readColASCIIFile(fs)
                Case VersionesGRNSoportadas.NoSoportada
                    Return "Formato no soportado"
                Case Else
                    ReadNextBinaryGRN(fs)
            End Select
            ' Set only after a full read. GetZValueFromBinary reopens this path later.
            mvarArchivo = Arch
            Return ""
        Catch e As Exception
            Return "Error abriendo archivo GRN: " & e.Message
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try

    End Function

    ''' <summary>
    ''' Lee el archivo modGRN definido en fs con un formato y tamaño conocidos y compatibles con la clase; para extraer secciones del archivo sin necesidad de abrirlo para cada lectura.
    ''' </summary>
    ''' <param name="fs">filestream apuntando al archivo</param>
    ''' <remarks>Todos los parámetros de la clase; tamaño,dimensiones,etc. deben estar definidos de antemano.</remarks>
    Public Sub ReadNextBinaryGRN(fs As FileStream)

        ' The stream must sit at the start of a header. The reader is not disposed, so fs
        ' stays open, and after return it points just past the last value; another call can
        ' then read the next grid in the same stream.
        Dim fbr As New BinaryReader(fs)

        'Read the header for this formatted file
        mvarHeader = GridHeader.Read(fs)
        ' Versions not listed here leave mvarTipo as it was, and the read then follows that
        ' earlier type.
        Select Case mvarHeader.Version
            Case VersionesGRNSoportadas.Surfer7Binario
                mvarTipo = mvarHeader.mvarSizeSurfer7
            Case VersionesGRNSoportadas.GRNByte
                mvarTipo = TipoVariable.TipoByte
            Case VersionesGRNSoportadas.GRNDouble
                mvarTipo = TipoVariable.TipoDouble
            Case VersionesGRNSoportadas.GRNInteger
                mvarTipo = TipoVariable.TipoInteger
            Case VersionesGRNSoportadas.GRNLong
                mvarTipo = TipoVariable.TipoLong
            Case VersionesGRNSoportadas.GRNShort
                mvarTipo = TipoVariable.TipoShort
            Case VersionesGRNSoportadas.Surfer6Binario
                mvarTipo = TipoVariable.TipoSingle
        End Select
        'Prepare the array to receive the variable
        ResizeGrid()

        'Read File (the Z coordinate is ordered from xmin to xmax per each given y column)
        ';  for each x get all the Ys
        Dim ii, jj As Integer
        ' Values are stored row after row, each row from column 1 to Nx. Example with Nx = 3:
        ' the fourth value in the file is node (1, 2).
        Select Case Tipo
            Case TipoVariable.TipoByte
                For jj = 1 To Ny
                    For ii = 1 To Nx
                        SetZValue(ii, jj, fbr.ReadByte)
                    Next ii
                    ' / is floating division, so row 1 of Ny = 4 reports 25.
                    RaiseEvent Avance("Reading file", jj / Ny * 100)
                Next jj
            Case TipoVariable.TipoDouble
                For jj = 1 To Ny
                    For ii = 1 To Nx
                        SetZValue(ii, jj, fbr.ReadDouble)
                    Next ii
                    RaiseEvent Avance("Reading file", jj / Ny * 100)
                Next jj
            Case TipoVariable.TipoInteger
                For jj = 1 To Ny
                    For ii = 1 To Nx
                        'Owing to the funny bahaviour of vb6, this is converted from long to integer
                        ZInteger(ii, jj) = fbr.ReadInt32
                    Next ii
                    RaiseEvent Avance("Reading file", jj / Ny * 100)
                Next jj
            Case TipoVariable.TipoLong
                For jj = 1 To Ny
                    For ii = 1 To Nx
                        SetZValue(ii, jj, fbr.ReadInt64)
                    Next ii
                    RaiseEvent Avance("Reading file", jj / Ny * 100)
                Next jj
            Case TipoVariable.TipoShort
                For jj = 1 To Ny
                    For ii = 1 To Nx
                        SetZValue(ii, jj, fbr.ReadInt16)
                    Next ii
                    RaiseEvent Avance("Reading file", jj / Ny * 100)
                Next jj
            Case TipoVariable.TipoSingle
                For jj = 1 To Ny
                    For ii = 1 To Nx
                        SetZValue(ii, jj, fbr.ReadSingle)
                    Next ii
                    RaiseEvent Avance("Reading file", jj / Ny * 100)
                Next jj
        End Select
        RaiseEvent Avance("File read", 100)
    End Sub

    ''' <summary>
    ''' Escribe el modGRN a un archivo modGRN
    ''' </summary>
    ''' <param name="ArchGRD">Archivo de salida</param>
    ''' <remarks></remarks>
    Public Sub WriteToFile(ByVal ArchGRD As String, Optional format As VersionesGRNSoportadas = VersionesGRNSoportadas.Surfer6Binario)
        'Writes modGRN file in specified version format
        Dim fs As FileStream

        If File.Exists(ArchGRD) Then
            File.Delete(ArchGRD)
        End If

        fs = New FileStream(ArchGRD, FileMode.Create, FileAccess.Write)
        fs.Position = 0
        WriteNextGRN(fs, format)
        mvarArchivo = ArchGRD
        fs.Close()

    End Sub

    ''' <summary>
    ''' Write GRN to FileStream at the position given in that fs. The output type will be according to the header loaded to the class
    ''' </summary>
    ''' <param name="fs">Filestream to pass as reference.</param>
    ''' <remarks></remarks>
    Public Sub WriteNextGRN(fs As FileStream, format As VersionesGRNSoportadas)
        ' format only chooses between binary and text output. The binary values follow the
        ' grid's current Tipo, not format, so passing GRNByte for a Double grid still writes
        ' eight-byte values. Surfer7Binario and Colombia raise InvalidCastException.
        Select Case format
            Case VersionesGRNSoportadas.Surfer6Binario, VersionesGRNSoportadas.GRNDouble, VersionesGRNSoportadas.GRNByte, VersionesGRNSoportadas.GRNShort, VersionesGRNSoportadas.GRNInteger, VersionesGRNSoportadas.GRNLong
                WriteBinary(fs)
            Case VersionesGRNSoportadas.Surfer6ASCII
                WriteAscii(fs)
            Case Else
                Throw New System.InvalidCastException("No hay función de escritura para tipo " & format.ToString)
        End Select
    End Sub

    ''' <summary>
    ''' Obtiene el valor de ZValue en las coordenadas nodales indicadas
    ''' </summary>
    ''' <param name="I">Columna</param>
    ''' <param name="J">Row</param>
    ''' <returns>Word,Integer,Long,Single,Double</returns>
    ''' <remarks>Null si no ha sido dimensionado o no existe ModGRN</remarks>
    Public Function GetZ(ByVal I As Integer, ByVal J As Integer) As Object
        'verifica indices
        If I <= 0 Or I > Nx Then Return Nothing
        If J <= 0 Or J > Ny Then Return Nothing
        Select Case mvarTipo
            Case TipoVariable.TipoByte
                Return ZByte(I, J)
            Case TipoVariable.TipoDouble
                Return ZDouble(I, J)
            Case TipoVariable.TipoInteger
                Return ZInteger(I, J)
            Case TipoVariable.TipoLong
                Return ZLong(I, J)
            Case TipoVariable.TipoShort
                Return ZShort(I, J)
            Case TipoVariable.TipoSingle
                Return ZSingle(I, J)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Entrega el valor de ZValue en el Punto dado sobre el grid. 
    ''' </summary>
    ''' <param name="Punto">Posición en que se calcula el valor de la variable.</param>
    ''' <param name="Metodo">Tipo de interpolación:
    ''' MinNode: Valor del punto menor del area de contribución al punto
    ''' MaxNode: Valor del punto mayor del área de contribución
    ''' LinInterp: Interpolación lineal de 2 variables en 4 nodos.
    ''' NonLinInterp: no disponible
    ''' </param>
    Public Function GetZValue(ByVal Punto As PointType, ByVal Metodo As TipoInterpolacion) As Double

        Select Case Metodo
            ' LowerBounds and UpperBounds return one node value. A node off the grid returns
            ' 0.
            Case TipoInterpolacion.LowerBounds, TipoInterpolacion.UpperBounds
                Dim pp As Point
                pp = mvarHeader.SacaIndices(Punto, Metodo)
                Return GetZ(pp.X, pp.Y)
            Case TipoInterpolacion.LinInterp
                'Interpola los 4 nodos correspondientes
                ';  Nodes  : Array de los vertices del área donde está el punto (local index)
                ';  Globals: Array de los índices globales (matriz z-indices) de esos nodos
                Dim xn As Double
                Dim i1 As Integer
                ' Fractional node index along X: 1 at Xlo and Nx at Xhi. Example: Xlo = 0, Xhi
                ' = 100, Nx = 11 and x = 37 give xn = 4.7, so i1 = 4, fX2 = 0.7 and fX1 = 0.3.
                xn = 1 + (Punto.x - Xlo) * (Nx - 1) / (Xhi - Xlo)
                ' Int floors before CInt converts, so negative fractions go down. The Min
                ' clamp keeps i1 + 1 within Nx at Xhi: xn = 11 gives i1 = 10 and fX2 = 1,
                ' putting all the weight on node 11.
                i1 = Math.Min(CInt(Int(xn)), Nx - 1)
                Dim fX1, fX2 As Double
                fX2 = xn - i1
                fX1 = 1 - fX2

                Dim yn As Double
                Dim j1 As Integer

                yn = 1 + (Punto.y - Ylo) * (Ny - 1) / (Yhi - Ylo)
                j1 = Math.Min(CInt(Int(yn)), Ny - 1)
                Dim fY1, fY2 As Double
                fY2 = yn - j1
                fY1 = 1 - fY2

                'sustrae las 4 profundidades
                ';  z1,z2,z3 y z4
                Dim z1, z2, z3, z4 As Double
                ' GetZ gives Nothing for indices outside 1..Nx or 1..Ny, and Nothing assigned
                ' to a Double becomes 0, so nodes off the grid count as 0.
                z1 = GetZ(i1, j1)
                z2 = GetZ(i1 + 1, j1)
                z3 = GetZ(i1 + 1, j1 + 1)
                z4 = GetZ(i1, j1 + 1)

                ' Bilinear weights. The four weights always sum to 1.
                Dim fx As Double = fX1 * fY1 * z1 + fY1 * fX2 * z2 + fY2 * fX2 * z3 + fX1 * fY2 * z4

                ' Any other Metodo, such as NonLinInterp, falls past this Select, and the
                ' function returns 0.
                Return fx
        End Select

    End Function

    ''' <summary>
    ''' Entrega el valor de ZValue en el Punto dado sobre el grid. 
    ''' Lee directamente del disco sin cargar el modGRN a memoria.
    ''' </summary>
    ''' <param name="Punto">Posición en que se calcula el valor de la variable.</param>
    ''' <param name="Metodo">METODO DE INTERPOLACION</param>
    ''' <remarks>Optimizado para lectura binaria Surfer6.</remarks>
    Public Overloads Function GetZValueFromBinary(ByVal Punto As PointType, ByVal Metodo As TipoInterpolacion) As Double
        'Reads just the specific bytes, instead of the whole file again

        Select Case mvarHeader.Version
            Case VersionesGRNSoportadas.NoSoportada, VersionesGRNSoportadas.Surfer6ASCII, VersionesGRNSoportadas.Colombia
                Throw New Exception("Lectura binaria no implementada para este tipo de archivo: " & mvarHeader.Version.ToString)
        End Select
        ' The header version and mvarTipo must already match the file at mvarArchivo, as
        ' ReadGRNFromFile leaves them. The file is reopened on every call.
        Dim bytes As Integer = NumBytes(mvarTipo)

        'Read binary force returns a double, no matter which is the internal vartype.
        Dim fs As New FileStream(Me.mvarArchivo, FileMode.Open, FileAccess.Read)
        'Sustrae los indices y el offset en el archivo
        ';  para el algoritmo de interpolación se toman el lowerbound por delante, el   lower y lowerbound de laterales, y el valor superior de los vertices inferiores del cuadrante
        Dim p1 As Point = mvarHeader.SacaIndices(Punto, Metodo)
        ' Byte offset of node p1, counted from the start of the file plus one. The reads below
        ' subtract that one again. Example: HeaderLength 56, four-byte values, Nx = 10, node
        ' (3, 2): 1 + 56 + 4 * (1 * 10 + 2) = 105, read at position 104.
        Dim lOffN1 As Long = 1 + mvarHeader.HeaderLength + bytes * ((p1.Y - 1) * Nx + (p1.X - 1))

        Dim z1, z2, z3, z4 As Double
        Dim fbr As New BinaryReader(fs)
        Select Case Metodo
            Case TipoInterpolacion.UpperBounds, TipoInterpolacion.LowerBounds
                'el indice (0,0) existe en el header, hay que eliminarlo del calculo.
                ';   no se incluye en el buffer!
                fs.Position = lOffN1 - 1
                Select Case Me.Tipo
                    Case TipoVariable.TipoByte
                        z1 = fbr.ReadByte
                    Case TipoVariable.TipoDouble
                        z1 = fbr.ReadDouble
                    Case TipoVariable.TipoInteger
                        z1 = fbr.ReadInt32
                    Case TipoVariable.TipoLong
                        z1 = fbr.ReadInt64
                    Case TipoVariable.TipoShort
                        z1 = fbr.ReadInt16
                    Case TipoVariable.TipoSingle
                        z1 = fbr.ReadSingle
                End Select
            Case TipoInterpolacion.LinInterp
                'En el punto igual-distante hay que tomar los valores de los 4 vertices del cuadrante,
                'Dado al algoritmo de tomar los puntos lowerbound del bloque, hay que tomar la flecha existente por delante
                Dim pos1, pos2, pos3, pos4 As Long
                ' Neighbours follow the file's row order: one value further on is the next
                ' column, and Nx values further on is the next row. pos1 to pos4 are nodes (i,
                ' j), (i+1, j), (i+1, j+1) and (i, j+1), the same order that Interpola and
                ' GetZValue weight them in.
                pos1 = lOffN1 - 1
                'para evitar el error de sumar lOffN1 + bytes-1
                pos2 = lOffN1 + bytes - 1
                pos3 = lOffN1 + (Nx + 1) * bytes - 1
                pos4 = lOffN1 + Nx * bytes - 1
                Select Case Me.Tipo
                    Case TipoVariable.TipoByte
                        fs.Position = pos1
                        z1 = fbr.ReadByte
                        fs.Position = pos2
                        z2 = fbr.ReadByte
                        fs.Position = pos3
                        z3 = fbr.ReadByte
                        fs.Position = pos4
                        z4 = fbr.ReadByte
                    Case TipoVariable.TipoDouble
                        fs.Position = pos1
                        z1 = fbr.ReadDouble
                        fs.Position = pos2
                        z2 = fbr.ReadDouble
                        fs.Position = pos3
                        z3 = fbr.ReadDouble
                        fs.Position = pos4
                        z4 = fbr.ReadDouble
                    Case TipoVariable.TipoInteger
                        fs.Position = pos1
                        z1 = fbr.ReadInt32
                        fs.Position = pos2
                        z2 = fbr.ReadInt32
                        fs.Position = pos3
                        z3 = fbr.ReadInt32
                        fs.Position = pos4
                        z4 = fbr.ReadInt32
                    Case TipoVariable.TipoLong
                        fs.Position = pos1
                        z1 = fbr.ReadInt64
                        fs.Position = pos2
                        z2 = fbr.ReadInt64
                        fs.Position = pos3
                        z3 = fbr.ReadInt64
                        fs.Position = pos4
                        z4 = fbr.ReadInt64
                    Case TipoVariable.TipoShort
                        fs.Position = pos1
                        z1 = fbr.ReadInt16
                        fs.Position = pos2
                        z2 = fbr.ReadInt16
                        fs.Position = pos3
                        z3 = fbr.ReadInt16
                        fs.Position = pos4
                        z4 = fbr.ReadInt16
                    Case TipoVariable.TipoSingle
                        fs.Position = pos1
                        z1 = fbr.ReadSingle
                        fs.Position = pos2
                        z2 = fbr.ReadSingle
                        fs.Position = pos3
                        z3 = fbr.ReadSingle
                        fs.Position = pos4
                        z4 = fbr.ReadSingle
                End Select
                z1 = Interpola(Punto, p1, z1, z2, z3, z4)
        End Select
        fs.Close()
        fbr.Close()
        Return z1
    End Function

    ''' <summary>
    ''' Setea el valor de la variable en las coordenadas dadas
    ''' </summary>
    ''' <param name="I">Columna</param>
    ''' <param name="j">Fila</param>
    ''' <param name="Value">Valor a asignar a la variable</param>
    ''' <remarks></remarks>
    Public Sub SetZValue(ByVal I As Integer, ByVal j As Integer, ByVal Value As Object)
        'Sets the value of ZValue at the point given by the indexes
        Dim ValConv As Object = 0

        ' CType to an integer type rounds to the nearest value, with ties to even (2.5 becomes
        ' 2), and throws OverflowException outside the type's range, for example 300 into
        ' Byte.
        Select Case mvarTipo
            Case TipoVariable.TipoByte
                ValConv = CType(Value, Byte)
                ZByte(I, j) = CType(Value, Byte)
            Case TipoVariable.TipoDouble
                ValConv = CType(Value, Double)
                ZDouble(I, j) = CType(Value, Double)
            Case TipoVariable.TipoInteger
                ValConv = CType(Value, Int32)
                ZInteger(I, j) = CType(Value, Int32)
            Case TipoVariable.TipoLong
                ValConv = CType(Value, Long)
                ZLong(I, j) = CType(Value, Long)
            Case TipoVariable.TipoShort
                ValConv = CType(Value, Int16)
                ZShort(I, j) = CType(Value, Int16)
            Case TipoVariable.TipoSingle
                ValConv = CType(Value, Single)
                ZSingle(I, j) = CType(Value, Single)
        End Select
        'Actualiza las fronteras del grid para contemplar el nuevo punto
        mvarHeader.SetZlo(Math.Min(Zlo, CDbl(ValConv)))
        mvarHeader.SetZhi(Math.Max(Zhi, CDbl(ValConv)))
    End Sub

    ''' <summary>
    ''' Ajusta los índices de las matrices del grid al tamaño NX,NY del grid.
    ''' Es destructivo! ya que cambiar el tamaño del array borra el contenido!
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResizeGrid()
        ' Destructive: all six arrays are emptied first, then only the one for Tipo is
        ' allocated, filled with zeros. With TipoVacio all stay empty.
        ReDim ZByte(-1, -1)
        ReDim ZShort(-1, -1)
        ReDim ZInteger(-1, -1)
        ReDim ZSingle(-1, -1)
        ReDim ZDouble(-1, -1)
        ReDim ZLong(-1, -1)
        Select Case Me.Tipo
            Case TipoVariable.TipoByte
                ReDim ZByte(Nx, Ny)
            Case TipoVariable.TipoDouble
                ReDim ZDouble(Nx, Ny)
            Case TipoVariable.TipoInteger
                ReDim ZInteger(Nx, Ny)
            Case TipoVariable.TipoLong
                ReDim ZLong(Nx, Ny)
            Case TipoVariable.TipoShort
                ReDim ZShort(Nx, Ny)
            Case TipoVariable.TipoSingle
                ReDim ZSingle(Nx, Ny)
        End Select
    End Sub

    ''' <summary>
    ''' Asigna el nombre del archivo, para permitir mover el mvarArchivo sin perder la conección
    ''' </summary>
    ''' <param name="Archivo">Nuevo nombre del grid</param>
    ''' <remarks></remarks>
    Public Sub SetFile(ByVal Archivo As String)
        With Me
            mvarArchivo = Archivo
        End With
    End Sub

    ''' <summary>
    ''' Nueva decisión del usuario. Setea el tipo de archivo, diferente al actual
    ''' </summary>
    ''' <param name="newVer"></param>
    ''' <remarks></remarks>
    Public Sub SetVersion(newVer As VersionesGRNSoportadas)
        ' Changes only the header version. mvarTipo and the values stay as they are; no data
        ' is converted.
        mvarHeader.mvarVersion = newVer
    End Sub

    ''' <summary>
    ''' Setea el máximo del valor de la variable del grid
    ''' </summary>
    ''' <param name="newZHi">valor</param>
    ''' <remarks></remarks>
    Public Sub SetZhi(newZHi As Double)
        mvarHeader.SetZhi(newZHi)
    End Sub
    ''' <summary>
    ''' Setea el mínimo del valor de la variable del grid
    ''' </summary>
    ''' <param name="newZlo">valor</param>
    ''' <remarks></remarks>
    Public Sub SetZlo(newZlo As Double)
        mvarHeader.SetZlo(newZlo)
    End Sub
    ''' <summary>
    ''' Limits between 0 and grid size, if it is out of bounds.
    ''' </summary>
    ''' <param name="Punto">Point to be computed (Must be on indexes format to work!)</param>
    ''' <param name="Metodo">Tipo de interpolación:
    ''' LowerBounds: Valor del punto menor del area de contribución al punto
    ''' UpperBounds: Valor del punto mayor del área de contribución
    ''' LinInterp: Interpolación lineal de 2 variables en 4 nodos.
    ''' NonLinInterp: NO DISPONIBLE!!!
    ''' </param>
    Public Function SacaIndices(Punto As PointType, Metodo As TipoInterpolacion) As Point
        Return Me.mvarHeader.SacaIndices(Punto, Metodo)
    End Function

    ''' <summary>
    ''' Verifica si la coordenada X está dentro del grid
    ''' </summary>
    ''' <param name="X">coordenada X</param>
    ''' <returns>True: está dentro del grid</returns>
    ''' <remarks></remarks>
    Public Function InsideX(ByVal X As Double) As Boolean
        Return mvarHeader.InsideX(X)
    End Function
    ''' <summary>
    ''' Verifica si la coordenada Y está dentro del grid
    ''' </summary>
    ''' <param name="Y">coordenada Y</param>
    ''' <returns>True: está dentro del grid</returns>
    ''' <remarks></remarks>
    Public Function InsideY(ByVal Y As Double) As Boolean
        Return mvarHeader.InsideY(Y)
    End Function
    ''' <summary>
    ''' Verifica si un punto (Coordinates) está contenido dentro de los límites definidos por el grid.
    ''' </summary>
    ''' <param name="Coordinates">Coordenadas a verificar</param>
    ''' <value>Boolean 'True': Las coordendas están contenidas en el grid </value>
    Public Function InsideGrid(ByVal Coordinates As PointType) As Boolean
        Return mvarHeader.InsideGrid(Coordinates)
    End Function

    ''' <summary>
    ''' Retorna las coordenadas del punto de control dados I (columna) y J (fila)
    ''' </summary>
    ''' <param name="Icol">Indice de columna</param>
    ''' <param name="JRow">Indice de fila</param>
    ''' <value>PointType,  Coordenadas del punto de control definido por los indices I,J</value>
    ''' <remarks>(*) INDICES NODALES!!!</remarks>
    Public Function GetCoordinates(Icol As Integer, JRow As Integer) As PointType
        Return Me.mvarHeader.GetCoordinates(Icol, JRow)
    End Function

    ''' <summary>
    ''' Devuelve el volumen de una grilla tipo TIN
    ''' </summary>
    ''' <returns>Double,  El volumen del cuerpo.</returns>
    ''' <remarks>Volumen se calcula como el producto del área de la grilla, por las alturas relativas</remarks>
    Public Function GetVolumen() As Double
        ' Each node counts as one full Dx x Dy cell, edge nodes included. Example: 3 x 3 nodes
        ' all equal to 2, with Dx = Dy = 5, give 9 x 2 x 25 = 450. An empty grid gives 0.
        Dim resultado As Double = 0
        For i As Integer = 1 To Nx
            For j As Integer = 1 To Ny
                resultado += CDbl(GetZ(i, j))
            Next
        Next
        Return resultado * Dx * Dy
    End Function

    ''' <summary>
    ''' Entrega los extremos del grid que están en la zona entregada
    ''' </summary>
    ''' <param name="zona">zona entrada como argumento</param>
    ''' <param name="zmin">Z mínima encontrada. Si no hay puntos dentro de la zona zmin = 1e20</param>
    ''' <param name="zmax">Z máxima encontrada. Si no hay puntos dentro de la zona zmax = -1e20</param>
    ''' <remarks></remarks>
    Public Sub MáximosEnZona(ByVal zona As BoundingBox, ByRef zmin As Double, ByRef zmax As Double)
        Dim pt1 As New PointType(zona.Xmin, zona.Ymin, 0)
        Dim pt2 As New PointType(zona.Xmax, zona.Ymax, 0)
        ' Both corners use LowerBounds indices. If p1 is past p2 on either axis the loops do
        ' not run, and zmin and zmax stay at 1e20 and -1e20.
        Dim p1 = mvarHeader.SacaIndices(pt1, TipoInterpolacion.LowerBounds)
        Dim p2 = mvarHeader.SacaIndices(pt2, TipoInterpolacion.LowerBounds)

        Dim vz As Double
        zmin = 1.0E+20
        zmax = -1.0E+20
        For x As Integer = p1.X To p2.X
            For y As Integer = p1.Y To p2.Y
                vz = GetZ(x, y)
                ' Values at or above 1e38 are left out of both extremes. Nodes outside the
                ' grid come back from GetZ as Nothing, read as 0, and do take part.
                If vz < 1.0E+38 Then
                    zmin = Math.Min(zmin, vz)
                    zmax = Math.Max(zmax, vz)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Cambia el tipo de variable del grid, conservando el valor de z.
    ''' Siempre devuelve una versión del grid definida en la nueva variable.
    ''' </summary>
    ''' <param name="newVariableType">Tipo de la nueva variable</param>
    ''' <returns>El grid cambiado</returns>
    Public Function ChangeVariableType(newVariableType As TipoVariable) As ModGRN
        ' Returns this same instance, not a copy, when the type is unchanged or is TipoVacio.
        ' Callers that modify the result modify this grid.
        If newVariableType = Me.mvarTipo Then Return Me
        If newVariableType = TipoVariable.TipoVacio Then Return Me

        Dim newGrid As New ModGRN(newVariableType, mvarHeader)
        'Setea el header
        'Adapta el vmax y vmin al nuevo tipo de variable
        newGrid.SetZhi(-1.0E+20)
        newGrid.SetZlo(1.0E+20)

        'Adapta los valores de las alturas al grid => llena el nuevo grid
        For i As Integer = 1 To Nx
            For j As Integer = 1 To Ny
                ' Narrowing follows SetZValue's rounding. A value outside the new type's range
                ' throws OverflowException and no grid is returned.
                newGrid.SetZValue(i, j, GetZ(i, j))
            Next
        Next
        'La versión se setea según el tipo de variable
        newGrid.mvarHeader.mvarVersion = TipoToVersion(newGrid.mvarTipo)
        Return newGrid
    End Function
#End Region

#Region "PropertyGets"
    ''' <summary>
    ''' Devuelve el ancho de la grilla: Xhi-Xlo
    ''' </summary>
    ''' <value>Double,  Ancho</value>
    Public ReadOnly Property Ancho() As Double
        Get
            Return mvarHeader.Ancho
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el alto de la grilla: Yhi-Ylo
    ''' </summary>
    ''' <value>Double, Alto</value>
    Public ReadOnly Property Alto() As Double
        Get
            Return mvarHeader.Alto
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el espaciamiento de la grilla en el eje x: Ancho/(NX-1)
    ''' </summary>
    ''' <value>Double, espaciamiento</value>
    Public ReadOnly Property Dx() As Double
        Get
            Return mvarHeader.Dx
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el espaciamiento de la grilla en el eje y: Alto/(NY-1)
    ''' </summary>
    ''' <value>Double, espaciamiento</value>
    Public ReadOnly Property Dy() As Double
        Get
            Return mvarHeader.Dy
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el número de columnas (en D.x) de la grilla.
    ''' </summary>
    ''' <value>Long, Columnas</value>
    ''' <remarks> (*) el indice cero (en x o en y) no se incluye en la cuenta</remarks>
    Public ReadOnly Property Nx() As Short
        Get
            Return mvarHeader.Nx
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el número de filas (en D.y) de la grilla.
    ''' </summary>
    ''' <value>Long, Filas</value>
    ''' <remarks>  (*) el indice cero no se incluye en la cuenta</remarks>
    Public ReadOnly Property Ny() As Short
        Get
            Return mvarHeader.Ny
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el valor de la menor X del grid
    ''' </summary>
    ''' <value>Double, Xlo</value>
    Public ReadOnly Property Xlo() As Double
        Get
            Return mvarHeader.Xlo
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el valor de la mayor X del grid
    ''' </summary>
    ''' <value>Double, Xhi</value>
    Public ReadOnly Property Xhi() As Double
        Get
            Return mvarHeader.Xhi
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el valor de la menor Y del grid
    ''' </summary>
    ''' <value>Double, Ylo</value>
    Public ReadOnly Property Ylo() As Double
        Get
            Return mvarHeader.Ylo
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el valor de la mayor Y del grid
    ''' </summary>
    ''' <value>Double, Yhi</value>
    Public ReadOnly Property Yhi() As Double
        Get
            Return mvarHeader.Yhi
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el valor de la menor Z en el grid
    ''' </summary>
    ''' <value>Double, ZLo</value>
    Public ReadOnly Property Zlo() As Double
        Get
            Return mvarHeader.Zlo
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el valor de la mayor Z en el grid.
    ''' </summary>
    ''' <value>Double, ZHi</value>
    Public ReadOnly Property Zhi() As Double
        Get
            Return mvarHeader.Zhi
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el nombre del archivo del grid. Incluye la ruta completa.
    ''' </summary>
    ''' <value>String, Archivo que corresponde al Grid</value>
    Public ReadOnly Property Archivo() As String
        Get
            Return mvarArchivo
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el Header del Grid
    ''' </summary>
    ''' <value>RecHeader, Header del grid</value>
    ''' <remarks></remarks>
    Public ReadOnly Property MyGridHeader() As GridHeader
        Get
            MyGridHeader = mvarHeader
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el tipo de dato almacenado en el Grid
    ''' </summary>
    ''' <value>TipoVariable, tipo de variable del Grid</value>
    Public ReadOnly Property Tipo() As TipoVariable
        Get
            Tipo = mvarTipo
        End Get
    End Property
#End Region

#Region "Métodos de Clase"

    ''' <summary>
    ''' Returns 0 for TipoVacio.
    ''' </summary>
    Public Shared Function NumBytes(tipo As TipoVariable) As Integer
        Select Case tipo
            Case TipoVariable.TipoByte
                Return 1
            Case TipoVariable.TipoDouble
                Return 8
            Case TipoVariable.TipoInteger
                Return 4
            Case TipoVariable.TipoLong
                Return 8
            Case TipoVariable.TipoShort
                Return 2
            Case TipoVariable.TipoSingle
                Return 4
        End Select
    End Function

    Public Shared Function getID(version As VersionesGRNSoportadas) As Byte()
        Select Case version
            Case VersionesGRNSoportadas.Colombia
                Return {78, 67, 79, 76}
            Case VersionesGRNSoportadas.GRNByte
                Return {1, 83, 66, 66}
            Case VersionesGRNSoportadas.GRNDouble
                Return {5, 83, 66, 66}
            Case VersionesGRNSoportadas.GRNInteger
                Return {3, 83, 66, 66}
            Case VersionesGRNSoportadas.GRNLong
                Return {6, 83, 66, 66}
            Case VersionesGRNSoportadas.GRNShort
                Return {2, 83, 66, 66}
            Case VersionesGRNSoportadas.NoSoportada
                Return {0, 0, 0, 0}
            Case VersionesGRNSoportadas.Surfer6ASCII
                Return {68, 83, 65, 65}
            Case VersionesGRNSoportadas.Surfer6Binario
                Return {68, 83, 66, 66}
            Case VersionesGRNSoportadas.Surfer7Binario
                Return {68, 83, 82, 66}
            Case Else
                Return {0, 0, 0, 0}
        End Select
    End Function

    ''' <summary>
    ''' The first byte is left out of the text comparison and used only to tell the SBB variants
    ''' apart. An empty array makes Substring(1) throw, and bytes above 127 decode as "?".
    ''' </summary>
    Public Shared Function getVersion(myID As Byte()) As VersionesGRNSoportadas
        Dim coded As String = Encoding.ASCII.GetString(myID)
        Dim id As String = coded.Substring(1)
        If id = "SAA" Then Return VersionesGRNSoportadas.Surfer6ASCII
        If id = "SBB" Then
            Dim hbyte = myID(0)
            If hbyte = 1 Then Return VersionesGRNSoportadas.GRNByte
            If hbyte = 2 Then Return VersionesGRNSoportadas.GRNShort
            If hbyte = 3 Then Return VersionesGRNSoportadas.GRNInteger
            If hbyte = 5 Then Return VersionesGRNSoportadas.GRNDouble
            If hbyte = 6 Then Return VersionesGRNSoportadas.GRNLong
            If hbyte = 68 Then Return VersionesGRNSoportadas.Surfer6Binario

            Return VersionesGRNSoportadas.NoSoportada
        End If

        If id = "SRB" Then Return VersionesGRNSoportadas.Surfer7Binario

        If id = "COL" Then Return VersionesGRNSoportadas.Colombia

        Return VersionesGRNSoportadas.NoSoportada
    End Function

    ''' <summary>
    ''' Longitud del header para archivos modGRN S6B
    ''' </summary>
    ''' <returns>Integer , 56</returns>
    ''' <remarks></remarks>
    Public Shared Function Surfer6HeaderLength() As Integer
        Return 56
    End Function

    ''' <summary>
    ''' Single is the only type mapped to Surfer6Binario. TipoVacio gives NoSoportada.
    ''' </summary>
    Friend Shared Function TipoToVersion(tipo As TipoVariable) As VersionesGRNSoportadas
        Select Case tipo
            Case TipoVariable.TipoByte
                Return VersionesGRNSoportadas.GRNByte
            Case TipoVariable.TipoDouble
                Return VersionesGRNSoportadas.GRNDouble
            Case TipoVariable.TipoInteger
                Return VersionesGRNSoportadas.GRNInteger
            Case TipoVariable.TipoLong
                Return VersionesGRNSoportadas.GRNLong
            Case TipoVariable.TipoShort
                Return VersionesGRNSoportadas.GRNShort
            Case TipoVariable.TipoSingle
                Return VersionesGRNSoportadas.Surfer6Binario
            Case Else
                Return VersionesGRNSoportadas.NoSoportada
        End Select
    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Lee el header de un archivo GRN, retorna NOTHING si no existe una rutina de carga del formato
    ''' </summary>
    ''' <param name="fs">File stream apuntando al inicio de un archivo GRN</param>
    ''' <remarks></remarks>
    Private Sub ReadHeader(fs As FileStream)
        mvarHeader = GridHeader.Read(fs)
    End Sub

    ''' <summary>
    ''' Writes the header, then the values in the same row-by-row order that ReadNextBinaryGRN
    ''' reads them. The writer is not disposed, so fs stays open for the caller.
    ''' </summary>
    Private Sub WriteBinary(fs As FileStream)
        'Writes binary file with current variable type and current header version.
        mvarHeader.WriteBinary(fs)
        Dim fbw As New BinaryWriter(fs)
        'Write File (Z must be ordered from xmin to xmax per each given y column)
        Select Case Me.Tipo
            Case TipoVariable.TipoByte
                For jj As Integer = 1 To Me.Ny
                    'Por nodo en Y, pone las alturas desde menor X hasta mayor X
                    For ii As Integer = 1 To Me.Nx
                        fbw.Write(ZByte(ii, jj))
                    Next ii
                    RaiseEvent Avance("Writing file", jj / Me.Ny * 100)
                Next jj
            Case TipoVariable.TipoDouble
                For jj As Integer = 1 To Me.Ny
                    For ii As Integer = 1 To Me.Nx
                        fbw.Write(ZDouble(ii, jj))
                    Next ii
                    RaiseEvent Avance("Writing file", jj / Me.Ny * 100)
                Next jj
            Case TipoVariable.TipoInteger
                For jj As Integer = 1 To Me.Ny
                    For ii As Integer = 1 To Me.Nx
                        fbw.Write(ZInteger(ii, jj))
                    Next ii
                    RaiseEvent Avance("Writing file", jj / Me.Ny * 100)
                Next jj
            Case TipoVariable.TipoLong
                For jj As Integer = 1 To Me.Ny
                    For ii As Integer = 1 To Me.Nx
                        fbw.Write(ZLong(ii, jj))
                    Next ii
                    RaiseEvent Avance("Writing file", jj / Me.Ny * 100)
                Next jj
            Case TipoVariable.TipoShort
                For jj As Integer = 1 To Me.Ny
                    For ii As Integer = 1 To Me.Nx
                        fbw.Write(ZShort(ii, jj))
                    Next ii
                    RaiseEvent Avance("Writing file", jj / Me.Ny * 100)
                Next jj
            Case TipoVariable.TipoSingle
                For jj As Integer = 1 To Me.Ny
                    For ii As Integer = 1 To Me.Nx
                        fbw.Write(ZSingle(ii, jj))
                    Next ii
                    RaiseEvent Avance("Writing file", jj / Me.Ny * 100)
                Next jj
        End Select
        RaiseEvent Avance("File read", 100)
    End Sub

    Private Sub WriteAscii(ByRef fs As FileStream)
        'Writes Surfer 6.x ASCII file
        Dim fsw As New StreamWriter(fs)
        mvarHeader.WriteASCII(fsw)
        ' One text line per row, with values separated by two spaces and written with a
        ' decimal point whatever the culture, as readGRNASCIIFile parses them.
        For j As Int16 = 1 To Me.Ny
            'Por nodo en Y, pone las alturas desde menor X hasta mayor X
            For i As Integer = 1 To Me.Nx
                fsw.Write((CDbl(GetZ(i, j))).ToString(System.Globalization.CultureInfo.InvariantCulture) & "  ")
            Next i
            RaiseEvent Avance("Writing file", j / Me.Ny * 100)
            fsw.WriteLine()
        Next j


        ' The StreamWriter is never closed, so this flush is what pushes the buffered text
        ' into fs before the caller closes the stream. Without it the tail of the file would
        ' be lost.
        fsw.Flush()
        RaiseEvent Avance("File read", 100)
    End Sub

    Private Sub Swap(ByRef a As Double, ByRef b As Double)
        Dim c As Double
        c = b
        b = a
        a = c
    End Sub

    Private Sub Swap(ByRef a As Integer, ByRef b As Integer)
        Dim c As Integer
        c = b
        b = a
        a = c
    End Sub

    ''' <summary>
    ''' Encapsula los indices de entrada para una BLM para unirlos solo al leer. Mejora la facilidad de lectura.
    ''' Recibe la seccion y el punto en esa seccion ie GetValueOnAMEByIndex(ILineaBLM,IVerticeBLM)
    ''' </summary>
    ''' <param name="ISeccion">Seccion a la que pertenece el punto buscado</param>
    ''' <param name="JPunto">Punto dentro de la seccion buscada.</param>
    ''' <param name="NumPorSeccion">Número de puntos por seccion, existen en todas rectangulares!</param>
    ''' <remarks></remarks>
    Private Function GetValueLinealIJ(ISeccion As Integer, JPunto As Integer, NumPorSeccion As Integer) As PointType
        ' Sections are laid end to end along the column index: with NumPorSeccion = 5, section
        ' 3 point 2 is column 12. Rows 1, 2 and 3 of that column give x, y and z, so the grid
        ' needs Ny of at least 3; missing nodes read as 0.
        Dim Indice As Integer = (ISeccion - 1) * NumPorSeccion + JPunto

        Return New PointType(CDbl(GetZ(Indice, 1)), CDbl(GetZ(Indice, 2)), CDbl(GetZ(Indice, 3)))
    End Function

    Private Function GetPointFromLinearAME(index As Integer) As PointType
        Return New PointType(CDbl(GetZ(index, 1)), CDbl(GetZ(index, 2)), CDbl(GetZ(index, 3)))
    End Function

    Private Function GetIndiceLinealIJ(ISeccion As Integer, JPunto As Integer, NumPorSeccion As Integer) As Integer
        Return (ISeccion - 1) * NumPorSeccion + JPunto
    End Function

    ''' <summary>
    ''' USAR SOLO EN LECTURA BINARIA PARA S6B!!! Pasa los indices a bytes y al array de datos
    ''' </summary>
    ''' <param name="Punto">Punto que se desea interpolar</param>
    ''' <param name="Indices">Indices restados del header (restando el 1 desde el offset leido para compensar el residuo por naturaleza).</param>
    ''' <param name="z1">Primer Z elegido (normal, ABCD)</param>
    ''' <param name="z2">Siguiente vertice Y (normal +- XY)</param>
    ''' <param name="z3">Siguiente vertice XY (normal + XY)</param>
    ''' <param name="z4">Siguiente vertice X (normal + X) </param>
    ''' <returns>La interpolación lineal de los 4 puntos dados</returns>
    ''' <remarks>(*)HAY QUE SACAR LAS Z ABCD DESDE EL DISCO!</remarks>
    Private Function Interpola(Punto As PointType, Indices As Point, z1 As Double, z2 As Double, z3 As Double, z4 As Double) As Double
        Dim ValorZ As Double

        'Los puntos venidos del disco son A,B,C,D bytes distantes desde el Lower Bunds, porque le fueron sumados 1 en cada indice
        ';    Estando lejos las columnas Y, no existe el problema con que j2 = j3 que existe entre m4 y m5 en las x.
        ';    Esto simplifica el cálculo y lo hace más rápido!

        Dim PtA As PointType
        PtA = mvarHeader.GetCoordinates(Indices.X, Indices.Y)

        Dim fX1, fY1 As Double

        ' Fraction of a cell from node Indices to Punto. Example: Dx = 10, node x = 30 and
        ' Punto x = 37 give fX1 = 0.7.
        fX1 = (Punto.x - PtA.x) / Dx
        fY1 = (Punto.y - PtA.y) / Dy

        'La interpolación es = w1*(1-fx)*(1-fy)+w2*fx*(1-fy)+w3*fx*fy+w4*(1-fx)*fy
        ValorZ = (1 - fX1) * (1 - fY1) * z1 + (1 - fY1) * fX1 * z2 + fY1 * fX1 * z3 + (1 - fX1) * fY1 * z4

        Return ValorZ
    End Function

    Private Overloads Sub readColASCIIFile(fs As FileStream)
        Dim posicionDelHeader = fs.Position
        mvarHeader = GridHeader.Read(fs)
        ' A type set before reading, for example by the constructor, is kept. Otherwise values
        ' are held as Single.
        If mvarTipo = TipoVariable.TipoVacio Then mvarTipo = TipoVariable.TipoSingle
        'Prepare the array to receive the variable
        ResizeGrid()
        ' As in readGRNASCIIFile, this reader starts again at the header and steps over its six lines.
        fs.Position = posicionDelHeader
        Dim reader As New StreamReader(fs)
        For k As Integer = 1 To 6 : reader.ReadLine() : Next
        Dim icurrent As Integer = 0
        Dim line As String
        Dim parts() As String
        ' Rows come in from the top: the first data row goes to row Ny and the last to row 1.
        ' Blank lines before a row are skipped, and a row may run over several lines; with Nx
        ' = 5 and three values per line, each row takes two lines.
        For jj As Integer = 1 To Me.Ny
            'Por nodo en Y, pone las alturas desde menor X hasta mayor X
            Do
                line = reader.ReadLine()
                parts = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Loop While parts.Length = 0
            icurrent = 0 ' Here splits
            For ii As Integer = 1 To Me.Nx
                'Read next number
                'If the line holds fewer than NX elements, the rest are in the next line
                SetZValue(ii, Me.Ny - jj + 1, Double.Parse(parts(icurrent)))
                icurrent += 1
                If icurrent = parts.Length Then
                    ' The next line is read only while columns remain, so every row starts on
                    ' a fresh line. At end of file ReadLine returns Nothing and Split throws,
                    ' which ReadGRNFromFile returns as an error message.
                    If ii < Me.Nx Then
                        icurrent = 0
                        line = reader.ReadLine()
                        parts = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    End If
                End If
            Next ii
            RaiseEvent Avance("Reading file", jj / Me.Ny * 100)
        Next jj
        RaiseEvent Avance("File read", 100)
    End Sub

    Private Overloads Sub readGRNASCIIFile(ByRef fs As FileStream)
        'Number of elements is inverted a bit from original implementation
        ';  for each x get all the Ys
        Dim CI As Integer
        Dim CJ As Integer
        Dim cc() As Char = {" "c, ","c}
        ' The header is read here only to size the grid. The position is restored so the text
        ' reader starts at the header again, and the five ReadLine calls below step over the
        ' header lines, leaving the reader at the first data line.
        Dim posicionDelHeader = fs.Position
        mvarHeader = GridHeader.Read(fs)
        If mvarTipo = TipoVariable.TipoVacio Then mvarTipo = TipoVariable.TipoSingle
        'Prepare the array to receive the variable
        ResizeGrid()
        fs.Position = posicionDelHeader
        'Read File (the Z coordinate is ordered from xmin to xmax per each given y column)
        ';    Again  for each x get all the Ys
        Dim fsr As New StreamReader(fs)
        Dim currentLine As String = ""
        currentLine = fsr.ReadLine
        currentLine = fsr.ReadLine
        currentLine = fsr.ReadLine
        currentLine = fsr.ReadLine
        currentLine = fsr.ReadLine

        CI = 1
        CJ = 1

        Dim records() As String
        Dim value As Double

        ' Values fill row 1 left to right, then row 2, regardless of line breaks, until end of
        ' stream. More than Nx * Ny values make SetZValue index past the array and throw,
        ' which ReadGRNFromFile returns as a message.
        Do
            currentLine = fsr.ReadLine
            records = currentLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            For ii As Integer = 0 To UBound(records)
                value = Double.Parse(records(ii), System.Globalization.CultureInfo.InvariantCulture)
                SetZValue(CI, CJ, value)
                CI += 1
                If CI > Nx Then
                    RaiseEvent Avance("Reading file", CJ / Me.Ny * 100)
                    CI = 1
                    CJ += 1
                End If
            Next ii
        Loop While Not fsr.EndOfStream
        RaiseEvent Avance("File read", 100)
    End Sub
#End Region

End Class
