' Seismic microzone: fundamental-period grid plus amplification-factor grids per intensity and reference level.
Public Class MallaEfectosSitioSismo
    Private mvarArchivo As String = ""
    Private mvarPeriodo As ModGRN
    Private mvarNiveles() As Double
    Private mvarFactores(,) As ModGRN

    ''' <summary>
    ''' Text file: line 1 the period grid; line 2 NumIntensities and NumLevels; line 3 the levels
    ''' (ascending); then one factor grid per line, intensity outer, level inner. Grid names are
    ''' relative to the file's folder. Returns the errors found (empty when it opened).
    ''' </summary>
    Public Function OpenRead(ByVal Archivo As String) As ArrayList
        Dim errores As New ArrayList
        If Not File.Exists(Archivo) Then
            errores.Add("No existe el archivo de efectos de sitio " & Archivo)
            Return errores
        End If
        mvarArchivo = Archivo
        Try
            Dim lineas() As String = File.ReadAllLines(Archivo).Where(Function(s) s.Trim <> "").ToArray
            Dim carpeta As String = Path.GetDirectoryName(Path.GetFullPath(Archivo))
            mvarPeriodo = LeeMalla(carpeta, lineas(0), errores)
            Dim dims() As String = Campos(lineas(1))
            Dim ni As Integer = CInt(dims(0)), nl As Integer = CInt(dims(1))
            Dim niv() As String = Campos(lineas(2))
            ReDim mvarNiveles(nl)
            ReDim mvarFactores(ni, nl)
            For l As Integer = 1 To nl
                mvarNiveles(l) = Double.Parse(niv(l - 1), CultureInfo.InvariantCulture)
            Next
            For i As Integer = 1 To ni
                For l As Integer = 1 To nl
                    mvarFactores(i, l) = LeeMalla(carpeta, lineas(2 + (i - 1) * nl + l), errores)
                Next
            Next
        Catch ex As Exception
            errores.Add("Error leyendo efectos de sitio " & Archivo & ": " & ex.Message)
        End Try
        Return errores
    End Function

    Private Shared Function Campos(ByVal linea As String) As String()
        Return linea.Split(New Char() {" "c, ControlChars.Tab, ","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Function LeeMalla(ByVal carpeta As String, ByVal nombre As String, ByVal errores As ArrayList) As ModGRN
        Dim g As New ModGRN(Enumeraciones.TipoVariable.TipoDouble)
        Dim msg As String = g.ReadGRNFromFile(Path.Combine(carpeta, nombre.Trim))
        If msg <> "" Then errores.Add(msg)
        Return g
    End Function

    Public Sub Close()
        mvarArchivo = ""
        mvarPeriodo = Nothing
        mvarNiveles = Nothing
        mvarFactores = Nothing
    End Sub

    Public ReadOnly Property ArchivoBase() As String
        Get
            Return mvarArchivo
        End Get
    End Property

    Public ReadOnly Property PeriodoFundamental() As ModGRN
        Get
            Return mvarPeriodo
        End Get
    End Property

    Public Function ContainsSite(ByVal p As PointType) As Boolean
        Return mvarPeriodo IsNot Nothing AndAlso mvarPeriodo.InsideGrid(p)
    End Function

    ''' <summary>
    ''' Amplification factor of intensity numIntensity at p, linear in amax between the levels
    ''' (held at the end levels outside them). k is the moment: 0 or 1 is the central value, the
    ''' only one amplified; higher moments get 1. Outside a factor grid the factor is 1.
    ''' </summary>
    Public Function getFTInterLevel(ByVal p As PointType, ByVal k As Integer, ByVal amax As Double, ByVal numIntensity As Integer) As Double
        If k > 1 Then Return 1.0
        Dim n As Integer = UBound(mvarNiveles)
        If amax <= mvarNiveles(1) Then Return Factor(p, numIntensity, 1)
        If amax >= mvarNiveles(n) Then Return Factor(p, numIntensity, n)
        Dim l As Integer = 1
        Do While mvarNiveles(l + 1) < amax
            l += 1
        Loop
        Dim w As Double = (amax - mvarNiveles(l)) / (mvarNiveles(l + 1) - mvarNiveles(l))
        Return (1 - w) * Factor(p, numIntensity, l) + w * Factor(p, numIntensity, l + 1)
    End Function

    Private Function Factor(ByVal p As PointType, ByVal numIntensity As Integer, ByVal nivel As Integer) As Double
        Dim g As ModGRN = mvarFactores(numIntensity, nivel)
        If Not g.InsideGrid(p) Then Return 1.0
        Return g.GetZValue(p, TipoInterpolacion.LinInterp)
    End Function
End Class
