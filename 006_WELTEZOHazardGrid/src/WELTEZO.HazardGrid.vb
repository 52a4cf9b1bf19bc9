Imports WELTEZO.FileTypes
Imports Crisis.Attenuation
Imports Crisis.GeneralFunctions.Enumerations
Imports Crisis.Geometry
Imports Crisis.GeneralClasses
Imports Crisis.GeneralClasses.Clases
Imports WELTEZO.RandomFunctions.FunDistribution
Imports Crisis.GeneralFunctions

''' <summary>
''' One parametric earthquake scenario: grid header, focus geometry, origin, magnitude, source
''' type, K1, K2 and zone polygons. Polygon arrays are 1-based. mvarImo(0) holds the
''' attenuation-model index used outside every polygon, mvarImo(j) the index used inside polygon
''' j, and mvarPolate(0) stays empty.
''' </summary>
Public Class SismoParametrico
    Dim mvarCabeza As New WELTEZO.FileTypes.GridHeader
    Dim mvarFoco As New Clases.ParamJB
    Dim mvarOrigen As New PointType
    Dim mvarMagnitud As Double = 0
    Dim mvarTipoFuente As TipoSource = TipoSource.Punto
    Dim mvarK1 As Double = 0
    Dim mvarK2 As Double = 0
    Dim mvarImo() As Integer
    Dim mvarPolate() As Poligono
    ''' <summary>
    ''' Deep copy from newsp: the header is cloned, focus and origin are copied in place, and
    ''' new polygons are built vertex by vertex. UBound throws if newsp's arrays are Nothing,
    ''' which is the case after either constructor until Lee runs.
    ''' </summary>
    Public Sub IgualaCon(newsp As SismoParametrico)

        mvarCabeza = newsp.mvarCabeza.SuperClon()
        mvarFoco.IgualaCon(newsp.mvarFoco)
        mvarOrigen.IgualaCon(newsp.mvarOrigen)
        mvarMagnitud = newsp.mvarMagnitud
        mvarTipoFuente = newsp.mvarTipoFuente
        mvarK1 = newsp.mvarK1
        mvarK2 = newsp.mvarK2
        Dim NumIntensidades = UBound(newsp.mvarImo)
        ReDim mvarImo(NumIntensidades)
        For i As Integer = 0 To NumIntensidades
            mvarImo(i) = newsp.mvarImo(i)
        Next

        Dim NumPol = UBound(newsp.mvarPolate)
        ReDim mvarPolate(NumPol)
        ' Starts at 1 because slot 0 of the polygon array is never filled.
        For i As Integer = 1 To NumPol
            mvarPolate(i) = New Poligono(0)
            For j As Integer = 1 To newsp.mvarPolate(i).Nver
                mvarPolate(i).AddVertice(j, newsp.mvarPolate(i).Vertice(j))
            Next

        Next

    End Sub


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Polygons stay unset here, so NumPolate is 0 until Lee fills them. Imo holds only the
    ''' default slot, set to model 1, the first of the array GetIntensidad takes; newAttMod itself
    ''' is not kept.
    ''' </summary>
    Public Sub New(ByVal grdHeader As GridHeader, ByVal foco As Clases.ParamJB, ByVal newOrigen As PointType, ByVal newAttMod As Attenuation.ModeloAtenuacion, ByVal newMag As Double, ByVal newTipo As TipoSource, ByVal newK1 As Double, ByVal newK2 As Double)
        mvarCabeza = grdHeader.SuperClon()
        mvarFoco = New Clases.ParamJB
        mvarFoco.IgualaCon(foco)
        mvarOrigen = New PointType(newOrigen)

        mvarMagnitud = newMag
        mvarTipoFuente = newTipo
        mvarK1 = newK1
        mvarK2 = newK2
        ReDim mvarImo(0)
        mvarImo(0) = 1
    End Sub

    Public Sub Close()

    End Sub

    ''' <summary>
    ''' Reads one scenario in exactly the field order Write produces, so a change to one must be
    ''' mirrored in the other. The reader is not closed, so fs stays open, positioned after the
    ''' last polygon.
    ''' </summary>
    Public Sub Lee(ByVal fs As System.IO.FileStream)
        Dim bw As New System.IO.BinaryReader(fs)
        Dim Ty As Integer
        Dim nmoment As Integer
        Dim nver As Integer
        Dim x As Double
        Dim y As Double
        Dim p1 As New PointType
        Dim p2 As New PointType
        Dim p3 As New PointType
        Dim Paux As New PointType
        Dim j As Integer
        Dim k As Integer
        Dim t As New Triangulo
        Dim numpol As Integer

        mvarCabeza = GridHeader.Read(fs)
        ' Byte count that Write stores after the header; it is read only to advance the
        ' stream.
        Ty = bw.ReadInt32()


        mvarMagnitud = bw.ReadDouble()


        ' Focus centre, written from Foco.Centro.
        Paux.x = bw.ReadDouble()


        Paux.y = bw.ReadDouble()


        Paux.z = bw.ReadDouble()
        ' The three vectors Write stores from Foco.VectorUnitario(1..3) come back here as the
        ' vertices of a triangle.
        p1.x = bw.ReadDouble()


        p1.y = bw.ReadDouble()


        p1.z = bw.ReadDouble()
        p2.x = bw.ReadDouble()


        p2.y = bw.ReadDouble()


        p2.z = bw.ReadDouble()
        p3.x = bw.ReadDouble()


        p3.y = bw.ReadDouble()


        p3.z = bw.ReadDouble()

        t = Triangulo.LlenaConVertices(p1, p2, p3)
        mvarFoco = New Clases.ParamJB(t, Paux, 0, 0, 1, 1)
        mvarOrigen.x = bw.ReadDouble()


        mvarOrigen.y = bw.ReadDouble()


        mvarOrigen.z = bw.ReadDouble()


        mvarTipoFuente = CType(bw.ReadInt32(), Enumerations.TipoSource)


        mvarK1 = bw.ReadDouble()


        mvarK2 = bw.ReadDouble()


        ' Despite its name, this value lands in mvarImo(0), the model index used outside all
        ' polygons.
        nmoment = bw.ReadInt32()


        numpol = bw.ReadInt32()

        ' Both arrays get numpol + 1 slots so that polygon j pairs with mvarImo(j). numpol = 0
        ' leaves only the default slot.
        ReDim mvarPolate(numpol), mvarImo(numpol)
        mvarImo(0) = nmoment
        For j = 1 To numpol

            nver = bw.ReadInt32()

            mvarPolate(j) = New Poligono(nver)
            ' Only x and y are stored, so z is set to 0 on read.
            For k = 1 To nver

                x = bw.ReadDouble()
                y = bw.ReadDouble()

                mvarPolate(j).AddVertice(k, New PointType(x, y, 0))

            Next
            mvarImo(j) = bw.ReadInt32()


        Next

    End Sub


    ''' <summary>
    ''' Layout: file ID, grid header fields, byte count, then the scenario fields in the order
    ''' Lee reads them. The writer is not closed, so the caller flushes and closes fs.
    ''' </summary>
    Public Sub Write(ByVal fs As System.IO.FileStream)
        Dim bw As New System.IO.BinaryWriter(fs)
        bw.Write(WELTEZO.FileTypes.ModGRN.getID(WELTEZO.FileTypes.VersionesGRNSoportadas.AMEParametrico))

        bw.Write(mvarCabeza.Nx)
        bw.Write(mvarCabeza.Ny)
        bw.Write(mvarCabeza.Xlo)
        bw.Write(mvarCabeza.Xhi)
        bw.Write(mvarCabeza.Ylo)
        bw.Write(mvarCabeza.Yhi)
        bw.Write(mvarCabeza.Zlo)
        bw.Write(mvarCabeza.Zhi)

        ' The byte count covers the Surfer 6 header plus every field written after it,
        ' including this Int32 itself. Example: one polygon with 4 vertices gives 160 fixed
        ' bytes plus 4 + 4*16 + 4 = 72, so header length + 232.
        Dim longi As Integer = WELTEZO.FileTypes.ModGRN.Surfer6HeaderLength()


        ' In order: the count itself, magnitude, centre, three unit vectors, origin, source
        ' type, K1 and K2, default model index, polygon count.
        longi += 4

        longi += 8

        longi += 24

        longi += 3 * 3 * 8
        longi += 24
        longi += 4
        longi += 8 * 2
        longi += 4
        longi += 4

        ' Per polygon: the vertex count, 16 bytes per x-y pair, and the model index. Me(i) is
        ' the default property NumVertices.
        For i As Integer = 1 To NumPolate
            longi += 4
            For j As Integer = 1 To Me(i)
                longi += 8 * 2
            Next
            longi += 4
        Next

        bw.Write(longi)
        bw.Write(mvarMagnitud)
        bw.Write(Foco.Centro.x)
        bw.Write(Foco.Centro.y)
        bw.Write(Foco.Centro.z)
        For i As Integer = 1 To 3
            bw.Write(Foco.VectorUnitario(i).x)

            bw.Write(Foco.VectorUnitario(i).y)


            bw.Write(Foco.VectorUnitario(i).z)

        Next
        bw.Write(Origen.x)

        bw.Write(Origen.y)

        bw.Write(Origen.z)
        bw.Write(CType(mvarTipoFuente, Integer))


        bw.Write(mvarK1)

        bw.Write(mvarK2)

        ' Default model index, which Lee reads back into nmoment.
        bw.Write(mvarImo(0))

        bw.Write(NumPolate)

        For i As Integer = 1 To NumPolate
            bw.Write(Me(i))
            For j As Integer = 1 To Me(i)

                ' Each coordinate is a Double of 8 bytes, matching the count above. z is not
                ' written.
                bw.Write(mvarPolate(i).Vertice(j).x)

                bw.Write(mvarPolate(i).Vertice(j).y)


            Next

            bw.Write(mvarImo(i))

        Next

    End Sub


    ''' <summary>
    ''' Returns 0 for points outside the header's grid. Inside, the attenuation model is
    ''' Atmod(mvarImo(n)), where n is the polygon index InsideArrayOfPolygons returns; zero or
    ''' negative means no polygon, and slot 0 is used. Atmod must have an entry for every index
    ''' stored in mvarImo.
    ''' </summary>
    Public Function GetIntensidad(ByVal posicion As PointType, ByVal numint As Integer, ByVal nummoment As Integer, ByVal Atmod() As Attenuation.ModeloAtenuacion, ByVal Periodos() As Double) As Double
        Dim t2 As Double
        Dim xo As Double
        Dim Rt As Double
        Dim tmp As New PointType
        Dim rand As WELTEZO.RandomFunctions.VariableAleatoria
        GetIntensidad = 0

        If mvarCabeza.InsideGrid(posicion) Then
            ' Distance and depth use the position relative to the origin, but the polygon test
            ' below uses the raw position, so polygons share posicion's coordinates.
            tmp = New PointType(posicion.KiloNormaliza(mvarOrigen))
            Dim Nov As Integer = Poligono.InsideArrayOfPolygons(posicion, mvarPolate, False)
            Dim imo As Integer
            If Nov <= 0 Then
                imo = mvarImo(0)
            Else
                imo = mvarImo(Nov)
            End If
            Rt = mvarFoco.SacaRDCalaca(mvarTipoFuente, mvarK1, mvarK2, Atmod(imo).TipoDis, tmp, mvarMagnitud, CType(2, Enumerations.TipoDistancia), True)
            xo = mvarFoco.SacaProf(tmp)
            rand = Atmod(imo).Calaca(Periodos(numint), mvarMagnitud, Rt, xo)


            rand.Tipo = CType(2, WELTEZO.RandomFunctions.TipoDistribucion)

            ' Only moment 1 (central value) and moment 2 (dispersion) exist. Any other value
            ' throws, but only for points inside the grid.
            Select Case nummoment
                Case 1 : Return rand.Central
                Case 2 : Return rand.Dispersion
                Case Else : Throw New Exception("No hay momentos mayores a 2 en sismo paramétrico")
            End Select
        End If
    End Function

    Public ReadOnly Property Encabezado() As WELTEZO.FileTypes.GridHeader
        Get
            Encabezado = mvarCabeza
        End Get
    End Property

    Public ReadOnly Property NumPolate() As Integer
        Get
            ' UBound, not length, because slot 0 is not a polygon. Example: three polygons
            ' give an array of 4 and a count of 3.
            Return If(mvarPolate Is Nothing, 0, UBound(mvarPolate))

        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me(i) is the vertex count of polygon i. Indices above NumPolate, or
    ''' no polygons at all, give 0.
    ''' </summary>
    Default Public ReadOnly Property NumVertices(ByVal polygonIndex As Integer) As Integer
        Get
            If NumPolate <= 0 Or (polygonIndex > NumPolate) Then Return 0
            Return mvarPolate(polygonIndex).Nver
        End Get

    End Property

    Public ReadOnly Property Magnitud() As Double
        Get
            Magnitud = mvarMagnitud
        End Get
    End Property

    Public ReadOnly Property Foco() As ParamJB
        Get
            Foco = mvarFoco
        End Get
    End Property

    Public ReadOnly Property Origen() As PointType
        Get
            Origen = mvarOrigen
        End Get
    End Property

    Public ReadOnly Property TipoFuente() As TipoSource
        Get
            TipoFuente = mvarTipoFuente
        End Get
    End Property

    Public ReadOnly Property K1() As Double
        Get
            K1 = mvarK1
        End Get
    End Property

    Public ReadOnly Property K2() As Double
        Get
            K2 = mvarK2
        End Get
    End Property

    ''' <summary>
    ''' Index 0 is the model used outside all polygons; indices 1 to NumPolate match the
    ''' polygons.
    ''' </summary>
    Public ReadOnly Property Imo(ByVal index As Integer) As Integer
        Get
            Imo = mvarImo(index)
        End Get
    End Property

    ''' <summary>
    ''' 280 bytes plus 8 per intensity. Example: 3 intensities give 304.
    ''' </summary>
    Public Shared ReadOnly Property LongitudEnBytes(ByVal numIntensities As Integer) As Long
        Get
            LongitudEnBytes = 4 * 68 + 8 + numIntensities * 8
        End Get
    End Property
End Class


''' <summary>
''' Each member's comment names the hazard stored in its row. Values are explicit, so reordering
''' members does not renumber them.
''' </summary>
<CLSCompliant(True)> Public Enum TipoAmenaza As Integer

    Vacia = 0
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de VERDEROS SISMOS REALES 
    ''' </summary>
    ''' <remarks></remarks>
    Sismo = 1
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de VERDEROS VIENTO o VIENTOS HURACANADOS
    ''' </summary>
    ''' <remarks></remarks>
    Viento = 2
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de DESLIZAMIENTO
    ''' </summary>
    ''' <remarks></remarks>
    Deslizamiento = 3
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de MAREA DE TORMENTA
    ''' </summary>
    ''' <remarks></remarks>
    MareaDeTormenta = 4
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de LLUVIA NO huracanada
    ''' </summary>
    ''' <remarks></remarks>
    LluviaNoHuracanada = 5
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de LLUVIA de huracán
    ''' </summary>
    ''' <remarks></remarks>
    LluviaHuracanada = 6
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de CENIZAS VOLCÁNICAS
    ''' </summary>
    ''' <remarks></remarks>
    VolcánCenizas = 7
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de TSUNAMI
    ''' </summary>
    ''' <remarks></remarks>
    Tsunami = 8
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de DESLIZAMIENTOS PRODUCIDOS POR SISMO
    ''' </summary>
    ''' <remarks></remarks>
    DeslizamientoSismo = 9
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de DESLIZAMIENTOS PRODUCIDOS POR LLUVIA
    ''' </summary>
    ''' <remarks></remarks>
    DeslizamientoLluvia = 10
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de INUNDACIÓN (EXCLUYE DESLIZAMIENTOS)
    ''' </summary>
    ''' <remarks></remarks>
    Inundación = 11
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de SOCAVACIÓN  causada por inundaciones
    ''' </summary>
    ''' <remarks></remarks>
    Socavación = 12
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de FLUJO DE LAVA VOLCÁNICA
    ''' </summary>
    ''' <remarks></remarks>
    VolcánLava = 13
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de FLUJOS VOLCÁNICOS (PIROCLÁSTICOS, DE DOMOS , OTROS ..)
    ''' </summary>
    ''' <remarks></remarks>
    VolcánFlujos = 14
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de cualquier TIPO DE AMENAZA NO CONTEMPLADA ANTERIORMENTE, 
    ''' </summary>
    ''' <remarks></remarks>
    Otros = 15
    ''' <summary>
    ''' En esta fila estarán almacenadas las AME de GRANIZO
    ''' </summary>
    ''' <remarks></remarks>
    Granizo = 16
End Enum

''' <summary>
''' Registry of hazard-file classes found in plug-in libraries. It maps each full type name to
''' the assembly name it loads from, and getAME uses it to pick the class from a file's header.
''' </summary>
Public Class AMEFactory
    Private Shared clasesValidas As Hashtable
    ''' <summary>
    ''' Runs once, on first use of AMEFactory. Every error is swallowed, so a failed scan leaves
    ''' a smaller or empty registry, and getAME then rejects those files.
    ''' </summary>
    Shared Sub New()
        clasesValidas = New Hashtable
        clasesValidas.Clear()

        Dim asamblia As System.Reflection.Assembly
        Dim filasArchivos As System.IO.DirectoryInfo
        Dim arregloArchivos As System.IO.FileInfo()
        Dim arregloArchivosWELTEZO As System.IO.FileInfo()
        Dim arregloArchivosConsolidado As ArrayList
        Dim aDonde As Integer
        Dim indexa As Integer
        Dim atipo() As Type
        Dim swActivator As System.Runtime.Remoting.ObjectHandle
        Dim claseAME As IAME
        Dim MyRV As IAME
        Dim MyPuntualME As IAME
        filasArchivos = My.Computer.FileSystem.GetDirectoryInfo(My.Application.Info.DirectoryPath)
        ' A library matching both patterns is listed twice. Its second pass fails on the
        ' duplicate keys and is ignored.
        arregloArchivos = filasArchivos.GetFiles("*AME*.dll")
        arregloArchivosWELTEZO = filasArchivos.GetFiles("*WELTEZO*.dll")
        arregloArchivosConsolidado = New ArrayList
        'Consolidando todos los arreglos de archivos en uno solo
        For aDonde = 0 To UBound(arregloArchivos)
            arregloArchivosConsolidado.Add(arregloArchivos(aDonde))
        Next aDonde
        For aDonde = 0 To UBound(arregloArchivosWELTEZO)
            arregloArchivosConsolidado.Add(arregloArchivosWELTEZO(aDonde))
        Next aDonde
        For aDonde = 0 To arregloArchivosConsolidado.Count - 1
            'intentamos cargar una clase cualquiera

            Dim laClase As String
            laClase = ""
            Try
                laClase = System.IO.Path.GetFileNameWithoutExtension(arregloArchivosConsolidado.Item(aDonde).ToString())
                ' Loads by name, not by path, so the library must be resolvable from the
                ' application's probing paths. Files that are not assemblies, or whose types
                ' cannot be loaded, yield no types.
                asamblia = System.Reflection.Assembly.Load(laClase)

                atipo = asamblia.GetTypes()
            Catch
                ReDim atipo(-1)
            End Try

            For indexa = 0 To UBound(atipo)
                ' Every public class is instantiated to test it, so its parameterless
                ' constructor runs here. Classes without one, or whose constructor throws, are
                ' skipped.
                If atipo(indexa).IsClass And atipo(indexa).IsPublic Then
                    Try
                        swActivator = Activator.CreateInstance(laClase, atipo(indexa).FullName)

                        ' This late-bound assignment throws if the type does not implement
                        ' IAME, so only IAME classes reach the table.
                        claseAME = swActivator.Unwrap

                        MyRV = claseAME
                        MyPuntualME = claseAME
                        ' Hashtable.Add throws on a repeated type name, and the catch keeps
                        ' the first entry.
                        clasesValidas.Add(atipo(indexa).FullName, laClase)

                    Catch ex As Exception

                    End Try

                End If
            Next indexa
        Next aDonde
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub


    ''' <summary>
    ''' Returns an AME object of the class named in the header of the AME file
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function getAME(ByVal filename As String) As IAME

        Dim bw As System.IO.BinaryReader
        Dim header As String = ""
        Dim fs As System.IO.FileStream
        ' A missing file raises InvalidCastException, the same type as an unsupported class.
        If Not System.IO.File.Exists(filename) Then
            Throw New InvalidCastException("AME file " & filename & " does not exist. An IAME object cannot be generated")
        End If
        fs = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read)
        bw = New System.IO.BinaryReader(fs)

        Try
            ' Binary files start with a length-prefixed class name. On a text file the first
            ' byte is taken as the length, so the string is just the opening characters. End
            ' of file or a read error gives an empty header.
            header = bw.ReadString()
        Catch ex As Exception
            header = ""
        End Try

        fs.Close()
        If header.Contains("xml") Then
            'This would be an indicative that this is an XML file
            'So at least for the moment let assign the AMETortuga
            header = "AMESVarios.AMETortuga"
        End If

        'We note that this is probably a ME class
        'But is it that class supported in the project
        If clasesValidas.Contains(header) Then
            'Yes, everything fine lets return the matter.

            Dim laNmaClaseEnsamblia As String
            laNmaClaseEnsamblia = clasesValidas.Item(header).ToString

            Dim swActivator As System.Runtime.Remoting.ObjectHandle
            Dim lObjeto As IAME
            ' Only constructs the object by name; nothing from the file is read into it here.
            swActivator = Activator.CreateInstance(laNmaClaseEnsamblia, header)

            lObjeto = swActivator.Unwrap
            Return lObjeto

        Else
            'It could be that but as an xml
            'In that scenario the first line encondes the class of
            'the AME object
            Dim sr As System.IO.StreamReader
            ' Second try: the first text line is taken as the class name, with encoding
            ' detection off.
            sr = New System.IO.StreamReader(filename, False)
            header = sr.ReadLine
            sr.Close()

            If clasesValidas.Contains(header) Then
                Dim laNmaClaseEnsamblia As String
                laNmaClaseEnsamblia = clasesValidas.Item(header).ToString

                Dim swActivator As System.Runtime.Remoting.ObjectHandle
                Dim lObjeto As IAME
                swActivator = Activator.CreateInstance(laNmaClaseEnsamblia, header)

                lObjeto = swActivator.Unwrap
                Return lObjeto

            Else
                'Ooooops... this file is not of a type I know

                Dim Msg As String
                Msg = "AME object of this class is not supported: " & Trim(header)
                Throw New InvalidCastException(Msg)

            End If

        End If

    End Function
    Shared ReadOnly Property Count() As Integer
        Get
            Return clasesValidas.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the live table, so changes made by a caller change which classes getAME accepts.
    ''' </summary>
    Public Shared ReadOnly Property ClasesAdmitidas() As Hashtable
        Get
            Return clasesValidas
        End Get
    End Property


End Class
