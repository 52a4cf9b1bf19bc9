Imports WELTEZO.Geometry
Imports WELTEZO.Geometry.Grid
Imports WELTEZO.Geometry.Grid.MallaGrid
<CLSCompliant(True), Serializable()> Public Class MapaBIL
    Private Class BIL_HDR
        ' Notas: BIL es un standard de la ESRI para mapas de granillos. 2 archivos
        ' almacenan datos de un mapa en formato BIL: el archivo .BIL contiene 
        ' los valores de z y un archivo .HDR que contiene metadatos

        ' Caracteristicas : El origen se encuentra en la esquina superior 
        ' izquierda; x positivo a la derecha, y positivo hacia abajo, abscisas y fila
        ' aumentan con el origen. Este standar difiere del de SURFER por el valor
        ' negativo de dY 

        ' La config. tipica del archivo .HDR es
        '   BYTEORDER    I  / I = Vax, MS-Dos; M = Sun, MAC, Silicon
        '   LAYOUT       BIL
        '   NROWS        100 
        '   NCOLS        120
        '   NBANDS       1
        '   NBITS        16
        '   BANDROWBYTES 240
        '   TOTALROWBYTES 240
        '   BANDGAPBYTES  0
        '   NODATA        0
        '   ULXMAP        551040
        '   ULYMAP        7355460
        '   XDIM          30
        '   YDIM          -30
        Public BYTEORDER As String
        Private LAYOUT As String
        Public NROWS, NCOLS As Integer
        Private NBANDS As Integer
        Public NBITS As Byte
        Private BANDROWBYTES As Integer
        Private TOTALROWBYTES As Integer
        Private ULXMAP, ULYMAP As Double
        Private XDIM, YDIM As Double
        Private BANDGAPBYTES As Integer
        Private SKIPBYTES As Integer
        Private NODATA As Double

        Public Sub New()
            BYTEORDER = "I"
            LAYOUT = "BIL"
            NROWS = 0
            NCOLS = 0
            NBANDS = 1
            NBITS = 16
            ' Integer division by 8 gives bytes per row. 120 columns at 16 bits give 240. With
            ' NCOLS = 0 the result is 0.
            BANDROWBYTES = (NCOLS * NBITS) \ 8
            TOTALROWBYTES = BANDROWBYTES
            ULXMAP = 0
            ULYMAP = 0
            XDIM = 0
            YDIM = 0
            BANDGAPBYTES = 0
            SKIPBYTES = 0
            NODATA = 0
        End Sub
        Public Sub New(ByVal newBYTEORDER As String, ByVal newNROWS As Integer, ByVal newNCOLS As Integer, _
        ByVal newNBITS As Byte, ByVal newULXMAP As Double, ByVal newULYMAP As Double, _
        ByVal newXDIM As Double, ByVal newYDIM As Double)
            BYTEORDER = newBYTEORDER
            LAYOUT = "BIL"
            NROWS = newNROWS
            NCOLS = newNCOLS
            NBANDS = 1
            NBITS = newNBITS
            BANDROWBYTES = (NCOLS * NBITS) \ 8
            TOTALROWBYTES = BANDROWBYTES
            ULXMAP = newULXMAP
            ULYMAP = newULYMAP
            XDIM = newXDIM
            ' The header keeps the negated step, and BIL_BLW.Escribe writes -DY, so both files
            ' carry the same sign.
            YDIM = -newYDIM
            BANDGAPBYTES = 0
            SKIPBYTES = 0
            NODATA = 0
        End Sub
        Public Sub Escribe(ByVal ArchivoBase As String)
            ' Pone en archivo ArchivoBase.HDR la informacion del objeto HDR
            Dim NHdrFile As Integer
            Dim NombreArchivo As String
            NombreArchivo = ArchivoBase & ".HDR"
            NHdrFile = FreeFile()
            FileOpen(NHdrFile, NombreArchivo, OpenMode.Output, OpenAccess.Write)

            PrintLine(NHdrFile, "BYTEORDER     " & BYTEORDER)
            PrintLine(NHdrFile, "LAYOUT        " & LAYOUT)
            PrintLine(NHdrFile, "NROWS         " & NROWS)
            PrintLine(NHdrFile, "NCOLS         " & NCOLS)
            PrintLine(NHdrFile, "NBANDS        " & NBANDS)
            PrintLine(NHdrFile, "NBITS         " & NBITS)
            PrintLine(NHdrFile, "BANDROWBYTES  " & BANDROWBYTES)
            PrintLine(NHdrFile, "TOTALROWBYTES " & TOTALROWBYTES)
            PrintLine(NHdrFile, "ULXMAP        " & ULXMAP)
            PrintLine(NHdrFile, "ULYMAP        " & ULYMAP)
            PrintLine(NHdrFile, "XDIM          " & XDIM)
            PrintLine(NHdrFile, "YDIM          " & YDIM)
            PrintLine(NHdrFile, "BANDGAPBYTES  " & BANDGAPBYTES)
            PrintLine(NHdrFile, "SKIPBYTES     " & SKIPBYTES)
            PrintLine(NHdrFile, "NODATA        " & NODATA)
            FileClose(NHdrFile)
        End Sub
        Public Function Lee(ByVal ArchivoBase As String) As Boolean
            ' Lee del archivo ArchivoBase.HDR la informacion del objeto HDR
            Dim NroParametros, NHdrFile As Integer
            Dim NombreArchivo, Linea, Partes() As String
            Dim Palabra As String
            Dim ip As Integer

            NombreArchivo = ArchivoBase & ".HDR"

            If Not IO.File.Exists(NombreArchivo) Then Return False

            NHdrFile = FreeFile()
            FileOpen(NHdrFile, NombreArchivo, OpenMode.Input, OpenAccess.Read)
            Do
                Linea = LineInput(NHdrFile)
                If Trim(Linea) <> "" Then
                    Partes = Split(Linea, " ")
                    ' The value is the last token, so runs of spaces between key and value, which
                    ' Split turns into empty strings, do no harm.
                    NroParametros = UBound(Partes)
                    ' Keys are matched case-sensitively. Unknown keys are ignored, and missing
                    ' keys keep the values they already had.
                    Select Case Partes(0)
                        Case "BYTEORDER" : BYTEORDER = Partes(NroParametros)
                        Case "NROWS" : NROWS = Partes(NroParametros)
                        Case "NCOLS" : NCOLS = Partes(NroParametros)
                        Case "NBANDS" : NBANDS = Partes(NroParametros)
                        ' Val reads a period as the decimal separator whatever the culture and
                        ' gives 0 on text it cannot read. The implicit string conversions on the
                        ' other keys throw instead.
                        Case "NBITS" : NBITS = Val(Partes(NroParametros))
                        Case "ULXMAP" : ULXMAP = Partes(NroParametros)
                        Case "ULYMAP" : ULYMAP = Partes(NroParametros)
                        Case "XDIM" : XDIM = Partes(NroParametros)
                        Case "YDIM" : YDIM = Val(Partes(NroParametros))
                        Case "LAYOUT" : LAYOUT = Partes(NroParametros)
                        Case "SKIPBYTES" : SKIPBYTES = Partes(NroParametros)
                        Case "NODATA" : NODATA = Partes(NroParametros)
                        Case "BANDROWBYTES" : BANDROWBYTES = Partes(NroParametros)
                        Case "TOTALROWBYTES" : TOTALROWBYTES = Partes(NroParametros)
                        Case "BANDGAPBYTES" : BANDGAPBYTES = Partes(NroParametros)
                    End Select
                End If
            Loop While Not EOF(NHdrFile)
            FileClose(NHdrFile)
            Return True
        End Function
    End Class
    Private Class BIL_BLW
        ' El formato BLW contiene las coordenadas del mapa y esta formado
        ' por las siguientes lineas
        ' 0.5        // DX En unidades X
        ' 0          // En unidades X por columna debido a rotacion
        ' 0          // En unidades Y por columna debido a rotacion  
        ' 1580       // DY En unidades Y
        ' 3.67       // Coordenada X del centro de pixel superior izquierdo
        ' 2.83       // Coordenada Y del centro de pixel superior izquierdo
        Public DX As Double
        Private Rot1, Rot2 As Double
        Public DY, X0, Y0 As Double
        Public Sub New(ByVal newDX As Double, ByVal newDY As Double, _
                      ByVal newX0 As Double, ByVal newY0 As Double)
            DX = newDX
            Rot1 = 0
            Rot2 = 0
            DY = newDY
            X0 = newX0
            Y0 = newY0
        End Sub
        Public Sub New()
            DX = 0
            Rot1 = 0
            Rot2 = 0
            DY = 0
            X0 = 0
            Y0 = 0
        End Sub
        Public Sub Escribe(ByVal ArchivoBase As String)
            ' Pone en archivo ArchivoBase.BLW la informacion del objeto BLW
            Dim NBlwFile As Integer
            Dim NombreArchivo As String
            NombreArchivo = ArchivoBase & ".BLW"
            NBlwFile = FreeFile()
            Dim s, s2 As String
            FileOpen(NBlwFile, NombreArchivo, OpenMode.Output, OpenAccess.Write)

            PrintLine(NBlwFile, DX)
            PrintLine(NBlwFile, Rot1)
            PrintLine(NBlwFile, Rot2)
            ' Written as held, so Lee reads back the same sign.
            PrintLine(NBlwFile, DY)
            PrintLine(NBlwFile, X0)
            PrintLine(NBlwFile, Y0)

            FileClose(NBlwFile)
        End Sub
        Public Function Lee(ByVal ArchivoBase As String) As Boolean
            ' Lee del archivo ArchivoBase.BLW la informacion del objeto BLW
            Dim NBlwFile As Integer
            Dim NombreArchivo As String
            NombreArchivo = ArchivoBase & ".BLW"

            If Not IO.File.Exists(NombreArchivo) Then Return False

            NBlwFile = FreeFile()
            Dim s, s2 As String
            FileOpen(NBlwFile, NombreArchivo, OpenMode.Input, OpenAccess.Read)

            ' Values are read in the same order Escribe writes them, and the file must keep that
            ' order.
            Input(NBlwFile, DX)
            Input(NBlwFile, Rot1)
            Input(NBlwFile, Rot2)
            Input(NBlwFile, DY)
            Input(NBlwFile, X0)
            Input(NBlwFile, Y0)

            FileClose(NBlwFile)
            Return True
        End Function
    End Class
    Private ArchivoBase As String

    Private CabezaBIL As New BIL_HDR
    Private CabezaBLW As New BIL_BLW
    Private OpenMode As OpenMode
    Dim fsBIL As System.IO.FileStream
    ' Los valores de Z son almacenados en varios arrays
    ' cada uno con un tipo de dato (byte, short, integer)
    Private ZByte(,) As Byte
    Private ZShort(,) As Short
    Private ZInt(,) As Integer

    Public ReadOnly Property DX() As Double
        Get
            Return CabezaBLW.DX
        End Get
    End Property
    Public ReadOnly Property DY() As Double
        Get
            Return CabezaBLW.DY
        End Get
    End Property
    Public ReadOnly Property X0() As Double
        Get
            Return CabezaBLW.X0
        End Get
    End Property
    Public ReadOnly Property Y0() As Double
        Get
            Return CabezaBLW.Y0
        End Get
    End Property
    Public ReadOnly Property Nbits() As Byte
        Get
            Return CabezaBIL.NBITS
        End Get
    End Property
    Public ReadOnly Property NRows() As Integer
        Get
            Return CabezaBIL.NROWS
        End Get
    End Property
    Public ReadOnly Property NCols() As Integer
        Get
            Return CabezaBIL.NCOLS
        End Get

    End Property

    Public Sub LlenaHeaders(ByVal newBYTEORDER As String, ByVal newNROWS As Integer, ByVal newNCOLS As Integer, _
                           ByVal newNBITS As Byte, ByVal newX0 As Double, ByVal newY0 As Double, _
                           ByVal newXDIM As Double, ByVal newYDIM As Double)
        ' Pone los valores en la cabecera del archivo
        CabezaBIL = New BIL_HDR(newBYTEORDER, newNROWS, newNCOLS, newNBITS, newX0, newY0, newXDIM, newYDIM)
        CabezaBLW = New BIL_BLW(newXDIM, newYDIM, newX0, newY0)
        Select Case CabezaBIL.NBITS
            ' The bounds are inclusive, so index 0 goes unused and cells run from 1 to NCOLS and 1
            ' to NROWS. Only the array that matches NBITS is allocated.
            Case 8 : ReDim ZByte(newNCOLS, newNROWS)
            Case 16 : ReDim ZShort(newNCOLS, newNROWS)
            Case 32 : ReDim ZInt(newNCOLS, newNROWS)
        End Select
    End Sub
    Private Sub EscribeHeaders()
        ' Pone los headers del mapa en archivo
        CabezaBIL.Escribe(ArchivoBase)
        CabezaBLW.Escribe(ArchivoBase)
    End Sub
    Public Function GenerateSurferHead() As GridHeader
        ' These are Short, so a grid over 32767 columns or rows raises OverflowException when
        ' assigned.
        Dim NCols, NFils As Short
        Dim BX0, BY0, BX1, BY1 As Double
        Dim Grid As GridHeader


        NCols = CabezaBIL.NCOLS
        NFils = CabezaBIL.NROWS
        BX0 = CabezaBLW.X0
        BY0 = CabezaBLW.Y0
        ' This is the last node, not the cell edge. X0 = 551040, 120 columns and DX = 30 give
        ' 551040 + 119 * 30 = 554610.
        BX1 = BX0 + (CabezaBIL.NCOLS - 1) * CabezaBLW.DX
        ' When DY is negative, BY1 lies below BY0.
        BY1 = BY0 + (CabezaBIL.NROWS - 1) * CabezaBLW.DY
        Grid = New GridHeader(NCols, NFils, BX0, BX1, BY1, BY0, 0, 0)

        Return Grid
    End Function
    Public Sub Close()
        ' Cierra archivos
        fsBIL.Close()
        ArchivoBase = ""
        OpenMode = Nothing
        ReDim ZByte(-1, 1)
        ReDim ZShort(-1, -1)
        ReDim ZInt(-1, -1)
    End Sub
    Public Function OpenRead(ByVal ArchBase As String) As Boolean
        ' Abre los archivos para lectura
        ' Lee las cabeceras y abre el archivo .BIL

        Dim i5, ZI, IFila As Integer
        Dim s, sMalla() As String
        Dim NombreBIL As String
        Dim Lectura As String


        NombreBIL = ArchBase & ".BIL"
        ' Lee los headers
        If Not CabezaBIL.Lee(ArchBase) Then Return False
        If Not CabezaBLW.Lee(ArchBase) Then Return False

        ' Lee el archivo
        If Not IO.File.Exists(NombreBIL) Then Return False

        ' GetPointRandom only accepts this mode.
        OpenMode = OpenMode.Input
        fsBIL = New IO.FileStream(NombreBIL, IO.FileMode.Open, IO.FileAccess.Read)

        ' Pone el nombre del archivo
        ArchivoBase = ArchBase
        Return True

    End Function
    Public Sub OpenCreate(ByVal ArchBase As String)
        ' Abre los archivo para escritura.
        Dim NombreBIL As String
        NombreBIL = ArchBase & ".BIL"
        OpenMode = OpenMode.Output
        ' Any existing grid is discarded. The headers are written only later, by Escribe.
        If IO.File.Exists(NombreBIL) Then IO.File.Delete(NombreBIL)
        fsBIL = New IO.FileStream(NombreBIL, IO.FileMode.Create, IO.FileAccess.Write)

        ' Pone el nombre del archivo
        ArchivoBase = ArchBase

    End Sub
    Public Sub Escribe()
        ' Escribe los objetos de malla.
        If OpenMode <> OpenMode.Output Then
            Throw New Exception("Trying to write in a BIL Map opened in read mode")
        End If

        ' LlenaHeaders must have run first, so the header holds the size and the array of the
        ' matching type exists.
        EscribeHeaders()

        ' Segun el tipo de datos, Byte, Short o Integer escribe
        Select Case CType(CabezaBIL.NBITS, Integer)

            Case 8 : EscribeMallaByte()
            Case 16 : EscribeMallaShort()
            Case 32 : EscribeMallaInt()

        End Select

    End Sub
    Private Sub EscribeMallaInt()
        Dim IIcol, JJrow As Integer
        Dim br As New IO.BinaryWriter(fsBIL)
        ' Writing starts again at the start of the file, so calling Escribe again overwrites the
        ' grid instead of appending to it.
        fsBIL.Position = 0

        ' Rows are written top to bottom and columns left to right. BinaryWriter writes
        ' little-endian, matching byte order "I".
        For JJrow = 1 To CabezaBIL.NROWS
            For IIcol = 1 To CabezaBIL.NCOLS
                br.Write(ZInt(IIcol, JJrow))
            Next
        Next
    End Sub
    Private Sub EscribeMallaByte()
        Dim IIcol, JJrow As Integer
        Dim br As New IO.BinaryWriter(fsBIL)
        fsBIL.Position = 0

        For JJrow = 1 To CabezaBIL.NROWS
            For IIcol = 1 To CabezaBIL.NCOLS
                br.Write(ZByte(IIcol, JJrow))
            Next
        Next
    End Sub
    Private Sub EscribeMallaShort()
        Dim IIcol, JJrow As Integer
        Dim br As New IO.BinaryWriter(fsBIL)
        fsBIL.Position = 0

        For JJrow = 1 To CabezaBIL.NROWS
            For IIcol = 1 To CabezaBIL.NCOLS
                br.Write(ZShort(IIcol, JJrow))
            Next
        Next
    End Sub
    ''' <summary>
    ''' The whole grid is loaded into memory. OpenRead must come first so that the header size and
    ''' stream are set. Any NBITS other than 8, 16 or 32 loads nothing.
    ''' </summary>
    Public Sub LeeMalla()
        ' Segun el tipo de datos, Byte, Short o Integer lee
        Select Case CType(CabezaBIL.NBITS, Integer)
            Case 8 : LeeMallaByte()
            Case 16 : LeeMallaShort()
            Case 32 : LeeMallaInt()
        End Select
    End Sub
    Private Sub LeeMallaInt()
        Dim IIcol, JJrow As Integer
        Dim br As New IO.BinaryReader(fsBIL)
        ReDim ZInt(CabezaBIL.NCOLS, CabezaBIL.NROWS)
        ' Reading starts at the first byte every time, so LeeMalla can be called again.
        fsBIL.Position = 0

        For JJrow = 1 To CabezaBIL.NROWS
            For IIcol = 1 To CabezaBIL.NCOLS
                ZInt(IIcol, JJrow) = br.ReadInt32
            Next
        Next

    End Sub
    Private Sub LeeMallaShort()
        Dim IIcol, JJrow As Integer
        Dim br As New IO.BinaryReader(fsBIL)
        ReDim ZShort(CabezaBIL.NCOLS, CabezaBIL.NROWS)
        fsBIL.Position = 0

        For JJrow = 1 To CabezaBIL.NROWS
            For IIcol = 1 To CabezaBIL.NCOLS
                ZShort(IIcol, JJrow) = br.ReadInt16
            Next
        Next
    End Sub
    Private Sub LeeMallaByte()
        Dim IIcol, JJrow As Integer
        Dim br As New IO.BinaryReader(fsBIL)
        ReDim ZByte(CabezaBIL.NCOLS, CabezaBIL.NROWS)
        fsBIL.Position = 0

        For JJrow = 1 To CabezaBIL.NROWS
            For IIcol = 1 To CabezaBIL.NCOLS
                ZByte(IIcol, JJrow) = br.ReadByte
            Next
        Next
    End Sub
    ''' <summary>
    ''' VB checks integer overflow by default, so a value or sum outside the element type's range
    ''' raises OverflowException.
    ''' </summary>
    Public Sub AddToPoint(ByVal Icol As Integer, ByVal JRow As Integer, ByVal Valor As Object)
        ' Añade un valor al punto Icol, JRow segun el tipo de datos
        Select Case CType(CabezaBIL.NBITS, Integer)
            Case 8 : ZByte(Icol, JRow) += CType(Valor, Byte)
            Case 16 : ZShort(Icol, JRow) += CType(Valor, Short)
            Case 32 : ZInt(Icol, JRow) += CType(Valor, Integer)
        End Select
    End Sub
    Public Function GetPoint(ByVal ICol As Integer, ByVal JRow As Integer) As Object
        ' Saca el punto ICol, JRow segun el tipo de dato
        Select Case CType(CabezaBIL.NBITS, Integer)
            Case 8 : Return ZByte(ICol, JRow)
            Case 16 : Return ZShort(ICol, JRow)
            Case 32 : Return ZInt(ICol, JRow)
            ' Nothing becomes 0 when converted to Double in GetZ.
            Case Else : Return Nothing
        End Select
    End Function
    Public Function GetPointRandom(ByVal ICol As Integer, ByVal JRow As Integer) As Object
        ' Saca el elemento con El numero de fila = JRow y numero de columna = ICol
        ' accediendo al archivo directamente.
        Dim BitsON As Boolean ' Flag que indica si el mapa puede poner bit rotados
        If OpenMode <> OpenMode.Input Then
            Throw New Exception("Trying to read from a BIL file that has not been opened")
        End If
        ' Only the upper bounds are tested here. Past them the caller gets a message string
        ' instead of a number.
        If ICol > CabezaBIL.NCOLS Or JRow > CabezaBIL.NROWS Then Return "Given point is out of bounds"
        ' BinaryReader always reads little-endian, so only byte order "I" is accepted.
        If CabezaBIL.BYTEORDER <> "I" Then
            Throw New Exception("Not prepared to read BigEndian order")
        Else

            BitsON = False
        End If

        Dim br As New IO.BinaryReader(fsBIL)
        Dim Valor As New Object, Pos, Bytes As Integer
        ' Indices are 1-based and rows are stored one after another. With NCOLS = 120, JRow = 2,
        ' ICol = 3 and 16 bits, Pos = 123 and the byte offset is 122 * 2 = 244.
        Pos = (JRow - 1) * CabezaBIL.NCOLS + ICol
        Bytes = (Pos - 1) * (CabezaBIL.NBITS \ 8)
        fsBIL.Position = Bytes
        Select Case CabezaBIL.NBITS
            Case 8 : Valor = br.ReadByte
            Case 16 : Valor = br.ReadInt16
            Case 32 : Valor = br.ReadInt32
        End Select
        Return Valor
    End Function
    ''' <summary>
    ''' -100000 means the point is outside. Callers must not treat it as a height.
    ''' </summary>
    Public Function GetZ(ByVal X As Double, ByVal Y As Double, ByVal Tipo As TipoInterpolacion) As Double
        ' Si esta dentro del mapa saca el valor de la coordenada Z segun el tipo de interpolacion
        ' Si no saca -100000
        Dim Columna, Fila As System.Drawing.Point
        Dim columnaVecina1, columnaVecina2, filaVecina1, filaVecina2 As System.Drawing.Point
        Dim Avx, Avy, AVx1, AVy1, x3, x4, x5, y5 As Double
        Dim ZValue As Double
        Dim Ignore As TipoInterpolacion
        Dim z1, z2, z3, z4 As Double

        Columna = SacaIndices(X, Y, Tipo)
        ' Only the MinCurvVoronoi path returns a 0 index for a point inside the map, and it never
        ' does, since its indices are clamped to at least 1.
        If Columna.X = 0 Or Columna.Y = 0 Then Return -100000

        Select Case Tipo
            Case TipoInterpolacion.NearestNeightbor, TipoInterpolacion.MinCurvVoronoi
                ZValue = GetPoint(Columna.X, Columna.Y)
            Case TipoInterpolacion.BiLinear
                ' Saca la esquina de la celda que contiene (X, Y)
                x3 = CabezaBLW.X0 + (Columna.X - 1) * CabezaBLW.DX
                y5 = CabezaBLW.Y0 + (Columna.Y - 1) * CabezaBLW.DY

                Avx = (X - x3) / CabezaBLW.DX
                ' In the usual layout DY is negative and so is Y - y5, so Avy comes out between 0
                ' and 1.
                Avy = (Y - y5) / CabezaBLW.DY

                AVx1 = 1 - Avx
                AVy1 = 1 - Avy

                ' The cell index was clamped to NCOLS-1 and NROWS-1 in SacaIndices, so these +1
                ' neighbours stay inside the grid even when the point lies on the last column or
                ' row.
                filaVecina1.X = Columna.X + 1 : filaVecina1.Y = Columna.Y
                filaVecina2.X = Columna.X + 1 : filaVecina2.Y = Columna.Y + 1
                columnaVecina1.X = Columna.X : columnaVecina1.Y = Columna.Y + 1

                ' Saca los 4 valores que quiero promediar
                z1 = GetPoint(Columna.X, Columna.Y)
                z2 = GetPoint(filaVecina1.X, filaVecina1.Y)
                z3 = GetPoint(filaVecina2.X, filaVecina2.Y)
                z4 = GetPoint(columnaVecina1.X, columnaVecina1.Y)

                ' x3 and y5 are reused here as weights, no longer as corner coordinates. With Avx
                ' = 0.25 and Avy = 0.5 the weights are 0.375, 0.125, 0.125 and 0.375, and they
                ' always sum to 1.
                x3 = AVx1 * AVy1
                x4 = Avx * AVy1
                x5 = Avx * Avy
                y5 = AVx1 * Avy
                ' Interpola en función de la cercanía a cada punto
                ZValue = z1 * x3 + z2 * x4 + z3 * x5 + z4 * y5
        End Select
        Return ZValue

    End Function
    Public Sub PutPoint(ByVal Icol As Integer, ByVal Jrow As Integer, ByVal Value As Object)
        ' Pone Value en (Icol, Jrow) según el tipo de datos
        Select Case CType(CabezaBIL.NBITS, Integer)
            Case 8 : ZByte(Icol, Jrow) = CType(Value, Byte)
            Case 16 : ZShort(Icol, Jrow) = CType(Value, Short)
            Case 32 : ZInt(Icol, Jrow) = CType(Value, Integer)
        End Select
    End Sub
    ''' <summary>
    ''' Any Tipo not handled below falls out of the Select and returns the default Point (0, 0),
    ''' which GetZ treats as outside the map.
    ''' </summary>
    Public Function SacaIndices(ByVal X As Double, ByVal Y As Double, ByVal Tipo As TipoInterpolacion) As System.Drawing.Point
        ' Si esta dentro del mapa saca los indices (columna, fila) del punto (X, Y)
        ' Si no saca (0, 0)
        Dim Columna, Fila As System.Drawing.Point
        Dim Idx, Idy As Double
        Dim F, C As Integer
        Dim OrigenX, OrigenY As Double
        Dim columnaVecina1, columnaVecina2, filaVecina1, filaVecina2 As System.Drawing.Point
        Dim Avx, Avy, AVx1, AVy1, x3, x4, x5, y5 As Double

        Idx = CabezaBLW.DX
        Idy = CabezaBLW.DY
        OrigenX = CabezaBLW.X0
        OrigenY = CabezaBLW.Y0
        If Not Me.Inside(X, Y) Then Return New System.Drawing.Point(0, 0)
        Select Case Tipo
            Case TipoInterpolacion.BiLinear, TipoInterpolacion.NearestNeightbor
                ' Saca la columna y fila de la celda que contiene (X, Y)
                Columna.X = Int((X - OrigenX) / Idx) + 1
                Columna.Y = Int((Y - OrigenY) / Idy) + 1

                If Columna.X < 1 Then Columna.X = 1
                If Columna.Y < 1 Then Columna.Y = 1
                If Columna.X > CabezaBIL.NCOLS - 1 Then Columna.X = CabezaBIL.NCOLS - 1
                If Columna.Y > CabezaBIL.NROWS - 1 Then Columna.Y = CabezaBIL.NROWS - 1

                Return Columna

            Case TipoInterpolacion.MinCurvVoronoi

                ' CInt rounds to the nearest whole number, with .5 going to the even value, so
                ' this picks the nearest grid node instead of the cell holding the point.
                C = CInt((X - OrigenX) / Idx) + 1
                F = CInt((Y - OrigenY) / Idy) + 1

                If C < 1 Then C = 1
                If F < 1 Then F = 1
                If C > CabezaBIL.NCOLS Then C = CabezaBIL.NCOLS
                If F > CabezaBIL.NROWS Then C = CabezaBIL.NROWS

                Return New System.Drawing.Point(C, F)
        End Select

    End Function

    Public Function Inside(ByVal X As Double, ByVal Y As Double) As Boolean
        Dim newIdX, newIdY As Double
        newIdX = CabezaBLW.X0 + (CabezaBIL.NCOLS - 1) * CabezaBLW.DX
        ' The product is positive only when X lies beyond both ends, so the test holds for either
        ' sign of DX and counts the edge nodes as inside. For example, with ends 551040 and
        ' 554610, X = 554700 gives 3660 * 90 > 0, which is outside.
        If (X - CabezaBLW.X0) * (X - newIdX) > 0 Then Return False
        newIdY = CabezaBLW.Y0 + (CabezaBIL.NROWS - 1) * CabezaBLW.DY
        If (Y - CabezaBLW.Y0) * (Y - newIdY) > 0 Then Return False
        Return True
    End Function

End Class
