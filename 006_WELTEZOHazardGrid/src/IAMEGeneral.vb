Imports Crisis.GeneralClasses.Clases
Imports Crisis.Geometry
Imports Crisis.Graph2
Imports WELTEZO.FileTypes
Imports WELTEZO.MetadatosCAPRA
Imports WELTEZO.RandomFunctions
Imports WELTEZO.SiteEffects

''' <summary>
''' Members fall into counts (NumIntensities, NumScenarios, NumMoments), a current scenario
''' chosen by ReadScenario that the current-scenario members reflect, point and grid intensity
''' access, bounds, and drawing.
''' </summary>
<CLSCompliant(True)> Public Interface IAMEGeneral
    ''' <summary>
    ''' Property that indicates if the AME file is valid for the components it is included as well as for the  computation
    ''' </summary>
    ''' <value>A boolean value</value>
    ''' <returns>A boolean value</returns>
    ''' <remarks>This is not a piece of information that is normally stored in the header.
    ''' The user can decide to deactive some files without having to delete it.
    ''' </remarks>
    Property Active() As Boolean

    '''<summary>
    ''' Returns the class name of the GRN-AME file
    '''</summary>
    '''<remarks>
    ''' This is not ABSOLUETLY necessary and can be used instead FileType or FileHeader to detect the type of file
    ''' </remarks>
    ReadOnly Property MyClassName() As String

    '''<summary>
    ''' Property used to set or get the type of hazard of the GRN-AME File
    '''</summary>  
    ReadOnly Property HazardType() As TipoAmenaza

    '''   En la matriz AME grabaré las probabilidades de que se supere una cierta intensidad
    '''   que a priori (2m 5m) es desconocida. Esa intensidad, por lo tanto debe ser leida a partir
    '''   de la matriz Imo del fichero de AME
    '''<remarks>This property describes the type of random variable of the random field stored in the grn - AME file</remarks>
    ReadOnly Property RandomVariableType() As TipoDistribucion

    '''<remarks>This property indicates the number of different intensities considered in the file.</remarks>
    ReadOnly Property NumIntensities() As Integer

    ''' <summary>
    ''' This property indicates the number of scenarios considered into the GRN-AME FILE (sources, rupture kind...)
    ''' </summary>
    ''' <remarks>IF a scenario represents a single earthquake, landslide, flood..., this number indicates the number of single events
    ''' if the file represents Crustal seismicity, NumScenaios is in essence a seismic catalogue
    ''' </remarks>
    ReadOnly Property NumScenarios() As Integer

    ''' <summary>
    ''' This property indicates the number of moments considered into the file. This indicate that in the random distribution 
    ''' GRN also incorporates and stores the variance or the standar deviation.
    ''' </summary>
    ''' <remarks>If the file represents only deterministic results, then NumMoments equals one</remarks>
    ReadOnly Property NumMoments() As Integer


    ''' <summary>
    ''' Property used to put or get metadata
    ''' </summary>
    ReadOnly Property Metadata() As WELTEZO.MetadatosCAPRA.MetaDatosCAPRA


    ''' <summary>
    ''' This sub is used to show metadata
    ''' </summary>
    ''' <remarks></remarks>
    Sub DisplayMetadata()

    ''' <summary>
    ''' Filename of the GRN - AME file
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property FileName() As String

    ''' <summary>
    ''' Number of the current scenario selected by the by the ReadScenario method
    ''' </summary>
    ''' <remarks>All the methods reading or writing results take into account the Current Scenario</remarks>
    ReadOnly Property CurrentScenarioNumber() As Integer

    ''' <summary>
    ''' The frequency of the current scenario selected by the by the ReadScenario method
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property currentScenarioFrequency() As Double

    ''' <summary>
    ''' This property stores the name of the current scenario
    ''' </summary>
    ''' <value>It can be modified by the program specifically developed for the creation of the file
    ''' Any modification made by the user would be ignored if happend.
    ''' Any modification made by a program or function to be used as input of a function or a program in the 
    ''' CRISIS-CAPRA framework will be taken into account
    ''' </value>
    ''' <returns>The name of the current scenario</returns>
    ''' <remarks></remarks>
    ReadOnly Property currentScenarioName() As String

    ''' <summary>
    ''' This property indicates the frequecy of a scenario in a specific position
    ''' </summary>
    ''' <param name="index">The index of the current scenario whose frequency will be extracted</param>
    ''' <value>The value of the variable</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Frequency(ByVal index As Integer) As Double
    ReadOnly Property ScenarioName(ByVal index As Integer) As String

    ''' <summary>
    ''' Function used to extract the value of the intensity
    ''' </summary>
    ''' <param name="NumScenario">Number of a of the scenario</param>
    ''' <param name="NumInt">Number of the intensity</param>
    ''' <param name="NumMoment">Number of the moment, always one for deterministic values</param>
    ''' <param name="Posicion">Point to extract the value</param>
    ''' <param name="Argumentos">Array used to store instruction to compute the intensity. For instance in the case of the intensity layer
    ''' the array Argumentos stores: {deformation ratio, periods,UTL}</param>
    ''' <returns>The intensity</returns>
    ''' <remarks></remarks>
    Function GetIntensidad(ByVal NumScenario As Integer, ByVal NumInt As Integer, ByVal NumMoment As Integer, ByVal Posicion As PointType, ByVal Argumentos() As Double) As Double

    ''' <summary>
    ''' Function that extract the header of a grid of intensity that corresponds to a specific scenario, intensity and moment. 
    ''' </summary>
    ''' <param name="NumIntensity">Number of the intensity (1- NumIntensity)</param>
    ''' <param name="NumMoment">Number of the moment(1)</param>
    ''' <value>It can be modified by a program, as a result of a computation, but it could not be modified by the user</value>
    ''' <returns>An object of class GridHeader</returns>
    ''' <remarks></remarks>
    ReadOnly Property CurrentScenarioGridHeader(ByVal NumIntensity As Integer, ByVal NumMoment As Integer) As GridHeader

    ''' <summary>
    ''' Sub used to update properties based in the current information. 
    ''' </summary>
    ''' <param name="NumScenario">Number of the scenario to read</param>
    ''' <remarks></remarks>
    Sub ReadScenario(ByVal NumScenario As Integer)

    ''' <summary>
    ''' Function used to read only the grid header of a specific scenario information
    ''' </summary>
    ''' <param name="numScenario">The index of the scenario</param>
    ''' <returns>An object type GridHeader</returns>
    ''' <remarks>It can be used as an alternative of ReadScenario if only a GridHeader is required, because
    ''' in the last case the reading of all the navigation information is skippe</remarks>
    Function GetOnlyScenarioGridHeader(ByVal numScenario As Integer) As GridHeader

    ''' <summary>
    ''' Function to obtain an intensity computed based in or used to store a specific intensity of a scenario.
    ''' </summary>
    ''' <param name="Grid">Number of intensity ( 1- NumIntensity)</param>
    ''' <param name="numScenario">Number of Scenario (1- NumScenarios)</param>
    ''' <param name="numIntensity">Number of Intensity(1- NumIntensity)</param>
    ''' <param name="numMoment">Number of Moment(1)</param>
    ''' <remarks></remarks>
    Sub GetIntensityGrid(ByRef Grid(,) As Double, ByVal numScenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer)

    ''' <summary>
    ''' Function to obtain an intensity computed based in or used to store a specific intensity of a scenario.
    ''' </summary>
    ''' <param name="numScenario"></param>
    ''' <param name="numIntensity"></param>
    ''' <param name="numMoment"></param>
    ''' <remarks></remarks>
    Function GetIntensityGRN(ByVal numScenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer) As ModGRN



    ''' <summary>
    ''' Function to calculate Hazard Maps
    ''' </summary>
    ''' <param name="ComputationGrid">Base line grid</param>
    ''' <param name="NumIntensity">number of intensities to compute</param>
    ''' <param name="ReturnPeriod">Array with the intensities to compute</param>
    ''' <param name="NumIntensityPoints">number of intensities per point in the grid</param>
    ''' <param name="Zini">Zini</param>
    ''' <param name="Zfin">Zfin</param>
    ''' <param name="SiteEffects">Objetos de efectos de sitio</param>
    ''' <returns>Grid de intensidades</returns>
    ''' <remarks></remarks>
    Function ComputeHazardMaps(ByVal ComputationGrid As MallaCalculo, ByVal NumIntensity As Integer, ByVal ReturnPeriod() As Double, ByVal NumIntensityPoints As Integer, ByVal Zini As Double, ByVal Zfin As Double, ByVal SiteEffects() As WELTEZO.SiteEffects.MallaEfectosSitioSismo) As ModGRN()

    ''' <summary>
    ''' Function that extract the bounds of a specific intensity map in the grid definition
    ''' </summary>
    ''' <param name="NumIntensity">The indix of the intensity</param>
    ''' <param name="NumMoment">The indix of the moment</param>
    ''' <returns>An object type Gridheader with the bounds in x, y and z</returns>
    '''<remarks></remarks>
    Function GetBoundsXYZ(ByVal NumIntensity As Integer, ByVal NumMoment As Integer) As GridHeader

    '''<summary>
    ''' Bounds of the file in XY
    '''</summary>
    '''<remarks></remarks>
    ReadOnly Property BoundsXY() As BoundingBox

    ''' <summary>
    ''' Function that draw in a bitmap a specific intensitiy map and returns a bitmap
    ''' </summary>
    ''' <param name="width">The width of the bitmap</param>
    ''' <param name="height">The height of the bitmap</param>
    ''' <param name="zoom">The bounds of the image in xy</param>
    ''' <param name="numEscenario">The indix of the scenario</param>
    ''' <param name="numIntensity">The indix of the intensity</param>
    ''' <param name="numMoment">The indix of the moment</param>
    ''' <param name="ce">Color structure</param>
    ''' <returns>A bitmap</returns>
    ''' <remarks></remarks>
    Function DrawPureBitMap(ByVal width As Integer, ByVal height As Integer, ByVal zoom As BoundingBox, ByVal numEscenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer, ByVal ce As ColorStructure) As System.Drawing.Bitmap

    ''' <summary>
    ''' Function that draw in a bitmap a specific intensitiy map and returns a bitmap
    ''' </summary>
    ''' <param name="grafWELTEZO">The graph where the intensity map will be drown</param>
    ''' <param name="numEscenario">The indix of the scenario</param>
    ''' <param name="numIntensity">The indix of the intensity</param>
    ''' <param name="numMoment">The indix of the moment</param>
    ''' <param name="ce">Color structure</param>
    ''' <remarks></remarks>
    Sub DrawBitMap(ByRef grafWELTEZO As GraficaWELTEZO, ByVal numEscenario As Integer, ByVal numIntensity As Integer, ByVal numMoment As Integer, ByVal ce As ColorStructure)

    ''' <summary>
    ''' An event
    ''' </summary>
    ''' <param name="avanceEnPorc">Percentage</param>
    ''' <remarks></remarks>
    Event TerminoEscenarioAmenaza(ByVal avanceEnPorc As Double)

End Interface
