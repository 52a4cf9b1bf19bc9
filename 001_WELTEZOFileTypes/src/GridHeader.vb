Imports Crisis.Geometry
Imports System.IO
Imports WELTEZO.CopiaProfunda
Imports WELTEZO.FileTypes.Enumeraciones
Imports WELTEZO.FileTypes.ModGRN

''' <summary><c>GridHeader</c> contiene informacion pertintente con respecto al archivo grn que lo contiene</summary>
<Serializable(), System.CLSCompliant(True)> _
Public Class GridHeader
  ''' <summary>
  ''' Header size in bytes as measured by Read. It stays 0 for the text layouts and for instances
  ''' not built by Read.
  ''' </summary>
  Private mvarGHsize As Long = 0
  Friend mvarVersion As VersionesGRNSoportadas = VersionesGRNSoportadas.Surfer6Binario
  Private mvarNx As Short = 0
  Private mvarNy As Short = 0
  Private mvarXlo As Double = 0
  Private mvarXhi As Double = 0
  Private mvarYlo As Double = 0
  Private mvarYhi As Double = 0
  ''' <summary>
  ''' Zlo starts above Zhi, which is an inverted range. WriteBinary and WriteASCII write it as it
  ''' stands unless SetZlo and SetZhi are called first.
  ''' </summary>
  Private mvarZlo As Double = 1.0E+20
  Private mvarZhi As Double = -1.0E+20
  ''' <summary>
  ''' Only ReadSurfer7Binario sets this; every other path leaves it TipoVacio.
  ''' </summary>
  Friend mvarSizeSurfer7 As TipoVariable = TipoVariable.TipoVacio

#Region "CONSTRUCTORES"
  ''' <summary>Construye una instancia vacía de la clase <c>GridHeader</c></summary>
  ''' <remarks>Las propiedades que retorna una instancia vacía son <c>Version = Surfer6Binario</c>, <c>Nx = 0</c>, <c>Ny = 0</c>,
  ''' <c>Xlo = 0.0</c>, <c>Xhi = 0.0</c>, <c>Ylo = 0.0</c>, <c>Yhi = 0.0</c>, <c>Zlo = 1.0E+20</c> y <c>Zhi = -1.0E+20</c></remarks>
  Public Sub New()
  End Sub

  ''' <summary>Construye un encabezado Surfer deducido como un punto en una aplicación de contorno</summary>
  ''' <param name="newNx">Número de puntos en dirección x</param>
  ''' <param name="newNy">Número de puntos en dirección y</param>
  ''' <param name="Box">Cuadro que enmarca la aplicación</param>
  ''' <remarks>Las propiedades<c>Zlo</c> y <c>Zhi</c> siempre serán inicalizadas como <c>1.0E+20</c> y <c>-1.0E+20</c></remarks>
  Public Sub New(ByVal newNx As Short, ByVal newNy As Short, ByVal Box As BoundingBox)
    ' Version keeps its default, Surfer6Binario, here and in the other constructors.
    mvarNx = newNx
    mvarNy = newNy
    mvarXlo = Box.Xmin
    mvarXhi = Box.Xmax
    mvarYlo = Box.Ymin
    mvarYhi = Box.Ymax
    mvarZlo = 1.0E+20
    mvarZhi = -1.0E+20
  End Sub

  ''' <summary>Inicializa un encabezado Surfer con los parámetros provistos</summary>
  ''' <param name="newNx">Número de puntos en dirección x</param>
  ''' <param name="newNy">Número de puntos en dirección y</param>
  ''' <param name="newXlo">Valor de x mínimo</param>
  ''' <param name="newXhi">Valor de x máximo</param>
  ''' <param name="newYlo">Valor de y mínimo</param>
  ''' <param name="newYhi">Valor de y máximo</param>
  ''' <param name="newZlo">Valor de z mínimo</param>
  ''' <param name="newZhi">Valor de z máximo</param>
  Public Sub New(ByVal newNx As Short, ByVal newNy As Short, ByVal newXlo As Double, ByVal newXhi As Double, ByVal newYlo As Double, ByVal newYhi As Double, ByVal newZlo As Double, ByVal newZhi As Double)
    mvarNx = newNx
    mvarNy = newNy
    mvarXlo = newXlo
    mvarXhi = newXhi
    mvarYlo = newYlo
    mvarYhi = newYhi
    mvarZlo = newZlo
    mvarZhi = newZhi
  End Sub

  ''' <summary>Inicializa un encabezado Surfer con los parámetros provistos</summary>
  ''' <param name="Xmax">Valor de x máximo</param>
  ''' <param name="Xmin">Valor de x mínimo</param>
  ''' <param name="Ymax">Valor de y máximo</param>
  ''' <param name="Ymin">Valor de y mínimo</param>
  ''' <param name="Delta">Incremento en x y y</param>
  Public Sub New(ByVal Xmax As Double, ByVal Xmin As Double, ByVal Ymax As Double, ByVal Ymin As Double, ByVal Delta As Double)
    ' Int floors, so the extent snaps down to whole steps. Xmin 0, Xmax 10 and Delta 3 give Nx =
    ' Int(3.33) + 1 = 4 and Xhi = 0 + 3 * 3 = 9. Counts above 32767, or a zero Delta, throw
    ' OverflowException when narrowed to Short.
    mvarNx = Int((Xmax - Xmin) / Delta) + 1
    mvarNy = Int((Ymax - Ymin) / Delta) + 1
    mvarXlo = Xmin
    ' Must follow the Nx and Ny assignments, because Xlo, Nx, Ylo and Ny read the fields just set.
    mvarXhi = Xlo + Delta * (Nx - 1)
    mvarYlo = Ymin
    mvarYhi = Ylo + Delta * (Ny - 1)
  End Sub

#End Region




  ''' <summary>Indica el tamaño del encabezado en bytes</summary>
  Public ReadOnly Property HeaderLength() As Long
    Get
      Return mvarGHsize
    End Get
  End Property

  ''' <summary>Indica la versión del archivo cuyo encabezado se está manipulando</summary>
  Public ReadOnly Property Version() As VersionesGRNSoportadas
    Get
      Return mvarVersion
    End Get
  End Property


  ''' <summary>Establece el valor máximo de z en un modelo de interpolación</summary>
  ''' <param name="newZhi">Nuevo valor máximo de z</param>
  ''' <remarks>Sólo tiene efecto en archivos binarios</remarks>
  Public Sub SetZhi(ByVal newZhi As Double)
    mvarZhi = newZhi
  End Sub

  ''' <summary>Establece el valor mínimo de z en un modelo de interpolación</summary>
  ''' <param name="newZlo">Nuevo valor mínimo de z</param>
  ''' <remarks>Sólo tiene efecto en archivos binarios</remarks>
  Public Sub SetZlo(ByVal newZlo As Double)
    mvarZlo = newZlo
  End Sub

  ''' <summary>Determina el incremento en la dirección x</summary>
  Public ReadOnly Property Dx() As Double
    Get
      ' Nx counts nodes, so there are Nx - 1 steps. Xlo 0, Xhi 90 and Nx 10 give Dx = 10. With Nx
      ' = 1 the division is by zero and yields an infinity or NaN, not an exception.
      Return (mvarXhi - mvarXlo) / (mvarNx - 1)
    End Get
  End Property


  ''' <summary>Determina el incremento en la dirección y</summary>
  Public ReadOnly Property Dy() As Double
    Get
      Return (mvarYhi - mvarYlo) / (mvarNy - 1)
    End Get
  End Property


  ''' <summary>Valor x mínimo</summary>
  Public ReadOnly Property Xlo() As Double
    Get
      Return mvarXlo
    End Get
  End Property

  ''' <summary>Valor x máximo</summary>
  Public ReadOnly Property Xhi() As Double
    Get
      Return mvarXhi
    End Get
  End Property

  ''' <summary>Valor y mínimo</summary>
  Public ReadOnly Property Ylo() As Double
    Get
      Return mvarYlo
    End Get
  End Property

  ''' <summary>Valor y máximo</summary>
  Public ReadOnly Property Yhi() As Double
    Get
      Return mvarYhi
    End Get
  End Property

  ''' <summary>Número de columnas</summary>
  Public ReadOnly Property Nx() As Short
    Get
      Return mvarNx
    End Get
  End Property

  ''' <summary>Número de renglones</summary>
  Public ReadOnly Property Ny() As Short
    Get
      Return mvarNy
    End Get
  End Property

  ''' <summary>Valor z mínimo</summary>
  Public ReadOnly Property Zlo() As Double
    Get
      Return mvarZlo
    End Get
  End Property

  ''' <summary>Valor z máximo</summary>
  Public ReadOnly Property Zhi() As Double
    Get
      Return mvarZhi
    End Get
  End Property

  ''' <summary>Diferencia entre Xhi y Xlo</summary>
  ''' <value>Siempre positivo</value>
  Public ReadOnly Property Ancho() As Double
    Get
      Return System.Math.Abs(Xhi - Xlo)
    End Get
  End Property

  ''' <summary>Diferencia entre Yhi y Ylo</summary>
  ''' <value>Siempre positivo</value>
  Public ReadOnly Property Alto() As Double
    Get
      Return System.Math.Abs(Yhi - Ylo)
    End Get
  End Property

  ''' <summary>Separación horizontal calculada en el punto medio en vertical del dominio</summary>
  Public ReadOnly Property AnchoEnMetros() As Double
    Get
      ' Both points share the middle y, so only the x distance enters. The x component from
      ' KiloNormaliza is multiplied by 1000.
      Dim y As Double = (Ylo + Yhi) / 2.0
      Dim PtLo As New PointType(mvarXlo, y, 0)
      Dim PtHi As New PointType(mvarXhi, y, 0)

      Return PtHi.KiloNormaliza(PtLo).x * 1000.0
    End Get
  End Property

  ''' <summary>Separación vertical</summary>
  Public ReadOnly Property AltoEnMetros() As Double
    Get
      ' The y bounds go in the x slot with y = 0, which is why the result is read from .x.
      Dim PtLo As New PointType(mvarYlo, 0, 0)
      Dim PtHi As New PointType(mvarYhi, 0, 0)

      Return PtHi.KiloNormaliza(PtLo).x * 1000.0
    End Get
  End Property

  ''' <summary>Punto medio del dominio</summary>
  Public ReadOnly Property MidPoint() As PointType
    Get
      Return New PointType((Xhi + Xlo) / 2.0, (Yhi + Ylo) / 2.0, 0.0)
    End Get
  End Property


  ''' <summary>Lee el encabezado de memoria</summary>
  ''' <param name="fs">Stream de donde se lee el encabezado</param>
  ''' <exception cref="WrongSurferFormatException">Si los parámetros delimitadores del encabezado no se reconocen automáticamente como correspondientes a las usadas por <a href="http://www.goldensoftware.com/products/surfer/surfer.shtml">Golden Software</a></exception>
  Public Shared Function Read(ByRef fs As FileStream) As GridHeader
    Dim br As BinaryReader
    ' The header may start at a nonzero offset, so lengths are measured from this position.
    Dim count As Long = fs.Position
    br = New BinaryReader(fs)
    Dim v As VersionesGRNSoportadas = getVersion(br.ReadBytes(4))
    ' The four tag bytes are only peeked; each reader starts again at the header start.
    fs.Position = count
    Dim gh As New GridHeader
    Select Case v
      Case VersionesGRNSoportadas.Surfer6ASCII
        gh.ReadSurfer6ASCII(fs)
        ' StreamReader reads ahead in blocks and leaves fs.Position past the header by an unknown
        ' amount, so the text layouts report 0.
        gh.mvarGHsize = 0
      Case VersionesGRNSoportadas.Colombia
        gh.ReadColombia(fs)
        gh.mvarGHsize = 0
      Case VersionesGRNSoportadas.Surfer7Binario
        gh.ReadSurfer7Binario(fs)
        ' ReadSurfer7Binario leaves fs at the first data byte, so this length covers every section
        ' before the values.
        gh.mvarGHsize = fs.Position - count

      Case VersionesGRNSoportadas.Surfer6Binario, VersionesGRNSoportadas.BinarioByte, VersionesGRNSoportadas.BinarioShort, VersionesGRNSoportadas.BinarioInteger, VersionesGRNSoportadas.BinarioDouble, VersionesGRNSoportadas.BinarioLong
        gh.ReadSurfer6Binario(fs)
        ' For these layouts the header is 56 bytes: a 4-byte tag, two Int16 counts and six
        ' doubles.
        gh.mvarGHsize = fs.Position - count
      Case Else
        ' An unrecognised tag yields Nothing, not an exception, so callers must check for it.
        gh = Nothing
    End Select
    Return gh

  End Function

  ''' <summary>Escribe el encabezado en un binario genérico en el formato <a href="http://www.goldensoftware.com/products/surfer/surfer.shtml">Surfer 6 Binario</a></summary>
  ''' <param name="fs">Stream de donde se esribe el encabezado</param>
  Public Sub WriteBinary(ByVal fs As System.IO.FileStream)
    Dim bw As New BinaryWriter(fs)

    ' The field order is always this 56-byte layout, whatever mvarVersion holds; only the tag
    ' follows it.
    bw.Write(getID(mvarVersion))
    bw.Write(Nx)
    bw.Write(Ny)
    bw.Write(Xlo)
    bw.Write(Xhi)
    bw.Write(Ylo)
    bw.Write(Yhi)
    bw.Write(Zlo)
    bw.Write(Zhi)
  End Sub


  ''' <summary>Escribe el encabezado en un binario genérico en el formato <a href="http://www.goldensoftware.com/products/surfer/surfer.shtml">Surfer 6 ASCII</a></summary>
  ''' <param name="sr">Stream de donde se esribe el encabezado</param>
  Public Sub WriteASCII(ByRef sr As StreamWriter)
    ' Five lines in the order ReadSurfer6ASCII reads them: tag, node counts, x range, y range, z
    ' range.
    sr.WriteLine("DSAA")
    sr.WriteLine(Nx.ToString + "   " + Ny.ToString)
    sr.WriteLine(Xlo.ToString(System.Globalization.CultureInfo.InvariantCulture) + "   " + Xhi.ToString(System.Globalization.CultureInfo.InvariantCulture))
    sr.WriteLine(Ylo.ToString(System.Globalization.CultureInfo.InvariantCulture) + "   " + Yhi.ToString(System.Globalization.CultureInfo.InvariantCulture))
    sr.WriteLine(Zlo.ToString(System.Globalization.CultureInfo.InvariantCulture) + "   " + Zhi.ToString(System.Globalization.CultureInfo.InvariantCulture))
  End Sub

  ''' <summary>Genera una copia profunda del encabezado</summary>
  Public Function SuperClon() As GridHeader
    Return CopiaProfunda.CopiaProfunda.SuperClon(Of GridHeader)(Me)
  End Function

  ''' <summary>Determina los índices de la celda de la grilla que corresponde a un punto</summary>
  ''' <param name="Punto">Punto que se ubica en la grilla</param>
  ''' <param name="Metodo">Método de interpolación que determina cómo se redondean los índices</param>
  Public Function SacaIndices(ByVal Punto As PointType, ByVal Metodo As TipoInterpolacion) As System.Drawing.Point
    Dim Col, Ren As Integer
    Dim Indices As System.Drawing.Point
    ' This is a 1-based fractional position: Xlo 0, Dx 10 and x = 25 give PosX = 3.5.
    Dim PosX As Double = (Punto.x - Xlo) / Dx + 1.0
    Dim PosY As Double = (Punto.y - Ylo) / Dy + 1.0

    ' Any other method leaves both indices 0.
    Select Case Metodo
      Case TipoInterpolacion.Bilineal, TipoInterpolacion.Bicubica
        ' Int floors to the cell's lower-left node, so 3.5 gives 3. Capping at Nx - 1 keeps Col +
        ' 1 a node, and outside points fall in the edge cell.
        Col = CInt(Int(PosX))
        Ren = CInt(Int(PosY))
        Col = Math.Max(Col, 1)
        Col = Math.Min(Col, Nx - 1)
        Ren = Math.Max(Ren, 1)
        Ren = Math.Min(Ren, Ny - 1)
      Case TipoInterpolacion.VecinoMasCercano
        ' CInt rounds ties to even, so 3.5 gives 4 and 2.5 gives 2. The result is then clamped to
        ' 1 through Nx.
        Col = CInt(PosX)
        Ren = CInt(PosY)
        Col = Math.Max(Col, 1)
        Col = Math.Min(Col, CInt(Nx))
        Ren = Math.Max(Ren, 1)
        Ren = Math.Min(Ren, CInt(Ny))
    End Select

    Indices.X = Col
    Indices.Y = Ren
    Return Indices
  End Function

  ''' <summary>Calcula las coordenadas de un nodo de la grilla</summary>
  ''' <param name="ICol">Columna del nodo (base 1)</param>
  ''' <param name="JRow">Renglón del nodo (base 1)</param>
  Public Function GetCoordinates(ByVal ICol As Integer, ByVal JRow As Integer) As PointType
    Dim Pt As New PointType(0.0, 0.0, 0.0)
    ' Indices outside 1 to Nx are not checked and extrapolate beyond the bounds.
    Pt.x = mvarXlo + Dx * (ICol - 1)
    Pt.y = mvarYlo + Dy * (JRow - 1)
    Return Pt
  End Function

  ''' <summary>Indica si un valor de x está dentro del dominio de la grilla</summary>
  Public Function InsideX(ByVal X As Double) As Boolean
    ' The product is positive only when X lies beyond both bounds on one side. Edges therefore
    ' count as inside, and either bound may be the larger: Xlo 0, Xhi 10 and X 12 give 24,
    ' outside.
    If (X - mvarXlo) * (X - mvarXhi) > 0.0 Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>Indica si un valor de y está dentro del dominio de la grilla</summary>
  Public Function InsideY(ByVal Y As Double) As Boolean
    If (Y - mvarYlo) * (Y - mvarYhi) > 0.0 Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>Indica si un punto está dentro del dominio de la grilla</summary>
  Public Function InsideGrid(ByVal Coordinates As PointType) As Boolean
    If Not InsideX(Coordinates.x) Then
      Return False
    ElseIf Not InsideY(Coordinates.y) Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>Cuadro que enmarca el dominio de la grilla</summary>
  Public Function ToBoundingBox() As BoundingBox
    Return New BoundingBox(mvarXlo, mvarXhi, mvarYlo, mvarYhi)
  End Function

#Region "Métodos privados para lectura de encabezados"

  Private Sub ReadSurfer6ASCII(ByRef fs As FileStream)
    Dim sr As New StreamReader(fs)
    Dim RawStr As String
    Dim partes() As String


    RawStr = sr.ReadLine
    'DSAA
    partes = RawStr.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)

    RawStr = sr.ReadLine
    partes = RawStr.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
    ' Only the first two tokens count, and Short.Parse throws for values above 32767.
    mvarNx = Short.Parse(partes(0))
    mvarNy = Short.Parse(partes(1))

    RawStr = sr.ReadLine
    partes = RawStr.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
    mvarXlo = Double.Parse(partes(0), System.Globalization.CultureInfo.InvariantCulture)
    mvarXhi = Double.Parse(partes(1), System.Globalization.CultureInfo.InvariantCulture)

    RawStr = sr.ReadLine
    ' Only this line also splits on tabs.
    partes = RawStr.Split(New Char() {" "c, vbTab, ","c}, StringSplitOptions.RemoveEmptyEntries)
    mvarYlo = Double.Parse(partes(0), System.Globalization.CultureInfo.InvariantCulture)
    mvarYhi = Double.Parse(partes(1), System.Globalization.CultureInfo.InvariantCulture)

    RawStr = sr.ReadLine
    partes = RawStr.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
    mvarZlo = Double.Parse(partes(0), System.Globalization.CultureInfo.InvariantCulture)
    mvarZhi = Double.Parse(partes(1), System.Globalization.CultureInfo.InvariantCulture)

    mvarVersion = VersionesGRNSoportadas.Surfer6ASCII

  End Sub

  ''' <summary>
  ''' Reads five "label value" lines in the fixed order Nx, Ny, Xlo, Ylo, cell size; only the second
  ''' token is used.
  ''' </summary>
  Private Sub ReadColombia(ByVal fs As FileStream)

    Dim size As Double
    mvarVersion = VersionesGRNSoportadas.Colombia

    Dim sr As New StreamReader(fs)
    Dim RawStr As String
    Dim partes() As String

    RawStr = sr.ReadLine

    partes = RawStr.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    mvarNx = Short.Parse(partes(1))

    RawStr = sr.ReadLine
    partes = RawStr.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    mvarNy = Short.Parse(partes(1))

    RawStr = sr.ReadLine
    partes = RawStr.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    mvarXlo = Double.Parse(partes(1))

    RawStr = sr.ReadLine
    partes = RawStr.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    mvarYlo = Double.Parse(partes(1))

    RawStr = sr.ReadLine
    partes = RawStr.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    size = Double.Parse(partes(1))

    ' The extent spans Nx whole cells: Xlo 0, Nx 10 and size 5 give Xhi 50. Zlo and Zhi keep their
    ' defaults.
    mvarXhi = mvarXlo + mvarNx * size
    mvarYhi = mvarYlo + mvarNy * size

    ' A sixth line is read and discarded.
    RawStr = sr.ReadLine
  End Sub

  Private Sub ReadSurfer7Binario(ByVal fs As FileStream)
    Dim br As New BinaryReader(fs)
    ' The file opens with three Int32: a tag, an unused value, and a version that must be 1.
    Dim id_1 As Integer = br.ReadInt32
    Dim sectionID As Integer
    sectionID = br.ReadInt32
    Dim versionArchivo As Integer = br.ReadInt32

    If (id_1 <> &H42525344) Then
      Throw New System.InvalidCastException("Archivo Surfer 7 con formato incorrecto. ID_Tag_1 = " & id_1)
    End If

    If (versionArchivo <> 1) Then
      Throw New System.Exception("Formato Surfer 7 no soportado: Versión = " & versionArchivo)
    End If

    Dim size As Integer
    Dim numBytes As Integer
    Dim pos As Long
    Dim rows As Integer
    Dim columns As Integer
    Dim deltaX As Double
    Dim deltaY As Double
    Dim skip As Integer

    ' Sections are walked by tag until a GRID section and a later DATA section are both seen.
    ' Other sections are skipped by their Int32 length, and running out of stream throws
    ' EndOfStreamException.
    Do
      sectionID = br.ReadInt32
      Select Case sectionID
        Case &H44495247 ' GRID record
          ' rows holds the first Int32 after the GRID tag and stays 0 until GRID is seen, which
          ' drives the loop condition.
          rows = br.ReadInt32
          mvarNy = br.ReadInt32
          mvarNx = br.ReadInt32
          mvarXlo = br.ReadDouble
          mvarYlo = br.ReadDouble
          deltaX = br.ReadDouble
          deltaY = br.ReadDouble
          ' The extent covers Nx - 1 steps: Xlo 0, deltaX 10 and Nx 11 give Xhi 100.
          mvarXhi = mvarXlo + (mvarNx - 1) * deltaX
          mvarYhi = mvarYlo + (mvarNy - 1) * deltaY
          ' Leemos los límites:
          mvarZlo = br.ReadDouble
          mvarZhi = br.ReadDouble
          ' These two doubles are read only to reach the next section tag.
          br.ReadDouble()
          br.ReadDouble()

        Case &H41544144 ' DATA record
          size = br.ReadInt32
          pos = fs.Position
          ' Si no nos ommitieron la lectura de la grilla
          If (rows = 0) Then
            ' Data met before GRID is skipped, so the search for GRID continues.
            br.ReadBytes(size)
          End If
        Case Else
          skip = br.ReadInt32
          br.ReadBytes(skip)
      End Select
    Loop While (size = 0 Or rows = 0)


    ' Widening to Integer keeps the product from overflowing Short, as 200 × 200 would. A size of
    ' 40000 over 100 × 50 nodes gives 8 bytes, read as Double; any other result is Single.
    numBytes = size / (CInt(mvarNx) * mvarNy)
    mvarSizeSurfer7 = TipoVariable.TipoSingle
    If (numBytes = 8) Then
      mvarSizeSurfer7 = TipoVariable.TipoDouble
    End If

    mvarVersion = VersionesGRNSoportadas.Surfer7Binario
    ' fs is left at the first value, so the caller reads values next.
    fs.Position = pos
  End Sub

  Private Sub ReadSurfer6Binario(ByVal fs As FileStream)
    Dim br As New BinaryReader(fs)

    ' The tag is read again so the version records which binary variant matched.
    mvarVersion = getVersion(br.ReadBytes(4))

    mvarNx = br.ReadInt16
    mvarNy = br.ReadInt16
    mvarXlo = br.ReadDouble
    mvarXhi = br.ReadDouble
    mvarYlo = br.ReadDouble
    mvarYhi = br.ReadDouble
    mvarZlo = br.ReadDouble
    mvarZhi = br.ReadDouble
  End Sub
#End Region

End Class
