' Stores and serves seismic hazard for parametric scenarios in one binary file: a header (class
' name, metadata, intensity and scenario counts), then the shared attenuation models and periods,
' then the scenarios one after another. Writing goes OpenWrite, then AddScenario once per
' scenario, then Close, which rewrites the header with the final count and bounds. Reading starts
' with OpenRead, which builds an index of 1-based file offsets per scenario. ReadScenario,
' GetIntensidad and the drawing code then load one scenario at a time into mvarEscPar. Intensities
' are indexed by period, and values between two periods are linearly interpolated.
Imports System.IO
Imports Crisis
Imports Crisis.Geometry
Imports WELTEZO.FileTypes

''' <summary>
''' Implementation of the <see cref="IAME">AME</see> for parametric scenarios
''' </summary>
Public Class AMEParametrico
    Inherits AMEGeneral
    Implements IAME
    ''' <summary>
    ''' Attenuation models and periods that every EscenarioParametrico built here receives. It is
    ''' written to the file right after the header and read back from there.
    ''' </summary>
    Private Atenua As DatosExtraParametrico
    ''' <summary>
    ''' The only scenario held in memory. ReadScenario replaces it, and mvarCurrentScenarioNumber
    ''' records which one it is.
    ''' </summary>
    Private mvarEscPar As EscenarioParametrico

    ''' <summary>
    ''' Arrays are 1-based, so element 0 of Atmod and Periodos is ignored. The number of intensities
    ''' equals the number of periods.
    ''' </summary>
    Public Sub New(ByVal newMetadatos As MetadatosCAPRA.MetaDatosCAPRA, ByVal Atmod() As Attenuation.Attenuation.ModeloAtenuacion, ByVal Periodos() As Double)
        MyBase.New()

        Atenua = New DatosExtraParametrico
        ' Works on a clone, so the bounds that AddScenario widens do not touch the caller's
        ' metadata.
        mvarMetaDatos = newMetadatos.SuperClon

        mvarNumIntensities = UBound(Periodos)
        mvarCurrentScenarioNumber = 0

        Dim i As Integer, NumATT As Integer
        NumATT = UBound(Atmod)
        ReDim Atenua.mvarAtMod(NumATT)
        For i = 1 To NumATT
            Atenua.mvarAtMod(i) = New Attenuation.Attenuation.ModeloAtenuacion
            Atenua.mvarAtMod(i).Initialize(0, 0, 0)
            Atenua.mvarAtMod(i) = Atmod(i)
        Next i

        ReDim Atenua.mvarPeriodo(UBound(Periodos))
        For i = 1 To UBound(Periodos)
            Atenua.mvarPeriodo(i) = Periodos(i)
        Next i

        ' The working scenario shares Atenua, so it sees the models and periods filled in above.
        mvarEscPar = New EscenarioParametrico(Atenua)
        mvarRandomType = RandomFunctions.TipoDistribucion.LogNormal
    End Sub

    Public Sub New()
        MyBase.New()
        Atenua = New DatosExtraParametrico
        mvarEscPar = New EscenarioParametrico(Atenua)
        mvarRandomType = RandomFunctions.TipoDistribucion.LogNormal
    End Sub

    ''' <summary>
    ''' Needs OpenWrite first, since the scenario is appended to mvarFs at its current position.
    ''' Only the first intensity and moment header is used to grow the metadata bounding box.
    ''' </summary>
    Public Sub AddScenario(ByVal Esc As EscenarioParametrico)
        Try
            Esc.Write(mvarFs)
            mvarNumScenarios += 1
            With mvarMetaDatos
                .WestBound = Math.Min(.WestBound, Esc.CurrentScenarioHeader(1, 1).Xlo)
                .EastBound = Math.Max(.EastBound, Esc.CurrentScenarioHeader(1, 1).Xhi)
                .NorthBound = Math.Max(.NorthBound, Esc.CurrentScenarioHeader(1, 1).Yhi)
                .SouthBound = Math.Min(.SouthBound, Esc.CurrentScenarioHeader(1, 1).Ylo)
            End With
        Catch ex As Exception
            ' Any failure, including an I/O error during Write, is reported as this cast
            ' exception.
            Throw New InvalidCastException("Trying to add a parametric scenario of the wrong type")
        End Try
    End Sub

    Public ReadOnly Property Periodos() As Double()
        Get
            Periodos = Atenua.mvarPeriodo
        End Get
    End Property

    Public ReadOnly Property ModelosAtenuacion() As Attenuation.Attenuation.ModeloAtenuacion()
        Get
            ModelosAtenuacion = Atenua.mvarAtMod
        End Get
    End Property

    ''' <summary>
    ''' Reads a grid header and then an Int32, and returns that Int32. The stream is left positioned
    ''' after both.
    ''' </summary>
    Private Function GetLenghtNextScenario() As Long
        Dim br As New BinaryReader(mvarFs)

        'Se puede hacer saltando los datos propios del escenario sin tener que leerlos
        Dim gh As GridHeader
        gh = GridHeader.Read(mvarFs)
        Dim lon As Integer
        lon = br.ReadInt32

        GetLenghtNextScenario = lon
    End Function

    ''' <summary>
    ''' The field order here must match ReadHead exactly. Close rewrites this block in place, so it
    ''' must keep the same byte length as when OpenWrite wrote it.
    ''' </summary>
    Public Sub WriteHead(ByVal bw As BinaryWriter)
        bw.Write(MyClassName)
        mvarMetaDatos.escribirBinario(bw)
        bw.Write(mvarNumIntensities)    ' Set it to the number of Periods
        bw.Write(mvarNumScenarios)
    End Sub
    Public Sub ReadHead(ByVal br As BinaryReader)
        Dim mens As String
        mens = br.ReadString
        If mens <> MyClassName Then
            Throw New InvalidCastException("Trying to read an AME of the wrong type: " & mens)
        End If
        If Not mvarMetaDatos.leerBinario(br) Then
            Throw New InvalidCastException("Errors reading metadata: " & mens)
        End If
        ' Reads the number of periods.
        mvarNumIntensities = br.ReadInt32       ' We set it to the number of Periods
        mvarNumScenarios = br.ReadInt32
        ' The moment count is fixed rather than stored: moment 1 is the central value and moment 2
        ' is the dispersion.
        mvarNumMoments = 2      'one for the mean, other to the variance (for lognormal CDF)
        mvarHazardType = TipoAmenaza.Sismo
    End Sub
    Public Sub OpenWrite(ByVal Archivo As String)
        Dim bw As BinaryWriter
        mvarFileName = Archivo
        mvarCurrentScenarioNumber = 0
        ' FileMode.Create truncates any existing file.
        mvarFs = New FileStream(Archivo, FileMode.Create, FileAccess.Write)
        bw = New BinaryWriter(mvarFs)
        ' At this point the header holds the scenario count as it stands now. Close writes the
        ' final count over it.
        WriteHead(bw)
        Atenua.Write(bw)
    End Sub

    ''' <summary>
    ''' Returns central value and dispersion at period T. Periods must be ascending, because the
    ''' search below takes the first period at or above T. Example: periods 0.1, 0.5, 1.0 and T =
    ''' 0.3 give T1 = 1, T2 = 2, factora = (0.3 - 0.1) / 0.4 = 0.5 and factorb = 0.5, so each moment
    ''' is the mean of the two period grids.
    ''' </summary>
    Public Function GetIntensidadInterpolada(ByVal NumScenario As Integer, _
        ByVal T As Double, ByVal Posicion As PointType) As RandomFunctions.VariableAleatoria

        Dim T1 As Integer, T2 As Integer
        Dim difper As Double
        Dim vaa As RandomFunctions.VariableAleatoria
        Dim vab As RandomFunctions.VariableAleatoria
        Dim factora As Double, factorb As Double
        Dim i As Integer, u As Integer

        ' Sanity checks
        If NumScenario <= 0 Or NumScenario > Me.NumScenarios Then
            Throw New Exception("Se ha intentado calcular una intensidad interpolada en T para un escenario inexistente")
        End If
        If NumScenario <> mvarCurrentScenarioNumber Then
            ReadScenario(NumScenario)
        End If

        ' Scan the Periods
        GetIntensidadInterpolada = New RandomFunctions.VariableAleatoria(RandomVariableType)
        ' Only the first intensity and moment header decides whether the point is inside. Outside
        ' points get NaN for both moments.
        If Not Me(1, 1).InsideGrid(Posicion) Then
            GetIntensidadInterpolada.Central = Double.NaN
            GetIntensidadInterpolada.Dispersion = Double.NaN
            Exit Function
        End If

        T1 = 0
        T2 = 0
        u = UBound(Periodos)
        ' Search which is the last failure periods lower than the desired one
        With Me
            ' A T below the first period or above the last is clamped to that end period, so there
            ' is no extrapolation.
            Select Case T
                Case Is <= Periodos(1)
                    T1 = 1
                    T2 = 1
                Case Is >= Periodos(u)
                    T1 = u
                    T2 = u
                Case Else
                    For i = 2 To u
                        If Periodos(i) >= T Then
                            T2 = i
                            T1 = i - 1
                            Exit For
                        End If
                    Next i
            End Select

            ' Interpolation depending on the type of variable (normal, lognormal, gamma)
            If T1 = T2 Then
                With GetIntensidadInterpolada
                    .Central = mvarEscPar.GetIntensity(Posicion, T1, 1)
                    .Dispersion = mvarEscPar.GetIntensity(Posicion, T1, 2)
                End With
            Else
                difper = Periodos(T2) - Periodos(T1)
                factora = (T - Periodos(T1)) / difper
                factorb = 1 - factora
                vaa = New RandomFunctions.VariableAleatoria(RandomVariableType)
                vaa.Central = mvarEscPar.GetIntensity(Posicion, T1, 1)
                vaa.Dispersion = mvarEscPar.GetIntensity(Posicion, T1, 2)
                vab = New RandomFunctions.VariableAleatoria(RandomVariableType)
                vab.Central = mvarEscPar.GetIntensity(Posicion, T2, 1)
                vab.Dispersion = mvarEscPar.GetIntensity(Posicion, T2, 2)
                GetIntensidadInterpolada.Central = factorb * vaa.Central + factora * vab.Central
                GetIntensidadInterpolada.Dispersion = factorb * vaa.Dispersion + factora * vab.Dispersion
            End If

        End With
    End Function

    Public ReadOnly Property CurrentScenario() As Object Implements IAME.CurrentScenario
        Get
            CurrentScenario = mvarEscPar
        End Get
    End Property

    ''' <summary>
    ''' If the stream was opened for writing, the header is rewritten at position 0 with the final
    ''' scenario count and bounds before closing. All indexes and counts are then reset so the
    ''' object can be opened again.
    ''' </summary>
    Public Sub Close() Implements IAMEParticular.Close
        If Not mvarFs Is Nothing Then
            If mvarFs.CanWrite Then
                Dim br As BinaryWriter
                mvarFs.Position = 0
                br = New BinaryWriter(mvarFs)
                WriteHead(br)
            End If
            mvarFs.Close()
        End If
        mvarFileName = ""
        mvarCurrentScenarioNumber = 0
        mvarEscPar.Close()
        ReDim mvarPointers(-1)
        mvarNumScenarios = 0
        mvarNumIntensities = 0
        ReDim mvarNombreEscenarios(0)
        ReDim mvarFrecuencias(0)
    End Sub
    ''' <summary>
    ''' Returns False only when the file is missing. A bad header closes the stream and rethrows.
    ''' </summary>
    Public Function OpenRead(ByVal Archivo As String) As Boolean Implements IAME.OpenRead
        Dim br As BinaryReader
        Dim i As Integer
        Dim lon As Long
        If Not IO.File.Exists(Archivo) Then
            Return False
        End If

        mvarFileName = Archivo

        mvarFs = New FileStream(Archivo, FileMode.Open, FileAccess.Read)
        br = New BinaryReader(mvarFs)

        Try
            ReadHead(br)
        Catch
            mvarFs.Close()
            Throw
        End Try

        ' We redefine the type of the fundamental attenuation model
        ' to the first one
        For i = 1 To Attenuation.Attenuation.ModeloAtenuacion.NUM_MODBI
            ' Resets the built-in attenuation models before the file's models are read.
            Attenuation.Attenuation.ModeloAtenuacion.MODBI(i).Initialize(i)
        Next i

        ' Read Attenuation environment from the file and initialise a future scenario
        Atenua.Read(br, mvarNumIntensities)
        mvarEscPar = New EscenarioParametrico(Atenua)

        ' Has one slot more than the scenario count, so the slot after the last scenario can hold
        ' its end offset.
        ReDim mvarPointers(mvarNumScenarios + 1)
        ReDim mvarFrecuencias(mvarNumScenarios)
        ReDim mvarNombreEscenarios(mvarNumScenarios)

        ' Make an index of the scenarios based on the pointers
        mvarPointers(1) = mvarFs.Position + 1
        For i = 1 To mvarNumScenarios
            mvarFs.Position = mvarPointers(i) - 1
            ' Name and Frequency are taken from mvarEscPar right after this call, so the call must
            ' fill them for the scenario it measures.
            lon = mvarEscPar.GetLengthNextScenario(mvarFs)
            mvarPointers(i + 1) = mvarPointers(i) + lon
            mvarNombreEscenarios(i) = mvarEscPar.Name
            mvarFrecuencias(i) = mvarEscPar.Frequency
        Next i
        ' Set the marker to current scenario to the first one.
        ReadScenario(1)
        mvarRandomType = RandomFunctions.TipoDistribucion.LogNormal

        Return True
    End Function
    ''' <summary>
    ''' Header for the current intensity and moment (it has to be read from the file everytime)
    ''' </summary>
    Default Public Overrides ReadOnly Property CurrentScenarioGridHeader(ByVal NumIntensity As Integer, ByVal NumMoment As Integer) As WELTEZO.FileTypes.GridHeader
        Get
            ' The key of this default property is (intensity, moment), so Me(1, 1) elsewhere means
            ' the first period and the central value.
            Return mvarEscPar.CurrentScenarioHeader(NumIntensity, NumMoment)
        End Get
    End Property
    ''' <summary>
    ''' Function to return the intensities
    ''' </summary>
    ''' <param name="NumScenario">The number of the scenario [1..NumScenarios]</param>
    ''' <param name="NumInt">The number of the intensity type to be asnwered (see <see cref="CurrentScenarioGridHeader">CurrentScenarioGridHeader(NumIntensity,NumMoment)</see></param>
    ''' <param name="NumMoment">The number of the moment to be answered [1..NumMoments]</param>
    ''' <param name="Posicion">The requested point</param>
    ''' <param name="Argumentos">An extra argument. In an <see cref="AME">AME-Spectral</see> it is the Period of vibration for spectral acceleration. In this case it is not used.</param>
    ''' <returns>The requested intensity, NaN is the value is out of the grid and -10000 if there were problems with <paramref name="NumScenario">NumScenario, </paramref><paramref name="NumInt">NumInt or </paramref><paramref name="NumMoment">NumMoment</paramref></returns>
    Public Overrides Function GetIntensidad(ByVal NumScenario As Integer, _
                                     ByVal NumInt As Integer, ByVal NumMoment As Integer, _
                                     ByVal Posicion As PointType, ByVal Argumentos() As Double) As Double

        ' -10000 is returned for any index out of range. NaN means only that the point is outside
        ' the grid.
        If NumScenario <= 0 Or NumScenario > NumScenarios Then
            GetIntensidad = -10000
            Exit Function
        End If

        If NumInt <= 0 Or NumInt > NumIntensities Then
            GetIntensidad = -10000
            Exit Function
        End If

        If NumMoment <= 0 Or NumMoment > NumMoments Then
            GetIntensidad = -10000
            Exit Function
        End If

        ' And with the current scenario
        If NumScenario <> mvarCurrentScenarioNumber Then
            ReadScenario(NumScenario)
        End If

        If Not Me(NumInt, NumMoment).InsideGrid(Posicion) Then
            GetIntensidad = Double.NaN
        Else
            ' With no arguments, the stored grid value for NumInt is returned. Otherwise
            ' Argumentos(0) is taken as the period to interpolate at, and NumInt only takes part
            ' in the grid check.
            If Argumentos Is Nothing Then
                GetIntensidad = mvarEscPar.GetIntensity(Posicion, NumInt, NumMoment)
            Else
                Dim va As RandomFunctions.VariableAleatoria
                va = GetIntensidadInterpolada(NumScenario, Argumentos(0), Posicion)
                Select Case NumMoment
                    Case 1
                        GetIntensidad = va.Central
                    Case 2
                        GetIntensidad = va.Dispersion
                    Case Else
                        Throw New InvalidCastException("A higher-order moment has been requested to a parametric AME, which is able to furnish only up two the second moment")
                End Select
                Return GetIntensidad
            End If
        End If

    End Function

    ''' <summary>
    ''' Requests for the loaded scenario or for an index out of range return without doing anything.
    ''' Otherwise a fresh scenario is built, and the file is read from its indexed offset.
    ''' </summary>
    Public Overrides Sub ReadScenario(ByVal NumScenario As Integer)
        If NumScenario = mvarCurrentScenarioNumber Then Exit Sub
        If NumScenario <= 0 Or NumScenario > Me.NumScenarios Then
            Exit Sub
        Else
            mvarEscPar = New EscenarioParametrico(Atenua)
            mvarFs.Position = mvarPointers(NumScenario) - 1
            mvarEscPar.Read(mvarFs, NumIntensities)
            mvarCurrentScenarioNumber = NumScenario
        End If

    End Sub
    ''' <summary>
    ''' Reads only the first grid header without loading the scenario. It depends on each scenario
    ''' starting with its name string and frequency double. mvarFs is moved, but the loaded scenario
    ''' stays the same.
    ''' </summary>
    Public Overrides Function GetOnlyScenarioGridHeader(ByVal numScenario As Integer) As FileTypes.GridHeader
        If mvarCurrentScenarioNumber = numScenario Then
            Return Me(1, 1)
        Else
            Dim br As BinaryReader
            Dim gh As GridHeader

            mvarFs.Position = mvarPointers(numScenario) - 1
            br = New BinaryReader(mvarFs)
            br.ReadString() ' Esc.name
            br.ReadDouble() ' Esc.frequency
            gh = GridHeader.Read(mvarFs)
            Return gh
        End If
    End Function

    ''' <summary>
    ''' Loads the requested scenario if needed, then draws one intensity and moment grid onto a
    ''' white canvas the given size, clipped to the zoom box.
    ''' </summary>
    Public Overrides Function DrawPureBitMap(ByVal width As Integer, ByVal height As Integer, ByVal zoom As BoundingBox, ByVal numEscenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer, ByVal ce As Graph2.ColorStructure) As System.Drawing.Bitmap
        If numEscenario <> mvarCurrentScenarioNumber Then
            ReadScenario(numEscenario)
        End If


        Dim g As Graph2.GraficaWELTEZO
        g = New Graph2.GraficaWELTEZO(zoom, width, height, Drawing.Color.White, New Drawing.Font(Drawing.FontFamily.GenericSansSerif, 8, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point))
        mvarEscPar.DrawBitMap(g, numIntensity, numMoment, ce)

        Return g.BM
    End Function


End Class
