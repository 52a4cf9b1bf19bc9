Imports WELTEZO.FileTypes
Imports WELTEZO.MetadatosCAPRA
Imports WELTEZO.LossFunctions
Imports WELTEZO.HazardGrid
Imports WELTEZO.FileTypes.Enumeraciones
Imports WELTEZO.SiteEffects
Imports WELTEZO.RandomFunctions
Imports Crisis.Geometry
Imports WELTEZO.Capra.ResultadosCapra
Imports System.Drawing
Imports System.Windows.Forms


''' <summary>
''' Clase que almacena las propiedades de un proyecto conforme a los lineamientos del proyecto CAPRA
''' </summary>
''' <remarks></remarks>
Partial Public Class ClaseProyectoCapra
    ''' <summary>
    ''' Amenazas que inciden en el proyecto, la primera entrada del arreglo está indenexada y no tiene significado físico
    ''' </summary>
    ''' <remarks></remarks>
    Public Peligro() As IAME
    ''' <summary>
    ''' Las funciones de vulnerabilidad que corresponden a cada amenaza. La ubicación en el arreglo debe corresponder a aquella de la amenaza a la que se asocia
    ''' </summary>
    ''' <remarks></remarks>
    Public Vulnerabilidad() As VulnerabilidadCAPRA
    ''' <summary>
    ''' Las microzonas asociadas al proyecto
    ''' </summary>
    ''' <remarks></remarks>
    Public MicroZona() As MallaEfectosSitioSismo

    ''' <summary>
    ''' Capas de Exposición incluidas en el proyecto, la primera entrada del arreglo está indenexada y no tiene significado físico
    ''' </summary>
    ''' <remarks></remarks>
    Public Exposicion() As String

    ''' <summary>
    ''' Capas de exposición incluidas en el proyecto.
    ''' </summary>
    ''' <remarks></remarks>
    Public ExpoActiva() As Boolean

    ''' <summary>
    ''' Mapas que se desplegarán como información complementaria (vectoriales), la primera entrada del arreglo está indenexada y no tiene significado físico
    ''' </summary>
    ''' <remarks></remarks>
    Public MapasBaseVect() As String

    ''' <summary>
    ''' Mapas que se desplegarán como información complementaria (raster), la primera entrada del arreglo está indenexada y no tiene significado físico
    ''' </summary>
    ''' <remarks></remarks>
    Public MapasBaseRast() As String

    ''' <summary>
    ''' Nombres de los mapas obtenidos después de un cálculo de riesgo. Hay un mapa por cada archivo de exposición que se utilice en el proyecto
    ''' </summary>
    ''' <remarks>Estos mapas son indispensables para levantar el proyecto si se han efectuado cálculos de riesgo.</remarks>
    Public MapasRiesgo() As String

    Private mvarExpo As Shape
    Private mvarRiesgo As Shape
    ''' <summary>
    ''' These are the compacted records of the exposure layer being processed, 1-based and read with
    ''' the field positions from GeneraTablaDBFCompacto.
    ''' </summary>
    Private mvarExpoRAM() As DBFRecord
    ''' <summary>
    ''' There is one record per exposure record, 1-based and laid out by
    ''' GeneraTablaDBFRiesgoTemporalidad. They are written to disk only after every temporality is
    ''' evaluated.
    ''' </summary>
    Private mvarRiesgoRAM() As DBFRecord
    ''' <summary>
    ''' Para la exposición actualmente en RAM, contiene los vértices de los objetos multipunto
    ''' </summary>
    Private mvarMultiPunto() As ShapeRecord

    ''' <summary>
    ''' Identificación del archivo de bitácora de operaciones
    ''' </summary>
    Private IFileLog As Integer

    ''' <summary>
    ''' Controla todos los resultados obtenidos para una ejecución del proyecto
    ''' </summary>
    ''' <remarks></remarks>
    Dim Resultados As ResultadosCapra

    ''' <summary>
    ''' Nombre del archivo del shape que contiene el polígono reductor, en caso de que exista
    ''' </summary>
    ''' <remarks></remarks>
    Dim mvarNombrePolReductor As String

    ''' <summary>
    ''' Archivo shape conteniendo el polígono reductor
    ''' </summary>
    Dim mvarPolReductor As New Shape

    ''' <summary>
    ''' Nombre del archivo con las propiedades del proyecto
    ''' </summary>
    Dim mvarFileName As String

    ''' <summary>
    ''' Temporalidad de las amenazas contenidas en el proyecto. La primera entrada del arreglo está indenexada y no tiene significado físico
    ''' </summary>
    Dim mvarTemporalidades() As Temporalidad

    ''' <summary>
    ''' 0 means every temporality is evaluated.
    ''' </summary>
    Dim mvarActiveTempo As Integer = 0

    ''' <summary>
    ''' The events are Shared, so a handler receives progress from every project instance; values
    ''' are percentages from 0 to 100.
    ''' </summary>
    Public Shared Event TerminoAmenaza(ByVal AvanceEnPorcentaje As Double)
    Public Shared Event TerminoEscenario(ByVal AvanceEnPorcentaje As Double)
    Public Shared Event TerminoEscribirRegistroRiesgo(ByVal AvanceEnPorcentaje As Double)
    Public Shared Event TerminoLeerRegistro(ByVal AvanceEnPorcentaje As Double)
    Public Shared Event TerminoProcesarExposicion(ByVal AvanceEnPorcentaje As Double)
    Public Shared Event Mensaje(ByVal Texto As String)

    ''' <summary>
    ''' Describe el motivo del cálculo
    ''' </summary>
    ''' <remarks>No es obligatorio</remarks>
    Public mvarProposito As String = ""

    ''' <summary>
    ''' Indica si el análisis que se realizó es de tipo probabilista o se realizó determinando los efectos de un escenario
    ''' </summary>
    ''' <remarks>Hay tres valores posibles: Probabilista, Escenario histórico, Escenario modelado</remarks>
    Public mvarTipoAnalisis As String = "Probabilista"

    ''' <summary>
    ''' El procedimiento requiere conocer el número de amenazas que se considerarán en el proyecto
    ''' </summary>
    ''' <param name="numAmenazas">número de amenazas a considerar</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal numAmenazas As Integer, ByVal numArchExp As Integer, ByVal numMapaBaseVectorial As Integer, ByVal numMapasBaseRaster As Integer, ByVal numMapasRiesgo As Integer, ByVal numMicrozonas As Integer)
        ' Slot 0 is unused and slots 1 to n start as Nothing, while the Num properties already
        ' report n. All slots must be filled before Clear, Close or SaveData walk them.
        ReDim Peligro(numAmenazas)
        ReDim Vulnerabilidad(numAmenazas)
        ReDim Exposicion(numArchExp)
        ReDim MapasBaseVect(numMapaBaseVectorial)
        ReDim MapasBaseRast(numMapasBaseRaster)
        ReDim MapasRiesgo(numMapasRiesgo)
        ReDim MicroZona(numMicrozonas)
    End Sub

    ''' <summary>
    ''' Genera un proyecto vacío
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Each list holds only placeholder slot 0, so every count is 0.
        ReDim Peligro(0)
        ReDim Vulnerabilidad(0)
        ReDim Exposicion(0)
        ReDim MapasBaseVect(0)
        ReDim MapasBaseRast(0)
        ReDim MapasRiesgo(0)
        ReDim MicroZona(0)
    End Sub

    ''' <summary>
    ''' Borra todas las propiedades del proyecto y deja la estructura con cero amenazas. No borra los archivos del disco duro
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ' Close runs first so open shapes, microzones and the log file are released before the
        ' arrays are dropped.
        Close()
        Dim i As Integer
        For i = 1 To Me.NumAmenazas
            Peligro(i).Close()
        Next
        ReDim Peligro(0)
        For i = 1 To Me.NumVulnera
            Vulnerabilidad(i).Clear()
        Next
        ReDim Vulnerabilidad(0)
        ReDim Exposicion(0)
        ReDim ExpoActiva(0)
        ReDim MapasBaseVect(0)
        ReDim MapasBaseRast(0)
        ReDim MapasRiesgo(0)
        Resultados = New ResultadosCapra(0, 0)
        mvarNombrePolReductor = ""
        ' An empty mask array gives NumTemporalidades 0, since NumAmenazas is now 0 as well.
        ReDim mvarTemporalidades(-1)
    End Sub

    ''' <summary>
    ''' Libera la memoria ocupada por el proyecto y cierra los archivos utilizados.
    ''' </summary>
    ''' <remarks>Este procedimiento no modifica los archivos guardados en disco duro</remarks>
    Public Sub Close()
        If Not (mvarExpo Is Nothing) Then
            mvarExpo.Close()
        End If
        If Not (mvarRiesgo Is Nothing) Then
            mvarRiesgo.Close()
        End If
        If Not (mvarExpoRAM Is Nothing) Then
            ReDim mvarExpoRAM(-1)
        End If
        If Not (mvarRiesgoRAM Is Nothing) Then
            ReDim mvarRiesgoRAM(-1)
        End If
        If Not (mvarMultiPunto Is Nothing) Then
            ReDim mvarMultiPunto(-1)
        End If
        If Not (MicroZona Is Nothing) Then
            Dim i As Integer
            For i = 1 To NumMicroZonasSismicas
                MicroZona(i).Close()
            Next i
        End If
        ' MicroZona is reset to a single placeholder slot even when it was Nothing.
        ReDim MicroZona(0)
        Dim ISCIFILE(0) As Integer
        ISCIFILE(0) = IFileLog
        FileClose(ISCIFILE)
        ' The reducer polygon is closed only when a name is set and the shape holds records.
        If mvarNombrePolReductor <> "" And mvarPolReductor.NumRecords > 0 Then
            mvarPolReductor.Close()
        End If
    End Sub

    ''' <summary>
    ''' Elimina los datos de las temporalidades viejas y crea un nuevo arreglo de temporalidades que no tiene datos iguales.
    ''' </summary>
    ''' <remarks>Sólo debe utilizarse antes de generar el archivo CPR o de calcular el riesgo</remarks>
    Public Sub CompactaTemporalidad()
        ' With no hazard or a single temporality there is nothing to compact.
        If NumAmenazas <= 0 Or NumTemporalidades <= 1 Then Exit Sub
        '-------------- Se obtiene una tabla con todas las temporalidades
        Dim Ht(NumAmenazas, NumTemporalidades) As Boolean
        Dim i, j As Integer
        ' Ht is filled through Temporalidad, which returns False past the end of a mask, so
        ' shorter masks act as if padded with False.
        For i = 1 To NumAmenazas
            For j = 1 To NumTemporalidades
                Ht(i, j) = Temporalidad(i, j)
            Next j
        Next i
        '---------------Se marca la transpuesta de la tabla según los renglones diferentes
        Dim Transponer(NumTemporalidades) As Boolean
        ' A column is kept when at least one hazard is enabled in it.
        For j = 1 To NumTemporalidades
            Transponer(j) = False
            For i = 1 To NumAmenazas
                If mvarTemporalidades(i)(j) Then
                    Transponer(j) = True
                    Exit For
                End If
            Next i
        Next j
        '-------------- Se guarda el número de temporalidades anterior
        Dim NumTempo As Integer = NumTemporalidades
        '----------------- Se abandera el resultado anterior
        For i = 1 To NumAmenazas
            ' Masks are cleared only after Ht holds a copy, since the rebuild reads from that
            ' copy.
            mvarTemporalidades(i).Clear()
        Next
        '------------------ Se añade la tabla transpuesta
        Dim Ceros As Integer = 0
        ' Only all-False columns are dropped, and kept columns keep their order; identical columns
        ' are not merged. For example, masks 1,0,1 and 0,0,1 become 1,1 and 0,1.
        For j = 1 To NumTempo
            If Transponer(j) Then
                Ceros = Ceros + 1
                For i = 1 To NumAmenazas
                    mvarTemporalidades(i).Add(Ht(i, j))
                Next
            End If
        Next
        '--------------- Se añade la temporalidad cero
        If Ceros = 0 Then
            For i = 1 To NumAmenazas
                mvarTemporalidades(i).Add(True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Obtiene la temporalidad asociada a una amenaza, sobre la que se puede tener acceso a cada elemento
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Temporalidades(ByVal numAmenaza As Integer) As Temporalidad
        Get
            If numAmenaza <= 0 Or numAmenaza > NumAmenazas Then
                Throw New IndexOutOfRangeException("Se ha tratado de recuperar la temporalidad asociada a una amenaza que no existe")
            End If
            Return mvarTemporalidades(numAmenaza)
        End Get
    End Property

    Public Sub SetTemporalidad(ByVal numAmenaza As Integer, ByVal tempo As Temporalidad)
        If numAmenaza <= 0 Or numAmenaza > NumAmenazas Then
            Throw New IndexOutOfRangeException("Se ha tratado de recuperar la temporalidad asociada a una amenaza que no existe")
        End If
        ' A new mask of the same length is built and filled value by value from tempo.
        mvarTemporalidades(numAmenaza) = New Temporalidad(tempo.Count)
        Dim i As Integer
        For i = 1 To tempo.Count
            mvarTemporalidades(numAmenaza).SetValue(i, tempo(i))
        Next
    End Sub

    ''' <summary>
    ''' Obtiene la máscara de temporalidad. A diferencia de Temporalidades este procedimiento no falla si el índice especificado está fuera del rango
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Temporalidad(ByVal numAmenaza As Integer, ByVal numTemporalidad As Integer) As Boolean
        Get
            If numAmenaza <= 0 Or numAmenaza > NumAmenazas Then
                Throw New IndexOutOfRangeException("Se ha tratado de recuperar la temporalidad asociada a una amenaza que no existe")
            End If
            ' Past the end of the mask this returns False instead of failing. SaveData relies on
            ' this to write NumTemporalidades values for every hazard.
            If numTemporalidad > mvarTemporalidades(numAmenaza).Count Then Return False
            Return mvarTemporalidades(numAmenaza)(numTemporalidad)
        End Get
    End Property

    ''' <summary>
    ''' Número de temporalidades del proyecto. Se toma como el máximo valor entre todas las amenazas cuya máscara de temporalidades define
    ''' </summary>
    Public ReadOnly Property NumTemporalidades() As Integer
        Get
            ' Masks may differ in length; the count is the longest one.
            If mvarTemporalidades Is Nothing Then Return 0
            Dim i As Integer
            Dim Ret As Integer = 0
            For i = 1 To Me.NumAmenazas
                Ret = Math.Max(Me.mvarTemporalidades(i).Count, Ret)
            Next
            Return Ret
        End Get
    End Property

    ''' <summary>
    ''' Añade al proyecto una amenaza, la función de vulnerabilidad asociada a ella y la máscara de temporalidad que la controla.
    ''' </summary>
    ''' <remarks>La máscara de temporalidades debe ser de la misma longitud que aquella para las otras amenazas</remarks>
    Public Sub AddAmenaza(ByVal Ame As IAME, ByVal Vul As VulnerabilidadCAPRA, ByVal tempo As Temporalidad)
        Dim num As Integer = NumAmenazas
        ' Peligro, Vulnerabilidad and mvarTemporalidades grow together, so index n refers to the
        ' same hazard in all three. The 1 to NumAmenazas loops elsewhere depend on that.
        ReDim Preserve Peligro(num + 1)
        Peligro(num + 1) = Ame
        ReDim Preserve Vulnerabilidad(num + 1)
        Vulnerabilidad(num + 1) = Vul
        ReDim Preserve mvarTemporalidades(num + 1)
        mvarTemporalidades(num + 1) = New Temporalidad
        mvarTemporalidades(num + 1) = tempo
    End Sub

    ''' <summary>
    ''' Borrar la amenazas y funciones de vulnerabilidad cargadas en el proyecto
    ''' </summary>
    Public Sub RemoveAllHazards()
        ' The three hazard arrays are reset together to keep their indices aligned.
        ReDim Peligro(0)
        ReDim Vulnerabilidad(0)
        ReDim mvarTemporalidades(0)
    End Sub

    Public ReadOnly Property PoligonoReductor() As String
        Get
            Return mvarNombrePolReductor
        End Get
    End Property

    ''' <summary>
    ''' Añade al proyecto un archivo de exposición
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddExpo(ByVal newExpoFile As String)
        Dim num As Integer = NumArchivosExpo
        ' ExpoActiva grows with Exposicion, and new layers start active.
        ReDim Preserve Exposicion(num + 1)
        ReDim Preserve ExpoActiva(num + 1)
        Exposicion(num + 1) = newExpoFile
        ExpoActiva(num + 1) = True
    End Sub

    ''' <summary>
    ''' Borrar todos los archivos de exposición que estén cargados en el proyecto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllExpos()
        ReDim Exposicion(0)
        ReDim ExpoActiva(0)
    End Sub

    ''' <summary>
    ''' Añade al proyecto el nombre de un archivo que contiene el mapa de riesgo
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddMapaRiesgo(ByVal newRiskMapFile As String)
        Dim num As Integer = NumArchivosRiesgo
        ReDim Preserve MapasRiesgo(num + 1)
        MapasRiesgo(num + 1) = newRiskMapFile
    End Sub

    ''' <summary>
    ''' Añade al proyecto el nombre de un archivo con información vectorial
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddMapaVectorial(ByVal newMapFile As String)
        Dim num As Integer = NumMapasVectoriales
        ReDim Preserve MapasBaseVect(num + 1)
        MapasBaseVect(num + 1) = newMapFile
    End Sub

    ''' <summary>
    ''' Borra los archivos con información vectorial cargada en el proyecto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllMapasVectoriales()
        ReDim MapasBaseVect(0)
    End Sub

    ''' <summary>
    ''' Añade al proyecto el nombre de un archivo con información raster
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddRaster(ByVal newRasterFile As String)
        Dim num As Integer = NumMapasRaster
        ReDim Preserve MapasBaseRast(num + 1)
        MapasBaseRast(num + 1) = newRasterFile
    End Sub

    ''' <summary>
    ''' Borrar todos los archivos con información raster cargados en el proyecto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllMapasRaster()
        ReDim MapasBaseRast(0)
    End Sub

    ''' <remarks></remarks>
    Private Sub SetVulnerabilidad(ByVal numAmenaza As Integer, ByVal Vul As VulnerabilidadCAPRA)
        If numAmenaza <= 0 Or numAmenaza > NumAmenazas Then
            Throw New IndexOutOfRangeException("Se ha hecho referencia a una amenaza que no existe")
        End If
        Vulnerabilidad(numAmenaza) = Vul
    End Sub

    ''' <summary>
    ''' Añade al proyecto una microzona
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddMicroZonaSismo(ByVal newZona As MallaEfectosSitioSismo)
        Dim num As Integer = NumMicroZonasSismicas
        ReDim Preserve MicroZona(num + 1)
        MicroZona(num + 1) = newZona
    End Sub

    ''' <summary>
    ''' Eliminar todas las microzonas en memoria
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllMicrozones()
        Dim i As Integer
        ' Each microzone is closed before the array is dropped.
        For i = 1 To NumMicroZonasSismicas
            MicroZona(i).Close()
        Next
        ReDim MicroZona(0)
    End Sub

    ''' <summary>
    ''' Indica cuál es el nombre del polígono reductor
    ''' </summary>
    ''' <remarks>El pológono debe existir en el disco duro o la asignación fallará</remarks>
    Public Sub SetNombrePoligonoReductor(ByVal fileName As String)
        mvarNombrePolReductor = fileName
    End Sub

    ''' <summary>
    ''' Obtiene el nombre del archivo base de una microzona sísmica
    ''' </summary>
    Default Public ReadOnly Property ArchivoEfectosDeSitio(ByVal index As Integer) As String
        Get
            ' Out-of-range indices return an empty string instead of throwing.
            If index > 0 And index <= NumMicroZonasSismicas Then
                Return MicroZona(index).ArchivoBase
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Obtener el número de amenazas que contempla la fuente de datos
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>El valor ya no se escribe al archivo SAVE</remarks>
    Public Shared Function GetNumeroAmenazasEnCatalogo() As Integer
        Dim t As System.Type
        t = GetType(TipoAmenaza)
        Return System.Enum.GetValues(t).Length - 1
    End Function

    ''' <summary>
    ''' Escribe los metadatos del proyecto, relacionados con el riesgo, retorna un mensaje de error y la escritura se realiza hasta el momento en el que no es posible
    ''' crear los metadatos. La estructura de datos assocada con los riesgos debe ser llamada antes de este procedimiento.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>La escritura se realiza hasta el punto en que la estructura resultante puede haberse ocultado</remarks>
    Private Function WriteRiskMetadata() As ArrayList
        Dim E0 As New ArrayList
        ' The metadata is written by the MetadatosCPR constructor, and any exception becomes a
        ' message in the list instead of propagating.
        Try
            Dim MT As New MetadatosCPR(Me)
        Catch ex As System.Exception
            E0.Add(ex.Message)
        End Try
        Return E0
    End Function

    ''' <summary>
    ''' Verifica el índice tiene amenazas activas y que todas ellas contemplan el mismo número de escenarios con las mismas frecuencias. Se contrasta con las vulnerabilidades
    ''' </summary>
    ''' <param name="numTemp"></param>
    ''' <returns></returns>
    ''' <remarks>Estas condiciones son necesarias para poder utilizar las macros TCL en la calibración</remarks>
    Private Function ValidarTemporalidad(ByVal numTemp As Integer) As ArrayList
        Dim Ret As New ArrayList
        If numTemp < 0 Or numTemp > NumTemporalidades Then
            Ret.Add("Error. No existe la temporalidad " & numTemp)
            Return Ret
        End If
        If NumAmenazas <= 0 Then
            Ret.Add("Error. No existe ninguna amenaza")
            Return Ret
        End If
        '---------------- Se hace una lista apuntador a las amenazas activas--------------
        Dim numAmn As Integer = 0
        Dim Ind(0) As Integer
        Dim j As Integer
        For j = 1 To NumAmenazas
            ' Only hazards that are both enabled in the temporality and Active are compared.
            If Temporalidad(j, numTemp) And Peligro(j).Active Then
                numAmn = numAmn + 1
                ReDim Preserve Ind(numAmn)
                Ind(numAmn) = j
            End If
        Next

        '--------------- Caso trivial
        If numAmn = 0 Then
            Ret.Add("La temporalidad " & numTemp & " no incluye ninguna amenaza activa")
            Return Ret
        ElseIf numAmn = 1 Then
            ' A single hazard needs no comparison.
            Return Ret
        End If
        '---------------- Se mira el primer archivo cada uno en cuanto al número total de escenarios
        Dim BaseIndex As Integer = Ind(1)
        Dim BaseNumEscenarios As Integer = Peligro(BaseIndex).NumScenarios
        Dim i As Integer
        For i = 2 To numAmn
            Dim otroIndex As Integer = Ind(i)
            Dim otroNumEscenarios As Integer = Peligro(otroIndex).NumScenarios
            If otroNumEscenarios <> BaseNumEscenarios Then
                Ret.Add("No. de escenarios base: " & BaseNumEscenarios & " ; No. de escenarios amenaza " & otroIndex & ": " & otroNumEscenarios)
                ' A count mismatch skips the frequency check for that hazard.
                Continue For
            End If
            Dim NoSonIguales As Boolean = False
            For j = 1 To BaseNumEscenarios
                ' Frequencies must be exactly equal, so values differing only in the last digit
                ' are reported.
                If Peligro(BaseIndex).Frequency(j) <> Peligro(otroIndex).Frequency(j) Then
                    NoSonIguales = True
                    Exit For
                End If
            Next
            If NoSonIguales Then
                Ret.Add("Existen algunas frecuencias de escenario diferentes entre las amenazas " & otroIndex & " y " & BaseIndex)
            End If
        Next
        Return Ret
    End Function

    ''' <summary>
    ''' Carga los archivos relacionados con el proyecto
    ''' </summary>
    ''' <param name="Archivo">Archivo que contiene las propiedades del proyecto</param>
    ''' <returns>Array de string (arreglo de strings), indica los errores presentados al leer el proyecto</returns>
    ''' <remarks></remarks>
    Public Function Lee(ByVal Archivo As String) As String()
        ' The file holds keyword lines whose last space-separated token is a count, each followed
        ' by that many lines. The AMENAZAS block holds N hazard files, then N vulnerability files,
        ' then N temporality lines. Lines starting with any other word are skipped.
        Dim Iscifile As Integer = FreeFile()
        Dim NumAme, NumExp, NumVect, NumRast, NumMicrozonas, i As Integer
        Dim datastring As String = ""
        Dim InputLine As String
        Dim InputArray As String()
        Dim Ame() As String = {""}
        Dim AmeDF() As String = {""}
        Dim AmeArchivoVulnerabilidad() As String = {""}
        Dim Expo() As String = {""}
        Dim Vect() As String = {""}
        Dim Rast() As String = {""}
        Dim PolReductor As String = ""
        Dim MicroZonas() As String = {""}
        Dim Result As String() = {""}
        Dim LineTemporalidad As New ArrayList
        Dim ShapePolReductor As New Shape
        Dim Cuantos As Integer
        Dim errores As New ArrayList

        Try
            '------------------- Abrimos el CIS file -------------------------------
            FileOpen(Iscifile, Archivo, OpenMode.Input)

            '------------------- Leemos la información contenida en el archivo CIS
            Do
                InputLine = LineInput(Iscifile)
                InputArray = Split(InputLine, " ")
                Dim dim1 As Integer = UBound(InputArray)
                ' Only the first token is compared, case-insensitively, so the spaces between
                ' keyword and count do not matter and blocks may come in any order.
                Select Case UCase(InputArray(0))
                    Case "AMENAZAS"
                        NumAme = InputArray(dim1)
                        ReDim Ame(NumAme)
                        ReDim AmeArchivoVulnerabilidad(NumAme)
                        For i = 1 To NumAme
                            datastring = LineInput(Iscifile)
                            Ame(i) = datastring
                        Next
                        For i = 1 To NumAme
                            datastring = LineInput(Iscifile)
                            AmeArchivoVulnerabilidad(i) = datastring
                        Next
                        For i = 1 To NumAme
                            LineTemporalidad.Add(LineInput(Iscifile))
                        Next

                    Case "MAPAS_VECTORIALES"
                        NumVect = InputArray(dim1)
                        ReDim Vect(NumVect)
                        For i = 1 To NumVect
                            datastring = LineInput(Iscifile)
                            Vect(i) = datastring
                        Next

                    Case "EXPOSICIÓN"
                        NumExp = InputArray(dim1)
                        ReDim Expo(NumExp)
                        For i = 1 To NumExp
                            datastring = LineInput(Iscifile)
                            Expo(i) = datastring
                        Next

                    Case "MAPAS_RASTER"
                        NumRast = InputArray(dim1)
                        ReDim Rast(NumRast)
                        For i = 1 To NumRast
                            datastring = LineInput(Iscifile)
                            Rast(i) = datastring
                        Next

                    Case "EFSIT_SISMO"
                        NumMicrozonas = InputArray(dim1)
                        ReDim MicroZonas(NumMicrozonas)
                        For i = 1 To NumMicrozonas
                            datastring = LineInput(Iscifile)
                            MicroZonas(i) = datastring
                        Next

                    Case "POL_REDUCTOR"
                        PolReductor = LineInput(Iscifile)
                End Select
            Loop Until EOF(Iscifile)

            ' The project file is closed before any listed file is opened.
            Dim FileNums(0) As Integer
            FileNums(0) = Iscifile
            FileClose(FileNums)

            '------------------- Se añaden los archivos de información VECTORIAL------------

            For i = 1 To NumVect
                ' The shape is opened only to confirm it can be read, and is closed right away.
                If ShapePolReductor.OpenRead(Vect(i)) = True Then
                    AddMapaVectorial(Vect(i))
                    ShapePolReductor.Close()
                Else
                    AddErrorUU("Imposible leer archivo " & Vect(i), Result)
                End If
            Next
            '------------------- Se añaden los archivos de información RASTER -------------

            For i = 1 To NumRast
                ' Raster files with other extensions are ignored without an error.
                Select Case UCase(System.IO.Path.GetExtension(Rast(i)))
                    Case ".GRD", ".GRN"
                        Dim GRID As New ModGRN(TipoVariable.GrillaGRN)
                        If GRID.ReadGRNFromFile(Rast(i)) = "" Then
                            AddRaster(Rast(i))
                        Else
                            AddErrorUU("Imposible leer archivo " & Rast(i), Result)
                        End If
                        GRID.Clear()
                    Case ".BMP", ".JPG", ".JPEG"
                        Try
                            ' The bitmap is built only to confirm that the file loads.
                            Using B As New Bitmap(Rast(i))
                                AddRaster(Rast(i))
                            End Using
                        Catch ex As Exception
                            AddErrorUU("Imposible leer archivo " & Rast(i), Result)
                        End Try
                End Select
            Next

            '------------------- Se añade el archivo con la información de las amenazas y su Vulnerabilidad
            For i = 1 To NumAme
                ' A hazard is added only if both its file and its vulnerability file are read.
                ' Temporality line i - 1 of the zero-based list belongs to hazard i.
                Dim Leyovul As Boolean = True
                Dim Ame1 As IAME = Nothing
                Try : Ame1 = AMEFactory.getAME(Ame(i)) : Catch ex As InvalidCastException : End Try
                If Ame1 Is Nothing OrElse Not Ame1.OpenRead(Ame(i)) Then
                    Leyovul = False
                    AddErrorUU("Error al abrir el archivo de amenaza " & Ame(i), Result)
                End If
                Dim Vul1 As New VulnerabilidadCAPRA
                If Vul1.Lee(AmeArchivoVulnerabilidad(i)) Then
                Else
                    AddErrorUU("Imposible leer archivo " & AmeArchivoVulnerabilidad(i), Result)
                    Leyovul = False
                End If
                Dim tempo1 As New Temporalidad
                Dim Linea As String = LineTemporalidad(i - 1)
                InputArray = Split(Linea, " ")
                For ti As Integer = 0 To UBound(InputArray)
                    ' Tokens are split on single spaces; the empty tokens from repeated spaces and
                    ' lone commas are ignored.
                    If InputArray(ti) <> "" And InputArray(ti) <> "," Then tempo1.Add(InputArray(ti))
                Next
                If Leyovul Then
                    AddAmenaza(Ame1, Vul1, tempo1)
                Else
                    AddErrorUU("No se añadió la amenaza " & Ame(i), Result)
                End If
            Next

            '------------------- Se añaden los archivos de EXPOSICIÓN
            For i = 1 To NumExp
                ' Exposure layers are validated after the hazards are added, because the required
                ' SE_ fields depend on the hazards already loaded.
                errores = Me.ValidaArchivoExposicion(Expo(i))
                If errores.Count <= 0 Then
                    Select Case LCase(System.IO.Path.GetExtension(Expo(i)))
                        Case ".shp", ".dbf"
                            ' .shp and .dbf paths are kept without extension; ComputeRisk appends
                            ' "_Riesgo" to this base name.
                            Expo(i) = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Expo(i)), System.IO.Path.GetFileNameWithoutExtension(Expo(i)))
                    End Select
                    Me.AddExpo(Expo(i))
                Else
                    For Cuantos = 1 To errores.Count
                        AddErrorUU(errores(Cuantos - 1), Result)
                    Next
                End If
            Next

            '-------------------- Se añanden los archivos de Microzonas Sísmicas
            For i = 1 To NumMicrozonas
                Dim MicroZone As New MallaEfectosSitioSismo
                errores.Clear()
                errores = MicroZone.OpenRead(MicroZonas(i))
                If errores.Count <= 0 Then
                    AddMicroZonaSismo(MicroZone)
                Else
                    For Cuantos = 1 To errores.Count
                        AddErrorUU(errores(Cuantos - 1), Result)
                    Next

                End If
            Next

            '-------------------- Se añade el Polígono reductor
            If PolReductor <> "" Then
                Dim poli As New Shape
                If poli.OpenRead(PolReductor) Then
                    '------------ 5: polígono
                    If poli.ShapeType <> 5 Then
                        ' Only type 5 is accepted, so a polygon layer with Z coordinates is
                        ' rejected as well.
                        poli.Close()
                        mvarNombrePolReductor = ""
                        AddErrorUU("El polígono reductor " & PolReductor & " no contiene polígonos", Result)
                    Else
                        mvarNombrePolReductor = PolReductor
                        poli.Close()
                    End If
                Else
                    mvarNombrePolReductor = ""
                    AddErrorUU("No pudo abrirse el polígono reductor " & PolReductor, Result)
                End If
            End If
            mvarFileName = Archivo
            ' Result keeps an empty entry at index 0, so a length of one means no errors.
            Lee = Result
        Catch B3 As Exception
            ' Items added before the exception stay in the project.
            Dim FileNums(0) As Integer
            FileNums(0) = Iscifile
            FileClose(FileNums)
            AddErrorUU("Leyendo proyecto: " & B3.Message, Result)
            Lee = Result
        End Try
    End Function

    ''' <summary>
    ''' Verifica que todas las capas del archivo relacionadas con la exposición contienen los campos obligatorios
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Todos los archivos de exposición que se anexen al proyecto deben tener estos campos</remarks>
    Public Function ValidaArchivoExposicion(ByVal FileName As String) As System.Collections.ArrayList
        Dim Ret As New System.Collections.ArrayList
        Dim archivoExposicion As String = FileName
        Dim Exposicion As New Shape()
        ' An unreadable file returns at once; otherwise every missing field and a wrong geometry
        ' type are all collected.
        If Not Exposicion.OpenRead(archivoExposicion) Then
            Ret.Add("Imposible leer archivo " & archivoExposicion)
            Return Ret
        End If
        '----------- Tipo geométrico
        Select Case Exposicion.ShapeType
            Case TiposShape.Point, TiposShape.PolyLine, TiposShape.Polygon, TiposShape.PointZ, TiposShape.PolyLineZ, TiposShape.PolygonZ '---- Punto, polilínea y polígono, también con coordenada Z
            Case Else
                Ret.Add("El archivo de exposición " & archivoExposicion & " no es del tipo punto, polilínea o polígono")
        End Select

        '--------Campos obligatorios
        Dim NombresCampos() As String = NombreCamposObligatorios()
        Dim jj As Integer
        For jj = 1 To UBound(NombresCampos)
            ' A field index of 0 is taken as an absent field. The list checked depends on the
            ' hazards loaded at the time of the call.
            If Exposicion.GetFieldIndex(NombresCampos(jj)) = 0 Then
                Ret.Add("No existe el campo " & NombresCampos(jj) & " en el archivo " & archivoExposicion)
            End If
        Next
        Exposicion.Close()
        Return Ret
    End Function

    ''' <summary>
    ''' Escribe los resultados en un archivo de datos
    ''' </summary>
    ''' <param name="resultsFile">Archivo destino</param>
    ''' <remarks></remarks>
    Public Sub WriteResults(ByVal resultsFile As String, ByVal clase As ClaseDePerdida, Optional ByVal PMLByHazard As Boolean = True)
        Resultados.EscribeResultados(resultsFile, clase, PMLByHazard)
    End Sub

    ''' <summary>
    ''' Crea un archivo CIS con las propiedades del proyecto, está obsoleto
    ''' </summary>
    ''' <param name="Archivo"></param>
    ''' <remarks></remarks>
    Public Sub SaveAgro(ByVal Archivo As String)
        ' Only exposure, base maps and the reducer polygon are written, so a file saved here loads
        ' with no hazards or microzones.
        Dim Iscifile As Integer = FreeFile()
        FileOpen(Iscifile, Archivo, OpenMode.Output, OpenAccess.Write)

        '------------------- Escribimos el archivo de exposición
        PrintLine(Iscifile, "EXPOSICIÓN         " & NumArchivosExpo)
        Dim i As Integer
        For i = 1 To NumArchivosExpo
            PrintLine(Iscifile, Exposicion(i))
        Next i
        '------------------- Escribimos los mapas vectoriales que aparecerán como layers
        PrintLine(Iscifile, "MAPAS_VECTORIALES  " & NumMapasVectoriales)
        For i = 1 To NumMapasVectoriales
            PrintLine(Iscifile, MapasBaseVect(i))
        Next
        '------------------- Escribimos los mapas raster que aparecerán como layers
        PrintLine(Iscifile, "MAPAS_RASTER       " & NumMapasRaster)
        For i = 1 To NumMapasRaster
            PrintLine(Iscifile, MapasBaseRast(i))
        Next

        '------------------- Escribimos el nombre del shape que contiene el polígono reductor
        If PoligonoReductor <> "" Then
            PrintLine(Iscifile, "POL_REDUCTOR")
            PrintLine(Iscifile, PoligonoReductor)
        End If

        '------------------- Se actualiza el nombre del archivo de propiedades
        mvarFileName = Archivo

        '----------------- Cerramos el archivo ------------------------------
        Dim FileNums(0) As Integer
        FileNums(0) = Iscifile
        FileClose(FileNums)

    End Sub

    ''' <summary>
    ''' Guarda las propiedades y los archivos del proyecto a un disco duro, <see cref="Lee">Lee</see>
    ''' </summary>
    ''' <param name="Archivo">Archivo fuente</param>
    ''' <remarks></remarks>
    Public Sub SaveData(ByVal Archivo As String)
        Dim Iscifile As Integer = FreeFile()
        '----------------------- Se abre el archivo-------------------------
        FileOpen(Iscifile, Archivo, OpenMode.Output, OpenAccess.Write)

        '------------------------ Se escriben la tabla de amenzas y los archivos de vulnerabilidad 
        PrintLine(Iscifile, "AMENAZAS           " & NumAmenazas)
        Dim i, j As Integer
        For i = 1 To NumAmenazas
            PrintLine(Iscifile, Peligro(i).FileName)
        Next
        For i = 1 To NumAmenazas
            PrintLine(Iscifile, Vulnerabilidad(i).FileName)
        Next i
        For i = 1 To NumAmenazas
            ' Every hazard writes NumTemporalidades values, with shorter masks padded with False
            ' by Temporalidad. True is written as CInt(True), which is -1 in Visual Basic.
            For j = 1 To NumTemporalidades
                Print(Iscifile, CInt(Temporalidad(i, j)))
            Next

            PrintLine(Iscifile, " ")
        Next

        '------------------- Se escriben los archivos de Exposición----------------------------------------------------
        PrintLine(Iscifile, "EXPOSICIÓN         " & NumArchivosExpo)
        Dim I1 As Integer
        For I1 = 1 To NumArchivosExpo
            PrintLine(Iscifile, Exposicion(I1))
        Next

        '------------------- Escribimos los mapas vectoriales que aparecerán como layers
        PrintLine(Iscifile, "MAPAS_VECTORIALES  " & NumMapasVectoriales)
        For i = 1 To NumMapasVectoriales
            PrintLine(Iscifile, MapasBaseVect(i))
        Next
        '------------------- Escribimos los mapas raster que aparecerán como layers
        PrintLine(Iscifile, "MAPAS_RASTER       " & NumMapasRaster)
        For i = 1 To NumMapasRaster
            PrintLine(Iscifile, MapasBaseRast(i))
        Next
        '------------------- Escribimos el polígono reductor si lo hubiera
        If PoligonoReductor <> "" Then
            PrintLine(Iscifile, "POL_REDUCTOR")
            PrintLine(Iscifile, PoligonoReductor)
        End If
        '------------------- Escribimos las microzonas sísmicas asociadas con el proyecto que aparecerán como layers
        PrintLine(Iscifile, "EFSIT_SISMO       " & NumMicroZonasSismicas)
        For i = 1 To Me.NumMicroZonasSismicas
            PrintLine(Iscifile, MicroZona(i).ArchivoBase)
        Next
        '------------------ Se cierra el archivo
        mvarFileName = Archivo
        Dim FileNums(0) As Integer
        FileNums(0) = Iscifile
        FileClose(FileNums)
    End Sub

    '--------------- Funciones para escribir archivos DBF de exposición y riesgo
    Private Function NombreCamposObligatorios() As String()
        '----------------- Construye el arreglo de strings con los nombres de los campos obligatorios
        Dim nc As Integer = 2 + NumAmenazas
        ' Index 0 is unused, 1 and 2 are VALFIS and VALHUM, and then there is one SE_ field per
        ' hazard in hazard order. An earthquake and a wind hazard give SE_SISMO and SE_VIENTO at 3
        ' and 4. Two hazards of the same type produce the same name, which the table builders keep
        ' once.
        Dim ret(nc) As String
        ret(1) = "VALFIS"
        ret(2) = "VALHUM"
        Dim i As Integer
        For i = 3 To nc
            ret(i) = "SE_" & DBHazardName(Peligro(i - 2).HazardType)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Asigna a cada campo obligatorio el número original
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GeneraTablaDBFORiginal() As Hashtable
        '----------------------- Construye la tabla que tiene como clave al nombre de los campos obligatorios, él entero asociado corresponde al índice al archivo original .SHP
        Dim NombresCampos() As String = NombreCamposObligatorios()
        Dim ret As New Hashtable
        Dim jj As Integer
        For jj = 1 To UBound(NombresCampos)
            If Not ret.ContainsKey(NombresCampos(jj)) Then
                ' Indices refer to the open exposure shape mvarExpo, so it must be open; a missing
                ' field maps to 0.
                ret.Add(NombresCampos(jj), mvarExpo.GetFieldIndex(NombresCampos(jj)))
            End If
        Next
        Return ret
    End Function

    Private Function GeneraTablaDBFCompacto() As Hashtable
        '----------------------- Construye la tabla que tiene como clave al nombre de los campos y como valor asociado un entero
        Dim ret As New Hashtable
        ' VALFIS and VALHUM are fixed at 1 and 2, and SE_ fields are numbered from 3 in first-seen
        ' order. EvaluaUnaTemporalidad takes SE_ positions from this table and uses them on
        ' mvarExpoRAM records, so compacted records must follow this layout.
        ret.Add("VALFIS", 1)
        ret.Add("VALHUM", 2)
        Dim IndexRealEndFields As Integer = 2
        Dim NombresCampos() As String = NombreCamposObligatorios()
        Dim jj As Integer
        For jj = 1 To UBound(NombresCampos)
            Dim s As String = NombresCampos(jj)
            Select Case s
                Case "VALFIS", "VALHUM"
                    Continue For
                Case Else
                    Dim str As String = NombresCampos(jj)
                    If Not ret.ContainsKey(str) Then
                        IndexRealEndFields = IndexRealEndFields + 1
                        ret.Add(str, IndexRealEndFields)
                    End If
            End Select
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Genera una tabla hash con todos los campos que requiere el archivo DBF de riesgo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GeneraTablaDBFRiesgo() As Hashtable
        '----------------------- Construye la tabla que tiene como clave al nombre de los campos obligatorios, él entero asociado corresponde al índice al archivo compactado DBF de riesgo. El número de amenaza es el indexado
        '---------------------- Suponiendo una temporalidad
        Dim Ret As New Hashtable
        Ret.Add("OID", 1)
        Dim IndexRealEndFields As Integer = 1
        Dim NombresCampos() As String = NombreCamposObligatorios()
        Dim jj As Integer
        For jj = 1 To UBound(NombresCampos)
            Dim s As String = NombresCampos(jj), pdadn As String, prdadn As String, pdodn, PRU As String
            Select Case s
                Case "VALFIS", "VALHUM"
                    Continue For
                Case Else
                    ' Mid from position 4 strips "SE_", so SE_SISMO yields PF_SISMO, PRF_SISMO,
                    ' PH_SISMO and PRU_SISMO at consecutive positions starting at 2.
                    Dim AmeName As String = Mid(NombresCampos(jj), 4)
                    pdadn = "PF_" & AmeName
                    prdadn = "PRF_" & AmeName
                    pdodn = "PH_" & AmeName
                    PRU = "PRU_" & AmeName
                    If Not Ret.ContainsKey(pdadn) Then
                        IndexRealEndFields = IndexRealEndFields + 1
                        Ret.Add(pdadn, IndexRealEndFields)
                        IndexRealEndFields = IndexRealEndFields + 1
                        Ret.Add(prdadn, IndexRealEndFields)
                        IndexRealEndFields = IndexRealEndFields + 1
                        Ret.Add(pdodn, IndexRealEndFields)
                        IndexRealEndFields = IndexRealEndFields + 1
                        Ret.Add(PRU, IndexRealEndFields)
                    End If
            End Select
        Next
        Return Ret
    End Function

    Private Function GeneraTablaDBFRiesgoTemporalidad() As Hashtable
        '----------------------- Construye la tabla que tiene como clave al nombre de los campos obligatorios, él entero asociado corresponde al índice al archivo compactado DBF de riesgo
        Dim Ret As New Hashtable
        ' The layout is OID at 1, four fields per temporality, then PMAXF and PMAXH. With two
        ' temporalities, PF_T1 to PRU_T1 are 2 to 5, PF_T2 to PRU_T2 are 6 to 9, PMAXF is 10 and
        ' PMAXH is 11. EvaluaRiesgoTemporalidad writes relative values one column after PF_T and
        ' PH_T, so this order must stay.
        Ret.Add("OID", 1)
        Dim IndexRealEndFields As Integer = 1
        Dim i As Integer
        Dim pdadn, prdadn, pdodn, PRU As String
        For i = 1 To NumTemporalidades
            pdadn = "PF_T" & i
            prdadn = "PRF_T" & i
            pdodn = "PH_T" & i
            PRU = "PRU_T" & i
            If Not Ret.ContainsKey(pdadn) Then
                IndexRealEndFields = IndexRealEndFields + 1
                Ret.Add(pdadn, IndexRealEndFields)
                IndexRealEndFields = IndexRealEndFields + 1
                Ret.Add(prdadn, IndexRealEndFields)
                IndexRealEndFields = IndexRealEndFields + 1
                Ret.Add(pdodn, IndexRealEndFields)
                IndexRealEndFields = IndexRealEndFields + 1
                Ret.Add(PRU, IndexRealEndFields)
            End If
        Next
        '-------------- Se añade la prima asociada a las temporalidades
        IndexRealEndFields = IndexRealEndFields + 1
        Ret.Add("PMAXF", IndexRealEndFields)
        IndexRealEndFields = IndexRealEndFields + 1
        Ret.Add("PMAXH", IndexRealEndFields)
        Return Ret
    End Function

    Private Function GeneraCamposDBFCompacto() As DBFFieldDescriptor()
        Dim Ht As Hashtable
        Ht = GeneraTablaDBFCompacto()
        ' The array has Count + 1 slots with index 0 unused. Each descriptor goes to the position
        ' stored as its hashtable value, so enumeration order does not matter.
        Dim Ret(Ht.Count) As DBFFieldDescriptor
        Dim s As IDictionaryEnumerator = Ht.GetEnumerator
        Dim tipo As Char
        Dim longitud, decimales As Byte
        Dim K As DictionaryEntry
        Dim j As Integer
        While s.MoveNext
            K = s.Current
            Select Case CStr(K.Key)
                Case "VALFIS", "VALHUM"
                    ' Exposed values are floats of width 15 with 2 decimals, and SE_ codes are
                    ' 10-character text fields.
                    tipo = "F"
                    longitud = 15
                    decimales = 2
                Case Else
                    tipo = "C"
                    longitud = 10
                    decimales = 0
            End Select
            j = K.Value
            Ret(j) = New DBFFieldDescriptor(K.Key, tipo, longitud, decimales)
        End While
        Return Ret
    End Function

    Private Function GeneraCamposDBFRiesgo(ByVal Ht As Hashtable) As DBFFieldDescriptor()
        Dim s As Integer = Ht.Count
        Dim Ret(s) As DBFFieldDescriptor
        Dim K As DictionaryEntry
        Dim IE As IDictionaryEnumerator = Ht.GetEnumerator
        Dim j As Integer
        Dim tipo As Char
        Dim longitud, decimales As Byte

        While IE.MoveNext
            K = IE.Current
            j = K.Value
            Dim s1 As String = K.Key
            Select Case s1
                Case "OID"
                    ' OID is numeric with 10 digits, and every loss field is a float of width 15
                    ' with 4 decimals, enough for relative values such as 0.00075.
                    tipo = "N"
                    longitud = 10
                    decimales = 0
                Case Else
                    tipo = "F"
                    longitud = 15
                    decimales = 4

            End Select
            Ret(j) = New DBFFieldDescriptor(K.Key, tipo, longitud, decimales)
        End While
        Return Ret
    End Function

    ''' <summary>
    ''' Toma la matriz de resultados generada por calcular riesgo y obtiene todos los datos numéricos necesarios para interpretar los resultados.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CalculaResultadosGeneralesTempo(ByVal Res(,) As ResultadosAmenaza)
        '---------------------- Se espera que el renglón de Res corresponda con las temporalidades
        Dim i, j As Integer
        Dim valido As Boolean
        Dim c, la, lb, deltala, beta() As Double

        Dim NumPartitions As Integer = 50
        Dim PROB As Double = 0.2
        Resultados = New ResultadosCapra(NumTemporalidades, NumPartitions)
        Dim MaxValueFis As Double = -(10 ^ 20)
        Dim MaxValueHum As Double = -(10 ^ 20)
        For j = 1 To NumTemporalidades
            Resultados.PerdidasPorAmenaza(j) = New ResultadosAmenaza(0, 0)
            valido = True
            Dim ArchivoSolido As Boolean = True
            Dim NumEscenarios As Integer = 0
            Dim idxExpBase As Integer = 0
            ' All active exposure files must report the same scenario count for a temporality. The
            ' first active file supplies frequencies and names, and inactive files are ignored.
            For i = 1 To NumArchivosExpo
                If ExpoActiva(i) Then
                    If ArchivoSolido Then
                        NumEscenarios = Res(i, j).NumEscenarios
                        ArchivoSolido = False
                        idxExpBase = i
                    Else
                        If NumEscenarios <> Res(i, j).NumEscenarios Then
                            valido = False
                        End If
                    End If
                End If
            Next i
            If Not valido Then
                ' On a mismatch, Resultados keeps only the temporalities already processed, with
                ' no PML table and no worst-scenario lists.
                MsgBox("Inconsistencia en el número de escenarios, temporalidad" & j, MsgBoxStyle.Critical, "Escribiendo resultados")
                Exit Sub
            End If

            Resultados.PerdidasPorAmenaza(j) = New ResultadosAmenaza(NumEscenarios, 0)
            For i = 1 To NumEscenarios
                Dim Res1 As New ResultadosEscenario(Res(idxExpBase, j).Frecuencia(i), Res(idxExpBase, j).NombreEscenario(i), 0)
                For mm As Integer = 1 To NumArchivosExpo
                    If ExpoActiva(mm) Then
                        ' Losses of each scenario are summed over the active files.
                        Res1.AgregaPerdidaDePoliza(Res(mm, j).Perdida(i))
                        MaxValueFis = Math.Max(MaxValueFis, Res(mm, j).Perdida(i).Total.Expuesto)
                        MaxValueHum = Math.Max(MaxValueHum, Res(mm, j).Perdida(i).Humana.Expuesto)
                    End If
                Next
                Resultados.PerdidasPorAmenaza(j).AgregaEscenario(i, Res1)
            Next i
        Next

        '--------------------- Se obtienen las abscizas para calcular los valores de la PML, esto se usa para construir
        '                      la tabla de PML de la riqueza inmobiliaria contra la temporalidad
        If MaxValueFis <= 0 Then MaxValueFis = 100
        ' The abscissas are 50 log-spaced values from max/10^6 to 0.8 × max. With a max of 10^6
        ' they run from 1 to 800000 with a log step of ln(800000)/49 ≈ 0.2774, so consecutive
        ' values differ by a factor of about 1.32. If no positive exposed value was found, 100 is
        ' used, giving 0.0001 to 80.
        Dim MinValueFis As Double = MaxValueFis / (10 ^ 6)
        MaxValueFis = MaxValueFis * 0.8

        la = Math.Log(MinValueFis)
        lb = Math.Log(MaxValueFis)
        deltala = (lb - la) / (NumPartitions - 1)
        ReDim beta(NumTemporalidades)
        For i = 1 To NumPartitions
            c = la + (i - 1) * deltala
            c = Math.Exp(c)
            Resultados.PerdidaAbscisasFis(i) = c
            beta = PMLFunctions.BetaAnu(c, ClaseDePerdida.Total, Resultados.PerdidasPorAmenaza, PROB)
            ' BetaAnu returns entries 0 through NumTemporalidades, and all of them, index 0
            ' included, are stored.
            For j = 0 To NumTemporalidades
                Resultados.PerdidaTasasFis(i, j) = beta(j)
            Next
        Next
        If MaxValueHum <= 0 Then MaxValueHum = 100
        Dim MinValueDOHum As Double = MaxValueHum / (10 ^ 6)
        MaxValueHum = MaxValueHum * 0.8
        la = Math.Log(MinValueDOHum)
        lb = Math.Log(MaxValueHum)
        deltala = (lb - la) / (NumPartitions - 1)
        ReDim beta(NumTemporalidades)
        For i = 1 To NumPartitions
            c = la + (i - 1) * deltala
            c = Math.Exp(c)
            Resultados.PerdidaAbscisasHum(i) = c
            beta = PMLFunctions.BetaAnu(c, ClaseDePerdida.Humana, Resultados.PerdidasPorAmenaza, PROB)
            For j = 0 To NumTemporalidades
                Resultados.PerdidaTasasHum(i, j) = beta(j)
            Next
        Next
        ' The five worst scenarios of each active temporality are merged, so each list can hold up
        ' to five times the number of active temporalities.
        Resultados.PeoresFisica = Me.PeoresEscenarios(5, ClaseDePerdida.Total)
        Resultados.PeoresHumana = Me.PeoresEscenarios(5, ClaseDePerdida.Humana)

    End Sub

    Private Function PeoresEscenarios(ByVal N As Integer, ByVal clase As ClaseDePerdida) As ArrayList
        Dim Ret As New ArrayList
        Dim it As Integer
        For it = 1 To NumTemporalidades
            ' Inactive temporalities are left out, and the merged list is sorted by VaR for the
            ' requested loss class.
            If Resultados.PerdidasPorAmenaza(it).Activa Then
                Dim Lista As ArrayList = Resultados.PerdidasPorAmenaza(it).GetMayoresEscenarios(clase, N, it, Criterio.VaR)
                Ret.AddRange(Lista)
            End If
        Next
        Dim cpe As New ComparadorEscenariosParciales(Criterio.VaR, clase)
        Ret.Sort(cpe)
        Return Ret
    End Function

    ''' <summary>
    ''' Indica si un campo de un registro está vacío
    ''' </summary>
    ''' <param name="field"></param>
    ''' <returns></returns>
    ''' <remarks>Una prima vacía debe transformarse en cero, el tratamiento se realiza con FieldIsEmpty</remarks>
    Private Function FieldIsEmpty(ByVal field) As Boolean
        If Trim(field) = "" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Obtiene la prima de un registro asumido compacto
    ''' </summary>
    ''' <param name="field"></param>
    ''' <returns></returns>
    ''' <remarks>Las primas de vulnerabilidad no son enteros sino flotantes</remarks>
    Private Function GetDouble(ByVal field) As Double
        Dim s As String = Trim(field)
        If s = "" Then
            Return 0.0
        Else
            ' Blank fields give 0. Other text goes through the implicit String to Double
            ' conversion, which follows the current culture and throws InvalidCastException when
            ' the text is not a number.
            Return s
        End If
    End Function

    Private Function GetInteger(ByVal field) As Integer
        Dim s As String = Trim(field)
        If s = "" Then
            Return 0
        Else
            ' The same conversion rule applies here, to Integer.
            Return s
        End If
    End Function

    Private Sub CloseSiteEffects()
        Dim i As Integer
        For i = 1 To NumMicroZonasSismicas
            MicroZona(i).Close()
        Next
    End Sub


    Private Function GetSeismicAmplification(ByVal Site As PointType, ByVal Amax As Double, ByVal numMedInt As Integer) As Double
        If NumMicroZonasSismicas <= 0 Then Return 1.0
        Dim j As Integer
        ' Microzones are tried in order, and the first whose period grid contains the site gives
        ' the factor. Later overlapping microzones are not used, and outside all of them the
        ' factor is 1.
        For j = 1 To NumMicroZonasSismicas
            If MicroZona(j).PeriodoFundamental.InsideGrid(Site) Then
                Return MicroZona(j).getFTInterLevel(Site, 1, Amax, numMedInt)
            End If
        Next
        Return 1.0
    End Function

    ''' <summary>
    ''' Añade un elemento a un string array
    ''' </summary>
    ''' <param name="newerror">elemento a añadir</param>
    ''' <param name="errorArray">string array fuente</param>
    ''' <remarks>Este procedimiento se usa para la salida de la función <see cref="Lee">Lee</see></remarks>
    Private Shared Sub AddErrorUU(ByVal newerror As String, ByRef errorArray() As String)
        ' New entries go after the last index, so slot 0 stays as the caller's placeholder.
        Dim num As Integer = UBound(errorArray)
        ReDim Preserve errorArray(num + 1)
        errorArray(num + 1) = newerror
    End Sub

    ''' <summary>
    ''' Obtiene el resultado de riesgo para un escenario y asocia éste con el objeto que llamó
    ''' </summary>
    ''' <remarks>Los cálculos sólo pueden hacerse sobre una temporalidad si ya se ha creado el archivo CPR</remarks>
    Private Function EvaluaRiesgoTemporalidad(ByVal Iames() As Integer, ByVal Escenario As Integer, ByVal CampoSE() As Integer, ByVal CampoPrimaFisica As Integer, ByVal CampoPrimaHumana As Integer) As ResultadosAmenaza
        ' Frequencies and names come from the first active hazard. This is valid only because
        ' ValidarTemporalidad has already checked that all active hazards of the temporality share
        ' scenario count and frequencies.
        Dim BaseIndex As Integer = Iames(1)
        Dim BaseNumEscenarios As Integer = Peligro(BaseIndex).NumScenarios
        ' Record indices run from 1 to the upper bound of mvarExpoRAM and also index mvarRiesgoRAM
        ' and mvarMultiPunto. Those two must hold at least this many entries, aligned record by
        ' record.
        Dim NumRecords As Integer = UBound(mvarExpoRAM)
        Dim NumAme As Integer = UBound(Iames)
        Dim Resp As New ResultadosAmenaza(BaseNumEscenarios, NumRecords)

        Dim lim1, lim2 As Integer
        ' Escenario 0 evaluates every scenario of the base hazard; any other value evaluates only
        ' that one.
        If Escenario = 0 Then
            lim1 = 1
            lim2 = BaseNumEscenarios
        Else
            lim1 = Escenario
            lim2 = Escenario
        End If
        Dim i As Integer

        '------------------- Para cada escenario se hace un loop piezométrico
        For j As Integer = lim1 To lim2
            Dim Res1 As New ResultadosEscenario(Peligro(BaseIndex).Frequency(j), Peligro(BaseIndex).ScenarioName(j), NumRecords)

            '--------------------- Se verifica que la exposición esté contenida en el polígono de DO y las Amenazas activas
            Dim esCorrida As Boolean = False
            For i = 1 To NumAme
                Dim ame As Integer = Iames(i)
                ' A scenario is evaluated only if the bounds of the exposure layer intersect the
                ' scenario grid of at least one active hazard. When none does, the scenario is
                ' still added with no losses. Every exposure file therefore reports the same
                ' scenario count, which CalculaResultadosGeneralesTempo requires.
                Dim CorredorDelEscenario As Boolean = mvarExpo.Bounds.Intersects(Peligro(ame).GetOnlyScenarioGridHeader(j).ToBoundingBox)
                esCorrida = esCorrida Or CorredorDelEscenario
            Next
            If esCorrida Then
                Dim episodio As Integer
                For i = 1 To NumAme
                    episodio = Iames(i)
                    ' Every active hazard must load scenario j before the record loop, because
                    ' CurrentScenarioGridHeader and GetIntensidad below read the scenario
                    ' currently loaded.
                    Peligro(episodio).ReadScenario(j)
                Next

                RaiseEvent TerminoLeerRegistro(0.0)
                '------------------------------------------------------------
                '--------------------- Se trabaja registro por registro el archivo de exposición------------------
                '
                For i = 1 To NumRecords

                    '---------------------- Si no tiene póliza el predio entonces no se trabaja---------------
                    If CInt(mvarExpoRAM(i).Valor(0)) > 0 Then
                        '---------------- Se leen los valores expuestos y convertidos en primas----------------------
                        Dim valorFisico As Double = GetDouble(mvarExpoRAM(i).Valor(1))
                        Dim valorHumano As Double = GetDouble(mvarExpoRAM(i).Valor(2))
                        '----------------------- Se obtiene la ubicación geométrica del objeto-----------------------
                        '
                        '-------------------------------- Para cada episodio ---------------------------
                        Dim VulVec(NumAme) As VulnerabilityItem
                        Dim k As Integer
                        For k = 1 To NumAme
                            Dim amenaza As Integer = Iames(k)
                            Dim Campo As String = Trim(mvarExpoRAM(i).Valor(CampoSE(k)))
                            Dim A1 As VulnerabilityItem = Vulnerabilidad(amenaza).GetElemento(Campo)
                            ' A SE_ code with no matching vulnerability element leaves VulVec(k)
                            ' as Nothing, and the asset then has an empty loss for this hazard.
                            If Not (A1 Is Nothing) Then
                                VulVec(k) = New VulnerabilityItem
                                VulVec(k).IgualaCon(A1)
                            End If
                        Next
                        Dim IndividualeS(NumAme) As PerdidaIndividualMultiple
                        For k = 1 To NumAme
                            Dim amenaza As Integer = Iames(k)
                            IndividualeS(k) = New PerdidaIndividualMultiple
                            If Not (VulVec(k) Is Nothing) Then
                                Dim numMpi As Integer = VulVec(k).IntensityMeasure
                                ' Each vertex of the multipoint contributes separately, and its Z
                                ' coordinate scales the exposed values. An asset worth 1000 with
                                ' vertices of Z 0.6 and 0.4 is split into 600 and 400. Vertices
                                ' outside the hazard grid, or with a NaN intensity, contribute
                                ' nothing.
                                For m As Integer = 1 To mvarMultiPunto(i).NumPoints
                                    Dim Indi As New PerdidaIndividualMultiple
                                    Dim p As PointType = mvarMultiPunto(i).GetPoint(m, 0)
                                    Dim Z As Double = p.z
                                    If Peligro(amenaza).CurrentScenarioGridHeader(numMpi, 1).InsideGrid(p) Then
                                        Dim IA As New VariableAleatoria
                                        IA.Central = Peligro(amenaza).GetIntensidad(j, numMpi, 1, p, Nothing)
                                        If Not Double.IsNaN(IA.Central) Then
                                            IA.Dispersion = Peligro(amenaza).GetIntensidad(j, numMpi, 2, p, Nothing)
                                            IA.Tipo = Peligro(amenaza).RandomVariableType
                                            ' For earthquakes the central intensity is multiplied
                                            ' by the site-effect factor. That factor is computed
                                            ' from the central value of intensity measure 1 at the
                                            ' same point, and the dispersion is left as read.
                                            ' Without microzones, or outside all of them, the
                                            ' factor is 1.
                                            If Peligro(amenaza).HazardType = TipoAmenaza.Sismo Then
                                                Dim IB As New VariableAleatoria
                                                IB.Central = Peligro(amenaza).GetIntensidad(j, 1, 1, p, Nothing)
                                                Dim sit As Double = GetSeismicAmplification(p, IB.Central, numMpi)
                                                IA.Central = IA.Central * sit
                                            End If

                                            Dim BF As Double = valorFisico * Z
                                            Dim BH As Double = valorHumano * Z
                                            Indi = VulVec(k).CalPerBruta(IA, BF, BH)
                                            IndividualeS(k) = IndividualeS(k) + Indi
                                        End If
                                    End If
                                Next
                            Else
                            End If
                        Next
                        ' The losses of the different hazards for one asset are combined into one
                        ' before being added to the scenario.
                        Dim ConjuntoDei As PerdidaIndividualMultiple = PerdidaIndividualMultiple.CombinaVariasAmenazas(IndividualeS)
                        Res1.AgregaPerdidaIndividual(ConjuntoDei)
                        '---------------- Se reporta la prima -------------------
                        Dim primaMultiple As New PrimaMultiple()
                        primaMultiple.AgregaIndividualMultiple(ConjuntoDei)
                        ' For a single scenario the prima is scaled by 1/frequency before it is
                        ' stored per building. The next steps multiply by the frequency again, so
                        ' the field receives the unscaled value. For example, a prima of 50 with
                        ' frequency 0.01 becomes 5000 for SetEPEdificio and adds 5000 × 0.01 = 50
                        ' to the field. When all scenarios run, no scaling is applied and each
                        ' field accumulates the sum of prima times frequency.
                        If Escenario <> 0 Then primaMultiple = primaMultiple * (1 / (Peligro(BaseIndex)).currentScenarioFrequency)
                        Res1.SetEPEdificio(i, primaMultiple, 1.0, 1.0)
                        ' The field was zeroed in ComputeRisk and grows by one term per scenario
                        ' in this loop. The column after CampoPrimaFisica is taken as the relative
                        ' one. This holds because GeneraTablaDBFRiesgoTemporalidad numbers PF_T,
                        ' PRF_T, PH_T and PRU_T consecutively. For example, an accumulated 150 on
                        ' a physical value of 200000 gives 0.00075.
                        mvarRiesgoRAM(i).Valor(CampoPrimaFisica) = CDbl(mvarRiesgoRAM(i).Valor(CampoPrimaFisica)) + primaMultiple.Total * (Peligro(BaseIndex)).currentScenarioFrequency
                        ' Assets with zero physical value skip the division and keep whatever the
                        ' relative field already holds.
                        If valorFisico > 0 Then mvarRiesgoRAM(i).Valor(CampoPrimaFisica + 1) = CDbl(mvarRiesgoRAM(i).Valor(CampoPrimaFisica)) / valorFisico
                        mvarRiesgoRAM(i).Valor(CampoPrimaHumana) = CDbl(mvarRiesgoRAM(i).Valor(CampoPrimaHumana)) + primaMultiple.Humana * (Peligro(BaseIndex)).currentScenarioFrequency
                        If valorHumano > 0 Then mvarRiesgoRAM(i).Valor(CampoPrimaHumana + 1) = CDbl(mvarRiesgoRAM(i).Valor(CampoPrimaHumana)) / valorHumano
                    Else
                        ' Records without a policy get -1 in both absolute fields, rewritten on
                        ' every scenario, while their relative fields stay as initialised.
                        mvarRiesgoRAM(i).Valor(CampoPrimaFisica) = -1
                        mvarRiesgoRAM(i).Valor(CampoPrimaHumana) = -1
                    End If
                    ' Progress is reported only every 500 records, then once more at 100 when the
                    ' loop ends.
                    If i Mod 500 = 0 Then
                        RaiseEvent TerminoLeerRegistro(i / NumRecords * 100)
                    End If
                Next
                RaiseEvent TerminoLeerRegistro(100)
            Else
                '--------------- Esxiste una amenaza cuya corredor geográfico no contiene a la exposición, se reportan ceros ------
            End If
            RaiseEvent TerminoLeerRegistro(100.0)
            ' Evaluating scenarios 1 to 4, this reports 50 after scenario 2.
            RaiseEvent TerminoEscenario((j - lim1 + 1) / (lim2 - lim1 + 1) * 100)
            RaiseEvent Mensaje("Escenario " & j & " /" & lim2)
            Resp.AgregaEscenario(j, Res1)
        Next

        Return Resp
    End Function

    ''' <summary>
    ''' Calcula el riesgo para una temporalidad. Está obsoleta, se mantiene por efectos de compilación.
    ''' </summary>
    ''' <param name="TamMin">Es el criterio para tratar con objetos geométricos contaminados. Sólo objetos mayores a TamMin x TamMin son tratados</param>
    ''' <param name="Escenario">Indica qué escenario se requiere evaluar, cero implica que se tienen que evaluar todos los escenarios disponibles. Es un parámetro optativo.</param>
    ''' <returns>El resultado es un objeto que se mantiene en el objeto que llama este procedimiento</returns>
    ''' <remarks></remarks>
    <System.Obsolete("Está función debe sustituirse por ComputeRisk", True)> _
    Public Function ComputeRiskTemporalidad(ByVal TamMin As Double, Optional ByVal Escenario As Integer = 0) As System.Collections.ArrayList
        Return New System.Collections.ArrayList
    End Function

    ''' <summary>
    ''' Función principal del proyecto, el resultado se obtiene a través del proyecto
    ''' </summary>
    ''' <param name="TamMin">Tamaño mínimo para considerar que una intersección entre geometrías es válida, en caso contrario se elimina (en metros cuadrados)</param>
    ''' <param name="Escenario">Índice de un escenario. Si es cero se calcularán todos los escenarios</param>
    ''' <returns>Regresará una colección de mensajes de error que pudieron ocurrir durante el cálculo</returns>
    ''' <remarks>el cálculo del riesgo está contenido en el proyecto, para obtener dichos resultados es necesario utilizar la propiedad ResultadosRiesgo</remarks>
    Public Function ComputeRisk(ByVal TamMin As Double, Optional ByVal Escenario As Integer = 0) As ArrayList
        '---------------- Se agrega código para manejar errores
        Dim Resultado As New ArrayList
        Dim ErroresAlCargarExpo As New ArrayList
        Dim camposRiesgo(0) As DBFFieldDescriptor
        '-------------- Se abre el archivo LOG para el Riesgo
        IFileLog = FreeFile()
        FileOpen(IFileLog, My.Application.Info.DirectoryPath & "\CAPRA.log", OpenMode.Output, OpenAccess.Write)
        ' The risk map list is rebuilt with one entry per active exposure file.
        ReDim MapasRiesgo(0)

        '------------------------------ Se hace el proyecto compacto
        Me.CompactaTemporalidad()

        '-------------------- para cada archivo de exposición en la tora, se crea un resultado de Riesgo-------
        '                     que se guarda en un archivo aparte
        Dim ResEscenarioPorTemporalidad(Me.NumArchivosExpo, Me.NumTemporalidades) As ResultadosAmenaza
        Dim it As Integer
        Dim j As Integer
        For it = 1 To NumArchivosExpo
            For j = 1 To NumTemporalidades
                ' Every slot starts as an empty result, so inactive exposure files and skipped
                ' temporalities stay empty.
                ResEscenarioPorTemporalidad(it, j) = New ResultadosAmenaza(0, 0)
            Next
        Next

        Dim HTCompacto As Hashtable = GeneraTablaDBFCompacto()

        '------------------------------ Se lee el archivo de exposición y se determina si existe en la zona de estudio

        PrintLine(IFileLog, "Inicio cálculo", TAB(50), DateAndTime.Timer)
        For it = 1 To Me.NumArchivosExpo
            If ExpoActiva(it) Then
                RaiseEvent Mensaje("Leyendo archivo de exposición")
                Application.DoEvents()
                '--------------------- Se abre el archivo de Exposición-------------------------
                mvarExpo = New Shape
                mvarExpo.OpenRead(Exposicion(it))
                '---- Sólo se toman aquellos objetos que son parcialmente visibles--------------------
                ' y se crea el arreglo que contiene sólo dichos elementos del archivo de excel
                Dim PRFAcumuladasEnUnaTemporalidad As New PrimaMultiple()
                ErroresAlCargarExpo = CargaUnArchivoExpo(TamMin, PRFAcumuladasEnUnaTemporalidad)

                '------------------------- Se añade la exposición al arreglo general de exposición
                Dim i As Integer
                For i = 1 To ErroresAlCargarExpo.Count
                    Resultado.Add(ErroresAlCargarExpo(i - 1))
                Next
                PrintLine(IFileLog, "Cargo archivo Expo " & it, TAB(50), DateAndTime.Timer)

                '------------------------- Se crea el archivo de resultados -------------------------------------------------------
                mvarRiesgo = New Shape
                Dim fileRiesgo As String
                If Escenario = 0 Then
                    ' The output is the exposure base name plus "_Riesgo", or "_Escenario n" for
                    ' one scenario; a layer named casas gives casas_Riesgo.
                    fileRiesgo = Exposicion(it) & "_Riesgo"
                Else
                    fileRiesgo = Exposicion(it) & "_Escenario " & Trim(Escenario)
                End If
                camposRiesgo = GeneraCamposDBFRiesgo(GeneraTablaDBFRiesgoTemporalidad())
                ' The risk layer takes the geometry type of the exposure layer.
                mvarRiesgo.OpenCreate(fileRiesgo, mvarExpo.ShapeType, camposRiesgo)

                '------------------------ Se inicia el archivo de resultados con los datos que se tienen en la exposición-------
                ReDim mvarRiesgoRAM(mvarExpo.NumRecords)
                Dim m, mm As Integer
                For m = 1 To mvarExpo.NumRecords
                    mvarRiesgoRAM(m) = New DBFRecord(True, mvarRiesgo.NumCampos)
                    ' OID is the record number, and every other field starts at 0, so the sums in
                    ' EvaluaRiesgoTemporalidad begin from zero.
                    mvarRiesgoRAM(m).Valor(1) = m
                    For mm = 2 To mvarRiesgo.NumCampos
                        mvarRiesgoRAM(m).Valor(mm) = 0
                    Next mm
                Next m
                '----------------------- Se evalúa el riesgo para una temporalidad y se escriben los resultados
                '------------- Sólo se puede hacer un cálculo a la vez, cada cálculo llama este objeto
                RaiseEvent Mensaje("Calculando riesgo")
                For j = 1 To NumTemporalidades
                    ' An ActiveTempo of 0 evaluates every temporality.
                    If ActiveTempo = 0 Or ActiveTempo = j Then
                        ResEscenarioPorTemporalidad(it, j).Activa = True
                        ResEscenarioPorTemporalidad(it, j) = EvaluaUnaTemporalidad(j, HTCompacto, Escenario, Resultado)
                    Else
                        ResEscenarioPorTemporalidad(it, j).Activa = False
                    End If
                    RaiseEvent TerminoAmenaza(j / NumTemporalidades * 100)
                Next
                RaiseEvent Mensaje("Escribiendo archivo de riesgo " & it)
                Application.DoEvents()
                '----------------------------------- Se vacía la información anterior de RAM a disco duro------------------------
                Dim Z As Integer
                ' The risk layer gets one record per exposure record, in the same order and with
                ' the same geometry, including records without a policy.
                For Z = 1 To mvarExpo.NumRecords
                    mvarExpo.LeeRecordSHP(Z)
                    mvarRiesgo.AddRecord(mvarRiesgoRAM(Z), mvarExpo.RecordSHP)
                    RaiseEvent TerminoEscribirRegistroRiesgo(Z / mvarExpo.NumRecords * 100)
                Next
                AddMapaRiesgo(mvarRiesgo.FileName)
                mvarRiesgo.Close()
                mvarExpo.Close()
                PrintLine(IFileLog, "Escribo archivo de riesgo " & it, TAB(50), DateAndTime.Timer)
            End If
            RaiseEvent TerminoProcesarExposicion(it / NumArchivosExpo * 100)

        Next
        ' This is set before WriteRiskMetadata, which builds its metadata from this project.
        mvarTipoAnalisis = IIf(Escenario = 0, "Probabilista", "Escenario " & Escenario).ToString()
        Resultado.AddRange(WriteRiskMetadata())

        RaiseEvent Mensaje("Cálculo terminado")
        PrintLine(IFileLog, "Cálculo terminado ", TAB(50), DateAndTime.Timer)
        Dim ISCIFILE(0) As Integer
        ISCIFILE(0) = IFileLog
        FileClose(ISCIFILE)
        '--------------- Se calculan los principales resultados generales obtenidos de ComputeRisk
        '
        CalculaResultadosGeneralesTempo(ResEscenarioPorTemporalidad)
        ComputeRisk = Resultado
    End Function

    ''' <summary>
    ''' Evalúa el riesgo para una temporalidad
    ''' </summary>
    ''' <param name="indexTemp">Índice de la temporalidad a evaluar</param>
    ''' <param name="TablaCampos">Tabla que asocia al índice entero de un campo con su posición en craear el archivo compacto. El uso de tabla es necesario porque el logaritmo que utiliza la función <see cref="CargaUnArchivoExpo">CargaUnArchivoExpo</see> se ha modificado después de esta instrucción</param>
    ''' <param name="Escenario">Cero significa que se evalúan todos los escenarios, un índice numérico evalúa el escenario asociado.</param>
    ''' <param name="errores">Arreglo de strings que contiene los errores encontrados al evaluar el riesgo para una temporalidad.</param>
    ''' <remarks></remarks>
    Private Function EvaluaUnaTemporalidad(ByVal indexTemp As Integer, ByVal TablaCampos As Hashtable, _
                                           ByVal Escenario As Integer, ByRef errores As ArrayList) As ResultadosAmenaza
        Dim Resp As New ResultadosAmenaza(0, 0)
        Dim errorValidaTemporalidad As ArrayList
        errorValidaTemporalidad = Me.ValidarTemporalidad(indexTemp)
        '------------------------- No hay posibilidad de que el cálculo presente errores a partir de este momento
        If errorValidaTemporalidad.Count = 0 Then
            ' Hazards are selected with the same test as in ValidarTemporalidad, so indexes(1) is
            ' the base hazard that was validated.
            Dim indexes() As Integer = {0}
            Dim SE() As Integer = {0}
            Dim NumAme As Integer = 0
            Dim episodio As Integer
            For episodio = 1 To NumAmenazas
                If Temporalidad(episodio, indexTemp) And Peligro(episodio).Active Then
                    NumAme = NumAme + 1
                    ReDim Preserve indexes(NumAme)
                    ReDim Preserve SE(NumAme)
                    indexes(NumAme) = episodio
                    ' The SE_ column is resolved through the compacted table, not the original
                    ' exposure file.
                    SE(NumAme) = TablaCampos.Item("SE_" & DBHazardName(Peligro(episodio).HazardType))
                End If
            Next episodio
            RaiseEvent Mensaje("Calculando riesgo para temporalidad " & indexTemp)
            Application.DoEvents()
            '----------- Necesito los restultados de Tempo
            Dim columnaFisica As Integer = mvarRiesgo.GetFieldIndex("PF_T" & indexTemp)
            Dim columnaHumana As Integer = mvarRiesgo.GetFieldIndex("PH_T" & indexTemp)
            ' The PF_T and PH_T columns receive the accumulated losses, and their PRF_T and PRU_T
            ' neighbours receive the relative values.
            Resp = Me.EvaluaRiesgoTemporalidad(indexes, Escenario, SE, columnaFisica, columnaHumana)
            PrintLine(IFileLog, "Evalúo temporalidad " & indexTemp, TAB(50), DateAndTime.Timer)
        Else
            ' With validation errors nothing is evaluated, and an empty result with zero scenarios
            ' is returned.
            errores.AddRange(errorValidaTemporalidad)
            PrintLine(IFileLog, "Errores en la temporalidad " & indexTemp, TAB(50), DateAndTime.Timer)
        End If
        Return Resp
    End Function

    ''' <summary>
    ''' Indica cuál es la temporadidad a presentar como resultado
    ''' </summary>
    ''' <value>Cero implica que se deben presentar todas las temporalidades, un valor positivo habilita sólo la temporalidad asociaada</value>
    ''' <returns>Temporalidad que se está usando en el momento</returns>
    ''' <remarks>La clase no tiene propiedad activa ni inactiva</remarks>
    Public Property ActiveTempo() As Integer
        Get
            Return mvarActiveTempo
        End Get
        Set(value As Integer)
            ' Zero or out-of-range values become 0, meaning all temporalities; the range uses the
            ' count at the time of assignment.
            If value <= 0 Then
                mvarActiveTempo = 0
            ElseIf value > NumTemporalidades Then
                mvarActiveTempo = 0
            Else
                mvarActiveTempo = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pasa el nombre del enum TipoAmenaza a una clave de 6 letras que se almacena en el archivo DBF asociado con la exposición
    ''' </summary>
    ''' <param name="tipo"></param>
    ''' <returns></returns>
    ''' <remarks>El archivo de exposición siempre contiene un número de amenazas que está definido por la fuente de datos, lo anterior implica que esta función
    ''' debe sustituirse cuando cambia el número de amenazas en la fuente de datos</remarks>
    Public ReadOnly Property DBHazardName(ByVal tipo As TipoAmenaza) As String
        Get
            ' The key is the suffix of the SE_ fields in exposure layers and of the loss field
            ' names. Changing one makes existing exposure files fail validation. Any value not
            ' listed throws.
            Select Case tipo
                Case TipoAmenaza.Sismo
                    Return "SISMO"
                Case TipoAmenaza.Viento
                    Return "VIENTO"
                Case TipoAmenaza.Deslizamiento
                    Return "DESLIZ"
                Case TipoAmenaza.MareaDeTormenta
                    Return "MAREA"
                Case TipoAmenaza.LluviaNoHuracanada
                    Return "LLUVIAN"
                Case TipoAmenaza.LluviaHuracanada
                    Return "LLUVIAH"
                Case TipoAmenaza.VolcánCenizas
                    Return "VOLCANC"
                Case TipoAmenaza.Tsunami
                    Return "TSUNAMI"
                Case TipoAmenaza.DeslizamientoSismo
                    Return "DESLIZS"
                Case TipoAmenaza.DeslizamientoLluvia
                    Return "DESLIZL"
                Case TipoAmenaza.Inundación
                    Return "INUNDA"
                Case TipoAmenaza.Socavación
                    Return "SOCAVA"
                Case TipoAmenaza.VolcánLava
                    Return "VOLCANL"
                Case TipoAmenaza.VolcánFlujos
                    Return "VOLCANF"
                Case TipoAmenaza.Otros
                    Return "OTROS"

            End Select
            Throw New IndexOutOfRangeException("Clave de amenaza fuera de rango (desde DBHAzardName)")
        End Get
    End Property

#Region "Accesores públicos"


    ''' <summary>
    ''' Obtiene el número de microzonas sísmicas asociadas al proyecto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumMicroZonasSismicas() As Integer
        Get
            If MicroZona Is Nothing Then
                Return 0
            Else
                Return UBound(MicroZona)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Obtiene el número de estructuras de vulnerabilidad asociadas al proyecto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumVulnera() As Integer
        Get
            If Vulnerabilidad Is Nothing Then
                Return 0
            Else
                Return UBound(Vulnerabilidad)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Número de amenazas asociadas al proyecto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumAmenazas() As Integer
        Get
            If Peligro Is Nothing Then
                Return 0
            Else
                Return UBound(Peligro)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Obtiene el número de archivos de exposición asociados al proyecto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumArchivosExpo() As Integer
        Get
            If Exposicion Is Nothing Then
                Return 0
            Else
                Return UBound(Exposicion)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Obtiene el número de archivos de riesgo asociados al proyecto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumArchivosRiesgo() As Integer
        Get
            If MapasRiesgo Is Nothing Then
                Return 0
            Else
                Return UBound(MapasRiesgo)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Obtiene el número de mapas vectoriales asociados al proyecto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumMapasVectoriales() As Integer
        Get
            If MapasBaseVect Is Nothing Then
                Return 0
            Else
                Return UBound(MapasBaseVect)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Obtiene el número de mapas raster asociados al proyecto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumMapasRaster() As Integer
        Get
            If MapasBaseRast Is Nothing Then
                Return 0
            Else
                Return UBound(MapasBaseRast)
            End If
        End Get
    End Property

    Public Property FileName() As String
        Get
            Return mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Obtiene un objeto con todos los resultados del ultimo cálculo efectuado
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ResultadosRiesgo() As ResultadosCapra
        Get
            Return Resultados
        End Get
    End Property

#End Region


End Class
