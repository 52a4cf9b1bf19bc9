' Reads and writes a binary hazard file whose header holds the variable, hazard, mode and
' distribution types, the three counts, and each scenario's frequency and 40-byte name. The header
' is followed by one block per scenario: in Normal and Lineal mode a run of Surfer 6 binary grids,
' in parametric mode an earthquake record preceded once by attenuation models and periods. Writing
' goes through one of the OpenWrite methods (which call WriteBase to create mvarFs), then AddGRN
' or AddSismoPar per scenario, optionally UpdateBounds, then Close. Reading loads one scenario at
' a time into ScenarioGrids, and mvarCurrentScenario records which one is loaded, so every
' intensity query reloads only when the scenario changes. ComputeHazardMaps adds up scenario
' frequencies times exceedance probabilities over intensity levels and interpolates the intensity
' for each requested return period.
Imports WELTEZO.FileTypes
Imports Crisis.Geometry
Imports WELTEZO.RandomFunctions
Imports Crisis.Graph2
Imports System.Drawing
Imports Crisis.GeneralFunctions
Imports WELTEZO.FileTypes.Enumeraciones
Imports WELTEZO.MetadatosCAPRA
Imports Crisis.Attenuation
Imports WELTEZO.SiteEffects


Partial Public Class HazardGridAntiguo

    ''' <summary>
    ''' Every scenario name takes exactly this many bytes in the header: WriteBase truncates longer
    ''' names and leaves shorter ones zero-padded.
    ''' </summary>
    Public Const NumBytesNombre As Integer = 40

    ''' <summary>
    ''' Base used by ComputeHazardMapsNormal to round the intensity range out to powers of ten.
    ''' </summary>
    Private Const Rmax As Double = 10

    Private mvarVariableType As TipoVariable
    Private mvarHazardType As TipoAmenaza
    ''' <summary>
    ''' Set to Normal, Lineal or Parametrico by the matching OpenWrite method, and checked by most
    ''' methods to pick how a scenario is stored and queried.
    ''' </summary>
    Private mvarModo As TipoAME

    Private mvarRandomType As WELTEZO.RandomFunctions.TipoDistribucion
    Private mvarNumIntensities As Integer
    Private mvarNumScenarios As Integer
    Private mvarNumMoments As Integer

    ''' <summary>
    ''' One-based arrays sized NumScenarios; element 0 is never used.
    ''' </summary>
    Private mvarFrequency() As Double
    Private mvarScenarioName() As String
    ''' <summary>
    ''' Scenario start offsets in the stream, stored one-based: ReadScenario seeks to the value
    ''' minus 1.
    ''' </summary>
    Private mvarPointers() As Long
    Private mvarFile As String
    Private mvarActive As Boolean
    ''' <summary>
    ''' Single stream shared by every BinaryWriter and BinaryReader the class creates, and by copies
    ''' made with IgualaCon.
    ''' </summary>
    Private mvarFs As IO.FileStream
    ''' <summary>
    ''' Scenario whose grids are loaded in ScenarioGrids; 0 means none is loaded yet.
    ''' </summary>
    Private mvarCurrentScenario As Integer

    ''' <summary>
    ''' One-based (intensity, moment) grids of the loaded scenario; the hazard-map code reads moment
    ''' 1 as the central value and moment 2 as the dispersion.
    ''' </summary>
    Private ScenarioGrids(,) As ModGRN ' NumIntensity,NumMoment

    ''' <summary>
    ''' Filled only by FillParametros.
    ''' </summary>
    Private Parametros(,) As Double

    'Para sismo paramétrico
    Private mvarAtMod() As Attenuation.ModeloAtenuacion 'Extensión en las intensidades
    ''' <summary>
    ''' In parametric mode NumIntensities equals UBound of this array, so intensity i is evaluated
    ''' at period mvarPeriodo(i).
    ''' </summary>
    Private mvarPeriodo() As Double  'Periodos de las intensidades
    Private mvarSismoPar As New SismoParametrico

    ''' <summary>
    ''' Replaced with newMetadatos.SuperClon by each OpenWrite method and appended to the end of the
    ''' file by UpdateBounds.
    ''' </summary>
    Public MetaDatos As New MetadatosCAPRA.MetaDatosCAPRA


    Public ReadOnly Property Modo() As TipoAME
        Get
            Return mvarModo
        End Get
    End Property
    Public ReadOnly Property FileName() As String
        Get
            Return mvarFile
        End Get
    End Property
    Public ReadOnly Property HazardType() As TipoAmenaza
        Get
            Return mvarHazardType
        End Get
    End Property
    Public ReadOnly Property NumIntensities() As Integer
        Get
            Return mvarNumIntensities
        End Get
    End Property
    Public ReadOnly Property NumScenarios() As Integer
        Get
            Return mvarNumScenarios
        End Get
    End Property

    Public ReadOnly Property NumMoments() As Integer
        Get
            Return mvarNumMoments
        End Get
    End Property

    ''' <summary>
    ''' Default property, so hg(3) is the third scenario's frequency; any index outside
    ''' 1..NumScenarios, including 0, gives 0.
    ''' </summary>
    Default Public ReadOnly Property Frequency(ByVal index As Integer) As Double
        Get
            If (index > 0 And index <= Me.NumScenarios) Then Frequency = mvarFrequency(index) Else Frequency = 0
        End Get
    End Property

    ''' <summary>
    ''' Gives Nothing for an index outside 1..NumScenarios.
    ''' </summary>
    Public ReadOnly Property ScenarioName(ByVal Index As Integer) As String
        Get
            If (Index > 0 And Index <= Me.NumScenarios) Then ScenarioName = mvarScenarioName(Index) Else ScenarioName = Nothing
        End Get
    End Property

    Public ReadOnly Property RandomVariableType() As WELTEZO.RandomFunctions.TipoDistribucion
        Get
            Return mvarRandomType
        End Get
    End Property

    Public ReadOnly Property CurrentScenario() As Integer
        Get
            Return mvarCurrentScenario
        End Get
    End Property


    'Esta propiedad devuelve las cabeceras asociadas a las rejillas resultantes de los escenarios que
    'se presentan como leídos de "ScenarioGrids". En el caso paramétrico se devuelve el encabezado
    'del sismo paramétrico leído.
    Public ReadOnly Property CurrentScenarioGridHeader(ByVal NumIntensity As Integer, ByVal NumMoment As Integer) As GridHeader
        Get
            ' In parametric mode every intensity and moment shares the single header of the loaded
            ' earthquake, so the arguments are ignored; in the other two modes the grid must
            ' already have been loaded by ReadScenario.
            Select Case mvarModo
                Case TipoAME.Parametrico
                    Return mvarSismoPar.Encabezado
                Case TipoAME.Normal, TipoAME.Lineal
                    Return ScenarioGrids(NumIntensity, NumMoment).MyGridHeader
            End Select
            Return Nothing
        End Get
    End Property

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property Active() As Boolean
        Get
            Active = mvarActive
        End Get
        Set(ByVal Value As Boolean)
            mvarActive = Value
        End Set
    End Property


    ''' <summary>
    ''' This and the next two properties give Nothing unless the file is parametric.
    ''' </summary>
    Public ReadOnly Property AttenuationModels() As Attenuation.ModeloAtenuacion()
        Get
            If Modo = TipoAME.Parametrico Then Return mvarAtMod
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Periodos() As Double()
        Get
            If Modo = TipoAME.Parametrico Then Return mvarPeriodo
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property EscenarioParametrico() As SismoParametrico
        Get
            If Modo = TipoAME.Parametrico Then Return mvarSismoPar
            Return Nothing
        End Get
    End Property

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public ReadOnly Property VariableType() As TipoVariable
        Get
            VariableType = mvarVariableType
        End Get
    End Property

    'Calcula la intensidad apoyada en el escenario, de la variable INT, MOMENT, en la posición POINT
    '(o en el lugar más cercano a él del extenso) y declara las variables de distribución asociadas en ARG si se pide
    Public Function GetIntensidad(ByVal NumScenario As Integer, ByVal NumInt As Integer, ByVal NumMoment As Integer, ByVal Posicion As PointType, ByVal Argumentos As Double()) As Double
        ' -10000 marks an invalid scenario, intensity or moment, which keeps it apart from 0, the
        ' value for a point outside the grid.
        If NumScenario <= 0 Or NumScenario > Me.NumScenarios Then
            GetIntensidad = -10000
        ElseIf NumInt <= 0 Or NumInt > Me.NumIntensities Then
            GetIntensidad = -10000
        ElseIf NumMoment <= 0 Or NumMoment > Me.NumMoments Then
            GetIntensidad = -10000
        Else
            ' Loads the scenario lazily, so alternating calls between two scenarios reread the
            ' file each time.
            If NumScenario <> mvarCurrentScenario Then ReadScenario(NumScenario)

            If ScenarioGrids(NumInt, NumMoment).InsideGrid(Posicion) Then
                Select Case mvarModo
                    Case TipoAME.Parametrico, TipoAME.Normal
                        ' Parametric grids are precomputed node by node in ReadScenario, so both
                        ' modes interpolate bilinearly in the stored grid.
                        GetIntensidad = ScenarioGrids(NumInt, NumMoment).GetZValue(Posicion, TipoInterpolacion.Bilineal)
                    Case TipoAME.Lineal
                        Throw New InvalidCastException("Ya no se soporta esto")
                    Case Else
                        ' Any other mode jumps past the assignment and the function returns the
                        ' default 0.
                        GoTo Faltan_Grids
                End Select
            Else
                ' A point outside the grid yields 0, which ComputeHazardMapsNormal treats as no
                ' contribution.
                GetIntensidad = 0
            End If
Faltan_Grids:
        End If
    End Function

    'Como el anterior, pero carga en Grid la malla de intensidades que solicita
    Public Sub GetIntensityGrid(ByRef Grid As Double(,), ByVal numScenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer)
        ' Unlike GetIntensidad, bad indices raise IndexOutOfRangeException instead of returning
        ' the -10000 sentinel.
        If numScenario <= 0 Or numScenario > Me.NumScenarios Then Throw New IndexOutOfRangeException("An invalid scenario number was requested")
        If numIntensity <= 0 Or numIntensity > Me.NumIntensities Then Throw New IndexOutOfRangeException("An invalid intensity measure was requested")
        If numMoment <= 0 Or numMoment > Me.NumMoments Then Throw New IndexOutOfRangeException("An invalid moment number was requested")

        If numScenario <> mvarCurrentScenario Then ReadScenario(numScenario)
        ' The header must be taken after ReadScenario, because in Normal and Lineal mode it comes
        ' from the loaded grid.
        Dim Cabe As GridHeader = CurrentScenarioGridHeader(numIntensity, numMoment)

        ' Grid is redimensioned to (Nx, Ny); row 0 and column 0 stay 0 and only indices from 1 are
        ' filled.
        ReDim Grid(Cabe.Nx, Cabe.Ny)
        Dim i As Integer, j As Integer
        For i = 1 To Cabe.Nx
            For j = 1 To Cabe.Ny
                ' Each node goes through GetIntensidadIJ, which revalidates the indices but does
                ' not reread, since the scenario is already current.
                Grid(i, j) = GetIntensidadIJ(numScenario, numIntensity, numMoment, i, j)
            Next j
        Next i
    End Sub

    'Calcula la intensidad apoyada en el escenario, de la variable INT, MOMENT, en el punto (IX,JY) de la malla
    Public Function GetIntensidadIJ(ByVal NumScenario As Integer, ByVal NumInt As Integer, ByVal NumMoment As Integer, ByVal IXColumn As Integer, ByVal JYRow As Integer) As Double
        ' Same sentinel scheme as GetIntensidad: -10000 for an invalid scenario, intensity or
        ' moment.
        If NumScenario <= 0 Or NumScenario > Me.NumScenarios Then
            GetIntensidadIJ = -10000
        ElseIf NumInt <= 0 Or NumInt > Me.NumIntensities Then
            GetIntensidadIJ = -10000
        ElseIf NumMoment <= 0 Or NumMoment > Me.NumMoments Then
            GetIntensidadIJ = -10000
        Else
            If NumScenario <> mvarCurrentScenario Then ReadScenario(NumScenario)

            ' A column or row outside 1..Nx or 1..Ny gives 0 rather than an error.
            If IXColumn <= 0 Or IXColumn > ScenarioGrids(NumInt, NumMoment).Nx Then
                Return 0.0
            ElseIf JYRow <= 0 Or JYRow > ScenarioGrids(NumInt, NumMoment).Ny Then
                Return 0.0
            End If
            Select Case mvarModo
                Case TipoAME.Parametrico, TipoAME.Normal, TipoAME.Lineal
                    ' Returns the stored node value with no interpolation, in all three modes.
                    GetIntensidadIJ = CDbl(ScenarioGrids(NumInt, NumMoment).GetZ(IXColumn, JYRow))
            End Select
        End If
    End Function

    ''' <summary>
    ''' Copies the header state of newHG into this instance, including its current scenario and its
    ''' stream; because FileStream is a reference type, both instances then read and write the same
    ''' open file, and closing one closes it for the other.
    ''' </summary>
    Public Sub IgualaCon(ByVal newHG As HazardGridAntiguo)
        Dim i As Integer
        Dim j As Integer
        Dim N As Integer
        Dim M As Integer

        mvarVariableType = newHG.mvarVariableType
        mvarHazardType = newHG.mvarHazardType
        mvarRandomType = newHG.mvarRandomType
        mvarNumIntensities = newHG.mvarNumIntensities
        mvarNumScenarios = newHG.mvarNumScenarios
        mvarNumMoments = newHG.mvarNumMoments
        mvarModo = newHG.mvarModo

        ' Sizes the three arrays from the source frequency array; element 0 is not copied.
        N = UBound(newHG.mvarFrequency)
        ReDim mvarFrequency(N)
        ReDim mvarScenarioName(N)
        ReDim mvarPointers(N)

        For i = 1 To N
            mvarFrequency(i) = newHG.mvarFrequency(i)
            mvarScenarioName(i) = newHG.mvarScenarioName(i)
            mvarPointers(i) = newHG.mvarPointers(i)
        Next

        mvarFile = newHG.mvarFile
        mvarFs = newHG.mvarFs
        mvarCurrentScenario = newHG.mvarCurrentScenario

        If Modo = TipoAME.Parametrico Then
            'Hay que iniciar sis y amp
            ReDim mvarAtMod(UBound(newHG.mvarAtMod))
            For i = 1 To UBound(mvarAtMod)
                mvarAtMod(i) = New Attenuation.ModeloAtenuacion
                ' The instance created on the line above is replaced, so both objects end up
                ' referencing the same attenuation model objects.
                mvarAtMod(i) = newHG.mvarAtMod(i)
            Next
            ReDim mvarPeriodo(UBound(newHG.mvarPeriodo))
            For i = 1 To UBound(newHG.mvarPeriodo)
                mvarPeriodo(i) = newHG.mvarPeriodo(i)
            Next
            mvarSismoPar.IgualaCon(newHG.mvarSismoPar)
        Else
            ' With no grids loaded in the source, the method returns and leaves ScenarioGrids as
            ' it was.
            If newHG.ScenarioGrids Is Nothing Then Return

            N = UBound(newHG.ScenarioGrids, 1)
            M = UBound(newHG.ScenarioGrids, 2)
            ReDim ScenarioGrids(N, M)
            For i = 1 To N
                For j = 1 To M
                    ' Each grid is rebuilt only from the source grid's type and header, and
                    ' mvarCurrentScenario is then set to 0 so the next query calls ReadScenario on
                    ' the shared stream.
                    ScenarioGrids(i, j) = New ModGRN(newHG.ScenarioGrids(i, j).Tipo, newHG.ScenarioGrids(i, j).MyGridHeader)
                Next j
            Next i
            mvarCurrentScenario = 0
        End If
    End Sub

    ''' <summary>
    ''' Starts a Normal file: it stores the header fields, then WriteBase creates the file and
    ''' writes the header. Per scenario, the caller must then append NumIntensities × NumMoments
    ''' grids with AddGRN, with intensity as the outer loop and moment as the inner loop, because
    ''' ReadScenario reads the grids back in that order.
    ''' </summary>
    Public Sub OpenWrite(ByVal Archivo As String, ByVal newVariableType As WELTEZO.FileTypes.Enumeraciones.TipoVariable, ByVal newHazardtype As TipoAmenaza, ByVal newRandomType As WELTEZO.RandomFunctions.TipoDistribucion, _
        ByVal newNumIntenisities As Integer, ByVal newNumScenarios As Integer, ByVal newNumMoments As Integer, ByVal newFrec As Double(), ByVal newName As String(), ByVal newMetadatos As MetadatosCAPRA.MetaDatosCAPRA)

        MetaDatos = newMetadatos.SuperClon

        Dim i As Integer
        mvarVariableType = newVariableType
        mvarModo = TipoAME.Normal
        mvarHazardType = newHazardtype
        mvarRandomType = newRandomType
        mvarNumIntensities = newNumIntenisities
        mvarNumScenarios = newNumScenarios
        mvarNumMoments = newNumMoments
        ReDim mvarFrequency(mvarNumScenarios)
        ReDim mvarScenarioName(mvarNumScenarios)

        'Damos valores al array
        For i = 1 To mvarNumScenarios
            ' newFrec and newName are read from index 1, so each needs at least NumScenarios + 1
            ' elements.
            mvarFrequency(i) = newFrec(i)
            mvarScenarioName(i) = newName(i)
        Next i

        mvarCurrentScenario = 0
        WriteBase(Archivo)
    End Sub

    ''' <summary>
    ''' Same as OpenWrite but marks the file as Lineal; AddGRN then accepts only grids with Ny = 3.
    ''' </summary>
    Public Sub OpenWriteLineal(ByVal Archivo As String, ByVal newVariableType As WELTEZO.FileTypes.Enumeraciones.TipoVariable, ByVal newHazardtype As TipoAmenaza, ByVal newRandomType As WELTEZO.RandomFunctions.TipoDistribucion, _
                               ByVal newNumIntenisities As Integer, ByVal newNumScenarios As Integer, ByVal newNumMoments As Integer, ByVal newFrec As Double(), ByVal newName As String(), ByVal newMetadatos As MetadatosCAPRA.MetaDatosCAPRA)

        MetaDatos = newMetadatos.SuperClon
        Dim i As Integer = 0
        mvarVariableType = newVariableType
        mvarModo = TipoAME.Lineal
        mvarHazardType = newHazardtype
        mvarRandomType = newRandomType
        mvarNumIntensities = newNumIntenisities 'Son los cortes en Y (intensidad)
        mvarNumScenarios = newNumScenarios
        mvarNumMoments = newNumMoments

        ReDim mvarFrequency(mvarNumScenarios)
        ReDim mvarScenarioName(mvarNumScenarios)

        For i = 1 To mvarNumScenarios
            mvarFrequency(i) = newFrec(i)
            mvarScenarioName(i) = newName(i)
        Next i

        mvarCurrentScenario = 0
        WriteBase(Archivo)
    End Sub


    ''' <summary>
    ''' Starts a parametric earthquake file. The header is written first, then the attenuation
    ''' models, then the periods, and only after that should AddSismoPar or AddSismoParFromCRISIS
    ''' append one record per scenario.
    ''' </summary>
    Public Sub OpenWriteParametrico(ByVal Archivo As String, ByVal newVariableType As WELTEZO.FileTypes.Enumeraciones.TipoVariable, ByVal newHazardtype As TipoAmenaza, ByVal newRandomType As WELTEZO.RandomFunctions.TipoDistribucion, _
                               ByVal newNumScenarios As Integer, ByVal newNumMoments As Integer, ByVal newFrec As Double(), ByVal newName As String(), ByVal AtMod As Attenuation.ModeloAtenuacion(), ByVal Periodos As Double(), ByVal newMetadatos As MetadatosCAPRA.MetaDatosCAPRA)

        ' Checked before anything is written, so a non-earthquake call leaves no file behind.
        If newHazardtype <> TipoAmenaza.Sismo Then Throw New InvalidCastException("La amenaza paramétrica sólo se ha definido para sismo")
        MetaDatos = newMetadatos.SuperClon
        Dim i As Integer = 0
        Dim Aux As Integer
        mvarVariableType = newVariableType
        mvarModo = TipoAME.Parametrico
        mvarHazardType = newHazardtype
        mvarRandomType = newRandomType
        ' For example, a Periodos array with UBound 4 gives four intensities; element 0 is
        ' ignored.
        mvarNumIntensities = UBound(Periodos) 'Son los periodos absolutos que queremos
        mvarNumScenarios = newNumScenarios
        mvarNumMoments = newNumMoments

        ReDim mvarFrequency(mvarNumScenarios)
        ReDim mvarScenarioName(mvarNumScenarios)

        For i = 1 To mvarNumScenarios
            mvarFrequency(i) = newFrec(i)
            mvarScenarioName(i) = newName(i)
        Next i

        mvarCurrentScenario = 0
        ' Must come before WriteModelos and WritePeriodos, because it is what opens mvarFs.
        WriteBase(Archivo)
        'Parámetros del AME paramétrico: modelos de atenuación y periodos

        Aux = UBound(AtMod)
        ReDim mvarAtMod(Aux)
        For i = 1 To Aux
            mvarAtMod(i) = New Attenuation.ModeloAtenuacion
            Call mvarAtMod(i).Initialize(0, 0, 0)
            ' The initialized instance is discarded: the array holds the caller's model objects
            ' themselves.
            mvarAtMod(i) = AtMod(i)  'Ojo que es un objeto
        Next i

        WriteModelos()


        ReDim mvarPeriodo(UBound(Periodos))
        For i = 1 To UBound(Periodos)
            mvarPeriodo(i) = Periodos(i)
        Next i

        WritePeriodos()


    End Sub

    ''' <summary>
    ''' Appends one grid in Surfer 6 binary format at the current stream position.
    ''' </summary>
    Public Sub AddGRN(ByVal G As ModGRN)

        If mvarModo = TipoAME.Parametrico Then Throw New InvalidCastException("Método no implementado para amenaza paramétrica")
        ' Lineal grids hold three rows per column, which ComputeHazardMapsLineal reads as Sa,
        ' ln(Sa) and the intensity.
        If mvarModo = TipoAME.Lineal And G.Ny <> 3 Then Throw New InvalidCastException("Tratando de escribir un AME lineal con Ny<>3")
        G.WriteNextGRN(mvarFs, VersionesGRNSoportadas.Surfer6Bin)
    End Sub

    'Lleva el tipo de sismo al escenario el primero
    Public Sub AddSismoParFromCRISIS(ByVal Cabeza As GridHeader, ByVal Magnitud As Double, ByVal Foco As Crisis.GeneralClasses.Clases.ParamJB, ByVal Origen As PointType, ByVal Region As Crisis.GeneralClasses.Clases.RegionSismo)

        ' Or is not short-circuiting, so both conditions are always evaluated.
        If mvarModo <> TipoAME.Parametrico Or mvarHazardType <> TipoAmenaza.Sismo Then Throw New InvalidCastException("Método implementado solamente para sismo paramétrico")

        Dim Escritor As New IO.BinaryWriter(mvarFs)
        Dim i As Integer
        Dim j As Integer

        ' The record opens like a Surfer 6 grid: format identifier, Nx, Ny and six extent values.
        Escritor.Write(ModGRN.getID(VersionesGRNSoportadas.Surfer6Bin)) 'Identificador interno del formato de la rejilla (4 bytes)
        Escritor.Write(Cabeza.Nx)
        Escritor.Write(Cabeza.Ny)
        'Escribimos el encabezado
        Escritor.Write(Cabeza.Xlo)
        Escritor.Write(Cabeza.Xhi)
        Escritor.Write(Cabeza.Ylo)
        Escritor.Write(Cabeza.Yhi)
        Escritor.Write(Cabeza.Zlo)
        Escritor.Write(Cabeza.Zhi)


        ' Byte count of the record that follows, built as fixed pieces plus, for each polyline, 4
        ' bytes for its vertex count, 16 per vertex (two doubles) and 4 for its Imo value. For
        ' example, one polyline with 4 vertices adds 4 + 64 + 4 = 72 bytes. The per-polyline part
        ' mirrors the write loop further down.
        Dim TotalCabeceraOriginal As Integer
        'Y la longitud del encabezado (que estaba únicamente en formatos binarios interconsistente con surfer 6 binario)
        TotalCabeceraOriginal = ModGRN.Surfer6HeaderLength
        TotalCabeceraOriginal += 4 'El 1
        TotalCabeceraOriginal += 8 'Xlo y Xhi
        TotalCabeceraOriginal += 24 'Tres dobles con vectores del Jefferys-Bozorgnia
        TotalCabeceraOriginal += 72 '3 vectores y 3 puntos dobles. Dos vectores simples y 5 puntos simples
        TotalCabeceraOriginal += 24 'Tres dobles del punto origen del escenario
        TotalCabeceraOriginal += 4 ' El tipo de fuente
        TotalCabeceraOriginal += 16 'Rlo,Rhi Klo y Khi
        TotalCabeceraOriginal += 4 'El cuadrante imo, en principio el primero de la primera poligonal
        TotalCabeceraOriginal += 4 'Y el número de polilíneas

        For i = 1 To Region.Npolate
            TotalCabeceraOriginal += 4   'Para el número de vértices de cada polilínea
            For j = 1 To Region.PolAte(i).Nver
                TotalCabeceraOriginal += 16
            Next j
            TotalCabeceraOriginal += 4
        Next i

        Escritor.Write(TotalCabeceraOriginal)

        Escritor.Write(Magnitud)
        Escritor.Write(Foco.Centro.x)
        Escritor.Write(Foco.Centro.y)
        Escritor.Write(Foco.Centro.z)
        For j = 1 To 3
            Escritor.Write(Foco.VectorUnitario(j).x)
            Escritor.Write(Foco.VectorUnitario(j).y)
            Escritor.Write(Foco.VectorUnitario(j).z)
        Next j
        Escritor.Write(Origen.x)
        Escritor.Write(Origen.y)
        Escritor.Write(Origen.z)
        ' The source type is written as a 4-byte integer.
        Escritor.Write(CInt(Region.TipoFuente))
        Escritor.Write(Region.Rrup_K1)
        Escritor.Write(Region.Rrup_K2)
        ' Imo(0) is written before the polylines and Imo(i) after each polyline's vertices, so Imo
        ' is expected to have Npolate + 1 entries.
        Escritor.Write(CInt(Region.Imo(0)))
        Escritor.Write(CInt(Region.Npolate))

        For i = 1 To Region.Npolate
            Escritor.Write(Region.PolAte(i).Nver)
            For j = 1 To Region.PolAte(i).Nver
                Escritor.Write(Region.PolAte(i).Vertice(j).x)
                Escritor.Write(Region.PolAte(i).Vertice(j).y)
            Next j
            Escritor.Write(CInt(Region.Imo(i)))
        Next i
    End Sub

    ''' <summary>
    ''' Serialization is delegated to SismoParametrico.Write on the shared stream, at its current
    ''' position.
    ''' </summary>
    Public Sub AddSismoPar(ByVal newSismoPar As SismoParametrico)

        If mvarModo <> TipoAME.Parametrico Or mvarHazardType <> TipoAmenaza.Sismo Then Throw New InvalidCastException("Método implementado solamente para sismo paramétrico")

        newSismoPar.Write(mvarFs)

    End Sub

    ''' <summary>
    ''' Resets counts and types, shrinks the scenario arrays to element 0 only, and closes the
    ''' stream and the parametric earthquake.
    ''' </summary>
    Public Sub Close()
        mvarVariableType = Nothing
        mvarHazardType = Nothing
        mvarRandomType = Nothing
        mvarNumIntensities = Nothing
        mvarNumScenarios = Nothing
        mvarNumMoments = Nothing

        ReDim mvarFrequency(0)
        ReDim mvarScenarioName(0)
        ReDim mvarPointers(0)
        mvarFile = ""
        mvarFs.Close()
        mvarSismoPar.Close()
    End Sub

    ''' <summary>
    ''' Appends the metadata, with its bounds, at the end of the file. Closing fsw also closes
    ''' mvarFs, so this must be the last write before Close.
    ''' </summary>
    Public Sub UpdateBounds(ByVal newBounds As BoundingBox)
        'Para cuando se escribe actualiza los campos xlo,xhi,ylo,yhi
        If mvarFs Is Nothing Then Throw New InvalidCastException("Error trying to update bounds of an AME not opened for writing")
        If Not mvarFs.CanWrite Then Throw New InvalidCastException("Error trying to update bounds of an AME not opened for writing")
        ' Min and Max make the order of the box corners irrelevant: for example, Xmin = -70 and
        ' Xmax = -75 still give West -75 and East -70.
        MetaDatos.WestBound = Math.Min(newBounds.Xmax, newBounds.Xmin)
        MetaDatos.EastBound = Math.Max(newBounds.Xmax, newBounds.Xmin)
        MetaDatos.SouthBound = Math.Min(newBounds.Ymax, newBounds.Ymin)
        MetaDatos.NorthBound = Math.Max(newBounds.Ymax, newBounds.Ymin)
        mvarFs.Position = mvarFs.Length
        Dim fsw = New IO.BinaryWriter(mvarFs)
        MetaDatos.escribirBinario(fsw)
        fsw.Close()

    End Sub

    'Lee el escenario Numero y establece la nueva rejilla de intensidades en disco
    'Es decir el sólo hecho de fijar el escenario activo para el AME
    Public Sub ReadScenario(ByVal NumScenario As Integer, Optional ByVal preparaKriging As Boolean = True)
        ' A scenario that is already loaded returns at once; an out-of-range number is ignored
        ' silently, and the previous scenario stays loaded.
        If NumScenario = mvarCurrentScenario Then Return
        If NumScenario <= 0 Or NumScenario > Me.NumScenarios Then Return

        Select Case mvarModo
            Case TipoAME.Parametrico

                Dim reader As New IO.BinaryReader(Me.mvarFs)
                Dim i As Integer, j As Integer, H As Integer, I2 As Integer
                Dim ZMIN As Double, zmax As Double
                ' Parametric scenarios are read as one earthquake record, and each (intensity,
                ' moment) grid is then computed node by node from it. A scenario change therefore
                ' costs NumIntensities × NumMoments × Nx × Ny intensity evaluations.
                ReDim ScenarioGrids(mvarNumIntensities, mvarNumMoments)
                mvarFs.Position = mvarPointers(NumScenario) - 1
                mvarSismoPar.Lee(mvarFs) 'Aqui leer el sismo paramétrico

                For i = 1 To Me.mvarNumIntensities
                    For j = 1 To Me.mvarNumMoments
                        Dim nx = CurrentScenarioGridHeader(i, j).Nx
                        Dim ny = CurrentScenarioGridHeader(i, j).Ny
                        ' All grids take the earthquake header's extents; Zlo and Zhi start at 0
                        ' and are replaced by the actual range once the nodes are filled.
                        ScenarioGrids(i, j) = New ModGRN(TipoVariable.Paramétrica, nx, ny, mvarSismoPar.Encabezado.Xlo, mvarSismoPar.Encabezado.Xhi, mvarSismoPar.Encabezado.Ylo, mvarSismoPar.Encabezado.Yhi, 0.0, 0.0)
                        ScenarioGrids(i, j).ReSizeGrid()
                        ZMIN = 1.0E+20
                        zmax = -1.0E+20

                        For H = 1 To ScenarioGrids(i, j).Nx
                            For I2 = 1 To ScenarioGrids(i, j).Ny
                                Dim c As PointType = ScenarioGrids(i, j).GetCoordinates(H, I2)
                                ' Intensity i and moment j are evaluated at the node coordinates
                                ' with the stored attenuation models and periods.
                                Dim Z As Double = mvarSismoPar.GetIntensidad(c, i, j, mvarAtMod, mvarPeriodo)
                                ScenarioGrids(i, j).SetZValue(H, I2, Z)
                                ZMIN = Math.Min(Z, ZMIN)
                                zmax = Math.Max(Z, zmax)
                            Next
                        Next
                        ScenarioGrids(i, j).SetZhi(zmax)
                        ScenarioGrids(i, j).SetZlo(ZMIN)
                    Next
                Next
            Case TipoAME.Lineal
                Dim i As Integer, j As Integer
                ReDim ScenarioGrids(mvarNumIntensities, mvarNumMoments)
                Dim reader As New IO.BinaryReader(Me.mvarFs)
                mvarFs.Position = mvarPointers(NumScenario) - 1

                ' Lineal and Normal grids are read sequentially from the scenario offset, so the
                ' file must hold them in the same intensity-then-moment order that AddGRN wrote
                ' them.
                For i = 1 To Me.mvarNumIntensities
                    For j = 1 To Me.mvarNumMoments
                        ScenarioGrids(i, j) = New ModGRN(mvarVariableType)
                        ScenarioGrids(i, j).ReadNextBinaryGRN(mvarFs)
                    Next
                Next

            Case TipoAME.Normal
                Dim reader As New IO.BinaryReader(Me.mvarFs)
                Dim i As Integer, j As Integer
                ReDim ScenarioGrids(mvarNumIntensities, mvarNumMoments)
                mvarFs.Position = mvarPointers(NumScenario) - 1

                For i = 1 To Me.mvarNumIntensities
                    For j = 1 To Me.mvarNumMoments
                        ScenarioGrids(i, j) = New ModGRN(mvarVariableType)
                        ScenarioGrids(i, j).ReadNextBinaryGRN(mvarFs)
                    Next
                Next
        End Select

        ' Set only after every grid has been read.
        mvarCurrentScenario = NumScenario
    End Sub

    ''' <summary>
    ''' Parametric files share the Normal path, because their grids are materialized by
    ''' ReadScenario.
    ''' </summary>
    Public Function ComputeHazardMaps(ByVal ComputationGrid As Crisis.GeneralClasses.Clases.MallaCalculo, ByVal NumIntensity As Integer, ByVal ReturnPeriod() As Double, ByVal NumIntensityPoints As Integer, ByVal Zini As Double, ByVal Zfin As Double) As ModGRN()
        Select Case mvarModo
            Case TipoAME.Parametrico, TipoAME.Normal
                Return Me.ComputeHazardMapsNormal(ComputationGrid, NumIntensity, ReturnPeriod, NumIntensityPoints, Zini, Zfin)
            Case TipoAME.Lineal
                Return Me.ComputeHazardMapsLineal(ComputationGrid, NumIntensity, ReturnPeriod, NumIntensityPoints, Zini, Zfin)
            Case Else
                Throw New InvalidCastException("No se reconoce el mode del AME")
        End Select
    End Function

    'Devuelve los límites conjuntos de las rejillas de todos los escenarios
    Public Function GetBoundsXYZ(ByVal NumIntensity As Integer, ByVal NumMoment As Integer) As GridHeader
        Dim EscenarioActual As Integer = mvarCurrentScenario
        Dim Resultado As GridHeader
        Dim Cabe As New GridHeader
        Dim Nx As Short, Ny As Short
        Dim Xmax As Double
        Dim Xmin As Double = 1.0E+20
        Xmax = -1.0E+20
        Dim Ymax As Double
        Dim Ymin As Double = 1.0E+20
        Ymax = -1.0E+20
        Dim Zmax As Double
        Dim Zmin As Double = 1.0E+20
        Zmax = -1.0E+20
        Ny = 0
        Nx = 0
        Dim i As Integer

        For i = 1 To Me.NumScenarios
            ReadScenario(i, False)
            Cabe = CurrentScenarioGridHeader(NumIntensity, NumMoment)
            Xmin = Math.Min(Xmin, Cabe.Xlo)
            Ymin = Math.Min(Ymin, Cabe.Ylo)
            Xmax = Math.Max(Xmax, Cabe.Xhi)
            Ymax = Math.Max(Ymax, Cabe.Yhi)
            Zmin = Math.Min(Zmin, Cabe.Zlo)
            Zmax = Math.Max(Zmax, Cabe.Zhi)
            Nx = Math.Max(Nx, Cabe.Nx)
            Ny = Math.Max(Ny, Cabe.Ny)
        Next i

        ' If no scenario was loaded before (0), this call returns without loading, and the last
        ' scenario read stays current.
        ReadScenario(EscenarioActual, True)
        Resultado = New GridHeader(Nx, Ny, Xmin, Xmax, Ymin, Ymax, Zmin, Zmax)
        Return Resultado
    End Function

    Public Sub DrawBitMap(ByRef grafWELTEZO As Crisis.Graph2.GraficaWELTEZO, ByVal numEscenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer)
        Dim Paso As Integer
        Dim AnchoGrid As Double, AnchoEscala As Double

        If CurrentScenario <> numEscenario Then ReadScenario(numEscenario, True)
        Select Case mvarModo
            Case TipoAME.Normal, TipoAME.Parametrico
                ' Normal and parametric grids are passed to DibujaGRN as they stand.
                grafWELTEZO.DibujaGRN(ScenarioGrids(numIntensity, numMoment), Crisis.Graph2.ColorStructure.DefaultStructure(255), 0)
            Case TipoAME.Lineal
                AnchoGrid = ScenarioGrids(numIntensity, numMoment).Ancho
                AnchoEscala = grafWELTEZO.EscalaLogica.Width
                If AnchoEscala / AnchoGrid > 0.25 Then Paso = 1 Else Paso = 2
        End Select
    End Sub


    ''' <summary>
    ''' For each column k, the rate of exceeding each intensity level is summed over scenarios,
    ''' using row 3 of moment 1 as the central value and row 3 of moment 2 as the dispersion. Each
    ''' return period is then interpolated from those rates into a temporary Lineal file, which is
    ''' reopened to sample the computation grid.
    ''' </summary>
    Private Function ComputeHazardMapsLineal(ByVal ComputationGrid As Crisis.GeneralClasses.Clases.MallaCalculo, ByVal NumIntensity As Integer, ByVal ReturnPeriod() As Double, ByVal NumIntensityPoints As Integer, ByVal Zini As Double, ByVal Zfin As Double) As ModGRN()
        'Nº de periodos de retorno
        Dim NumPeriodos As Integer

        'Código realizado a partir de la función original ComputeHazardMapsNormal.
        'Los valores de la rejilla del escenario se almacenan por columnas: Sa, ln(Sa) y la intensidad.

        NumPeriodos = UBound(ReturnPeriod)

        If NumPeriodos <= 0 Then Return Nothing

        Dim i As Integer, j As Integer, k As Integer, kmin As Integer, kmax As Integer, Idx As Integer
        Dim SA As Double, ProbExcedencia As Double
        Dim V As Double(,)
        Dim Sas() As Double, Vmin() As Double
        Dim Bl As Double(,)
        Dim Hz() As Double, ShaR() As Double
        Dim Grids() As ModGRN
        Dim BLmax(), BLmin() As Double
        Dim TempIML() As Double
        Dim TempScenName() As String

        Dim va As WELTEZO.RandomFunctions.VariableAleatoria

        Dim Ordenadas As Crisis.Attenuation.Attenuation.Ordenadas = New Crisis.Attenuation.Attenuation.Ordenadas
        Dim Zmax As Double, Zmin As Double
        ' Intensity range: the upper bound is three times Zfin, and the lower bound is Zini/3 or,
        ' for Zini ≤ 0, a thousandth of the upper bound. For example, Zini = 0 and Zfin = 2 give
        ' 0.006 to 6, while Zini = 0.1 gives a lower bound of about 0.0333.
        Zmax = 3 * Zfin
        Zmin = Zini
        If Zmin <= 0 Then
            Zmin = Zmax / 1000
        Else
            Zmin = Zini / 3
        End If

        Ordenadas.Llena(Zmin, Zmax, 1.0, "Nothing")
        ' SetNA is called on the type itself and fixes how many levels
        ' IntensityLevel(1..NumIntensityPoints) provides.
        Crisis.Attenuation.Attenuation.Ordenadas.SetNA(NumIntensityPoints)
        ' Scenario 1 supplies NX and the first two rows; any scenario with fewer columns returns 0
        ' for the missing ones through GetIntensidadIJ.
        Me.ReadScenario(1)
        Dim Cabe As GridHeader = Me.CurrentScenarioGridHeader(NumIntensity, 1)
        Dim NX As Integer = Cabe.Nx
        ReDim Sas(NX)
        ReDim Vmin(NX)

        For i = 1 To NX 'i representa Sa
            Sas(i) = CDbl(Me.GetIntensidadIJ(1, NumIntensity, 1, i, 1))
            Vmin(i) = CDbl(Me.GetIntensidadIJ(1, NumIntensity, 1, i, 2)) 'ln(Sa)
        Next

        'Escribir la rejilla simulando lineal
        ReDim V(NX, NumIntensityPoints)
        va = New WELTEZO.RandomFunctions.VariableAleatoria(Me.RandomVariableType)
        For j = 1 To Me.NumScenarios
            For k = 1 To NX
                va.Central = Me.GetIntensidadIJ(j, NumIntensity, 1, k, 3)
                va.Dispersion = Me.GetIntensidadIJ(j, NumIntensity, 2, k, 3)
                For i = 1 To NumIntensityPoints
                    SA = Ordenadas.IntensityLevel(i) 'En SA estará las a-ordenadas
                    ProbExcedencia = va.ProbEx(SA)
                    ' V(k,i) accumulates frequency × exceedance probability. For example, two
                    ' scenarios with frequencies 0.01 and 0.002 and probabilities 0.5 and 0.1 give
                    ' 0.005 + 0.0002 = 0.0052.
                    V(k, i) = V(k, i) + ProbExcedencia * Me.Frequency(j)
                Next i
            Next k
        Next j

        ReDim Bl(NX, NumPeriodos) 'Nº de Sa
        ReDim Hz(NumIntensityPoints)
        ReDim ShaR(NumIntensityPoints)
        ReDim BLmax(NumPeriodos)
        ReDim BLmin(NumPeriodos)

        ' BLmax and BLmin start at opposite sentinels and collect each period's range for the
        ' output grid header.
        For i = 1 To NumPeriodos
            BLmax(i) = -1.0E+20
            BLmin(i) = 1.0E+20
            ' A non-positive return period is skipped, because its target rate 1/T is undefined;
            ' its column of Bl stays 0.
            If ReturnPeriod(i) > 0 Then
                For kmin = 1 To NX  'Sa
                    For kmax = 1 To NumIntensityPoints
                        Hz(kmax) = V(kmin, kmax)
                        ShaR(kmax) = Math.Log(Ordenadas.IntensityLevel(kmax))
                    Next kmax
                    ' Log intensity levels and their rates are passed to AInterpola with the
                    ' target rate 1/T, and the result becomes the column's map value.
                    Bl(kmin, i) = Crisis.GeneralFunctions.Interpolation.AInterpola(ShaR, Hz, NumIntensityPoints, CDbl(1 / ReturnPeriod(i)), Idx)

                    BLmax(i) = Math.Max(BLmax(i), Bl(kmin, i))
                    BLmin(i) = Math.Min(BLmin(i), Bl(kmin, i))
                Next kmin
            End If
        Next

        Dim mf As New HazardGridAntiguo
        ' Temporary file in the application folder; WriteBase opens it with FileMode.Create, so
        ' each call overwrites it.
        Dim ArchivoFinal As String = My.Application.Info.DirectoryPath & "\temporal.ame"
        ReDim TempIML(NumPeriodos)
        ReDim TempScenName(NumPeriodos)
        For i = 1 To NumPeriodos
            ' Return periods stand in as the scenario frequencies and, converted to text, as the
            ' scenario names.
            TempIML(i) = ReturnPeriod(i)
            TempScenName(i) = CStr(ReturnPeriod(i))
        Next

        ' The temporary file has one scenario per return period, with one intensity and one
        ' moment.
        mf.OpenWriteLineal(ArchivoFinal, mvarVariableType, mvarHazardType, mvarRandomType, 1, NumPeriodos, 1, TempIML, TempScenName, New MetadatosCAPRA.MetaDatosCAPRA)
        For i = 1 To NumPeriodos
            ' Each grid reuses scenario 1's size and extents, with its Z range taken from that
            ' period's BLmin and BLmax.
            Dim auxm = New ModGRN(mvarVariableType, Cabe.Nx, Cabe.Ny, Cabe.Xlo, Cabe.Xhi, Cabe.Ylo, Cabe.Yhi, BLmin(i), BLmax(i))
            For k = 1 To NX
                auxm.SetZValue(k, 1, Sas(k))
                auxm.SetZValue(k, 2, Vmin(k))
                auxm.SetZValue(k, 3, Bl(k, i))
            Next k
            mf.AddGRN(auxm)
        Next

        ' Closed before reopening, so that everything written reaches the file before OpenRead.
        mf.Close()

        mf = New HazardGridAntiguo
        mf.OpenRead(ArchivoFinal)
        Try
        ReDim Grids(NumPeriodos)

        For i = 1 To NumPeriodos
            If ReturnPeriod(i) > 0 Then
                Grids(i) = New ModGRN(TipoVariable.Functional, ComputationGrid.Nlo, ComputationGrid.Nla, ComputationGrid.Loi, ComputationGrid.Lof, ComputationGrid.Lai, ComputationGrid.Laf, 0.0, 0.0)
                Zmin = 1.0E+20
                Zmax = -1.0E+20
                Dim H As Integer, I2 As Integer
                For H = 1 To ComputationGrid.Nlo
                    For I2 = 1 To ComputationGrid.Nla 'Se cicla en puntos de la ComputationGrid = mapa salida
                        Dim c As PointType = ComputationGrid.LongLat(H, I2)
                        Dim Z As Double = mf.GetIntensidad(i, 1, 1, c, Nothing)
                        Grids(i).SetZValue(H, I2, Z)
                        Zmin = Math.Min(Zmin, Z)
                        Zmax = Math.Max(Zmax, Z)
                    Next
                Next
                Grids(i).SetZlo(Zmin)
                Grids(i).SetZhi(Zmax)
            Else
                Grids(i) = Nothing  'Preservar el orden en ReturnPeriods vs Grids
            End If
        Next
        Return Grids
        Finally
            mf.Close()
        End Try

    End Function

    'Retornara Nothing si no se han pedido periodos de retorno
    Private Function ComputeHazardMapsNormal(ByVal ComputationGrid As Crisis.GeneralClasses.Clases.MallaCalculo, ByVal NumIntensity As Integer, ByVal ReturnPeriod() As Double, ByVal NumIntensityPoints As Integer, ByVal Zini As Double, ByVal Zfin As Double) As ModGRN()
        'Nº de periodos de retorno

        Dim NumPeriodos As Integer
        Dim i As Integer, j As Integer, h As Integer, k As Integer, I2 As Integer, Itemp As Integer
        Dim SA As Double, ProbExcedencia As Double
        Dim Hz(NumIntensityPoints) As Double, ShaR(NumIntensityPoints) As Double
        Dim V As Double(,,)
        Dim Grids() As ModGRN
        Dim ZMIN As Double, zmax As Double

        Dim va As WELTEZO.RandomFunctions.VariableAleatoria

        Dim Ordenadas As Crisis.Attenuation.Attenuation.Ordenadas = New Crisis.Attenuation.Attenuation.Ordenadas
        Dim NY As Integer
        ReDim V(ComputationGrid.Nlo, ComputationGrid.Nla, NumIntensityPoints)
        Array.Clear(V, 0, V.Length)
        NumPeriodos = UBound(ReturnPeriod)

        If NumPeriodos <= 0 Then Return Nothing

        ' The range is rounded out to powers of ten, with CInt rounding to the nearest integer.
        ' For example, Zfin = 2 gives Log10 ≈ 0.30, then NY = 1 and zmax = 10. Zini = 0 then gives
        ' ZMIN = 0.001, while Zini = 0.05 gives Log10 ≈ -1.30, NY = -2 and ZMIN = 0.01.
        NY = CInt(Math.Log10(Zfin)) + 1
        zmax = Rmax ^ NY
        ZMIN = Zini
        If ZMIN = 0 Then
            ZMIN = zmax / 10000
        Else
            NY = CInt(Math.Log10(Zini)) - 1
            ZMIN = Rmax ^ NY
        End If

        Ordenadas.Llena(ZMIN, zmax, 1.0, "Nothing")
        Crisis.Attenuation.Attenuation.Ordenadas.SetNA(NumIntensityPoints)


        Dim Centro As New PointType
        va = New WELTEZO.RandomFunctions.VariableAleatoria
        va.Tipo = RandomVariableType
        For j = 1 To Me.NumScenarios
            ' Loading the scenario once here keeps the per-node GetIntensidad calls from rereading
            ' it.
            Me.ReadScenario(j)

            For h = 1 To ComputationGrid.Nlo
                For k = 1 To ComputationGrid.Nla 'Se cicla en puntos de la ComputationGrid = mapa salida
                    Centro = ComputationGrid.LongLat(h, k)
                    va.Central = Me.GetIntensidad(j, NumIntensity, 1, Centro, Nothing)

                    ' Nodes outside the scenario grid (0), and the -10000 sentinel from an invalid
                    ' NumIntensity, add nothing to the rates.
                    If va.Central > 0 Then
                        va.Dispersion = Me.GetIntensidad(j, NumIntensity, 2, Centro, Nothing)
                        For i = 1 To NumIntensityPoints
                            SA = Ordenadas.IntensityLevel(i)
                            ProbExcedencia = va.ProbEx(SA)
                            V(h, k, i) = V(h, k, i) + ProbExcedencia * Me.Frequency(j)
                        Next i
                    End If
                Next k
            Next h

        Next j
        ReDim Grids(NumPeriodos)

        For j = 1 To NumPeriodos

            If ReturnPeriod(j) > 0 Then

                Grids(j) = New ModGRN(TipoVariable.Functional, ComputationGrid.Nlo, ComputationGrid.Nla, ComputationGrid.Loi, ComputationGrid.Lof, ComputationGrid.Lai, ComputationGrid.Laf, 0.0, 0.0)
                ZMIN = 1.0E+20
                zmax = -1.0E+20
                For h = 1 To ComputationGrid.Nlo
                    For I2 = 1 To ComputationGrid.Nla
                        For i = 1 To NumIntensityPoints
                            Hz(i) = V(h, I2, i)
                            ShaR(i) = Math.Log(Ordenadas.IntensityLevel(i))
                        Next i
                        ' The target annual rate is 1/T; for example, T = 475 asks for the
                        ' intensity whose exceedance rate is about 0.0021.
                        Dim Z As Double = Crisis.GeneralFunctions.Interpolation.AInterpola(ShaR, Hz, NumIntensityPoints, CDbl(1 / ReturnPeriod(j)), Itemp)
                        Grids(j).SetZValue(h, I2, Z)
                        ZMIN = Math.Min(ZMIN, Z)
                        zmax = Math.Max(zmax, Z)
                    Next
                Next
                Grids(j).SetZlo(ZMIN)
                Grids(j).SetZhi(zmax)
            Else
                Grids(j) = Nothing
            End If

        Next
        ' The returned array is indexed 1..NumPeriodos; element 0, and each entry for a
        ' non-positive period, is Nothing.
        Return Grids
    End Function

    ''' <summary>
    ''' Creates or overwrites the file for writing only, and writes the header: Int32 variable type,
    ''' Int16 hazard, Int16 mode, Int32 distribution, then Int32 intensities, scenarios and moments
    ''' (in that order), then 8 + 40 bytes per scenario. With three scenarios the header is 24 + 3 ×
    ''' 48 = 168 bytes.
    ''' </summary>
    Private Sub WriteBase(ByVal Archivo As String)
        mvarFile = Archivo
        mvarFs = New IO.FileStream(Archivo, IO.FileMode.Create, IO.FileAccess.Write)
        Dim buffer() As Byte
        Dim i As Integer, j As Integer
        Dim M As Integer
        ' The writer is left open on purpose, because closing it would close mvarFs, which later
        ' appends still need.
        Dim escritor As New IO.BinaryWriter(mvarFs)

        '1. Escritura del número del tipo de variable
        escritor.Write(CInt(mvarVariableType))

        '1b. Dos bytes indicando el tipo de amenaza, dos con el modo del AME y el tipo de distribución
        escritor.Write(CShort(mvarHazardType))
        escritor.Write(CShort(mvarModo))
        escritor.Write(CInt(mvarRandomType))

        '2. Escritura del numero de intensidades, momentos y escenarios (4 bytes cada uno)
        escritor.Write(mvarNumIntensities)
        escritor.Write(mvarNumScenarios)
        escritor.Write(mvarNumMoments)

        '3. Escritura de las frecuencias (8 bytes cada una) y los 40 bytes con el nombre de cada escenario
        For i = 1 To mvarNumScenarios
            escritor.Write(mvarFrequency(i))
            ReDim buffer(NumBytesNombre - 1)

            M = Math.Min(NumBytesNombre, mvarScenarioName(i).Length)
            For j = 1 To M
                ' Each character becomes one byte through Asc; characters past the 40th are
                ' dropped, and unused bytes stay 0 from the fresh buffer.
                buffer(j - 1) = CByte(Asc(Mid(mvarScenarioName(i), j, 1)))
            Next
            escritor.Write(buffer)

        Next i

    End Sub


    ''' <summary>
    ''' Copies a two-dimensional array from index 1; row 0 and column 0 stay 0.
    ''' </summary>
    Private Sub FillParametros(ByVal newParametros As Double(,))
        Dim i As Integer, j As Integer
        Dim N As Integer
        Dim M As Integer

        N = UBound(newParametros, 1)
        M = UBound(newParametros, 2)
        ReDim Parametros(N, M)

        For i = 1 To N
            For j = 1 To M
                Parametros(i, j) = newParametros(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Maps Z to a colour with alpha 200 by interpolating linearly between six RGB stops placed at
    ''' 0, 0.1, 0.3, 0.6, 0.8 and 1 of the range. For example, a fraction of 0.2 falls between stop
    ''' 2 (0,200,200) and stop 3 (0,128,64) and gives green 200 - 360 × 0.1 = 164 and blue 200 - 680
    ''' × 0.1 = 132. Desverdeada is passed as the red channel, Desaturado as green and Azul as blue.
    ''' </summary>
    Private Function SacaColor(ByVal Z As Double, ByVal Zmax As Double, ByVal Zmin As Double) As System.Drawing.Color
        Dim Deltas(6) As Double
        Dim Cspc(6, 3) As Integer
        Dim Alfa, Beta As Double
        Dim Desaturado, Desverdeada, Destransparentada, Azul As Byte
        Dim Idx, Jdx As Integer

        Destransparentada = 200
        ' El CS que definimos codifica como alto el verde,
        ' bajo el azul y medio el rojo. 
        Cspc(1, 1) = 255 : Cspc(1, 2) = 255 : Cspc(1, 3) = 255
        Cspc(2, 1) = 0 : Cspc(2, 2) = 200 : Cspc(2, 3) = 200
        Cspc(3, 1) = 0 : Cspc(3, 2) = 128 : Cspc(3, 3) = 64
        Cspc(4, 1) = 255 : Cspc(4, 2) = 255 : Cspc(4, 3) = 0
        Cspc(5, 1) = 255 : Cspc(5, 2) = 128 : Cspc(5, 3) = 0
        Cspc(6, 1) = 255 : Cspc(6, 2) = 0 : Cspc(6, 3) = 0

        'Los valores Delta que acompañan a los CS son en porcentaje 
        ' sobre el rango, y de hecho son los que definen como van
        ' a ir hasta llegar a los siguientes CS.
        Deltas(1) = 0 : Deltas(2) = 0.1 : Deltas(3) = 0.3 : Deltas(4) = 0.6 : Deltas(5) = 0.8 : Deltas(6) = 1.0

        ' Le sumamos uno porque los CS empiezan desde uno y no cero.
        Idx = 5
        Alfa = (Z - Zmin) / (Zmax - Zmin)
        ' The fraction is clamped to 0..1, so the search below always stops by Jdx = 6, and Alfa =
        ' 0 yields the first stop, white.
        If Alfa < 0 Then Alfa = 0
        If Alfa > 1 Then Alfa = 1
        For Jdx = 2 To Idx + 1
            If Alfa <= Deltas(Jdx) Then Exit For
        Next Jdx

        Beta = (Cspc(Jdx, 1) - Cspc(Jdx - 1, 1)) / (Deltas(Jdx) - Deltas(Jdx - 1))
        Desverdeada = CByte(Cspc(Jdx - 1, 1) + (Beta * (Alfa - Deltas(Jdx - 1))))

        Beta = (Cspc(Jdx, 2) - Cspc(Jdx - 1, 2)) / (Deltas(Jdx) - Deltas(Jdx - 1))
        Desaturado = CByte(Cspc(Jdx - 1, 2) + (Beta * (Alfa - Deltas(Jdx - 1))))

        Beta = (Cspc(Jdx, 3) - Cspc(Jdx - 1, 3)) / (Deltas(Jdx) - Deltas(Jdx - 1))
        Azul = CByte(Cspc(Jdx - 1, 3) + (Beta * (Alfa - Deltas(Jdx - 1))))

        Return Color.FromArgb(Destransparentada, Desverdeada, Desaturado, Azul)

    End Function

    ''' <summary>
    ''' Paints the current scenario's grid into g.BM, pixel by pixel, colouring each pixel that
    ''' falls inside the grid header with SacaColor. In parametric mode the colour range comes from
    ''' scanning the nodes; zmin and zmax start at 0, so that range always includes 0. Other modes
    ''' take the range from the header.
    ''' </summary>
    Private Sub DibujaSismoParametrico(ByVal g As Crisis.Graph2.GraficaWELTEZO, ByVal numIntensity As Integer, ByVal numMoment As Integer)
        Dim zmin As Double, zmax As Double
        Dim col As Color
        Dim i As Integer, j As Integer
        Dim c As New PointType
        Dim Cabe As GridHeader = Me.CurrentScenarioGridHeader(numIntensity, numMoment)
        Dim z As Double
        If mvarModo = TipoAME.Parametrico Then
            For i = 1 To Cabe.Nx
                For j = 1 To Cabe.Ny
                    z = GetIntensidadIJ(mvarCurrentScenario, numIntensity, numMoment, i, j)
                    zmin = Math.Min(z, zmin)
                    zmax = Math.Max(z, zmax)
                Next
            Next
        Else
            zmin = Cabe.Zlo
            zmax = Cabe.Zhi
        End If

        If g.BM Is Nothing Then
            ' A bitmap matching the pixel scale is created only when none exists.
            g.BM = New Bitmap(g.EscalaPixels.Width, g.EscalaPixels.Height)
        End If

        For i = 0 To g.EscalaPixels.Width - 1
            For j = 0 To g.EscalaPixels.Height - 1 'Se cicla en pixels de la pantalla
                c.x = g.PixToLogX(i)
                c.y = g.PixToLogY(j)
                If Cabe.InsideGrid(c) Then
                    ' Uses bilinear interpolation at the pixel's logical position, not the nearest
                    ' node.
                    z = GetIntensidad(mvarCurrentScenario, numIntensity, numMoment, c, Nothing)
                    col = SacaColor(z, zmax, zmin)
                    g.BM.SetPixel(i, j, col)
                End If
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Layout: Int32 model count, then for each model an Int32 type, four doubles of parameters,
    ''' WAmaxBI, CoefUnidades and a length-prefixed name with its path removed, followed by table
    ''' data when the type is Tabla. LeeModelos reads it back in the same order.
    ''' </summary>
    Private Sub WriteModelos()
        Dim writer As New IO.BinaryWriter(Me.mvarFs)
        Dim i As Integer, j As Integer, N As Integer

        N = UBound(mvarAtMod)

        'Escribir el número de modelos de atenuación
        writer.Write(N)
        For i = 1 To N
            'Para cada modelo, el tipo
            writer.Write(CInt(mvarAtMod(i).TipoBuiltIn))
            'Escribir los cuatro parámetros (por ahora 8 bytes)
            For j = 0 To 3
                writer.Write(mvarAtMod(i).Parametros(j))
            Next j
            'Wamax y coeficiente de conversión
            writer.Write(mvarAtMod(i).WAmaxBI)
            writer.Write(mvarAtMod(i).CoefUnidades)
            'Escribir el nombre del modelo
            writer.Write(Crisis.GeneralFunctions.Text.QuitaPath(mvarAtMod(i).NombreModelo))

            If mvarAtMod(i).TipoBuiltIn = TipoModeloBuiltIn.Tabla Then mvarAtMod(i).WriteTablaBinaria(writer)
        Next i

    End Sub

    ''' <summary>
    ''' Rebuilds mvarAtMod from the stream at its current position, in WriteModelos order. It
    ''' returns the items produced by LlenaTablaAtenuacionBinaria and, if anything throws, the
    ''' exception message in the same list instead of raising it.
    ''' </summary>
    Private Function LeeModelos() As ArrayList
        Dim Resultados As New ArrayList
        Dim reader As IO.BinaryReader
        Dim NumModelos As Integer
        Dim i As Integer, w As Integer
        Dim ordenada() As Crisis.Attenuation.Attenuation.Ordenadas 'Aceleraciones espectrales que queremos a la salida del modelo
        Dim ModeloFicheroTXT As ArrayList
        Dim Nombre As String

        Try
            ReDim ordenada(1)
            ordenada(1).Llena(1, 1000, 0.3, "nada")
            reader = New IO.BinaryReader(Me.mvarFs)
            NumModelos = reader.ReadInt32

            ReDim mvarAtMod(NumModelos)
            For i = 1 To NumModelos
                mvarAtMod(i) = New Attenuation.ModeloAtenuacion
                Call mvarAtMod(i).Initialize(0, 0, 0)
                ' The type is stored as Int32 but is narrowed with CShort when read.
                mvarAtMod(i).TipoBuiltIn = CShort(reader.ReadInt32)
                mvarAtMod(i).Parametros(0) = reader.ReadDouble
                mvarAtMod(i).Parametros(1) = reader.ReadDouble
                mvarAtMod(i).Parametros(2) = reader.ReadDouble
                mvarAtMod(i).Parametros(3) = reader.ReadDouble
                mvarAtMod(i).WAmaxBI = reader.ReadDouble
                mvarAtMod(i).CoefUnidades = reader.ReadDouble

                Nombre = reader.ReadString
                mvarAtMod(i).NombreModelo = Nombre
                'Cargar el modelo si es fosilizado directamente de los datos almacenados
                ModeloFicheroTXT = mvarAtMod(i).LlenaTablaAtenuacionBinaria(reader, ordenada)

                If ModeloFicheroTXT.Count > 0 Then
                    For w = 0 To (ModeloFicheroTXT.Count - 1)
                        Resultados.Add(ModeloFicheroTXT.Item(w))
                    Next
                End If
            Next
            Return Resultados
        Catch E As Exception
            Resultados.Add(E.Message)
            Return Resultados
        End Try

    End Function

    ''' <summary>
    ''' Writes the periods without a count; a reader knows how many follow from NumIntensities in
    ''' the header, which equals UBound(mvarPeriodo).
    ''' </summary>
    Private Sub WritePeriodos()
        Dim writer As New IO.BinaryWriter(Me.mvarFs)
        Dim i As Integer

        For i = 1 To UBound(mvarPeriodo)
            writer.Write(CDbl(mvarPeriodo(i)))
        Next

    End Sub

    'Verifica si se puede leer el AME, esto es, el modo es el que corresponde al tipo de amenaza. Es decir, cuando
    'modo es Paramétrico y tipo sismo. Cuando modo es normal y tipo sismo, etc...
    Private Function AMECoherente() As Boolean

        Select Case mvarModo
            Case TipoAME.Parametrico
                If mvarHazardType = TipoAmenaza.Sismo Then Return True
                Return False
            Case Else
                Return True
        End Select
    End Function
End Class
