' Wraps a gridded hazard dataset that stores several scenarios, each with an annual frequency, a
' name and per-intensity, per-moment grids, and offers shared operations on top of it. Subclasses
' supply ReadScenario, GetIntensidad and the grid headers, and every method here works on
' whichever scenario was last loaded into mvarCurrentScenarioNumber. ComputeHazardMaps loops over
' all scenarios, builds exceedance-rate curves per computation cell and interpolates them at each
' return period. GetIntensityGRN and the drawing methods turn one scenario's intensity into a
' ModGRN grid, and the scenario loops report progress through the TerminoEscenarioAmenaza event.
Imports System
Imports WELTEZO.RandomFunctions
Imports WELTEZO.MetadatosCAPRA
Imports WELTEZO.FileTypes
Imports WELTEZO.SiteEffects
Imports Crisis.GeneralClasses
Imports Crisis.GeneralClasses.Clases
Imports Crisis.Geometry
Imports Crisis.Graph2
Imports Crisis.Attenuation
Imports Crisis.Attenuation.Attenuation
Imports Crisis.GeneralFunctions

Public MustInherit Class AMEGeneral
    Implements IAMEGeneral


    '-------------------------------------------------------------------------------------------------------
    ' Raw hazard data variables
    '-------------------------------------------------------------------------------------------------------
    Public MustOverride Sub ReadScenario(ByVal NumScenario As Integer) Implements IAMEGeneral.ReadScenario
    Protected mvarHazardType As TipoAmenaza = TipoAmenaza.Vacia
    Protected mvarNumIntensities As Integer = 0
    Protected mvarNumMoments As Integer = 0
    Protected mvarNumScenarios As Integer = 0
    Protected mvarRandomType As TipoDistribucion
    Protected mvarMetaDatos As New MetadatosCAPRA.MetaDatosCAPRA
    Protected mvarNombreEscenarios() As String
    Protected mvarFrecuencias() As Double
    Protected mvarFileName As String = ""
    ''' <summary>
    ''' Starts at 0, which Frequency and ScenarioName reject, so no scenario counts as loaded until
    ''' ReadScenario sets it.
    ''' </summary>
    Protected mvarCurrentScenarioNumber As Integer = 0
    Protected mvarFs As System.IO.FileStream
    Protected mvarPointers() As Long
    ''' <summary>
    ''' Moment 1 is used here as the central value and moment 2 as the dispersion of the random
    ''' intensity; every call in this class passes Nothing for Argumentos.
    ''' </summary>
    Public MustOverride Function GetIntensidad(ByVal NumScenario As Integer, ByVal NumInt As Integer, ByVal NumMoment As Integer, ByVal Posicion As PointType, ByVal Argumentos As Double()) As Double Implements IAMEGeneral.GetIntensidad

    Private mvarActive As Boolean = True
    '-------------------------------------------------------------------------------------------------------
    Public Overridable ReadOnly Property MyClassName() As String Implements IAMEGeneral.MyClassName
        Get
            ' Returns the type's name unless ToString is overridden somewhere along the subclass
            ' chain.
            Return Me.ToString
        End Get
    End Property

    Public Overridable Property Active() As Boolean Implements IAMEGeneral.Active
        Get
            Return mvarActive
        End Get
        Set(ByVal value As Boolean)
            mvarActive = value
        End Set
    End Property
    Public Overridable ReadOnly Property BoundsXY() As BoundingBox Implements IAMEGeneral.BoundsXY
        Get
            '----------------------------------------------------------------------------------------------
            ' Boundaries of the dataset
            '----------------------------------------------------------------------------------------------
            Return New BoundingBox(mvarMetaDatos.WestBound, mvarMetaDatos.EastBound, mvarMetaDatos.SouthBound, mvarMetaDatos.NorthBound)
        End Get
    End Property

    Public Overridable Sub DisplayMetadata() Implements IAMEGeneral.DisplayMetadata
        mvarMetaDatos.Display(False)
    End Sub
    Public ReadOnly Property HazardType() As TipoAmenaza Implements IAMEGeneral.HazardType
        Get
            Return mvarHazardType
        End Get
    End Property
    Public ReadOnly Property Metadata() As MetadatosCAPRA.MetaDatosCAPRA Implements IAMEGeneral.Metadata
        Get
            Return mvarMetaDatos
        End Get
    End Property
    Public ReadOnly Property NumIntensities() As Integer Implements IAMEGeneral.NumIntensities
        Get
            Return mvarNumIntensities
        End Get
    End Property
    Public ReadOnly Property NumMoments() As Integer Implements IAMEGeneral.NumMoments
        Get
            Return mvarNumMoments
        End Get
    End Property
    Public ReadOnly Property NumScenarios() As Integer Implements IAMEGeneral.NumScenarios
        Get
            Return mvarNumScenarios
        End Get
    End Property
    Public ReadOnly Property RandomVariableType() As TipoDistribucion Implements IAMEGeneral.RandomVariableType
        Get
            Return mvarRandomType
        End Get
    End Property

    Public ReadOnly Property FileName() As String Implements IAMEGeneral.FileName
        Get
            Return mvarFileName
        End Get
    End Property
    '----------------------------------------------------------------------------------------------------
    '  Returns Frequencies and names of the scenarios
    '----------------------------------------------------------------------------------------------------
    Public ReadOnly Property currentScenarioFrequency() As Double Implements IAMEGeneral.currentScenarioFrequency
        Get
            ' Reads the per-scenario array at the loaded scenario number, so this only has meaning
            ' after ReadScenario; the value is summed into every hazard curve in
            ' ComputeHazardMaps.
            Return mvarFrecuencias(mvarCurrentScenarioNumber)
        End Get
    End Property
    Public ReadOnly Property currentScenarioName() As String Implements IAMEGeneral.currentScenarioName
        Get
            Return mvarNombreEscenarios(mvarCurrentScenarioNumber)
        End Get
    End Property
    Public ReadOnly Property CurrentScenarioNumber() As Integer Implements IAMEGeneral.CurrentScenarioNumber
        Get
            Return mvarCurrentScenarioNumber
        End Get
    End Property
    Public ReadOnly Property Frequency(ByVal index As Integer) As Double Implements IAMEGeneral.Frequency
        Get
            ' Scenario arrays are 1-based, so only indices 1 to NumScenarios are accepted and slot
            ' 0 is never returned.
            If index > 0 And index <= mvarNumScenarios Then
                Return mvarFrecuencias(index)
            Else
                Throw New IndexOutOfRangeException("An attempt has been made to retrieve an unexistent scenario frequency, number " & index)
            End If
        End Get
    End Property
    Public ReadOnly Property ScenarioName(ByVal index As Integer) As String Implements IAMEGeneral.ScenarioName
        Get
            If index > 0 And index <= mvarNumScenarios Then
                Return mvarNombreEscenarios(index)
            Else
                Throw New IndexOutOfRangeException("An attempt has been made to retrieve an unexistent scenario name, number " & index)
            End If
        End Get
    End Property

    Public Overridable Sub GetIntensityGrid(ByRef Grid(,) As Double, ByVal numScenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer) Implements IAMEGeneral.GetIntensityGrid
        ' Reloads only when another scenario is requested, since ReadScenario replaces the state
        ' that GetIntensidad and the grid header read.
        If numScenario <> mvarCurrentScenarioNumber Then
            ReadScenario(numScenario)
        End If

        Dim cgh As GridHeader = CurrentScenarioGridHeader(numIntensity, numMoment)
        ' The grid is sized Nx by Ny but filled from index 1, so row 0 and column 0 stay at 0.
        ReDim Grid(cgh.Nx, cgh.Ny)
        Dim i, j As Integer
        Dim Posicion As PointType

        For i = 1 To cgh.Nx
            For j = 1 To cgh.Ny
                Posicion = cgh.GetCoordinates(i, j)
                Grid(i, j) = GetIntensidad(numScenario, numIntensity, numMoment, Posicion, Nothing)
            Next j
        Next i

    End Sub

    Public Overridable Function GetIntensityGRN(ByVal numScenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer) As ModGRN Implements IAMEGeneral.GetIntensityGRN
        If numScenario <> mvarCurrentScenarioNumber Then
            ReadScenario(numScenario)
        End If

        Dim Grd As ModGRN
        ' The header is taken from the scenario loaded above, so the ModGRN matches the size of
        ' the grid filled by GetIntensityGrid.
        Grd = New ModGRN(Enumeraciones.TipoVariable.Continua, CurrentScenarioGridHeader(numIntensity, numMoment))

        Dim mGrid(,) As Double = New Double(0, 0) {}
        GetIntensityGrid(mGrid, numScenario, numIntensity, numMoment)
        Dim i, j As Integer
        For i = 1 To Grd.Nx
            For j = 1 To Grd.Ny
                ' Cells where GetIntensidad returned NaN are stored as 0 so the grid holds only
                ' numbers.
                If Not Double.IsNaN(mGrid(i, j)) Then
                    Grd.SetZValue(i, j, mGrid(i, j))
                Else
                    Grd.SetZValue(i, j, 0)
                End If
            Next j
        Next i
        Return Grd

        '----------------------------------------------------------------------------------
        ' No need to dispose Grd because it is being assigned as the return value
        '----------------------------------------------------------------------------------
    End Function
    '----------------------------------------------------------------------------------------------------
    'Computes the mean hazard maps for the vector of return periods ReturnPeriod
    '----------------------------------------------------------------------------------------------------
    Public Overridable Function ComputeHazardMaps(ByVal ComputationGrid As MallaCalculo, ByVal NumIntensity As Integer, ByVal ReturnPeriod() As Double, _
                                                  ByVal NumIntensityPoints As Integer, ByVal Zini As Double, ByVal Zfin As Double, ByVal SiteEffects() As MallaEfectosSitioSismo) As ModGRN() Implements IAMEGeneral.ComputeHazardMaps

        '----------------------------------------------------------------------------------------------------
        'NumIntensityPoints: number or values of the hazard function with intensity larger than a certain level that will be computed.  This variable does not effect the result directly but only
        'the accuracy
        '  if ReturnPeriod(i) <=0 the HazMap(i) = Nothing, where HazMap is the ouput of the function, an array of HazardMaps corresponding to the return periods  ReturnPeriod
        '----------------------------------------------------------------------------------------------------
        Dim iInterp As Integer
        Dim iREturnPerdata As Integer
        Dim Zatras As Double, Posicion As PointType
        Dim i, Nesc, j, c, r As Integer
        Dim MinFreq, HazMax As Double
        Dim MXFreqNzOrd(), ODeseada() As Double
        Dim Ordenadas As Ordenadas
        Dim Bound As BoundingBox
        Dim fs As WELTEZO.RandomFunctions.VariableAleatoria
        Dim ffs As Double
        Dim band As Boolean
        Dim iLargo As Integer
        Dim ip As Integer

        If SiteEffects Is Nothing Then
            band = False
        Else
            ' Site-effect arrays are 1-based; an array with only slot 0 counts as having no site
            ' effects.
            If UBound(SiteEffects) <= 0 Then
                band = False
            Else
                band = True
            End If
        End If

        ReDim MXFreqNzOrd(NumIntensityPoints)
        ReDim ODeseada(NumIntensityPoints)
        Ordenadas = New Ordenadas
        '----------------------------------------------------------------------------------
        ' Array Prob Exc (probability of excedance) maxf annual frequency of intensities
        ' greater than MinAnnFreq at the sites with non zero intensities
        '----------------------------------------------------------------------------------
        Dim MXFreqNz(,,) As Double
        ' One exceedance-rate curve of NumIntensityPoints values per computation cell, summed over
        ' all scenarios and cleared to 0 before the first scenario is added.
        ReDim MXFreqNz(ComputationGrid.Nlo, ComputationGrid.Nla, NumIntensityPoints)
        Array.Clear(MXFreqNz, 0, MXFreqNz.Length)
        iLargo = UBound(ReturnPeriod)

        ' A return-period array with no entries past slot 0 gives no maps.
        If iLargo <= 0 Then
            Return Nothing
        End If

        ' Zfin must be positive because its base-10 log sets the top intensity level.
        If Zfin <= 0.0 Then
            Return Nothing
        End If

        ' Rounds the log of Zfin and goes one decade above it, e.g. Zfin = 250 gives Log10 = 2.40,
        ' CInt = 2, HazMax = 1000.
        HazMax = 10 ^ (CInt(Math.Log10(Zfin)) + 1)

        MinFreq = Zini

        ' With no positive Zini the lowest level is four decades below HazMax (1000 gives 0.1);
        ' otherwise one decade below Zini's rounded decade, e.g. Zini = 5 gives CInt(0.70) = 1 and
        ' MinFreq = 1.
        If MinFreq <= 0.0 Then
            MinFreq = HazMax / 10000.0
        Else
            MinFreq = 10 ^ (CInt(Math.Log10(Zini)) - 1)
        End If

        ' The intensity levels read back through IntensityLevel(1..NumIntensityPoints) are set up
        ' from MinFreq, HazMax and NumIntensityPoints.
        Ordenadas.Llena(MinFreq, HazMax, 1.0, "Nothing")
        Ordenadas.SetNA(NumIntensityPoints)
        Bound = New BoundingBox(ComputationGrid.Loi, ComputationGrid.Lof, ComputationGrid.Lai, ComputationGrid.Laf)
        Posicion = New PointType
        fs = New WELTEZO.RandomFunctions.VariableAleatoria

        ' Every scenario's intensity is treated as a random variable of the dataset's distribution
        ' type, with central value and dispersion refilled for each cell.
        fs.Tipo = RandomVariableType

        For Nesc = 1 To NumScenarios
            '------------------------------------------------------------------------------
            ' Reads the scenario i
            '------------------------------------------------------------------------------
            ReadScenario(Nesc)
            ' Scenarios whose grid for this intensity does not overlap the computation area add
            ' nothing, but they still report progress.
            If Bound.Intersects(CurrentScenarioGridHeader(NumIntensity, 1).ToBoundingBox) Then

                For c = 1 To ComputationGrid.Nlo
                    For r = 1 To ComputationGrid.Nla
                        Posicion = ComputationGrid.LongLat(c, r)
                        fs.Central = GetIntensidad(Nesc, NumIntensity, 1, Posicion, Nothing)

                        ' Cells with zero or negative central intensity add nothing to any curve,
                        ' and their dispersion is never read.
                        If fs.Central > 0 Then
                            fs.Dispersion = GetIntensidad(Nesc, NumIntensity, 2, Posicion, Nothing)

                            ' Only for seismic hazard: the first site-effect grid containing the
                            ' point gives an amplification factor, looked up from intensity 1's
                            ' central value at that point. Only the central value is scaled; the
                            ' dispersion is left as read.
                            If HazardType = TipoAmenaza.Sismo And band Then
                                ffs = 1.0
                                For j = 1 To UBound(SiteEffects)

                                    If SiteEffects(j).ContainsSite(Posicion) Then
                                        Dim Fa As WELTEZO.RandomFunctions.VariableAleatoria = New VariableAleatoria
                                        Fa.Central = GetIntensidad(Nesc, 1, 1, Posicion, Nothing)
                                        ffs = SiteEffects(j).getFTInterLevel(Posicion, 0, Fa.Central, NumIntensity)
                                        fs.Central = fs.Central * ffs
                                        Exit For
                                    End If

                                Next j
                            End If

                            For i = 1 To NumIntensityPoints
                                Zatras = Ordenadas.IntensityLevel(i)
                                ' Adds this scenario's exceedance probability at each level times
                                ' its annual frequency, so after the loop each cell's curve is a
                                ' total annual exceedance rate per intensity level.
                                MXFreqNz(c, r, i) += (fs.ProbEx(Zatras) * currentScenarioFrequency)  'probabilidad del step
                            Next i

                        End If

                    Next r
                Next c

            End If

            ' Progress in percent of scenarios read, e.g. scenario 3 of 12 reports 25.
            RaiseEvent TerminoEscenarioAmenaza(CDbl(Nesc) / CDbl(NumScenarios) * 100.0)

        Next Nesc

        ' Slot 0 is never filled; maps line up with ReturnPeriod indices 1 to iLargo.
        Dim Mallasdeflujo(iLargo) As ModGRN

        For iREturnPerdata = 1 To iLargo    'para cada periodo de retorno

            ' A return period of zero or less gives a Nothing map in that slot and no
            ' interpolation.
            If ReturnPeriod(iREturnPerdata) > 0.0 Then
                Mallasdeflujo(iREturnPerdata) = New ModGRN(Enumeraciones.TipoVariable.Continua, ComputationGrid.Nlo, ComputationGrid.Nla, ComputationGrid.Loi, ComputationGrid.Lof, ComputationGrid.Lai, ComputationGrid.Laf, 0.0, 0.0)

                For c = 1 To ComputationGrid.Nlo
                    For r = 1 To ComputationGrid.Nla

                        For ip = 1 To NumIntensityPoints
                            MXFreqNzOrd(ip) = MXFreqNz(c, r, ip)
                            ODeseada(ip) = Math.Log(Ordenadas.IntensityLevel(ip))
                        Next ip

                        ' Interpolates over the cell's curve, with ODeseada holding the natural
                        ' log of each level and MXFreqNzOrd the summed rates, at the target rate
                        ' 1/T, e.g. T = 475 gives about 0.0021; the result goes into the map
                        ' unchanged.
                        Zatras = Interpolation.AInterpola(ODeseada, MXFreqNzOrd, NumIntensityPoints, 1.0 / ReturnPeriod(iREturnPerdata), iInterp) 'interpola el percentil para el período 1/PE
                        Mallasdeflujo(iREturnPerdata).SetZValue(c, r, Zatras)

                    Next r
                Next c
            Else
                Mallasdeflujo(iREturnPerdata) = Nothing
            End If

        Next iREturnPerdata

        Return Mallasdeflujo

    End Function
    '-------------------------------------------------------------------------------------------------------------------------
    '  Returns the min and max values of X Y and Z for the IntensityGrid NumIntensity, NumMoment 
    ' in all the scenarios
    '-------------------------------------------------------------------------------------------------------------------------
    Public Overridable Function GetBoundsXYZ(ByVal NumIntensity As Integer, ByVal NumMoment As Integer) As GridHeader Implements IAMEGeneral.GetBoundsXYZ
        Dim k As Integer
        ' Keeps the loaded scenario so it can be reloaded after the loop, which reads every
        ' scenario in turn.
        Dim scn As Integer = Me.mvarCurrentScenarioNumber
        Dim cgh As New GridHeader
        Dim nx, ny As Short

        ' Opposite-extreme starting values so the first scenario's header replaces all of them.
        Dim MINxlo As Double = 1.0E+20
        Dim MAXxhi As Double = -1.0E+20
        Dim MINylo As Double = 1.0E+20
        Dim MAXyhi As Double = -1.0E+20
        Dim MINzlo As Double = 1.0E+20
        Dim MAXzhi As Double = -1.0E+20

        ny = 0
        nx = 0

        For k = 1 To NumScenarios
            Me.ReadScenario(k)
            cgh = CurrentScenarioGridHeader(NumIntensity, NumMoment)

            MINxlo = Math.Min(MINxlo, cgh.Xlo)
            MINylo = Math.Min(MINylo, cgh.Ylo)
            MAXxhi = Math.Max(MAXxhi, cgh.Xhi)
            MAXyhi = Math.Max(MAXyhi, cgh.Yhi)
            MINzlo = Math.Min(MINzlo, cgh.Zlo)
            MAXzhi = Math.Max(MAXzhi, cgh.Zhi)
            ' The cell counts are the largest in any scenario, taken apart from the extents, so
            ' they need not belong to the same scenario.
            nx = Math.Max(nx, cgh.Nx)
            ny = Math.Max(ny, cgh.Ny)

            RaiseEvent TerminoEscenarioAmenaza(CDbl(k) / CDbl(Me.NumScenarios) * 100.0)

        Next k

        ' Restores the scenario that was loaded before the call, so the current-scenario
        ' properties are as the caller left them.
        Me.ReadScenario(scn)
        Return New GridHeader(nx, ny, MINxlo, MAXxhi, MINylo, MAXyhi, MINzlo, MAXzhi)
    End Function

    Public Overridable Function DrawPureBitMap(ByVal width As Integer, ByVal height As Integer, ByVal zoom As BoundingBox, ByVal numEscenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer, ByVal ce As ColorStructure) As System.Drawing.Bitmap Implements IAMEGeneral.DrawPureBitMap
        Dim gf As GraficaWELTEZO
        If numEscenario <> mvarCurrentScenarioNumber Then ReadScenario(numEscenario)
        ' Draws on a new white canvas of the given pixel size covering the zoom box, then returns
        ' its bitmap.
        gf = New GraficaWELTEZO(zoom, width, height, System.Drawing.Color.White, New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point))
        gf.DibujaGRN(GetIntensityGRN(numEscenario, numIntensity, numMoment), ce, 0)

        Return gf.BM
    End Function

    Public Overridable Sub DrawBitMap(ByRef grafWELTEZO As GraficaWELTEZO, ByVal numEscenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer, ByVal ce As ColorStructure) Implements IAMEGeneral.DrawBitMap
        Dim grid As ModGRN
        ' Loads the requested scenario first, then draws its intensity grid onto the canvas the
        ' caller passed in.
        If numEscenario <> mvarCurrentScenarioNumber Then ReadScenario(numEscenario)
        grid = New ModGRN
        grid = GetIntensityGRN(numEscenario, numIntensity, numMoment)
        grafWELTEZO.DibujaGRN(GetIntensityGRN(numEscenario, numIntensity, numMoment), ce, 0)
    End Sub

    '--------------------------------------------------------------------------------------------------------
    ' Implement IAMEGeneral
    '--------------------------------------------------------------------------------------------------------
    Public MustOverride Function GetOnlyScenarioGridHeader(ByVal numScenario As Integer) As GridHeader Implements IAMEGeneral.GetOnlyScenarioGridHeader
    ''' <summary>
    ''' Depends on the loaded scenario, which is why every caller here runs ReadScenario before
    ''' reading it.
    ''' </summary>
    Public MustOverride ReadOnly Property CurrentScenarioGridHeader(ByVal NumIntensity As Integer, ByVal NumMoment As Integer) As GridHeader Implements IAMEGeneral.CurrentScenarioGridHeader
    ''' <summary>
    ''' Raised with a completion percentage between 0 and 100 while the multi-scenario loops run.
    ''' </summary>
    Public Event TerminoEscenarioAmenaza As IAMEGeneral.TerminoEscenarioAmenazaEventHandler Implements IAMEGeneral.TerminoEscenarioAmenaza

    ''' <summary>
    ''' Visual Basic only lets the declaring class raise an event, so subclasses and other callers
    ''' report progress through this method.
    ''' </summary>
    Public Sub disparaEvento(porcentaje As Double)
        RaiseEvent TerminoEscenarioAmenaza(porcentaje)
    End Sub

End Class
