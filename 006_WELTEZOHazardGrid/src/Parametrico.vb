' Models a parametric earthquake scenario (a source, magnitude, origin and a set of polygons that
' choose the attenuation model at each location) and evaluates the central value or dispersion of
' ground motion at any point for each period. EscenarioParametrico is built either from explicit
' values or from a binary stream through Read. Both paths end in GeneraCabezas, which must run
' before GetIntensity, GetIntensityGrid or DrawBitMap, because those look up a grid header per
' period and moment. DatosExtraParametrico holds the attenuation models and periods the scenario
' evaluates with, and reads and writes them as their own block. Write and Read share one field
' order for the scenario record.
Imports System.Drawing
Imports Crisis.Geometry
Imports Crisis.GeneralFunctions
Imports Crisis.GeneralClasses
Imports WELTEZO.SiteEffects
Imports WELTEZO.RandomFunctions
Imports Crisis.Graph2
Imports System.IO
Imports WELTEZO.FileTypes
Imports WELTEZO.FileTypes.ModGRN
Imports Crisis.Attenuation.Attenuation
Public Class EscenarioParametrico

    '********** Variables internas ***************
    Dim mvarCabeza(,) As GridHeader
    Dim mvarFoco As ParamJB
    Dim mvarOrigen As PointType
    Dim mvarMagnitud As Double
    Dim mvarTipoFuente As TipoSource
    Dim mvarK1 As Double
    Dim mvarK2 As Double
    ''' <summary>
    ''' Attenuation model index per polygon. Slot 0 is the model used where a point lies inside no
    ''' polygon.
    ''' </summary>
    Dim mvarImo() As Short
    ''' <summary>
    ''' Zone polygons at indices 1..N. Slot 0 is not a zone, so NumPolate equals the polygon count.
    ''' </summary>
    Dim mvarPolate() As Poligono

    Dim Atenua As New DatosExtraParametrico


    ''' <summary>
    ''' Upper bound of the period array. With periods stored at 1..n, this is n.
    ''' </summary>
    Dim mvarNumIntensities As Integer
    ''' <summary>
    ''' After this, the header array is 0 by 0, so GetIntensity for period 1 fails until Read or
    ''' GeneraCabezas rebuilds it.
    ''' </summary>
    Public Sub Close()
        ReDim mvarImo(0)
        ReDim mvarCabeza(0, 0)
        Atenua.Close()
    End Sub
    ''' <summary>
    ''' Holds only the extra data. Read later fills the source, polygons and headers.
    ''' </summary>
    Public Sub New(ByVal newExtraData As DatosExtraParametrico)
        mvarNumIntensities = UBound(newExtraData.mvarPeriodo)
        ' Bounds of -1 give an empty array, so header lookups fail until GeneraCabezas runs.
        ReDim mvarCabeza(-1, -1)
        mvarFoco = New ParamJB
        mvarOrigen = New PointType
        mvarMagnitud = 0
        mvarTipoFuente = TipoSource.Punto
        mvarK1 = 0
        mvarK2 = 0
        Atenua = newExtraData
        ReDim mvarImo(0)
        mvarImo(0) = 0
        ReDim mvarPolate(0)
        mvarPolate(0) = New Poligono(0)
    End Sub
    ''' <summary>
    ''' Imo is copied from index 0 but PolAte only from 1, since Imo(0) is the default model outside
    ''' polygons. Headers are generated last because GeneraCabezas evaluates intensities, which
    ''' needs the source, origin, magnitude and models already set.
    ''' </summary>
    Public Sub New(ByVal grdHeader As GridHeader, ByVal foco As ParamJB, ByVal newOrigen As PointType, ByVal newMag As Double, ByVal newTipo As TipoSource, ByVal newK1 As Double, ByVal newK2 As Double, ByVal NPolAte As Integer, ByVal Imo() As Short, ByVal PolAte() As Poligono, ByVal newExtraData As DatosExtraParametrico, ByVal newFrecuency As Double, ByVal newName As String)
        mvarFrequency = newFrecuency
        mvarName = newName
        mvarNumIntensities = UBound(newExtraData.mvarPeriodo)
        mvarFoco = New ParamJB
        mvarFoco.IgualaCon(foco)
        mvarOrigen = New PointType(newOrigen)
        mvarMagnitud = newMag
        mvarTipoFuente = newTipo
        mvarK1 = newK1
        mvarK2 = newK2
        Atenua = newExtraData
        ReDim mvarPolate(NPolAte)
        ReDim mvarImo(NPolAte)
        Dim i As Integer
        For i = 0 To NPolAte
            mvarImo(i) = Imo(i)
        Next i
        For i = 1 To NPolAte
            mvarPolate(i) = New Poligono(PolAte(i))
        Next i
        GeneraCabezas(grdHeader)
    End Sub

    Dim mvarFrequency As Double
    ReadOnly Property Frequency() As Double
        Get
            Frequency = mvarFrequency
        End Get
    End Property

    Dim mvarName As String = ""
    ReadOnly Property Name() As String
        Get
            Name = mvarName
        End Get
    End Property
    Function CurrentScenarioHeader(ByVal numIntensity As Integer, ByVal numMoment As Integer) As GridHeader
        CurrentScenarioHeader = mvarCabeza(numIntensity, numMoment)
    End Function
    ''' <summary>
    ''' The bitmap is created only when missing, sized to the pixel extent. Each pixel is mapped to
    ''' logical coordinates, evaluated and colored within the header's Zlo..Zhi range. An 800×600
    ''' image therefore costs 480000 GetIntensity calls.
    ''' </summary>
    Sub DrawBitMap(ByRef g As GraficaWELTEZO, ByVal numIntensity As Integer, ByVal numMoment As Integer, ByVal clr As ColorStructure)
        If g.BM Is Nothing Then
            g.BM = New Bitmap(g.EscalaPixels.Width, g.EscalaPixels.Height)
        End If
        Dim clr1 As Color

        Dim cabeza As GridHeader = CurrentScenarioHeader(numIntensity, numMoment)
        Dim x As Integer
        Dim y As Integer
        Dim loc As New PointType
        Dim val As Double
        For x = 0 To g.EscalaPixels.Width - 1
            For y = 0 To g.EscalaPixels.Height - 1
                loc.x = g.PixToLogX(x)
                loc.y = g.PixToLogY(y)
                val = GetIntensity(loc, numIntensity, numMoment)
                clr1 = clr.GetColor(val, cabeza.Zhi, cabeza.Zlo)
                g.BM.SetPixel(x, y, clr1)
            Next y
        Next x
    End Sub
    ''' <summary>
    ''' Points outside the header's grid return 0 before the moment is checked, so an invalid
    ''' numMoment throws only inside the grid. The raw position is used for the polygon search,
    ''' while distance and depth use the origin-relative KiloNormaliza point.
    ''' </summary>
    Function GetIntensity(ByVal Position As PointType, ByVal numIntensity As Integer, ByVal numMoment As Integer) As Double
        If mvarCabeza(numIntensity, numMoment).InsideGrid(Position) Then
            Dim loc As New PointType(Position.KiloNormaliza(mvarOrigen))
            Dim imopos As Integer = Poligono.InsideArrayOfPolygons(Position, mvarPolate, False)
            Dim imoind As Integer
            ' A result of zero or below means no polygon contains the point, so the default model
            ' in slot 0 is used. For example, imopos = 3 selects model mvarImo(3).
            If imopos <= 0 Then
                imoind = mvarImo(0)
            Else
                imoind = mvarImo(imopos)
            End If
            ' The selected model's distance type is passed in, so different zones can measure
            ' distance differently for the same source.
            Dim rjb As Double = mvarFoco.SacaRDCalaca(mvarTipoFuente, mvarK1, mvarK2, Atenua.mvarAtMod(imoind).TipoDis, _
                                            loc, mvarMagnitud, TipoDistancia.DistRJB, True)
            Dim z As Double = mvarFoco.SacaProf(loc)
            Dim ValorAtenuación As RandomFunctions.VariableAleatoria
            ValorAtenuación = Atenua.mvarAtMod(imoind).Calaca(Atenua.mvarPeriodo(numIntensity), mvarMagnitud, rjb, z)
            ' Moment 1 is the central value and moment 2 the dispersion, matching NumMoments.
            Select Case numMoment
                Case 1
                    Return ValorAtenuación.Central
                Case 2
                    Return ValorAtenuación.Dispersion
                Case Else
                    Throw New IndexOutOfRangeException("No hay momento mayor que 2 en sismo paramétrico")
            End Select
        End If
        Return 0
    End Function
    ''' <summary>
    ''' The grid is dimensioned (Nx, Ny) but filled only at 1..Nx by 1..Ny, so index-0 row and
    ''' column stay zero. For Nx = 3 and Ny = 2 there are 12 cells and 6 evaluations.
    ''' </summary>
    Sub GetIntensityGrid(ByRef grid(,) As Double, ByVal numIntensity As Integer, ByVal numMoment As Integer)
        Dim cabezaAct As GridHeader = mvarCabeza(numIntensity, numMoment)
        ReDim grid(cabezaAct.Nx, cabezaAct.Ny)
        Dim i As Integer
        Dim j As Integer
        Dim loc As PointType
        For i = 1 To cabezaAct.Nx
            For j = 1 To cabezaAct.Ny
                loc = cabezaAct.GetCoordinates(i, j)
                grid(i, j) = GetIntensity(loc, numIntensity, numMoment)
            Next j
        Next i
    End Sub
    ReadOnly Property NumIntensities() As Integer
        Get
            NumIntensities = mvarNumIntensities
        End Get
    End Property
    ReadOnly Property NumMoments() As Integer
        Get
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' Expects the stream at the start of a scenario record. numIntensities must agree with the
    ''' periods in the extra data, since headers are built for 1..numIntensities and each evaluates
    ''' a period.
    ''' </summary>
    Sub Read(ByRef fs As FileStream, ByVal numIntensities As Integer)
        Dim br As New BinaryReader(fs)
        Dim loc As New PointType
        Dim cabeza As GridHeader
        Dim imoind As Integer
        Dim imopos As Integer
        Dim v1 As New PointType
        Dim v2 As New PointType
        Dim v3 As New PointType
        Dim Triangulo As New Triangulo
        mvarNumIntensities = numIntensities
        mvarName = br.ReadString()
        mvarFrequency = br.ReadDouble()
        cabeza = GridHeader.Read(fs)
        ' The record-length field is consumed here to keep the stream aligned with the fields that
        ' follow.
        Dim lengthremanente As Integer = br.ReadInt32()
        mvarMagnitud = br.ReadDouble()
        loc.x = br.ReadDouble()
        loc.y = br.ReadDouble()
        loc.z = br.ReadDouble()
        v1.x = br.ReadDouble()
        v1.y = br.ReadDouble()
        v1.z = br.ReadDouble()
        v2.x = br.ReadDouble()
        v2.y = br.ReadDouble()
        v2.z = br.ReadDouble()
        v3.x = br.ReadDouble()
        v3.y = br.ReadDouble()
        v3.z = br.ReadDouble()
        ' The three stored vectors become the triangle that, with the center point, defines the
        ' source.
        Triangulo = Triangulo.LlenaConVertices(v1, v2, v3)
        mvarFoco = New ParamJB(Triangulo, loc, 0, 0, 1, 1)

        mvarOrigen.x = br.ReadDouble()
        mvarOrigen.y = br.ReadDouble()
        mvarOrigen.z = br.ReadDouble()
        mvarTipoFuente = CType(br.ReadInt32(), TipoSource)
        mvarK1 = br.ReadDouble()
        mvarK2 = br.ReadDouble()
        ' This value precedes the polygon count and becomes the default model in slot 0.
        imopos = br.ReadInt32()
        Dim npolignos As Integer = br.ReadInt32()
        ' Each polygon needs at least 8 bytes (its vertex count and model index), so a count that
        ' cannot fit in the remaining bytes is rejected before arrays are allocated. With 100
        ' bytes left, at most 12 polygons pass.
        If npolignos < 0 OrElse CLng(npolignos) * 8 > fs.Length - fs.Position Then
            Throw New InvalidDataException("Número de polígonos inválido en el archivo de escenario")
        End If
        ReDim mvarPolate(npolignos)
        ReDim mvarImo(npolignos)
        mvarImo(0) = CType(imopos, Short)
        Dim i As Integer
        Dim j As Integer
        Dim nv As Integer
        Dim px As Double
        Dim py As Double
        For i = 1 To npolignos
            nv = br.ReadInt32()
            ' Each vertex is two doubles (16 bytes). With 64 bytes left, at most 4 vertices pass.
            If nv < 0 OrElse CLng(nv) * 16 > fs.Length - fs.Position Then
                Throw New InvalidDataException("Número de vértices inválido en el archivo de escenario")
            End If
            mvarPolate(i) = New Poligono(nv)
            For j = 1 To nv
                px = br.ReadDouble()
                py = br.ReadDouble()
                ' Vertices are 1-based and stored with z = 0.
                mvarPolate(i).AddVertice(j, New PointType(px, py, 0))
            Next j
            imoind = br.ReadInt32()
            mvarImo(i) = CType(imoind, Short)
        Next i
        ' Runs last because header generation evaluates intensities from every field read above.
        GeneraCabezas(cabeza)
    End Sub
    ''' <summary>
    ''' For each period and moment, the header is a clone of gh whose Zhi is the value at the grid
    ''' center and whose Zlo is the value at the (Xlo, Ylo) corner. With Xlo = 0, Xhi = 100, Ylo = 0
    ''' and Yhi = 40, the center is (50, 20).
    ''' </summary>
    Sub GeneraCabezas(ByVal gh As GridHeader)
        Dim loc As New PointType
        loc.x = (gh.Xhi + gh.Xlo) / 2
        loc.y = (gh.Yhi + gh.Ylo) / 2
        loc.z = 0
        ReDim mvarCabeza(NumIntensities, NumMoments)
        Dim i As Integer
        Dim ni As Integer
        Dim val1 As Double
        For i = 1 To NumIntensities
            For ni = 1 To NumMoments
                mvarCabeza(i, ni) = New GridHeader
                ' The clone must be stored before GetIntensity is called, because GetIntensity
                ' checks InsideGrid on this same entry.
                mvarCabeza(i, ni) = gh.SuperClon
                val1 = GetIntensity(loc, i, ni)
                Dim loc2 As New PointType(gh.Xlo, gh.Ylo, 0)
                Dim val2 As Double = GetIntensity(loc2, i, ni)
                mvarCabeza(i, ni).SetZhi(val1)
                mvarCabeza(i, ni).SetZlo(val2)
            Next ni
        Next i
    End Sub
    ''' <summary>
    ''' Requires headers already generated, since the grid header is taken from entry (1, 1). Fields
    ''' after the length follow the order Read consumes them.
    ''' </summary>
    Sub Write(ByRef fs As FileStream)
        Dim bw As New BinaryWriter(fs)
        Dim pos As Long = fs.Position()

        bw.Write(mvarName)
        bw.Write(Frequency)

        ' Byte count of the name and frequency, added into the stored length.
        Dim lengthName As Long = (fs.Position - pos)

        bw.Write(ModGRN.getID(VersionesGRNSoportadas.GRN2))
        bw.Write(mvarCabeza(1, 1).Nx)
        bw.Write(mvarCabeza(1, 1).Ny)
        bw.Write(mvarCabeza(1, 1).Xlo)
        bw.Write(mvarCabeza(1, 1).Xhi)
        bw.Write(mvarCabeza(1, 1).Ylo)
        bw.Write(mvarCabeza(1, 1).Yhi)
        bw.Write(mvarCabeza(1, 1).Zlo)
        bw.Write(mvarCabeza(1, 1).Zhi)
        ' Accumulates the value written into the record-length field, which GetLengthNextScenario
        ' later returns.
        Dim length As Integer = ModGRN.Surfer6HeaderLength() + lengthName
        length += 4 'Integer para el header
        length += 8 ' Magnitud
        length += 24 'foco central
        length += 72
        length += 24 'Foco.VectorUnitario(2)
        length += 4 ' tipo de fuente
        length += 16 ' k1 y k2
        length += 4 'imo del semiplano
        length += 4 ' numero de poligonos de IMO
        ' Each polygon adds 4 bytes for its vertex count, 16 per vertex and 4 for its model index.
        ' A 5-vertex polygon adds 88.
        For i As Integer = 1 To NumPolate()
            length += 4
            For j As Integer = 1 To Me(i)
                length += 16
            Next j
            length += 4 'Es para incluir el imo asociado al poligono
        Next i

        bw.Write(length)
        bw.Write(mvarMagnitud)
        bw.Write(mvarFoco.Centro.x)
        bw.Write(mvarFoco.Centro.y)
        bw.Write(mvarFoco.Centro.z)
        For i As Integer = 1 To 3
            bw.Write(mvarFoco.VectorUnitario(i).x)
            bw.Write(mvarFoco.VectorUnitario(i).y)
            bw.Write(mvarFoco.VectorUnitario(i).z)
        Next
        bw.Write(mvarOrigen.x)
        bw.Write(mvarOrigen.y)
        bw.Write(mvarOrigen.z)
        bw.Write(CInt(mvarTipoFuente))
        bw.Write(mvarK1)
        bw.Write(mvarK2)
        ' The default model index is written before the polygon count, as Read expects.
        bw.Write(CInt(mvarImo(0)))
        bw.Write(NumPolate)
        Dim i1 As Integer
        Dim j1 As Integer
        For i1 = 1 To NumPolate
            ' Me(i1) is the default NumVertices property, giving the vertex count of polygon i1.
            bw.Write(Me(i1))
            For j1 = 1 To Me(i1)
                bw.Write(CType(mvarPolate(i1).Vertice(j1).x, Double))
                bw.Write(CType(mvarPolate(i1).Vertice(j1).y, Double))
            Next j1
            bw.Write(CInt(mvarImo(i1)))
        Next i1

    End Sub

    ''' <summary>
    ''' Upper bound of the polygon array, which counts real polygons because slot 0 is not one.
    ''' </summary>
    ReadOnly Property NumPolate() As Integer
        Get
            If mvarPolate Is Nothing Then
                NumPolate = 0
            Else
                NumPolate = UBound(mvarPolate)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me(i) gives the vertex count of polygon i. Returns 0 when there are no
    ''' polygons or the index is past the last.
    ''' </summary>
    Default ReadOnly Property NumVertices(ByVal polygonIndex As Integer) As Integer
        Get
            If NumPolate <= 0 Or polygonIndex > NumPolate Then
                Return 0
            End If
            Return mvarPolate(polygonIndex).Nver
        End Get
    End Property
    ReadOnly Property Magnitud() As Double
        Get
            Magnitud = mvarMagnitud
        End Get
    End Property
    ReadOnly Property Foco() As ParamJB
        Get
            Foco = mvarFoco
        End Get
    End Property
    ReadOnly Property Origen() As PointType
        Get
            Origen = mvarOrigen
        End Get
    End Property
    ReadOnly Property TipoFuente() As TipoSource
        Get
            TipoFuente = mvarTipoFuente
        End Get
    End Property
    ReadOnly Property K1() As Double
        Get
            K1 = mvarK1
        End Get
    End Property
    ReadOnly Property K2() As Double
        Get
            K2 = mvarK2
        End Get
    End Property

    ''' <summary>
    ''' Index 0 gives the model used outside every polygon.
    ''' </summary>
    ReadOnly Property Imo(ByVal index As Integer) As Integer
        Get
            Imo = mvarImo(index)
        End Get
    End Property

    ''' <summary>
    ''' Reads the leading fields of a record and keeps its name and frequency. It returns the stored
    ''' length and leaves the stream just after the length field.
    ''' </summary>
    Function GetLengthNextScenario(ByRef fs As FileStream) As Long
        Dim br As New BinaryReader(fs)
        Dim cabeza As New GridHeader
        Dim nombre As String = br.ReadString()
        Dim frequency As Double = br.ReadDouble()
        mvarName = nombre
        mvarFrequency = frequency
        cabeza = GridHeader.Read(fs)
        Dim lengthremanente As Integer = br.ReadInt32()

        Return lengthremanente

    End Function
End Class

''' <summary>
''' Attenuation models and periods, both 1-based, shared with a scenario for evaluation and
''' serialized as one block.
''' </summary>
Public Class DatosExtraParametrico
    Friend Parametros(,) As Double
    Friend mvarAtMod() As ModeloAtenuacion
    Friend mvarPeriodo() As Double
    Sub New()
        ReDim mvarAtMod(0)
        ReDim mvarPeriodo(0)
    End Sub
    ''' <summary>
    ''' The new arrays keep the callers' upper bounds. Slot 0 of each is left at its default.
    ''' </summary>
    Sub New(ByVal atMod() As ModeloAtenuacion, ByVal newPeriodos() As Double)
        Dim idim As Integer
        idim = UBound(atMod)
        ReDim mvarAtMod(idim)
        Dim i As Integer
        For i = 1 To UBound(mvarAtMod)
            mvarAtMod(i) = New ModeloAtenuacion
            mvarAtMod(i) = atMod(i)
        Next i
        idim = UBound(newPeriodos)
        ReDim mvarPeriodo(idim)
        For i = 1 To UBound(mvarPeriodo)
            mvarPeriodo(i) = newPeriodos(i)
        Next i
    End Sub
    Sub Close()
        ReDim Parametros(0, 0)
        ReDim mvarAtMod(0)
        ReDim mvarPeriodo(0)
    End Sub
    ''' <summary>
    ''' Reads models first and returns False without touching the periods if any model reported
    ''' errors. The period count is not in the stream, so numIntensities must come from the caller.
    ''' The size check applies only to seekable streams.
    ''' </summary>
    Function Read(ByVal br As BinaryReader, ByVal numIntensities As Integer) As Boolean
        Dim coll As New ArrayList
        coll = LeeModelos(br)
        If coll.Count > 0 Then Return False
        If br.BaseStream.CanSeek AndAlso CLng(numIntensities) * 8 > br.BaseStream.Length - br.BaseStream.Position Then
            Throw New InvalidDataException("Número de intensidades inválido en el archivo de escenario")
        End If
        ReDim mvarPeriodo(numIntensities)

        For i As Integer = 1 To numIntensities
            mvarPeriodo(i) = br.ReadDouble
        Next

        Return True

    End Function
    ''' <summary>
    ''' Models then periods, the order Read expects. No period count is written.
    ''' </summary>
    Sub Write(ByVal bw As BinaryWriter)
        WriteModelos(bw)
        WritePeriodos(bw)
    End Sub

    Private Sub WriteModelos(ByVal bw As BinaryWriter)
        Dim i As Integer
        Dim numAtenua As Integer
        Dim j As Integer

        numAtenua = UBound(mvarAtMod)
        ' The count comes first so the reader can size the model array.
        bw.Write(numAtenua)
        For i = 1 To numAtenua
            bw.Write(CInt(mvarAtMod(i).TipoBuiltIn))
            For j = 0 To 3
                bw.Write(mvarAtMod(i).Parametros(j))
            Next j
            bw.Write(mvarAtMod(i).WAmaxBI)
            bw.Write(mvarAtMod(i).CoefUnidades)
            bw.Write(QuitaPath(mvarAtMod(i).NombreModelo))
            'La tabla solo se escribe si el modelo es el de tabla
            If mvarAtMod(i).TipoBuiltIn = CType(TipoModeloBuiltIn.Tabla, Short) Then
                mvarAtMod(i).WriteTablaBinaria(bw)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Reads each model's fixed fields and name. Errors reported by the table loader are gathered
    ''' into the returned list rather than thrown.
    ''' </summary>
    Private Function LeeModelos(ByVal br As BinaryReader) As ArrayList
        Dim i As Integer
        Dim errores As New ArrayList
        Dim j As Integer
        Dim numAtenua As Integer
        Dim a(1) As Ordenadas
        a(1).Llena(1, 1000, 0.3, "nada")
        numAtenua = br.ReadInt32()
        ' 52 bytes is the fixed part per model: an Int32 type plus six doubles (four parameters,
        ' WAmaxBI and CoefUnidades). With 520 bytes left, at most 10 models pass.
        If numAtenua < 0 OrElse (br.BaseStream.CanSeek AndAlso CLng(numAtenua) * 52 > br.BaseStream.Length - br.BaseStream.Position) Then
            Throw New InvalidDataException("Número de modelos de atenuación inválido en el archivo de escenario")
        End If
        ReDim mvarAtMod(numAtenua)
        For i = 1 To numAtenua
            mvarAtMod(i) = New ModeloAtenuacion
            mvarAtMod(i).Initialize(0, 0, 0)

            mvarAtMod(i).TipoBuiltIn = CType(br.ReadInt32(), Short)
            mvarAtMod(i).Parametros(0) = br.ReadDouble()
            mvarAtMod(i).Parametros(1) = br.ReadDouble()
            mvarAtMod(i).Parametros(2) = br.ReadDouble()
            mvarAtMod(i).Parametros(3) = br.ReadDouble()

            mvarAtMod(i).WAmaxBI = br.ReadDouble()
            mvarAtMod(i).CoefUnidades = br.ReadDouble()
            Dim str As String = br.ReadString()

            mvarAtMod(i).NombreModelo = str
            'Los modelos de tabla necesitan volver a cargar la tabla
            'cuando se lee el archivo binario
            Dim cole As ArrayList
            ' Called for every model. Its error entries are appended so all problems are reported
            ' together.
            cole = mvarAtMod(i).LlenaTablaAtenuacionBinaria(br, a)
            If cole.Count > 0 Then
                For j = 0 To cole.Count - 1
                    errores.Add(cole(j))
                Next
            End If
        Next i
        Return errores
    End Function
    ''' <summary>
    ''' Writes periods 1..UBound with no count.
    ''' </summary>
    Private Sub WritePeriodos(ByVal bw As BinaryWriter)
        Dim i As Integer
        For i = 1 To UBound(mvarPeriodo)
            bw.Write(mvarPeriodo(i))
        Next i

    End Sub
End Class
