' Stores and reads multi-scenario hazard files in one binary layout. Each file has a header (class
' name, metadata, hazard and distribution codes, then intensity, scenario and moment counts)
' followed by the scenarios written one after another. AMELineal holds point-based scenarios read
' through EscenarioLineal with triangular interpolation, while AMENormal holds scenarios made of
' one grid per intensity and moment. Writing runs OpenWrite, then AddScenario once per scenario,
' then Close, which rewrites the header with the final scenario count and widened bounds. OpenRead
' reads the header and walks the scenarios once to build a table of start offsets, names and
' frequencies. Each later read seeks through that table and keeps one current scenario in memory.
Option Strict On

Imports WELTEZO.FileTypes
Imports WELTEZO.MetadatosCAPRA
Imports WELTEZO.RandomFunctions
Imports WELTEZO.SiteEffects
Imports Crisis.Geometry
Imports Crisis.Attenuation
Imports Crisis.CatalogSeismic
Imports Crisis.Attenuation.Attenuation
Imports Crisis.GeneralClasses.AttenuationLogicTree
Imports Crisis.GeneralClasses.Clases
Imports Crisis.DuctilDemandAmplFunctions
Imports Crisis.DuctilDemandGrids
Imports Crisis.GeneralFunctions.Interpolation
Imports Crisis.Graph2
Imports Crisis.GeneralClasses
Imports Crisis.GeneralFunctions
Imports System.Linq
Imports System.Drawing

''' <summary>
'''               ESTRUCTURA DE DATOS
''' </summary>
''' <remarks></remarks>
Public Class AMELineal
    Inherits AMEGeneral
    Implements IAME


    ''' <summary>
    ''' Scenario reader
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarEscLin As EscenarioLineal

    ''' <summary>
    ''' Prepares an object for writing. The scenario count starts at zero and grows with each
    ''' AddScenario, and the bounds are widened on the object returned by SuperClon rather than on
    ''' the metadata passed in.
    ''' </summary>
    Public Sub New(ByVal numInt As Int32, _
                   ByVal numMom As Int32, _
                   ByVal newHazard As TipoAmenaza, _
                   ByVal newRandomType As RandomFunctions.TipoDistribucion, _
                   ByVal newMetadata As MetadatosCAPRA.MetaDatosCAPRA)


        mvarNumIntensities = numInt
        mvarNumMoments = numMom
        mvarHazardType = newHazard
        mvarRandomType = newRandomType
        mvarMetaDatos = newMetadata.SuperClon

        ' Zero means no scenario is loaded, so the first ReadScenario with any valid number reads
        ' from disk.
        mvarCurrentScenarioNumber = 0

        mvarEscLin = New EscenarioLineal(numInt, numMom)
        mvarNumScenarios = 0
    End Sub

    ''' <summary>
    ''' Used before OpenRead. The reader starts with zero intensities and moments, and OpenRead
    ''' replaces it with one sized from the file header.
    ''' </summary>
    Public Sub New()
        mvarEscLin = New EscenarioLineal(0, 0)
    End Sub

    ''' <summary>
    ''' Opens a new AME to write
    ''' </summary>
    ''' <param name="Archivo">Name of the file where the data is going to written</param>
    ''' <remarks></remarks>
    Public Sub OpenWrite(ByVal Archivo As String)


        'Me "abastezco" del name for display purposes
        mvarFileName = Archivo

        ' Resets the cached scenario number so that a later read is not skipped as already loaded.
        mvarCurrentScenarioNumber = 0 'No content


        'From now on, we write
        mvarFs = New System.IO.FileStream(Archivo, IO.FileMode.Create, IO.FileAccess.Write)

        ' The header written here only reserves space. Close seeks back to offset 0 and writes it
        ' again, so the header must have the same byte length both times or the first scenario
        ' would be overwritten.
        Dim bw As New System.IO.BinaryWriter(CType(mvarFs, System.IO.Stream))

        'Writes the head as a place holder. It will be written again with the 
        'correct values when the file is closed
        WriteHead(bw)


    End Sub


    ''' <summary>
    ''' The field order must match ReadHead exactly: class name, metadata, hazard type as Int16,
    ''' distribution as Int32, then the intensity, scenario and moment counts as Int32.
    ''' </summary>
    Public Sub WriteHead(ByVal bw As System.IO.BinaryWriter)

        bw.Write(Me.MyClassName)
        mvarMetaDatos.escribirBinario(bw)
        bw.Write(CShort(Me.mvarHazardType))
        bw.Write(CInt(Me.mvarRandomType))


        'Numbers
        bw.Write(mvarNumIntensities)
        ' This is still 0 when OpenWrite calls it. Close writes the final count after all
        ' AddScenario calls.
        bw.Write(mvarNumScenarios)
        bw.Write(mvarNumMoments)

    End Sub

    Public Sub ReadHead(ByVal br As System.IO.BinaryReader)



        Dim readClassName As String
        Dim RandomType As Int32, HazardType As Int16


        readClassName = br.ReadString
        ' The class name acts as a tag, so a file written by another AME class is rejected before
        ' any other field is parsed.
        If readClassName <> MyClassName Then
            Throw New System.InvalidCastException("Reading AME of the wrong class: " & readClassName)
        End If


        'Metadata
        If Not mvarMetaDatos.leerBinario(br) Then
            Throw New System.InvalidCastException("Errors reading metadata " & readClassName)
        End If


        ' Fields are read with the widths WriteHead used (Int16, then Int32). Changing one side
        ' alone shifts every field that follows.
        HazardType = br.ReadInt16
        mvarHazardType = CType(HazardType, TipoAmenaza)
        RandomType = br.ReadInt32
        mvarRandomType = CType(RandomType, RandomFunctions.TipoDistribucion)

        'Integer values
        mvarNumIntensities = br.ReadInt32 'intensidades
        mvarNumScenarios = br.ReadInt32 'scenarios
        mvarNumMoments = br.ReadInt32 'moments


    End Sub


    ''' <summary>
    ''' Appends a scenario at the current stream position, which right after OpenWrite is just past
    ''' the placeholder header. The metadata bounds are kept as the union of all scenario extents.
    ''' </summary>
    Public Sub AddScenario(ByVal newEsc As EscenarioLineal)
        Try
            newEsc.Write(mvarFs)
            mvarNumScenarios += 1

            Dim gh As New GridHeader
            ' Only the header of intensity 1, moment 1 feeds the bounds, so the extents of the
            ' other intensities and moments of a scenario are not considered.
            gh = newEsc.CurrentScenarioHeader(1, 1).SuperClon

            ' West and south take the smaller value and east and north the larger. For example, a
            ' longitude range of -80..-70 and a scenario spanning -82..-75 give -82..-70.
            mvarMetaDatos.WestBound = Math.Min(mvarMetaDatos.WestBound, gh.Xlo)
            mvarMetaDatos.EastBound = Math.Max(mvarMetaDatos.EastBound, gh.Xhi)
            mvarMetaDatos.NorthBound = Math.Max(mvarMetaDatos.NorthBound, gh.Yhi)
            mvarMetaDatos.SouthBound = Math.Min(mvarMetaDatos.SouthBound, gh.Ylo)

        Catch ex As Exception
            Throw New InvalidCastException("Trying to add a wrong escenario in Lineal AME v2")
        End Try

    End Sub

    Private Function GetLenghtNextScenario() As Long
        mvarEscLin.GetLengthNextScenario(mvarFs)
    End Function

    ''' <summary>
    ''' Works in both write and read mode. Only a writable stream gets its header rewritten at
    ''' offset 0 with the final count and bounds; the stream is closed in either case.
    ''' </summary>
    Public Sub Close() Implements IAMEParticular.Close


        If mvarFs IsNot Nothing Then
            If mvarFs.CanWrite Then
                ' Reposition the stream at head
                mvarFs.Position = 0

                ' Writes at head
                Dim bw As New System.IO.BinaryWriter(CType(mvarFs, System.IO.Stream))
                WriteHead(bw)
            End If

            'Closes hazard file in any case
            mvarFs.Close()
        End If

        ' Clearing the name, current number and the offset, name and frequency tables leaves the
        ' object as if nothing were open.
        mvarFileName = ""
        mvarCurrentScenarioNumber = 0

        ReDim mvarNombreEscenarios(0)
        ReDim mvarFrecuencias(0)
        ReDim mvarPointers(0)

        mvarEscLin.Close()
    End Sub

    ''' <summary>
    ''' Returns False only when the file does not exist. If the header fails to parse, the stream is
    ''' closed and the exception is rethrown.
    ''' </summary>
    Public Function OpenRead(ByVal Archivo As String) As Boolean Implements IAME.OpenRead
        Dim i As Int32, longEscenario As Int64

        If System.IO.File.Exists(Archivo) = False Then
            Return False
        Else

            mvarFileName = Archivo
            mvarFs = New System.IO.FileStream(Archivo, _
                                                        IO.FileMode.Open, _
                                                        IO.FileAccess.Read)

            Dim br As New System.IO.BinaryReader(CType(mvarFs, System.IO.Stream))
            Try
                ReadHead(br)
            Catch
                mvarFs.Close()
                Throw
            End Try


            'Dimension the pointers to the scenarios of the file
            ReDim mvarPointers(mvarNumScenarios + 1)


            'Dimension the names of the scenarios that now are known

            ReDim mvarNombreEscenarios(mvarNumScenarios)
            ReDim mvarFrecuencias(mvarNumScenarios)

            ' Each stored pointer is the byte position plus 1, and every seek subtracts 1. For
            ' example, a header ending at byte 250 stores 251 and later seeks to 250.
            mvarPointers(1) = mvarFs.Position + 1

            'For the case of names, etc., we don't have to read the whole scenario,
            'Only it's name and frequency
            For i = 1 To mvarNumScenarios
                'Actualizo el pointer al escenario. Tiene que coincidir!
                mvarFs.Position = mvarPointers(i) - 1
                ' A new reader sized from the header is made for each scenario. The last one stays
                ' in mvarEscLin and is reused by ReadScenario(1) below.
                mvarEscLin = New EscenarioLineal(NumIntensities, NumMoments)
                longEscenario = mvarEscLin.GetLengthNextScenario(mvarFs)


                ' Offsets chain, so scenario i+1 starts where scenario i ends. From a first
                ' pointer of 251, lengths of 1000 and 1200 bytes give pointers 1251 and 2451.
                mvarPointers(i + 1) = mvarPointers(i) + longEscenario

                'Tomo los parámetros del escenario que estoy leyendo
                mvarNombreEscenarios(i) = mvarEscLin.Name
                mvarFrecuencias(i) = mvarEscLin.Frecuencia

            Next

            'At least, reads the first scenario
            ReadScenario(1)

            Return True
        End If


    End Function


    ReadOnly Property CurrentScenario As Object Implements IAME.CurrentScenario

        Get
            Return mvarEscLin
        End Get
    End Property

    ''' <summary>
    ''' Keeps exactly one scenario in memory. Asking for the one already loaded does nothing. An
    ''' out-of-range number is ignored without error and leaves the previous scenario loaded.
    ''' </summary>
    Public Overrides Sub ReadScenario(ByVal NumScenario As Integer)

        'ReadScenario with an argument

        'Only reads it is not the actual one.
        If NumScenario = Me.mvarCurrentScenarioNumber Then
            Exit Sub
        End If

        'Check whether the number is correct
        If NumScenario <= 0 Or NumScenario > Me.NumScenarios Then
            Exit Sub
        End If

        'Reads the event
        mvarFs.Position = mvarPointers(NumScenario) - 1
        mvarEscLin.Read(mvarFs, NumIntensities, NumMoments)

        mvarCurrentScenarioNumber = NumScenario

    End Sub


    ''' <summary>
    ''' Returns the first grid header of a scenario without loading the scenario. For a scenario not
    ''' in memory it skips the name string and frequency and reads only the header that follows. The
    ''' stream is left after that header; ReadScenario always seeks first, so it does not depend on
    ''' that position.
    ''' </summary>
    Public Overrides Function GetOnlyScenarioGridHeader(ByVal numScenario As Integer) As GridHeader

        Dim br As System.IO.BinaryReader
        Dim gh As GridHeader
        Dim nombre As String, frec As Double

        If Me.mvarCurrentScenarioNumber = numScenario Then
            Return CurrentScenarioGridHeader(1, 1)
        Else


            mvarFs.Position = mvarPointers(numScenario) - 1

            br = New System.IO.BinaryReader(CType(mvarFs, System.IO.Stream))

            nombre = br.ReadString
            frec = br.ReadDouble
            gh = New GridHeader

            gh = GridHeader.Read(mvarFs)

            Return gh

        End If

    End Function

    Default Public Overrides ReadOnly Property CurrentScenarioGridHeader(ByVal NumIntensity As Int32, ByVal NumMoment As Int32) As GridHeader
        Get
            Return mvarEscLin.CurrentScenarioHeader(NumIntensity, NumMoment)
        End Get
    End Property

    ''' <summary>
    ''' Returns -10000 for an invalid scenario, intensity or moment index, and NaN for a position
    ''' outside the grid of that intensity and moment. Otherwise it returns the reader's triangular
    ''' interpolation. Asking for another scenario replaces the cached one.
    ''' </summary>
    Public Overrides Function GetIntensidad(ByVal NumScenario As Integer, _
                                            ByVal NumInt As Integer, _
                                            ByVal NumMoment As Integer, _
                                            ByVal Posicion As PointType, _
                                            ByVal Argumentos() As Double) As Double

        'Check whether the data are right
        'Check argument arrangements    
        If NumScenario <= 0 Or NumScenario > Me.NumScenarios Then
            Return -10000
        End If

        If NumInt <= 0 Or NumInt > NumIntensities Then
            Return -10000
        End If

        If NumMoment <= 0 Or NumMoment > NumMoments Then
            Return -10000
        End If

        'If it is not the current sceario, read it from file
        If NumScenario <> mvarCurrentScenarioNumber Then
            Me.ReadScenario(NumScenario)
        End If

        If CurrentScenarioGridHeader(NumInt, NumMoment).InsideGrid(Posicion) = False Then
            Return Double.NaN
        Else
            Return mvarEscLin.GetZValueTriangular(Posicion, NumInt, NumMoment)
        End If

    End Function

    ''' <summary>
    ''' Builds one map per return period. For each point it sums, over all scenarios, the
    ''' probability of exceeding each intensity level times the scenario frequency. It then looks
    ''' for the intensity whose exceedance rate equals 1/T. The per-point results pass through a
    ''' temporary AMELineal file so the computation grid can be sampled with GetIntensidad.
    ''' </summary>
    Public Overrides Function ComputeHazardMaps(ByVal ComputationGrid As MallaCalculo, ByVal NumIntensity As Integer, _
                                                ByVal ReturnPeriod() As Double, NumIntensityPoints As Integer, ByVal Zini As Double, _
                                                ByVal Zfin As Double, SiteEffects() As MallaEfectosSitioSismo) As ModGRN()
        ' ReturnPeriod is used from index 1; index 0 is ignored. An array whose only element is
        ' index 0 gives NumPeriods 0, and Nothing is returned.
        Dim NumPeriods As Integer = UBound(ReturnPeriod)
        Dim itoa As Integer
        Dim ame As AMELineal
        Dim rutames As String
        Dim Probab(,) As Double
        Dim lambda() As Double
        Dim ProbabX() As Double
        Dim numPuntos As Integer
        Dim numPuntosPorSeccion As Integer
        Dim XX() As Double, YY() As Double
        Dim minI As Double, maxI As Double
        Dim i As Integer, j As Integer, jj As Integer, k As Integer, kk As Integer

        Dim variable As VariableAleatoria
        Dim NewScenario As EscenarioLineal
        Dim Grid3d(,,) As Double
        Dim Grids() As ModGRN
        Dim d As Double
        Dim myX As Double
        Dim Pos As PointType
        Dim i0 As Integer, j0 As Integer, k0 As Integer


        If NumPeriods <= 0 Then
            Return Nothing
        End If


        Dim Esp As New Crisis.Attenuation.Attenuation.Ordenadas

        'min & max Intensity to consider
        maxI = 3 * Zfin
        minI = Zini
        If minI <= 0 Then
            minI = maxI / 1000
        Else
            minI = Zini / 3
        End If

        Esp.Llena(minI, maxI, 1, "Nothing")

        Crisis.Attenuation.Attenuation.Ordenadas.SetNA(NumIntensityPoints)

        ' Point coordinates and counts come from scenario 1 only. Every scenario must therefore
        ' have the same points, or the Probab rows will not line up.
        Me.ReadScenario(1)
        XX = mvarEscLin.ArregloX
        YY = mvarEscLin.ArregloY

        numPuntos = mvarEscLin.NumPuntos
        numPuntosPorSeccion = mvarEscLin.NumPuntosPorSeccion

        ReDim Probab(numPuntos, NumIntensityPoints)
        'Cálculo de probabilidades
        variable = New VariableAleatoria(RandomVariableType)

        For i0 = 1 To Me.NumScenarios
            'Leo escenario
            Me.ReadScenario(i0)
            For j0 = 1 To numPuntos
                ' Moment 1 gives the central value and moment 2 the dispersion of the point's
                ' distribution, so the file needs at least two moments.
                variable.Central = mvarEscLin(j0, NumIntensity, 1)
                variable.Dispersion = mvarEscLin(j0, NumIntensity, 2)
                For k0 = 1 To NumIntensityPoints
                    myX = Esp.IntensityLevel(k0)
                    ' Rates accumulate across scenarios. Exceedance probabilities of 0.5 and 0.2
                    ' at one level, in scenarios whose frequencies are 0.01 and 0.05, sum to 0.005
                    ' + 0.01 = 0.015.
                    Probab(j0, k0) = Probab(j0, k0) + variable.ProbEx(myX) * currentScenarioFrequency
                Next
            Next
            ' Progress is reported in percent, so scenario 5 of 20 reports 25.
            disparaEvento(i0 / Me.NumScenarios * 100.0)
        Next


        ' The dimensions are point, period and a single moment. A period with a non-positive
        ' return period leaves its column at zero.
        ReDim Grid3d(numPuntos, NumPeriods, 1)


        ReDim lambda(NumIntensityPoints)
        ReDim ProbabX(NumIntensityPoints)
        For j = 1 To NumPeriods
            'Calculates x from P(x)
            If ReturnPeriod(j) > 0 Then


                For i = 1 To numPuntos
                    'Para buscar valor x con cierta probabilidad
                    For k = 1 To NumIntensityPoints

                        lambda(k) = Probab(i, k)
                        ' The intensity levels are passed as logarithms alongside the accumulated
                        ' rates, and AInterpola is asked for the entry matching the target rate
                        ' 1/T, for example 0.002 for T = 500.
                        ProbabX(k) = System.Math.Log(Esp.IntensityLevel(k))
                    Next

                    Grid3d(i, j, 1) = AInterpola(ProbabX, lambda, NumIntensityPoints, 1 / ReturnPeriod(j), itoa)
                Next

            End If

        Next

        ' The temporary file has a fixed name in the application folder, so each run overwrites
        ' the previous one.
        rutames = My.Application.Info.DirectoryPath & "\temporal.ame"
        ' Each return period becomes one intensity of the temporary file, with one moment, so
        ' intensity k reads back period k.
        ame = New AMELineal((NumPeriods), 1, Me.mvarHazardType, Me.mvarRandomType, New MetadatosCAPRA.MetaDatosCAPRA)
        ame.OpenWrite(rutames)

        NewScenario = New EscenarioLineal(XX, YY, Grid3d, numPuntosPorSeccion, 1, "Name")
        ame.AddScenario(NewScenario)
        ame.Close()

        ame = New AMELineal()

        ' OpenRead also loads scenario 1, the only scenario in the file, so every GetIntensidad
        ' call below reads from memory.
        ame.OpenRead(rutames)
        Try
        ReDim Grids(NumPeriods)

        'Generates grid for each period in periods
        For k = 1 To NumPeriods

            If ReturnPeriod(k) > 0 Then
                Grids(k) = New ModGRN(TipoVariable.TypeDEMX, ComputationGrid.Nlo, ComputationGrid.Nla, ComputationGrid.Loi, ComputationGrid.Lof, ComputationGrid.Lai, ComputationGrid.Laf, 1.0E+20, -1.0E+20)

                For kk = 1 To ComputationGrid.Nlo
                    For jj = 1 To ComputationGrid.Nla

                        Pos = ComputationGrid.LongLat(kk, jj)

                        d = ame.GetIntensidad(1, k, 1, Pos, Nothing)
                        ' Nodes outside the scenario's grid header come back as NaN and are filled
                        ' with Zini.
                        If Double.IsNaN(d) Then
                            d = Zini
                        End If

                        Grids(k).SetZValue(kk, jj, d)
                    Next
                Next
            Else
                ' Skipped periods keep a Nothing entry so that Grids stays indexed by period
                ' number.
                Grids(k) = Nothing
            End If
        Next

        Return Grids
        Finally
            ' Closes the temporary reader whether the sampling succeeds or throws.
            ame.Close()
        End Try
    End Function

    ''' <summary>
    ''' Loads the scenario if it is not the current one, then renders it into a new white bitmap of
    ''' the requested size and zoom, using an 8-point sans-serif font.
    ''' </summary>
    Public Overrides Function DrawPureBitMap(ByVal width As Integer, ByVal height As Integer, ByVal zoom As BoundingBox, ByVal numEscenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer, ByVal ce As ColorStructure) As System.Drawing.Bitmap

        Dim GraficaWELTEZO As GraficaWELTEZO


        If numEscenario <> Me.mvarCurrentScenarioNumber Then
            Me.ReadScenario(numEscenario)
        End If

        GraficaWELTEZO = New GraficaWELTEZO(zoom, width, height, Color.White, New Font(FontFamily.GenericSansSerif, _
                                              8, FontStyle.Regular, GraphicsUnit.Point))


        mvarEscLin.DrawBitMap(GraficaWELTEZO, numIntensity, numMoment, ce)

        Return GraficaWELTEZO.BM

    End Function


    ''' <summary>
    ''' Draws into a graphic supplied by the caller instead of creating a new bitmap.
    ''' </summary>
    Public Overrides Sub DrawBitMap(ByRef grafWELTEZO As Crisis.Graph2.GraficaWELTEZO, _
                                    ByVal numEscenario As Integer, _
                                    ByVal numIntensity As Integer, _
                                    ByVal numMoment As Integer, _
                                    ByVal ce As Crisis.Graph2.ColorStructure)


        If numEscenario <> Me.mvarCurrentScenarioNumber Then
            Me.ReadScenario(numEscenario)
        End If


        mvarEscLin.DrawBitMap(grafWELTEZO, numIntensity, numMoment, ce)

    End Sub

End Class


''' <summary>
'''         ACCESO AL AME
''' </summary>
''' <remarks></remarks>
Partial Public Class AMENormal
    Inherits AMEGeneral
    Implements IAME


    ''' <summary>
    ''' Creates an empty object for reading. The hazard type is Vacia and the pointer table has no
    ''' elements until OpenRead sizes it.
    ''' </summary>
    Public Sub New()

        Me.mvarHazardType = TipoAmenaza.Vacia

        ReDim mvarPointers(-1)

        mvarScenario = New EscenarioNormal


    End Sub


    ''' <summary>
    ''' Prepares an object for writing. The metadata kept is the SuperClon result, and its bounds
    ''' grow with each AddScenario.
    ''' </summary>
    Public Sub New(ByVal newHazardType As TipoAmenaza, _
                   ByVal numInt As Integer, _
                   ByVal numMom As Integer, _
                   ByVal newRandomType As RandomFunctions.TipoDistribucion, _
                   ByVal newVariableType As TipoVariable, _
                   ByVal newMetadatos As MetadatosCAPRA.MetaDatosCAPRA)

        Me.mvarHazardType = newHazardType
        Me.mvarNumIntensities = numInt
        Me.mvarNumMoments = numMom
        mvarNumScenarios = 0
        mvarRandomType = newRandomType
        mvarVariableType = newVariableType

        mvarMetaDatos = newMetadatos.SuperClon

        mvarCurrentScenarioNumber = 0

        mvarScenario = New EscenarioNormal
        ' With no scenarios yet this gives slots 0 to 1. OpenRead resizes the table from the
        ' file's count.
        ReDim mvarPointers(NumScenarios + 1)

    End Sub

    ''' <summary>
    ''' Unlike AMELineal's header, this one writes the variable type as Int32 right after the
    ''' metadata. ReadHead reads the fields in this same order.
    ''' </summary>
    Public Sub WriteHead(ByVal bw As System.IO.BinaryWriter)
        bw.Write(MyClassName)
        mvarMetaDatos.escribirBinario(bw)
        bw.Write(CInt(Me.mvarVariableType))
        bw.Write(CShort(Me.mvarHazardType))
        bw.Write(CInt(Me.mvarRandomType))

        'Numbers
        bw.Write(Me.mvarNumIntensities)
        bw.Write(mvarNumScenarios)
        bw.Write(Me.mvarNumMoments)

    End Sub
    Public Sub ReadHead(ByVal br As System.IO.BinaryReader)


        Dim readClassName As String
        Dim RandomType As Int32, VariableType As Int32, HazardType As Int16


        readClassName = br.ReadString
        If readClassName <> MyClassName Then
            Throw New System.InvalidCastException("Reading AME of the wrong class: " & readClassName)
        End If


        'Metadata
        If Not mvarMetaDatos.leerBinario(br) Then
            Throw New System.InvalidCastException("Errors reading metadata " & readClassName)
        End If

        'Switches
        VariableType = br.ReadInt32
        ' The variable type sets the byte size of each grid cell, which GetLenghtNextScenario uses
        ' to measure scenarios.
        mvarVariableType = CType(VariableType, TipoVariable)

        HazardType = br.ReadInt16
        mvarHazardType = CType(HazardType, TipoAmenaza)

        RandomType = br.ReadInt32
        mvarRandomType = CType(RandomType, RandomFunctions.TipoDistribucion)


        'Integer values
        mvarNumIntensities = br.ReadInt32 'intensidades
        mvarNumScenarios = br.ReadInt32 'scenarios
        mvarNumMoments = br.ReadInt32 'moments


    End Sub
    ''' <summary>
    ''' Unlike AMELineal, the bounds are widened over every intensity and moment grid of the
    ''' scenario, and a write failure propagates unchanged.
    ''' </summary>
    Public Sub AddScenario(ByVal Esc As EscenarioNormal)

        Esc.Write(mvarFs)

        mvarNumScenarios += 1

        Dim gm As New BoundingBox


        For ni As Integer = 1 To Esc.NumIntensities
            For nm As Integer = 1 To Esc.NumMoments

                mvarMetaDatos.WestBound = Math.Min(mvarMetaDatos.WestBound, Esc.mvarGrids(ni, nm).Xlo)
                mvarMetaDatos.EastBound = Math.Max(mvarMetaDatos.EastBound, Esc.mvarGrids(ni, nm).Xhi)
                mvarMetaDatos.NorthBound = Math.Max(mvarMetaDatos.NorthBound, Esc.mvarGrids(ni, nm).Yhi)
                mvarMetaDatos.SouthBound = Math.Min(mvarMetaDatos.SouthBound, Esc.mvarGrids(ni, nm).Ylo)

            Next
        Next


    End Sub

    ''' <summary>
    ''' Measures a scenario from its start without reading any cell data. It reads the name and
    ''' frequency and counts the bytes they took, then reads the first grid header and assumes all
    ''' NumIntensities × NumMoments grids have that size. With a 20-byte prefix, a 60-byte header
    ''' and 100 × 50 cells, and if TamañoEnBytes gives 4, two intensities and two moments give 20 +
    ''' 4 × (60 + 20000) = 80260 bytes.
    ''' </summary>
    Private Function GetLenghtNextScenario(ByRef nombre As String, ByRef frecuencia As Double) As Int64
        Dim longEscenario As Int64, lengHead As Int64, dectEsc As Int64
        Dim f As Int64
        Dim BR As New System.IO.BinaryReader(CType(mvarFs, System.IO.Stream))
        Dim gh As GridHeader

        f = mvarFs.Position
        nombre = BR.ReadString
        frecuencia = BR.ReadDouble

        dectEsc = mvarFs.Position - f

        gh = GridHeader.Read(mvarFs)

        ' Converting to Long before multiplying keeps Nx × Ny × cell size from overflowing Int32
        ' on large grids.
        lengHead = gh.HeaderLength + CLng(gh.Nx) * CLng(gh.Ny) * TamañoEnBytes(Me.mvarVariableType)

        longEscenario = dectEsc + NumIntensities * NumMoments * lengHead
        Return longEscenario

    End Function


    ''' <summary>
    ''' Creates or truncates the file and writes a placeholder header. Close overwrites it in place
    ''' once the count and bounds are final.
    ''' </summary>
    Public Sub OpenWrite(ByVal fileName As String)

        'Me "abastezco" del name for display purposes
        mvarFileName = fileName


        'From now on, we write
        mvarFs = New IO.FileStream(fileName, IO.FileMode.Create, IO.FileAccess.Write)


        Dim bw As New System.IO.BinaryWriter(CType(mvarFs, System.IO.Stream))

        'Writes the head as a place holder. It will be written again with the 
        'correct values when the file is closed
        WriteHead(bw)

    End Sub

    ReadOnly Property VariableType() As TipoVariable
        Get
            Return mvarVariableType
        End Get
    End Property


    ''' <summary>
    ''' Any failure after the stream opens, whether in the header, the offset scan or reading
    ''' scenario 1, closes everything and returns False instead of throwing.
    ''' </summary>
    Public Function OpenRead(ByVal Archivo As String) As Boolean Implements IAME.OpenRead
        Dim i As Int32
        Dim longEscenario As Int64
        Dim br As System.IO.BinaryReader

        If System.IO.File.Exists(Archivo) = False Then
            Return False
        Else


            mvarFileName = Archivo

            mvarFs = New System.IO.FileStream(Archivo, _
                        IO.FileMode.Open, _
                        IO.FileAccess.Read)

            br = New System.IO.BinaryReader(CType(mvarFs, System.IO.Stream))

            Try
                ReadHead(br)

                'Dimension the pointers to the scenarios of the file
                ReDim mvarPointers(mvarNumScenarios + 1)
                ReDim mvarFrecuencias(mvarNumScenarios)

                'Dimension the names of the scenarios that now are known
                ReDim mvarNombreEscenarios(mvarNumScenarios)

                mvarPointers(1) = mvarFs.Position + 1


                'For the case of names, etc., we don't have to read the whole scenario,
                'Only it's name and frequency
                For i = 1 To mvarNumScenarios
                    mvarFs.Position = mvarPointers(i) - 1
                    ' Name and frequency are written into the tables through the ByRef arguments,
                    ' and the scenario length is returned.
                    longEscenario = Me.GetLenghtNextScenario(mvarNombreEscenarios(i), mvarFrecuencias(i))

                    mvarPointers(i + 1) = mvarPointers(i) + longEscenario

                Next

                ReadScenario(1)

                OpenRead = True

            Catch ex As Exception
                Me.Close()
                Return False

            End Try

        End If


    End Function

    ReadOnly Property CurrentScenario As Object Implements IAME.CurrentScenario
        Get
            Return mvarScenario
        End Get
    End Property

    ''' <summary>
    ''' Rewrites the header at offset 0 only when the stream is writable, then closes the stream in
    ''' either mode and resets the cached scenario and tables.
    ''' </summary>
    Public Sub Close() Implements IAMEParticular.Close
        If mvarFs IsNot Nothing Then

            If mvarFs.CanWrite Then
                ' Reset head
                mvarFs.Position = 0
                ' Write head
                Dim bw As New System.IO.BinaryWriter(CType(mvarFs, System.IO.Stream))
                WriteHead(bw)
            End If

            'Closes hazard file in any case
            mvarFs.Close()
        End If

        mvarFileName = ""
        mvarCurrentScenarioNumber = 0
        mvarScenario.Close()
        ReDim mvarNombreEscenarios(0)
        ReDim mvarFrecuencias(0)
        ReDim mvarPointers(0)

    End Sub

    ''' <summary>
    ''' Unlike AMELineal, an out-of-range number throws IndexOutOfRangeException instead of being
    ''' ignored.
    ''' </summary>
    Public Overrides Sub ReadScenario(ByVal NumScenario As Integer)

        'Only reads it is not the actual one.
        If NumScenario = mvarCurrentScenarioNumber Then
            Exit Sub
        End If

        'Check whether the number is correct
        If NumScenario < 1 Or NumScenario > Me.mvarNumScenarios Then
            Throw New _
               System.IndexOutOfRangeException("An attempt has been made to read " & _
               "an unexistent scenario, number " & CStr(NumScenario))
        End If

        'Reads the event
        mvarFs.Position = mvarPointers(NumScenario) - 1
        ' Reads every intensity and moment grid of the scenario, using the file's variable type.
        mvarScenario.Read(mvarFs, Me.mvarVariableType, mvarNumIntensities, mvarNumMoments)

        mvarCurrentScenarioNumber = NumScenario

    End Sub

    Public Overrides Function GetOnlyScenarioGridHeader(ByVal numScenario As Integer) As GridHeader
        Dim BR As System.IO.BinaryReader
        Dim gh As GridHeader
        Dim nombre As String, frec As Double

        If numScenario = Me.mvarCurrentScenarioNumber Then
            ' For the loaded scenario, the header comes from memory. Otherwise only the name,
            ' frequency and first grid header are read from disk.
            Return Me.mvarScenario.mvarGrids(1, 1).MyGridHeader
        Else

            mvarFs.Position = mvarPointers(numScenario) - 1

            BR = New System.IO.BinaryReader(CType(mvarFs, System.IO.Stream))

            nombre = BR.ReadString
            frec = BR.ReadDouble
            gh = New GridHeader

            gh = GridHeader.Read(mvarFs)

            Return gh

        End If

    End Function


    Default Public Overrides ReadOnly Property CurrentScenarioGridHeader(ByVal NumIntensity As Int32, ByVal NumMoment As Int32) As GridHeader
        Get
            Return mvarScenario.mvarGrids(NumIntensity, NumMoment).MyGridHeader
        End Get
    End Property

    ''' <summary>
    ''' Invalid indices throw an exception. A position outside the grid gives NaN; any other
    ''' position is interpolated from the grid of that intensity and moment.
    ''' </summary>
    Public Overrides Function GetIntensidad(ByVal NumScenario As Integer, _
                                            ByVal NumInt As Integer, _
                                            ByVal NumMoment As Integer, _
                                            ByVal Posicion As PointType, _
                                            ByVal Argumentos() As Double) As Double


        'Check whether the data are right
        'Check argument arrangements    
        If NumScenario <= 0 Or NumScenario > Me.mvarNumScenarios Then
            Throw New System.IndexOutOfRangeException("At attempt has been made to compute for " & _
                                          "an unexistant escenario, number=" & CStr(NumScenario))
        End If

        If NumInt <= 0 Or NumInt > NumIntensities Then
            Throw New System.IndexOutOfRangeException("At attempt has been made to compute for " & _
                                          "an unexistant intensity, number=" & CStr(NumInt))
        End If

        If NumMoment <= 0 Or NumMoment > NumMoments Then
            Throw New System.IndexOutOfRangeException("At attempt has been made to compute for " & _
                                          "an unexistant moment, number=" & CStr(NumMoment))
        End If

        'If it is not the current sceario, read it from file
        If NumScenario <> mvarCurrentScenarioNumber Then
            Me.ReadScenario(NumScenario)
        End If

        If CurrentScenarioGridHeader(NumInt, NumMoment).InsideGrid(Posicion) = False Then
            Return Double.NaN
        Else
            Return mvarScenario.mvarGrids(NumInt, NumMoment).GetZValue(Posicion, TipoInterpolacion.BILINEAL_CANTO_VIVO)
        End If
    End Function

    ''' <summary>
    ''' Loads the scenario first if needed, then copies a whole grid into an array sized Nx by Ny,
    ''' filled from index 1 with index 0 unused. Each cell is converted to Double.
    ''' </summary>
    Public Overrides Sub GetIntensityGrid(ByRef Grid(,) As Double, ByVal numScenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer)
        Dim mygh As GridHeader
        Dim nx As Integer, ny As Integer
        Dim x As Integer, y As Integer

        If numScenario <> Me.mvarCurrentScenarioNumber Then
            Me.ReadScenario(numScenario)
        End If

        mygh = Me.mvarScenario.mvarGrids(numIntensity, numMoment).MyGridHeader

        nx = mygh.Nx
        ny = mygh.Ny

        ReDim Grid(nx, ny)

        For x = 1 To nx
            For y = 1 To ny
                Grid(x, y) = CDbl(Me.mvarScenario.mvarGrids(numIntensity, numMoment).GetZ(x, y))
            Next
        Next

    End Sub

End Class
