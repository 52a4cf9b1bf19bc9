Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Crisis.Graph.Graficas
Imports Crisis.Geometry
Imports Crisis.Attenuation.Attenuation
Imports Crisis.GeneralFunctions.Text
Imports Crisis.GeneralFunctions.Enumerations
Imports WELTEZO.FileTypes
Imports WELTEZO.RandomFunctions

<CLSCompliant(True)> Public Module Clases

    ''' <summary>
    ''' Represents a seismic source in Crisis
    ''' </summary>
    Public Class RegionSismo

        'Propiedades generales
        Public Shared Max_Focos As Short = 8000
        Public Shared Max_Vertices As Short = 2000
        Public Shared Max_RegEspAt As Short = 20

        Public Vertices As Geometry.Poligono
        Public Tri As Geometry.Triangulo()
        Public TriKN As Geometry.Triangulo()

        'Variables de sismicidad
        Public DatPoiss As SismicidadPoisson
        Public DatCarac As SismicidadCaracteristica

        'Informacion de atenuacion
        Public Imo As Short()
        Public PolAte As Geometry.Poligono()
        ''' <summary>
        ''' Element 0 is a placeholder; concentrations live at indices 1..UBound, which is what
        ''' NumMu and Nbeta report. Until SacaConcentracionesMu and SacaConcentracionesBeta run,
        ''' both counts are 0, and GetPoissonRates adds nothing for this source.
        ''' </summary>
        Private mvarMu(0) As WELTEZO.RandomFunctions.ProbabilityConcentration
        Private mvarBeta(0) As WELTEZO.RandomFunctions.ProbabilityConcentration

        'Nombre y tipo de fuente
        Private mvarNombreReg As String = ""

        Private mvarTipoFuente As TipoSource = TipoSource.areal
        Private mvarModel As TipoProceso = TipoProceso.nepoisson

        Private mvarActiva As Boolean = False

        Private mvarRrup_K1 As Double = 0.005642
        Private mvarRrup_K2 As Double = 1.1513

        Private mvarArea As Double

        Public Seleccionada As Boolean

        ''' <summary>
        ''' Creates a RegionSismo class
        ''' </summary>
        ''' <param name="Nver">Number of vertices defining the polygonal boundary of the source</param>
        ''' <param name="Nate">Number of polygons associated with different attenuation laws</param>
        ''' <remarks>Crisis allows sources with areal geometry represented by a polygon or 
        ''' linear geometry. In the second case the source is represented by a number of the Vertices
        ''' geometry class </remarks>
        Public Sub New(ByVal Nver As Integer, ByVal Nate As Short)

            Dim I As Integer
            Dim Nv As Integer

            ' Negative counts are treated as 0. Arrays are sized one larger than the count so that
            ' 1-based indices fit.
            Nv = System.Math.Max(0, Nver)
            Vertices = New Geometry.Poligono(Nv)

            ' Triangles are used from index 1. Areal sources need 1..Nv - 2 and linear sources
            ' 1..Nv - 1; index 0 is allocated but not filled by Triangula.
            ReDim Tri(Nv)
            ReDim TriKN(Nv)
            For I = 0 To Nv
                Tri(I) = New Geometry.Triangulo
                TriKN(I) = New Geometry.Triangulo
            Next

            DatCarac = New SismicidadCaracteristica()
            DatPoiss = New SismicidadPoisson()

            ' PolAte and Imo run 0..Nate. Index 0 holds the default model used when a site is
            ' inside no polygon.
            Nv = System.Math.Max(0, CInt(Nate))
            ReDim PolAte(Nv)
            For I = 0 To Nv
                PolAte(I) = New Geometry.Poligono(0)
            Next

            ReDim Imo(Nv)
            Dim cont As Integer
            For cont = 0 To Nv
                Imo(cont) = 0
            Next
        End Sub

        ''' <summary>
        ''' Creates the triangles that compose the polygonal source
        ''' </summary>
        ''' <returns>List of unproperly oriented triangles</returns>
        ''' <remarks>If the region is areal, it decomposes it into triangles.
        ''' Linear and point sources are stored as degenerate triangles.</remarks>
        Public Function Triangula() As ArrayList
            ' Returns the list filled by Vertices.Triangulate; callers treat an empty list as
            ' success. Areal sources get Nver - 2 triangles, linear sources get Nver - 1 triangles
            ' with the second end repeated, and point sources get Nver triangles that collapse to
            ' one point. All are stored from index 1.
            Dim kMayor, iVer, I As Integer

            Triangula = New ArrayList()
            Select Case mvarTipoFuente
                Case TipoSource.areal
                    Dim TriaArr() As Geometry.Triangulo
                    TriaArr = Vertices.Triangulate(Triangula)
                    ' If triangulation fails, Tri, TriKN and the stored area are left as they
                    ' were.
                    If (TriaArr Is Nothing) Then Exit Function
                    kMayor = Vertices.Nver - 2
                    For I = 1 To kMayor
                        Tri(I).Iguala(TriaArr(I))
                        ' TriKN holds each triangle re-expressed with KiloNormalizaTriangulo
                        ' relative to the first vertex of the source. Distances and areas use
                        ' TriKN, so it must be rebuilt whenever Tri changes.
                        TriKN(I) = Tri(I).KiloNormalizaTriangulo(Vertices.Vertice(1))
                    Next
                Case TipoSource.lineal
                    iVer = Vertices.Nver - 1
                    For I = 1 To iVer
                        Tri(I) = Geometry.Triangulo.LlenaConVertices(Vertices.Vertice(I), Vertices.Vertice(I + 1), Vertices.Vertice(I + 1))
                        TriKN(I) = Tri(I).KiloNormalizaTriangulo(Vertices.Vertice(1))
                    Next
                Case TipoSource.Puntual
                    iVer = Vertices.Nver
                    For I = 1 To iVer
                        Tri(I) = Geometry.Triangulo.LlenaConVertices(Vertices.Vertice(I), Vertices.Vertice(I), Vertices.Vertice(I))
                        TriKN(I) = Tri(I).KiloNormalizaTriangulo(Vertices.Vertice(1))
                    Next
            End Select
            ' The area is refreshed from the new TriKN.
            ComputeArea()
        End Function

        Public Sub ComputeArea()
            ' Areal sources sum triangle areas, linear sources sum segment lengths, and point
            ' sources count their points. For a point source, the densities in GetDBFRecord are
            ' therefore per point.
            Dim mSum As Double = 0
            Dim I As Integer
            Dim Nv As Integer = Vertices.Nver
            Select Case mvarTipoFuente
                Case TipoSource.areal
                    For I = 1 To Nv - 2
                        mSum += TriKN(I).Area(False)
                    Next
                Case TipoSource.lineal
                    For I = 1 To Nv - 1
                        mSum += (TriKN(I).Vertice(1) - TriKN(I).Vertice(2)).Magnitud
                    Next
                Case TipoSource.Puntual
                    ' Example: a source of three points reports an area of 3.
                    mSum = Nv
            End Select
            mvarArea = mSum
        End Sub

        ''' <summary>
        ''' Set or get the type of process for the source
        ''' </summary>
        ''' <value>TipoProceso</value>
        ''' <returns>TipoProceso</returns>
        ''' <remarks></remarks>
        Public Property Model() As TipoProceso
            Set(ByVal Value As TipoProceso)
                mvarModel = Value
            End Set
            Get
                Model = mvarModel
            End Get
        End Property


        ''' <summary>
        ''' Set or get the type of source
        ''' </summary>
        ''' <value>TipoSource</value>
        ''' <returns>TipoSource</returns>
        ''' <remarks></remarks>
        Public Property TipoFuente() As TipoSource
            Set(ByVal Value As TipoSource)
                mvarTipoFuente = Value
            End Set
            Get
                TipoFuente = mvarTipoFuente
            End Get
        End Property

        ''' <summary>
        ''' Return the area of the source
        ''' </summary>
        ''' <value>Double</value>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Area() As Double
            Get
                ' Recomputed on every read from the current TriKN, so it reflects the last
                ' triangulation, not later vertex edits.
                ComputeArea()
                Area = mvarArea
            End Get

        End Property

        ''' <summary>
        ''' Return the specified probability concentration for Mu
        ''' </summary>
        ''' <value>ProbabilityConcentration</value>
        ''' <param name="index">Index indicating which of the Mu concentrations is required</param>
        ''' <returns>ProbabilityConcentration</returns>
        ''' <remarks>The index starts from 1 and not from 0.</remarks>
        <System.Runtime.CompilerServices.IndexerName("Mu")> Default Public ReadOnly Property Mu(ByVal index As Integer) As WELTEZO.RandomFunctions.ProbabilityConcentration
            Get
                ' Valid indices are 1..NumMu; index 0 is the unused placeholder.
                Mu = mvarMu(index)
            End Get
        End Property

        ''' <summary>
        ''' Return the number of probability concentrations for mu
        ''' </summary>
        ''' <value>Integer</value>
        ''' <returns>To obtain the number of point concentrations</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property NumMu() As Integer
            Get
                If mvarMu Is Nothing Then NumMu = 0 Else NumMu = UBound(mvarMu)
            End Get
        End Property


        ''' <summary>
        ''' Return the expected value of Mu truncated
        ''' </summary>
        ''' <value>Double</value>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property EMuTrunc() As Double
            Get
                EMuTrunc = ProbabilityConcentration.MomentosDeConcentraciones(mvarMu, 1)
            End Get
        End Property

        ''' <summary>
        ''' Return the specified probability concentration for beta
        ''' </summary>
        ''' <value>ProbabilityConcentration</value>
        ''' <param name="index">Index indicating which of the beta concentrations is required</param>
        ''' <returns>ProbabilityConcentration</returns>
        ''' <remarks>The index starts from 1 and not from 0.</remarks>
        Public ReadOnly Property Beta(ByVal index As Integer) As WELTEZO.RandomFunctions.ProbabilityConcentration
            Get
                Beta = mvarBeta(index)
            End Get
        End Property

        ''' <summary>
        ''' Return the number of probability concentrations for beta
        ''' </summary>
        ''' <value>Integer</value>
        ''' <returns>To obtain the number of point concentrations</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Nbeta() As Integer
            Get
                If mvarBeta Is Nothing Then Nbeta = 0 Else Nbeta = UBound(mvarBeta)
            End Get
        End Property

        ''' <summary>
        ''' Set or get the Rrup K1 value for finite ruptures
        ''' </summary>
        ''' <value>Double</value>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Property Rrup_K1() As Double
            Set(ByVal Value As Double)
                mvarRrup_K1 = Value
            End Set
            Get
                Rrup_K1 = mvarRrup_K1
            End Get
        End Property

        ''' <summary>
        ''' Set or get the Rrup K2 value for finite ruptures
        ''' </summary>
        ''' <value>Double</value>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Property Rrup_K2() As Double
            Set(ByVal Value As Double)
                mvarRrup_K2 = Value
            End Set
            Get
                Rrup_K2 = mvarRrup_K2
            End Get
        End Property

        ''' <summary>
        ''' Returns the number of polygons attached to the source
        ''' </summary>
        ''' <value>Short</value>
        ''' <returns>Short</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Npolate() As Short
            Get
                If PolAte Is Nothing Then Npolate = 0 Else Npolate = CShort(UBound(PolAte))
            End Get
        End Property

        ''' <summary>
        ''' Set or get the Active propertie
        ''' </summary>
        ''' <value>Boolean</value>
        ''' <returns>Boolean</returns>
        ''' <remarks></remarks>
        Public Property Activa() As Boolean
            Set(ByVal Value As Boolean)
                mvarActiva = Value
            End Set
            Get
                Activa = mvarActiva
            End Get
        End Property

        ''' <summary>
        ''' Set or obtains the name of the source
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Property NombreReg() As String
            Set(ByVal Value As String)
                mvarNombreReg = Value
            End Set
            Get
                NombreReg = mvarNombreReg
            End Get
        End Property

        ''' <summary>
        ''' Redefines the number of vertices
        ''' </summary>
        ''' <param name="newNv">New number of vertices</param>
        ''' <remarks></remarks>
        Public Sub RedimVertices(ByVal newNv As Short)
            Dim I As Integer
            Dim oldNv As Integer

            oldNv = Vertices.Nver
            ' The polygon is replaced by a new empty one, so existing coordinates are lost and
            ' must be reloaded. Tri and TriKN are preserved up to the smaller size.
            Vertices = New Geometry.Poligono(newNv)
            ReDim Preserve Tri(newNv)
            ReDim Preserve TriKN(newNv)
            If newNv > oldNv Then
                ' Only slots added by growth get fresh triangles; existing ones keep their
                ' contents.
                For I = oldNv + 1 To newNv
                    Tri(I) = New Geometry.Triangulo
                    TriKN(I) = New Geometry.Triangulo
                Next
            End If
        End Sub

        ''' <summary>
        ''' Redefines the number of polygons given special ground motion models
        ''' </summary>
        ''' <param name="newnpolate">New number of polygons</param>
        ''' <remarks></remarks>
        Public Sub RedimPoligonos(ByVal newnpolate As Short)

            Dim I As Integer
            Dim oldnPolate As Integer

            oldnPolate = Npolate
            ' Existing polygons are preserved. New Imo entries start at 0.
            ReDim Preserve PolAte(newnpolate)

            If newnpolate > oldnPolate Then
                For I = oldnPolate + 1 To newnpolate
                    PolAte(I) = New Geometry.Poligono(0)
                Next
            End If

            ReDim Preserve Imo(newnpolate)

        End Sub

        ''' <summary>
        ''' Copy a seismic source into another
        ''' </summary>
        ''' <param name="R">Original region</param>
        ''' <remarks></remarks>
        Public Sub Iguala(ByVal R As RegionSismo)
            Dim I As Integer
            ' Makes a full copy: polygons, triangles and point lists are newly allocated, so later
            ' edits to R do not affect this region.
            Dim Nv As Integer = R.Vertices.Nver
            Dim kmax As Integer = R.Npolate

            mvarNombreReg = R.mvarNombreReg

            mvarTipoFuente = R.mvarTipoFuente
            Vertices = New Geometry.Poligono(Nv)
            Vertices.IgualaCon(R.Vertices)

            ReDim Tri(Nv)
            ReDim TriKN(Nv)
            ' Only indices 1..Nv are copied. Tri(0) and TriKN(0) are left Nothing after the ReDim.
            For I = 1 To Nv
                Tri(I) = New Geometry.Triangulo
                Tri(I).Iguala(R.Tri(I))
                TriKN(I) = New Geometry.Triangulo
                TriKN(I).Iguala(R.TriKN(I))
            Next

            mvarModel = R.mvarModel
            DatPoiss.Iguala(R.DatPoiss)
            DatCarac.Iguala(R.DatCarac)
            mvarActiva = R.mvarActiva
            ReDim PolAte(kmax)
            ReDim Imo(kmax)
            ' Index 0 is copied as well, because it carries the default model.
            For I = 0 To kmax
                PolAte(I) = New Geometry.Poligono(0)
                PolAte(I).IgualaCon(R.PolAte(I))
                Imo(I) = R.Imo(I)
            Next

            mvarRrup_K1 = R.mvarRrup_K1
            mvarRrup_K2 = R.mvarRrup_K2

            ReDim mvarMu(R.NumMu)
            For I = 0 To R.NumMu
                mvarMu(I) = R.mvarMu(I)
            Next

            ReDim mvarBeta(R.Nbeta)
            For I = 0 To R.Nbeta
                mvarBeta(I) = R.mvarBeta(I)
            Next

        End Sub


        ''' <summary>
        ''' Finds the minimum distance to site, given a location
        ''' </summary>
        ''' <param name="P">Point locating the Site</param>
        ''' <returns>ParamJB class with the information needed to compute the distances</returns>
        ''' <remarks>According to the type of source, the minimum distance from the site
        ''' to the source is searched and the triangle including the closest point is determined.
        ''' if the source is linear, the triangle returned has its vertices on the nearest 
        ''' point and the two ends of the nearest linear segment.</remarks>
        Public Function SacaPosDistFocalMinima(ByVal P As PointType) As ParamJB
            ' Returns a ParamJB built from the closest triangle, segment or point. Its centroid is
            ' the nearest point found, and its focal distance is the 3-D minimum distance.
            Dim Res As ParamJB
            Dim I, IVerMin As Integer
            Dim LPosMin, PPJBKN, PAuxJB2 As PointType
            Dim DistMin, DistMinJB As Double

            ' Sentinel value. If the source has no triangles, segments or points, IVerMin stays 0,
            ' and the element at index 0 supplies the unit vectors.
            DistMin = 1.0E+20
            LPosMin = New PointType()
            PPJBKN = New PointType()
            PAuxJB2 = New PointType()
            Dim vers As Geometry.Triangulo = New Geometry.Triangulo()
            Select Case mvarTipoFuente
                Case TipoSource.areal
                    DistMin = 1.0E+20
                    For I = 1 To Vertices.Nver - 2
                        DistMinJB = TriKN(I).MinDistToSite(P, PPJBKN)
                        If (DistMinJB) < DistMin Then
                            DistMin = DistMinJB
                            IVerMin = I
                            LPosMin.IgualaCon(PPJBKN)
                        End If
                    Next
                    ' Unit vectors are taken only from the winning triangle, after the search is
                    ' complete.
                    vers = TriKN(IVerMin).SacaVectoresUnitarios()
                Case TipoSource.lineal
                    DistMin = 1.0E+20
                    For I = 1 To Vertices.Nver - 1
                        DistMinJB = P.MinDistToSegment(New Geometry.Segmento(TriKN(I).Vertice(1), _
                                        TriKN(I).Vertice(2)), PPJBKN)
                        If (DistMinJB) < DistMin Then
                            DistMin = DistMinJB
                            LPosMin.IgualaCon(PPJBKN)
                            IVerMin = I
                        End If
                    Next
                    vers = TriKN(IVerMin).SacaVectoresSegmento()
                Case TipoSource.Puntual
                    ' Point sources do not update IVerMin, and they return an empty triangle as
                    ' unit vectors.
                    For I = 1 To Vertices.Nver
                        DistMinJB = (P - TriKN(I).Vertice(1)).Magnitud
                        If (DistMinJB) < DistMin Then
                            DistMin = DistMinJB
                            LPosMin.IgualaCon(TriKN(I).Vertice(1))
                        End If
                    Next
                    vers = New Geometry.Triangulo()
            End Select
            ' The nearest point is moved to the site's depth, so ERpi is horizontal.
            PAuxJB2 = New PointType(LPosMin.x, LPosMin.y, P.z)
            Dim ERpi As Double = (PAuxJB2 - P).Magnitud
            ' The disaggregation distance starts at 0 and the weight at 1.
            Res = New ParamJB(vers, LPosMin, ERpi, DistMin, 0, 1)

            Return Res

        End Function

        Private Sub AcomodaTriangulos(ByVal Plan As Short, ByVal xy As Double(,), ByVal ixy3 As Short(,))
            ' xy rows 1..3 hold each vertex's coordinates in the plane's order, and ixy3(k, I) is
            ' the vertex index of corner k of triangle I. Triangles are written to indices 1..Nver
            ' - 2.
            Dim I, jmax As Integer
            Dim vertex1, vertex2, vertex3 As Geometry.PointType

            jmax = Vertices.Nver - 2
            vertex1 = New Geometry.PointType()
            vertex2 = New Geometry.PointType()
            vertex3 = New Geometry.PointType()
            For I = 1 To jmax
                Select Case Plan
                    Case 1
                        vertex1.x = xy(1, ixy3(1, I))
                        vertex1.y = xy(2, ixy3(1, I))
                        vertex1.z = xy(3, ixy3(1, I))
                        vertex2.x = xy(1, ixy3(2, I))
                        vertex2.y = xy(2, ixy3(2, I))
                        vertex2.z = xy(3, ixy3(2, I))
                        vertex3.x = xy(1, ixy3(3, I))
                        vertex3.y = xy(2, ixy3(3, I))
                        vertex3.z = xy(3, ixy3(3, I))
                    ' Plane 2 rows hold (x, z, y) and plane 3 rows hold (y, z, x). These cases put
                    ' each row back on its axis, with the second row negated into z.
                    Case 2
                        vertex1.x = xy(1, ixy3(1, I))
                        vertex1.z = -xy(2, ixy3(1, I))
                        vertex1.y = xy(3, ixy3(1, I))
                        vertex2.x = xy(1, ixy3(2, I))
                        vertex2.z = -xy(2, ixy3(2, I))
                        vertex2.y = xy(3, ixy3(2, I))
                        vertex3.x = xy(1, ixy3(3, I))
                        vertex3.z = -xy(2, ixy3(3, I))
                        vertex3.y = xy(3, ixy3(3, I))
                    Case 3
                        vertex1.y = xy(1, ixy3(1, I))
                        vertex1.z = -xy(2, ixy3(1, I))
                        vertex1.x = xy(3, ixy3(1, I))
                        vertex2.y = xy(1, ixy3(2, I))
                        vertex2.z = -xy(2, ixy3(2, I))
                        vertex2.x = xy(3, ixy3(2, I))
                        vertex3.y = xy(1, ixy3(3, I))
                        vertex3.z = -xy(2, ixy3(3, I))
                        vertex3.x = xy(3, ixy3(3, I))
                End Select

                Tri(I) = Geometry.Triangulo.LlenaConVertices(vertex1, vertex2, vertex3)
            Next
        End Sub


        ''' <summary>
        ''' Returns true if given a thangulation of comvex polygon was made for a coded
        ''' plane. In xy3 all triangles are positively oriented
        ''' </summary>
        ''' <returns>Boolean</returns>
        ''' <remarks></remarks>
        Private Function NumeracionBien() As Boolean

            Dim Area, X0, Y0, Radio, Px, Qx, Py, Qy, Dx, cosa, seno, Dy As Double
            Dim PxR, QxR, DxR, PyR, QyR, DyR As Double
            Dim Det, AnguloP, AnguloQ As Double
            Dim I, Im, Ip, Nv As Integer
            Dim Orden As Boolean

            ' Fewer than three vertices cannot be checked and return False.
            Nv = Vertices.Nver
            If Nv < 3 Then Return False
            Orden = False
            ' Shoelace sum, which is positive for counterclockwise order. Example: the unit square
            ' listed counterclockwise gives 1. Clockwise numbering is rejected.
            Area = 0
            For I = 1 To Vertices.Nver
                Im = I + 1
                If Im > Vertices.Nver Then Im = 1
                Px = Vertices.Vertice(I).x
                Py = Vertices.Vertice(I).y
                Qx = Vertices.Vertice(Im).x
                Qy = Vertices.Vertice(Im).y
                Area = Area + (Qy - Py) * (Qx + Px) / 2
            Next
            If Area < 0 Then Return False

            'Todos los circulos circunscritos
            For I = 1 To Nv
                Im = I + 1
                If Im > Nv Then Im = 1
                Ip = Im + 1
                If Ip > Nv Then Ip = 1
                Circum(Vertices.Vertice(I).x, Vertices.Vertice(I).y, Vertices.Vertice(Im).x, _
                        Vertices.Vertice(Im).y, Vertices.Vertice(Ip).x, Vertices.Vertice(Ip).y, _
                        X0, Y0, Radio)
                ' Triples whose circumradius is not strictly between 0 and 1e14 are skipped.
                If Radio > 0 And Radio < 1.0E+14 Then
                    Px = Vertices.Vertice(I).x - Vertices.Vertice(Im).x
                    Dx = Vertices.Vertice(Ip).x - Vertices.Vertice(Im).x
                    Py = Vertices.Vertice(I).y - Vertices.Vertice(Im).y
                    Dy = Vertices.Vertice(Ip).y - Vertices.Vertice(Im).y
                    ' A negative cross product means the turn at vertex Im is clockwise, against
                    ' the counterclockwise order required above.
                    Det = Px * Dy - Dx * Py
                    If Det < 0 Then     'Si hay cambio de convexidad
                        Px = Vertices.Vertice(I).x - X0
                        Qx = Vertices.Vertice(Im).x - X0
                        Dx = Vertices.Vertice(Ip).x - X0
                        Py = Vertices.Vertice(I).y - Y0
                        Qy = Vertices.Vertice(Im).y - Y0
                        Dy = Vertices.Vertice(Ip).y - Y0

                        AnguloP = Crisis.Math.Math.Atn2(Px, Py)
                        seno = System.Math.Sin(AnguloP)
                        cosa = System.Math.Cos(AnguloP)
                        ' Rotates the three offsets by the angle of P, so the angles compared
                        ' below are measured from P.
                        PxR = cosa * Px + seno * Py
                        QxR = cosa * Qx + seno * Qy
                        DxR = cosa * Dx + seno * Dy
                        PyR = -seno * Px + cosa * Py
                        QyR = -seno * Qx + cosa * Qy
                        DyR = -seno * Dx + cosa * Dy

                        AnguloP = Crisis.Math.Math.Atn2(QxR, QyR)
                        AnguloQ = Crisis.Math.Math.Atn2(DxR, DyR)
                        ' A single failing triple rejects the whole numbering.
                        If AnguloP < AnguloQ Then ' la convexidad no cambia mas de una vez
                            Orden = True
                        Else
                            Return False
                        End If
                    End If
                End If
            Next
            Return Orden
        End Function


        'Determina si la region puede desarrollarse en el plano especificado
        Private Function SePuedeEnPlano(ByRef IPLANO As Short) As Boolean

            ' Projects the vertices onto plane IPLANO (1: x, y; 2: x, -z; 3: y, -z) and checks
            ' every consecutive triple. Zero-length edges reject the plane, and collinear triples
            ' must keep advancing along their line.
            Dim ncntr, mI, mJ As Integer
            Dim TempReg As RegionSismo
            Dim X As Double
            Dim Y As Double

            'Regresa un valor que indica si es posible desarrollar la region sismica en
            'el plano especificado. Si el valor es falso, significa que no hay manera
            'de que los vertices esten contenidos en el plano propuesto. SI ES VERDADERO,
            'NO GARANTIZA QUE LOS VERTICES ESTEN OPTIMAMENTE NUMERADOS.

            Dim vert1, vert2 As Double
            Dim cosa, cosb As Double
            Dim Cosg, SenoG, Dz, Px, Py, Pz, Qx, Qy, Qz, Dx, Dy, Lp As Double

            SePuedeEnPlano = False

            ' Works on a copy, so this region's vertices are never changed by the projection.
            TempReg = New RegionSismo(Vertices.Nver, Npolate)
            TempReg.Iguala(Me)

            'Convierte las coordenadas de la base en las coordenadas del plano propuesto
            For ncntr = 1 To Vertices.Nver
                Select Case IPLANO
                    Case 1 'Como esta definido
                        X = TempReg.Vertices.Vertice(ncntr).x
                        Y = TempReg.Vertices.Vertice(ncntr).y
                    Case 2 'Lo pasamos al plano ZEste
                        X = TempReg.Vertices.Vertice(ncntr).x
                        Y = -TempReg.Vertices.Vertice(ncntr).z
                    Case 3 'Lo pasamos al plano Norte-Z
                        X = TempReg.Vertices.Vertice(ncntr).y
                        Y = -TempReg.Vertices.Vertice(ncntr).z
                End Select
                TempReg.Vertices.AddVertice(ncntr, New PointType(X, Y, 0))
            Next

            'Primera revision de orden inferior. Determina si la region es estrictamente convexa

            For ncntr = 1 To TempReg.Vertices.Nver

                mI = ncntr + 1
                If mI > TempReg.Vertices.Nver Then mI = 1
                mJ = mI + 1
                If mJ > TempReg.Vertices.Nver Then mJ = 1

                Px = TempReg.Vertices.Vertice(ncntr).x - TempReg.Vertices.Vertice(mI).x
                Py = TempReg.Vertices.Vertice(ncntr).y - TempReg.Vertices.Vertice(mI).y
                Pz = TempReg.Vertices.Vertice(ncntr).z - TempReg.Vertices.Vertice(mI).z
                vert1 = System.Math.Sqrt(Px ^ 2 + Py ^ 2 + Pz ^ 2)

                Qx = TempReg.Vertices.Vertice(mJ).x - TempReg.Vertices.Vertice(mI).x
                Qy = TempReg.Vertices.Vertice(mJ).y - TempReg.Vertices.Vertice(mI).y
                Qz = TempReg.Vertices.Vertice(mJ).z - TempReg.Vertices.Vertice(mI).z
                vert2 = System.Math.Sqrt(Qx ^ 2 + Qy ^ 2 + Qz ^ 2)

                ' A repeated consecutive vertex gives a zero-length edge and rejects the plane.
                If vert2 = 0 Or vert1 = 0 Then
                    SePuedeEnPlano = False
                    Exit Function
                End If

                'Producto vectorial de los dos lados
                Cosg = Py * Qz - Qy * Pz
                SenoG = -(Px * Qz - Qx * Pz)
                Dz = Px * Qy - Qx * Py

                'Escala los vectores (Son los extremos de los vectores unitarios)
                Lp = System.Math.Sqrt(Cosg ^ 2 + SenoG ^ 2 + Dz ^ 2)
                If Lp = 0 Then 'Todos los vectores estan alineados. Caso degenerado
                    Px = TempReg.Vertices.Vertice(mI).x - TempReg.Vertices.Vertice(ncntr).x
                    Py = TempReg.Vertices.Vertice(mI).y - TempReg.Vertices.Vertice(ncntr).y
                    Dx = TempReg.Vertices.Vertice(mJ).x - TempReg.Vertices.Vertice(ncntr).x
                    Dy = TempReg.Vertices.Vertice(mJ).y - TempReg.Vertices.Vertice(ncntr).y
                    vert1 = System.Math.Sqrt(Px * Px + Py * Py)
                    vert2 = System.Math.Sqrt(Dx * Dx + Dy * Dy)
                    cosa = Crisis.Math.Math.Atn2(Px, Py)
                    cosb = Crisis.Math.Math.Atn2(Dx, Dy)
                    ' For collinear vertices, both offsets from vertex ncntr must point the same
                    ' way.
                    If cosa <> cosb Then SePuedeEnPlano = False : Exit Function
                    ' The third vertex must also lie farther than the second, so the vertex path
                    ' does not turn back on itself.
                    If vert2 <= vert1 Then SePuedeEnPlano = False : Exit Function
                Else
                    Cosg = Cosg / Lp
                    SenoG = SenoG / Lp
                    Dz = Dz / Lp
                    If System.Math.Abs(Dz) < 0.00001 Then SePuedeEnPlano = False : Exit Function
                End If
            Next

            'Regresa verdadero si la region puede situarse en el plano propuesto
            Return True

        End Function

        'Devuelve true si hubo triangulacion y el plano en el que se pudo determinar.
        'False y cero en otro caso
        Private Function TriangulacionOld(ByRef Plan As Short, ByRef Orden(,) As Boolean) As Boolean
            ' Tries planes 1, 2 and 3 in that order. It triangulates in the first plane where both
            ' the projection and the numbering checks pass. Orden(p, 1) records projection
            ' feasibility and Orden(p, 2) records the numbering check, so the caller must
            ' dimension Orden to at least (3, 2).
            Dim nt0 As Integer
            Dim NV, MaxVert As Short
            Dim xyt As Double(,)
            Dim ixy3 As Short(,)
            Dim Avert As Short()
            Dim Temp As RegionSismo

            ' The work arrays are 1-based over the vertices.
            MaxVert = CShort(Vertices.Nver)
            ReDim xyt(3, MaxVert)
            ReDim ixy3(3, MaxVert)
            ReDim Avert(MaxVert)

            Temp = New RegionSismo(MaxVert, Npolate)
            Temp.Iguala(Me)

            ' Plan stays 0 unless some plane succeeds.
            Plan = 0
            If Me.SePuedeEnPlano(1S) Then
                Orden(1, 1) = True
                For NV = 1 To MaxVert
                    xyt(1, NV) = Vertices.Vertice(NV).x
                    xyt(2, NV) = Vertices.Vertice(NV).y
                    xyt(3, NV) = Vertices.Vertice(NV).z
                    Avert(NV) = NV
                Next

                ' For plane 1, Temp still holds an unmodified copy, and NumeracionBien reads only
                ' its x and y.
                If Temp.NumeracionBien Then
                    Deldivide(MaxVert, Avert, xyt, nt0, ixy3)
                    TriangulacionOld = True

                    Orden(1, 2) = True
                    Plan = 1
                    ' Maps the triangles from the plane's coordinate order back onto x, y and z.
                    AcomodaTriangulos(Plan, xyt, ixy3)
                    Exit Function
                Else
                    Orden(1, 2) = False
                End If
            End If

            If Me.SePuedeEnPlano(2S) Then
                Orden(2, 1) = True
                For NV = 1 To MaxVert
                    xyt(1, NV) = Vertices.Vertice(NV).x
                    xyt(2, NV) = Vertices.Vertice(NV).z
                    xyt(3, NV) = Vertices.Vertice(NV).y
                    ' Temp's vertices are rewritten with swapped axes so NumeracionBien sees this
                    ' plane's coordinates. Temp is not reset between planes.
                    Temp.Vertices.AddVertice(NV, New PointType(Vertices.Vertice(NV).x, Vertices.Vertice(NV).z, Vertices.Vertice(NV).y))
                    Avert(NV) = NV
                Next
                If Temp.NumeracionBien Then

                    Deldivide(MaxVert, Avert, xyt, nt0, ixy3)
                    TriangulacionOld = True

                    Orden(2, 2) = True
                    Plan = 2
                    AcomodaTriangulos(Plan, xyt, ixy3)
                    Exit Function
                Else
                    Orden(2, 2) = False
                End If
            End If

            If Me.SePuedeEnPlano(3S) Then
                Orden(3, 1) = True
                For NV = 1 To MaxVert
                    xyt(1, NV) = Vertices.Vertice(NV).y
                    xyt(2, NV) = Vertices.Vertice(NV).z
                    xyt(3, NV) = Vertices.Vertice(NV).x
                    Temp.Vertices.AddVertice(NV, New PointType(Vertices.Vertice(NV).y, Vertices.Vertice(NV).z, Vertices.Vertice(NV).x))
                    Avert(NV) = NV
                Next
                If Temp.NumeracionBien Then

                    Deldivide(MaxVert, Avert, xyt, nt0, ixy3)
                    TriangulacionOld = True

                    Orden(3, 2) = True
                    Plan = 3
                    AcomodaTriangulos(Plan, xyt, ixy3)
                    Exit Function
                Else
                    Orden(3, 2) = False
                End If
            End If

            ' No plane passed both checks.
            TriangulacionOld = False
            Plan = 0
        End Function

        ''' <summary>
        ''' Returns the preferred model in a preferred model array for the trace of an
        ''' active point or line attached to polygonal regions
        ''' </summary>
        ''' <param name="SitioActual">PointType corresponding to the location of the site</param>
        ''' <returns>Integer</returns>
        ''' <remarks>If the site is not inside any of the polygons, the model of the
        ''' first element is returned</remarks>
        Public Function GetPreferredModel(ByVal SitioActual As PointType) As Integer
            Dim I As Integer
            ' A negative result falls back to Imo(0); any other result is used directly as the
            ' index into Imo.
            I = Geometry.Poligono.InsideArrayOfPolygons(SitioActual, PolAte, False)
            If I >= 0 Then
                Return Imo(I)
            Else
                Return Imo(0)
            End If
        End Function

        ''' <summary>
        ''' Returns the hazard computed with spatial attenuation from the source at a given site
        ''' </summary>
        ''' <param name="SitioActualKN">PointType corresponding to the location of the site</param>
        ''' <param name="Ord">Array with the spectral ordinates at which the hazard will be computed. </param>
        ''' <param name="ModAt">Motion model object required to compute the ground motion parameters</param>
        ''' <param name="Epis">Set of foci considered</param>
        ''' <param name="Neps">Number of epistemic branches</param>
        ''' <param name="MallaDes">Grid used for the disaggregation</param>
        ''' <param name="FileEps">1 if the epsilon results are required</param>
        ''' <param name="FileDes">1 if the disaggregation is required</param>
        ''' <returns>HazardResults structure with the resulting curves, independent of the return periods</returns>
        ''' <remarks></remarks>
        Public Function GetPoissonRates(ByVal SitioActualKN As PointType, _
                        ByVal Ord() As Ordenadas, ByVal ModAt As ModeloAtenuacion, _
                        ByVal Epis As SubRecursiva, ByVal Neps As Integer, _
                        ByVal MallaDes As MallaCalculo, ByVal FileEps As Short, ByVal FileDes As Short) As HazardResults

            ' Acudv column 0 accumulates the untruncated exceedance integral, and columns 1..Neps
            ' the epsilon-truncated ones. Acu accumulates the squared-probability integral used
            ' for AnuVar. Both are in units of Lambda0 until they are scaled at the end.
            Dim Acudv(Ordenadas.NA, Neps) As Double
            Dim Acu(Ordenadas.NA) As Double

            Dim prof, DelmU, DelemU, Pyg1, DPyg1, a, b As Double
            Dim IM1, IM, Ikk, Ieps, Ifoco, Jdes, Id, Ir, NFocos As Integer
            Dim Lati, Lats, Rdes, LamEps, Ylogy, mi, anuex, anuV As Double
            Dim Rate As HazardResults
            Dim Ndes As Integer
            Dim sigmau As Double

            NFocos = Epis.NumFocos

            Dim DlogY(HazardModel.NM) As Double
            Dim PMY(HazardModel.NM) As VariableAleatoria
            Dim W(HazardModel.NM) As Double
            Dim Mvec(HazardModel.NM) As Double
            Dim Pygeps(HazardModel.NM, Neps) As Double

            ' Ord is used from index 1, so UBound gives the number of spectral ordinates, and Ndes
            ' is also the period dimension of Rate.
            Ndes = UBound(Ord)
            ' Desagrega is sized from the disaggregation grid: Nla magnitude bins by Nlo distance
            ' bins. HazardModel.NmDes - 1 must not exceed Nla, and HazardModel.NrDes must not
            ' exceed Nlo, or the accumulation below goes out of range.
            Rate = New HazardResults(Ordenadas.NA, Ndes, Neps, MallaDes.Nla, MallaDes.Nlo)

            ' The integrals are conditional on an event occurring. They are multiplied by Lambda0
            ' only after all loops, once for AnuEsp and twice for AnuVar.
            LamEps = DatPoiss.Lambda0
            Dim m0 As Double = DatPoiss.M0
            For Ikk = 1 To Ndes 'Para cada periodo
                For Ifoco = 1 To NFocos 'Para cada uno de los focos
                    prof = Epis.Focos(Ifoco).SacaProf(SitioActualKN)
                    For IM1 = 1 To Nbeta ' Para cada uno de los exponentes Beta
                        For IM = 1 To Me.NumMu 'Para cada uno de los
                            'puntos en que se concentra la masa de Mu truncada 
                            DelmU = (Mu(IM).Value - m0) / (HazardModel.NM - 1)
                            DelemU = Beta(IM1).Value / (System.Math.Exp(-Beta(IM1).Value * m0) - System.Math.Exp(-Beta(IM1).Value * Mu(IM).Value))
                            For Id = 1 To HazardModel.NM 'Para cada intervalo de magnitud
                                mi = m0 + (Id - 1) * DelmU
                                ' Passing the run's DIST_DES as the disaggregation type makes this
                                ' foco store that distance as DistDesagrega, which is what the
                                ' distance binning below reads.
                                DlogY(Id) = Epis.Focos(Ifoco).SacaRDCalaca(TipoFuente, Rrup_K1, Rrup_K2, ModAt.TipoDis, SitioActualKN, mi, HazardModel.DIST_DES)
                                ' The intensity distribution depends on magnitude but not on the
                                ' intensity level, so it is built once per magnitude and reused
                                ' for every Ir.
                                PMY(Id) = ModAt.Calaca(Ord(Ikk).T, mi, DlogY(Id), prof)
                            Next Id
                            For Ir = 1 To Ordenadas.NA
                                Ylogy = Ord(Ikk).IntensityLevel(Ir)
                                For Id = 1 To HazardModel.NM
                                    mi = m0 + (Id - 1) * DelmU
                                    Pyg1 = Crisis.Math.Math.PM(mi, m0, Beta(IM1).Value, Mu(IM).Value)
                                    DPyg1 = PMY(Id).ProbEx(Ylogy)

                                    ' Integrand over magnitude: the probability of exceeding Ylogy
                                    ' times the magnitude term from PM for this beta and Mu
                                    ' branch.
                                    W(Id) = DPyg1 * Pyg1

                                    ' Same integrand with the exceedance probability squared. It
                                    ' feeds the Acu/AnuVar accumulation only.
                                    Mvec(Id) = W(Id) * DPyg1

                                    If FileEps = 1 Then
                                        For Ieps = 1 To Neps
                                            ' Truncation level in dispersions for each epsilon
                                            ' branch. Neps = 3 gives 1.0, 1.5 and 2.0.
                                            sigmau = 1 + (Ieps - 1) * 0.5
                                            ' A copy of the distribution is cut at Central *
                                            ' exp(sigmau * Dispersion) before ProbEx is asked
                                            ' again, so each Pygeps column uses its own upper
                                            ' bound and PMY(Id) stays untruncated.
                                            Dim PMYeps As VariableAleatoria = PMY(Id)
                                            PMYeps.Truncada = True
                                            PMYeps.Xmin = 0
                                            PMYeps.Xmax = PMYeps.Central * System.Math.Exp(sigmau * PMYeps.Dispersion)
                                            DPyg1 = PMYeps.ProbEx(Ylogy)
                                            Pygeps(Id, Ieps) = DPyg1 * Pyg1
                                        Next
                                    End If

                                Next Id

                                ' Simpson integration over NM magnitudes spaced DelmU, starting at
                                ' m0.
                                anuex = Crisis.Math.Math.SimpsonTercioVector(W, HazardModel.NM, DelmU)
                                anuV = Crisis.Math.Math.SimpsonTercioVector(Mvec, HazardModel.NM, DelmU)
                                ' Each branch adds in proportion to the product of its beta
                                ' weight, Mu weight and foco weight. If each set of weights sums
                                ' to 1, the total stays a weighted mean.
                                Acudv(Ir, 0) = Acudv(Ir, 0) + anuex * Beta(IM1).Weight * Mu(IM).Weight * Epis.Focos(Ifoco).Peso
                                Acu(Ir) = Acu(Ir) + anuV * Beta(IM1).Weight * Mu(IM).Weight * Epis.Focos(Ifoco).Peso

                                'Tasas anuales para cada percentil
                                If FileEps = 1 Then
                                    For Ieps = 1 To Neps
                                        anuex = Crisis.Math.Math.SimpsonTercioMatriz(Pygeps, Ieps, HazardModel.NM, DelmU)
                                        anuV = Crisis.Math.Math.SimpsonTercioVector(Mvec, HazardModel.NM, DelmU)
                                        Acudv(Ir, Ieps) = Acudv(Ir, Ieps) + anuex * Beta(IM1).Weight * Mu(IM).Weight * Epis.Focos(Ifoco).Peso
                                    Next
                                End If

                                If FileDes = 1 Then
                                    ' Distance bin from the foco's disaggregation distance, using
                                    ' the grid's Loi and Dlo as the origin and step of the
                                    ' distance axis. Example: Loi = 0, Dlo = 20 and a distance of
                                    ' 45 give Int(2.25) + 1 = 3. The result is clamped to
                                    ' 1..NrDes, so out-of-range distances fall into the edge bins.
                                    Jdes = CInt(Int((Epis.Focos(Ifoco).DistDesagrega - MallaDes.Loi) / MallaDes.Dlo) + 1.0#)
                                    If Jdes > HazardModel.NrDes Then Jdes = HazardModel.NrDes
                                    If Jdes < 1 Then Jdes = 1
                                    a = Beta(IM1).Weight * Mu(IM).Weight * Epis.Focos(Ifoco).Peso
                                    ' Unlike Acudv, the disaggregation term already includes
                                    ' Lambda0 here, so Desagrega holds annual rates as soon as it
                                    ' is filled.
                                    b = a * LamEps 'Suma sobre los mag
                                    ' The latitude axis of the disaggregation grid supplies the
                                    ' magnitude bin edges: bin Idb spans Latitud(Idb) to
                                    ' Latitud(Idb + 1).
                                    For Idb As Integer = 1 To HazardModel.NmDes - 1
                                        Lati = MallaDes.Latitud(Idb)
                                        Lats = MallaDes.Latitud(Idb + 1)
                                        ' The last bin's upper edge is raised to the largest
                                        ' integrated magnitude, m0 + (NM - 1) * DelmU, so
                                        ' magnitudes above the grid's last edge still land in a
                                        ' bin.
                                        If Idb = HazardModel.NmDes - 1 Then
                                            mi = m0 + (HazardModel.NM - 1) * DelmU
                                            If Lats < mi Then Lats = mi
                                        End If
                                        Rdes = Crisis.Math.Math.CalContriV(Lati, Lats, W, m0, DelmU, HazardModel.NM)
                                        ' Negative contributions from CalContriV are dropped
                                        ' rather than subtracted from the bin.
                                        Rate.Desagrega(Ikk, Idb, Jdes, Ir) += System.Math.Max(0, Rdes) * b
                                    Next Idb
                                End If 'Fin de desagrega

                            Next Ir 'Siguiente amplitud espectral
                        Next 'Del rango de Mu
                    Next 'Del rango de beta
                Next 'De numero de focos

                ' Results are indexed by intensity level, period and epsilon column. Column 0 is
                ' the untruncated rate.
                For Ir = 1 To Ordenadas.NA
                    For dd As Integer = 0 To Neps
                        Rate.AnuEsp(Ir, Ikk, dd) = Acudv(Ir, dd) * LamEps
                    Next dd 'Para cada epsilon
                    Rate.AnuVar(Ir, Ikk) = Acu(Ir) * LamEps * LamEps
                Next Ir
            Next Ikk

            Return Rate
        End Function


        ''' <summary>
        ''' Draws the site source if its triangulation is ok
        ''' </summary>
        ''' <param name="Pictured">Picture Box where the graph must be drawn</param>
        ''' <param name="G_Pictured">GRAPH_MOS system used to draw</param>
        ''' <param name="Plan">Integer indicating what coordinate is the vertical (0=unspecified, 1=XY, 2=XZ, 3=YZ)</param>
        ''' <param name="Lcolor">Color in which the boundary must be drawn</param>
        ''' <remarks>If the triangulation is impossible, it displays the list of triangles
        ''' that are inverted</remarks>
        Public Sub DibujoTriangulación(ByRef Pictured As PictureBox, G_Pictured As GRAPH_MOS, ByVal Plan As Short, ByRef Lcolor As Color)
            Dim ListaMalos As ArrayList
            Dim I As Integer
            Dim Xaux(), Yaux() As Double
            Dim Lcolor1 As Color

            ' Only areal sources have a triangulation to draw.
            If mvarTipoFuente <> TipoSource.areal Then Exit Sub
            ' Re-triangulates on every draw, which also refreshes TriKN and the area.
            ListaMalos = Triangula()

            If ListaMalos.Count <= 0 Then
                ReDim Xaux(3)
                ReDim Yaux(3)
                Lcolor1 = New Color()
                Dim aux As Geometry.Triangulo
                For I = 1 To Vertices.Nver - 2
                    Select Case Plan
                        Case 1
                            Xaux(1) = Tri(I).Vertice(1).x
                            Xaux(2) = Tri(I).Vertice(2).x
                            Xaux(3) = Tri(I).Vertice(3).x
                            Yaux(1) = Tri(I).Vertice(1).y
                            Yaux(2) = Tri(I).Vertice(2).y
                            Yaux(3) = Tri(I).Vertice(3).y
                        Case 2
                            Xaux(1) = Tri(I).Vertice(1).x
                            Xaux(2) = Tri(I).Vertice(2).x
                            Xaux(3) = Tri(I).Vertice(3).x
                            Yaux(1) = -Tri(I).Vertice(1).z
                            Yaux(2) = -Tri(I).Vertice(2).z
                            Yaux(3) = -Tri(I).Vertice(3).z
                        Case 3
                            Xaux(1) = Tri(I).Vertice(1).y
                            Xaux(2) = Tri(I).Vertice(2).y
                            Xaux(3) = Tri(I).Vertice(3).y
                            Yaux(1) = -Tri(I).Vertice(1).z
                            Yaux(2) = -Tri(I).Vertice(2).z
                            Yaux(3) = -Tri(I).Vertice(3).z
                    End Select
                    aux = Tri(I).KiloNormalizaTriangulo(Tri(I).Vertice(1))
                    ' Triangles that IsSlender flags with parameter 15 are drawn in a separate
                    ' colour.
                    If aux.IsSlender(15) Then Lcolor1 = Color.DarkOliveGreen Else Lcolor1 = Lcolor
                    G_Pictured.PolyArreglo(Pictured, Xaux, Yaux, 3, Lcolor1, Color.Black, _
                            1S, False, False)
                Next
            Else
                'Desplegamos el numero de triangulos malos
                If Plan = 1 Then
                    ' Failures are reported only when drawing in plane 1; other planes show
                    ' nothing.
                    Dim str As String
                    str = "Impossible to triangulate source " & NombreReg & vbCrLf
                    For I = 1 To ListaMalos.Count
                        str = str & ListaMalos.Item(I - 1).ToString() & vbCrLf
                    Next I
                    MsgBox(str, MsgBoxStyle.Exclamation, "Error")
                End If ' Si es el plano propuesto, mostramos los triangulos peliagudos
            End If
        End Sub

        ''' <summary>
        ''' Draws the site source region
        ''' </summary>
        ''' <param name="Caja">Picture box where the region must be displayed</param>
        ''' <param name="G_Caja">GRAPH_MOS system associated to the picture box</param>
        ''' <param name="PLANO">Integer indicating what coordinate is the vertical (0=unspecified, 1=XY, 2=XZ, 3=YZ)</param>
        ''' <param name="PintoCirculos">Boolean. If true, draws circles around the first and SECOND VERTICES</param>
        ''' <param name="IndTriang">Boolean. If true, draws triangulation if possible</param>
        ''' <param name="Ncolor">Default color of the region</param>
        ''' <param name="FuenteActiva">Color for circles around the first vertix of an active region</param>
        ''' <param name="Fuente">Color for circles around the second vertix of a region</param>
        ''' <remarks>The site specific regions are located in planes normal to the surface. The surface
        ''' location must be in the local coordinate system</remarks>
        Public Sub DibujaRegion(ByRef Caja As PictureBox, ByRef G_Caja As GRAPH_MOS, ByRef PLANO As Short, _
                        ByVal PintoCirculos As Boolean, ByVal IndTriang As Boolean, ByRef Ncolor As Color, _
                        ByVal FuenteActiva As Color, ByVal Fuente As Color)
            Dim I As Integer
            Dim xpla(), ypla() As Double
            Dim yporwta As Double
            Dim nvboc As Integer

            nvboc = Vertices.Nver
            ' An empty region draws nothing. With any PLANO other than 1 to 3, all coordinates
            ' stay 0.
            If nvboc = 0 Then Exit Sub

            ReDim xpla(nvboc)
            ReDim ypla(nvboc)
            yporwta = 0.005
            Select Case PLANO
                Case 1
                    For I = 1 To nvboc
                        xpla(I) = Vertices.Vertice(I).x
                        ypla(I) = Vertices.Vertice(I).y
                    Next
                Case 2
                    For I = 1 To nvboc
                        xpla(I) = Vertices.Vertice(I).x
                        ypla(I) = -Vertices.Vertice(I).z
                    Next
                Case 3
                    For I = 1 To nvboc
                        xpla(I) = Vertices.Vertice(I).y
                        ypla(I) = -Vertices.Vertice(I).z
                    Next
            End Select

            Select Case mvarTipoFuente
                Case TipoSource.areal
                    G_Caja.PolyArreglo(Caja, xpla, ypla, nvboc, Ncolor, Ncolor, 1S, Not mvarActiva, True)
                    If PintoCirculos Then
                        ' The first and second vertices are marked in different colours, which
                        ' together show the numbering direction.
                        G_Caja.CirculoMOS(Caja, xpla(1), ypla(1), FuenteActiva, 6) ' para un punto
                        G_Caja.CirculoMOS(Caja, xpla(2), ypla(2), Fuente, 6) ' para un punto
                    End If
                    If IndTriang Then
                        DibujoTriangulación(Caja, G_Caja, PLANO, Ncolor)
                    End If
                Case TipoSource.lineal
                    G_Caja.PolyLineaMOS(Caja, xpla, ypla, nvboc, Ncolor, 1S)
                    If PintoCirculos Then G_Caja.CirculoMOS(Caja, xpla(1), ypla(1), FuenteActiva, 6) ' para un punto
                Case TipoSource.Puntual
                    For I = 1 To nvboc
                        G_Caja.CirculoMOS(Caja, xpla(I), ypla(I), Ncolor, 3)
                    Next
            End Select

        End Sub


        ''' <summary>
        ''' Computa las concentraciones de los exponentes beta
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SacaConcentracionesBeta()
            Dim alfa0, ERC, alfa1 As Double
            Dim NB As Integer = 2

            ' cBeta is treated as the coefficient of variation of beta. At 0.1 or below, beta is
            ' taken as the single value EBeta with weight 1.
            If DatPoiss.cBeta <= 0.1 Then
                ReDim mvarBeta(1)
                mvarBeta(1).Value = DatPoiss.EBeta
                mvarBeta(1).Weight = 1
            Else
                ERC = DatPoiss.cBeta
                'Para una ditribucion beta, el coeficiente de variacion es 1/alfa
                ReDim mvarBeta(NB)
                'Calculamos los parámetros alfa1 y alfa0 que definen la beta
                alfa1 = 1 / ERC / ERC
                ' Example: cBeta = 0.5 gives alfa1 = 4, and with EBeta = 2 that gives alfa0 = 2.
                alfa0 = alfa1 / DatPoiss.EBeta
                ' LAGUER's result replaces the array dimensioned just above, so the concentration
                ' count is whatever it returns.
                mvarBeta = Crisis.Math.Math.LAGUER(NB, alfa1, alfa0)
            End If

        End Sub

        ''' <summary>
        ''' Computa las concentraciones de masa sobre los Mu
        ''' </summary>
        ''' <param name="MMinDes"></param>
        ''' <param name="MMaxDes"></param>
        ''' <remarks></remarks>
        Public Sub SacaConcentracionesMu(ByVal MMinDes As Double, ByVal MMaxDes As Double)
            ' Replaces mvarMu with up to ten weighted magnitudes spread around Emu. Nodes below
            ' M1, above M2 or below M0 get zero weight, and the remaining weights are rescaled to
            ' sum to 1. The kept concentrations occupy indices 1..NumMu.
            Dim i, Ii, [If] As Integer
            Dim Emu, Sum, M1, M2, sm As Double
            Dim F, G As Double()
            ' Node offsets in units of sMu, with matching weights. Both tables are symmetric, and
            ' element 0 is a placeholder so the loops can run 1..10.
            Dim X As Double() = {0, -4.859, -3.581, -2.484, -1.466, -0.4849, 0.4849, 1.466, 2.484, 3.581, 4.859}
            Dim Y As Double() = {0, 0.000004311, 0.0007581, 0.01911, 0.1355, 0.3446, 0.3446, 0.1355, 0.01911, 0.0007581, 0.000004311}

            ' With no spread, or with M1 equal to M2, the whole mass sits at Emu with weight 1.
            If DatPoiss.M1 = DatPoiss.M2 Or DatPoiss.sMu = 0 Then
                ReDim mvarMu(1)
                mvarMu(1).Weight = 1
                mvarMu(1).Value = DatPoiss.Emu
                Exit Sub
            End If

            F = New Double(10) {}
            G = New Double(10) {}

            Emu = DatPoiss.Emu
            sm = DatPoiss.sMu

            M1 = DatPoiss.M1
            M2 = DatPoiss.M2

            Sum = 0

            For Ii = 1 To 10
                ' Example: Emu = 7.5 and sMu = 0.2 put the node at -0.4849 on about 7.403 and the
                ' node at 4.859 on about 8.472.
                F(Ii) = X(Ii) * sm + Emu
                If F(Ii) < M1 Or F(Ii) > M2 Or F(Ii) < DatPoiss.M0 Then G(Ii) = 0 Else G(Ii) = Y(Ii)
                Sum = Sum + G(Ii)
            Next

            For Ii = 1 To 10
                ' If every node was excluded, Sum is 0 and the weights become NaN, so none of them
                ' passes the > 0 tests below.
                G(Ii) = G(Ii) / Sum
            Next

            ' Finds the first and last nodes with weight. The kept run is contiguous between them,
            ' including any zero-weight nodes inside it.
            For Ii = 1 To 10
                If G(Ii) > 0 Then
                    i = Ii
                    Exit For
                End If
            Next

            For Ii = 10 To 1 Step -1
                If G(Ii) > 0 Then
                    [If] = Ii
                    Exit For
                End If
            Next

            ' Example: if nodes 3 through 8 carry weight, six concentrations are kept, and
            ' mvarMu(1) takes node 3.
            ReDim mvarMu([If] - i + 1)
            If DatPoiss.M0 < MMinDes Then MMinDes = DatPoiss.M0

            For Ii = 1 To NumMu
                mvarMu(Ii).Value = F(Ii + i - 1)
                mvarMu(Ii).Weight = G(Ii + i - 1)
                If mvarMu(Ii).Value > MMaxDes Then MMaxDes = mvarMu(Ii).Value
            Next
        End Sub

        ''' <summary>
        ''' Return the annual "rate" of earthquakes 
        ''' magnitudes within a given range
        ''' </summary>
        ''' <param name="m1">Minimum magnitude</param>
        ''' <param name="m2">Maximum magnitude</param>
        ''' <returns>Double: Annual rate of earthquake ocurruence</returns>
        ''' <remarks>The value returned is simply the difference between the incremental magnitude 
        ''' frequency relationship. if the associated seismicity is of the Gutemberg-Richter ype.
        ''' If the seismicity model is characteristic, a relative inensity is returned.</remarks>
        Public Function GetPoissonLambda(ByVal m1 As Double, ByVal m2 As Double) As Double
            ' Rate of events between m1 and m2 as a difference of cumulative rates. Any Model
            ' other than the two handled returns 0.
            Select Case Model
                Case TipoProceso.nepoisson
                    GetPoissonLambda = DatPoiss.Lambda(m1) - DatPoiss.Lambda(m2)
                Case TipoProceso.caracteristico
                    GetPoissonLambda = DatCarac.Lambda(m1) - DatCarac.Lambda(m2)
            End Select
        End Function

        ''' <summary>
        ''' Returns the shape record appropriate for the area, line or point source,
        ''' according to the type of fault
        ''' </summary>
        ''' <remarks>Since Crisis only considers polygonal areal sources, the record of the line
        ''' is not closed and has no area. The record for polygonal sources must be CLOSED.</remarks>
        Public Function GetShapeRecord() As ShapeRecord

            Select Case TipoFuente
                Case TipoSource.areal
                    GetShapeRecord = New ShapeRecord(shptype.PolygonZ)
                Case TipoSource.lineal
                    GetShapeRecord = New ShapeRecord(shptype.PolyLineZ)
                Case TipoSource.Puntual
                    GetShapeRecord = New ShapeRecord(shptype.PointZ)
                ' Unknown source types are exported as polygons.
                Case Else
                    GetShapeRecord = New ShapeRecord(shptype.PolygonZ)
            End Select

            'Add points associated with each point of the region
            For I As Integer = 1 To Vertices.Nver
                ' Vertices are written in stored order; no closing point is appended here.
                GetShapeRecord.AddPoint(Vertices.Vertice(I), 0)
            Next

        End Function

        ''' <summary>
        ''' Returns the DBF record appropriate for source 
        ''' </summary>
        ''' <param name="index">Integer indicating the position of the source in the list</param>
        ''' <remarks></remarks>
        Public Function GetDBFRecord(ByVal index As Integer) As DBFRecord

            ' Nine fields: index, name, rate, beta, threshold, maximum magnitude, rate density,
            ' density of magnitude 6 exceedances, and area.
            Dim m As New DBFRecord(True, 9)
            m.Valor(1) = index
            ' Names are cut to 25 characters.
            If NombreReg.Length > 25 Then
                m.Valor(2) = NombreReg.Substring(0, 25)
            Else
                m.Valor(2) = NombreReg
            End If
            ' Read once, because each read of Area recomputes it.
            Dim Area As Double = Me.Area
            Select Case Me.Model
                Case TipoProceso.nepoisson
                    m.Valor(3) = DatPoiss.Lambda0
                    m.Valor(4) = DatPoiss.EBeta
                    m.Valor(5) = DatPoiss.M0
                    m.Valor(6) = DatPoiss.Emu
                    ' Division by Area in Double arithmetic; a zero area gives infinity or NaN
                    ' instead of an exception.
                    m.Valor(7) = DatPoiss.Lambda0 / Area
                    m.Valor(8) = DatPoiss.Lambda(6.0) / Area
                Case TipoProceso.caracteristico
                    ' For characteristic sources, the reciprocal of EMt stands in as the rate, and
                    ' beta is written as 0.
                    m.Valor(3) = 1 / DatCarac.EMt
                    m.Valor(4) = 0
                    m.Valor(5) = DatCarac.M0
                    m.Valor(6) = DatCarac.Mu
                    m.Valor(7) = 1 / DatCarac.EMt / Area
                    m.Valor(8) = DatCarac.Lambda(6) / Area
            End Select
            m.Valor(9) = Area


            Return m
        End Function

    End Class

    ''' <summary>
    ''' Class defining the rectangular Grid of sites 
    ''' </summary>
    <CLSCompliant(True)> Public Class MallaCalculo

        Private mvarTipoSites As TipoSitios = TipoSitios.malla
        Private mvarLoi As Double = 0
        Private mvarLai As Double = 0
        Private mvarNla As Short = 1
        Private mvarNlo As Short = 1
        Private mvarDla As Double = 0
        Private mvarDlo As Double = 0
        Private mvarSiteList As Lista = New Lista()
        ''' <summary>
        ''' Element 0 is a placeholder; polygons live at 1..NPolGrid.
        ''' </summary>
        Private mvarPolGrid As Poligono()

        'Each grid can be reduced with up to 20 polygonal areas
        Public Shared Max_Poligonos As Short = 20

        Public Function NombreTipoSitios() As String
            Select Case mvarTipoSites
                Case TipoSitios.Lista
                    Return "List of sites"
                Case TipoSitios.malla
                    Return "Grid"
                Case Else
                    Return "Wrong type"
            End Select
        End Function

        Public Sub New()
            ReDim mvarPolGrid(0)
        End Sub

        ''' <summary>
        ''' Creates a grid of computation sites or specifies a
        ''' list of sites
        ''' </summary>
        ''' <param name="Tipo">Type of list (Enumerations.TipoSitios)</param>
        ''' <param name="LongIni">Longitude (geographic) of the initial 
        ''' site </param>
        ''' <param name="LatIni">Latitude (geographic) of the initial
        ''' site</param>
        ''' <param name="NLong">Number of sites in the longitude direction</param>
        ''' <param name="NLat">Number sites in the latitude direction</param>
        ''' <param name="DLong">Site spacing in longitude direction (degrees)</param>
        ''' <param name="DLat">Site spacing in the latitude direction (degrees)</param>
        ''' <param name="Arch">Name of the file containing the site coordinates</param>
        ''' <remarks>If Tipo = Enumerations.TipoSitios.malla a grid will be used
        ''' otherwise, a file specifying the sites in a list will be used</remarks>
        Public Sub LlenaMalla(ByVal Tipo As TipoSitios, ByVal LongIni As Double, ByVal LatIni As Double, _
                        ByVal NLong As Short, ByVal NLat As Short, ByVal DLong As Double, ByVal DLat As Double, _
                        ByVal Arch As String)

            mvarTipoSites = Tipo
            mvarLoi = LongIni

            mvarLai = LatIni

            mvarNla = NLat
            mvarNlo = NLong

            mvarDla = DLat
            mvarDlo = DLong

            mvarSiteList.PonArchivo(Arch)
        End Sub

        Public Sub ClearLista()
            mvarSiteList.Clear()
        End Sub

        ''' <summary>
        ''' Get the number of sites in the Longitude direction
        ''' </summary>
        ''' <value>Short</value>
        ''' <returns>Integer containing the number of sites considered in the longitude direction</returns>
        ''' <remarks>Depending on the type of sites, the value returned will be the number of longitude points
        ''' in the grid of sites, of the number os sites in the site list. </remarks>
        Public ReadOnly Property Nlo() As Short
            Get
                ' In list mode, Nlo is the number of sites and Nla is 1, so a double loop over
                ' both dimensions visits each listed site once.
                If Me.TipoSites = TipoSitios.Lista Then
                    Nlo = CShort(mvarSiteList.NumerodeSitios)
                Else
                    Nlo = mvarNlo
                End If
            End Get
        End Property

        ''' <summary>
        ''' Get the number of sites in the Latitude direction
        ''' </summary>
        ''' <value>Short</value>
        ''' <returns>Integer containing the number of sites considered in the latitude direction</returns>
        ''' <remarks>Depending on the type of sites, the value returned will be the number of latitude points
        ''' in the grid of sites, or 1 if a list of sites had been used. </remarks>
        Public ReadOnly Property Nla() As Short
            Get
                If Me.TipoSites = TipoSitios.Lista Then
                    Nla = 1S
                Else
                    Nla = mvarNla
                End If
            End Get
        End Property

        Public ReadOnly Property Loi() As Double
            Get
                Return mvarLoi
            End Get
        End Property

        Public ReadOnly Property Lai() As Double
            Get
                Return mvarLai
            End Get
        End Property

        Public ReadOnly Property Dla() As Double
            Get
                Return mvarDla
            End Get
        End Property

        Public ReadOnly Property Dlo() As Double
            Get
                Return mvarDlo
            End Get
        End Property

        <System.Runtime.CompilerServices.IndexerName("PolGrid")> Default Public ReadOnly Property PolGrid(ByVal index As Integer) As Poligono
            Get
                PolGrid = mvarPolGrid(index)
            End Get
        End Property

        ''' <summary>
        ''' Returns the a reference to the site list object
        ''' </summary>
        ''' <value>List</value>
        ''' <returns>List</returns>
        ''' <remarks>If site type is not grid, you should initiaiize the site list object containing
        ''' the coordinates of the calculation sites through its Lista propertie
        ''' </remarks>
        Public ReadOnly Property Site_List() As Lista
            Get
                Site_List = mvarSiteList
            End Get
        End Property

        ''' <summary>
        ''' Get the type of sites
        ''' </summary>
        ''' <value>TipoSitios</value>
        ''' <returns>TipoSitios</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TipoSites() As TipoSitios
            Get
                TipoSites = mvarTipoSites
            End Get
        End Property

        ''' <summary>
        ''' Returns the number of polygons in the grid reduction fumction
        ''' </summary>
        ''' <value>Integer</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property NPolGrid() As Integer
            Get
                If mvarPolGrid Is Nothing Then NPolGrid = 0 Else NPolGrid = UBound(mvarPolGrid)
            End Get
        End Property

        ''' <summary>
        ''' indicates if a legal grid/list of site has been defined 
        ''' </summary>
        ''' <returns>Boolean</returns>
        ''' <remarks>If the grid is empty or an associated site list cannot be found, 
        ''' true is returned</remarks>
        Public Function EstaVacia() As Boolean
            If mvarTipoSites = TipoSitios.malla Then
                ' A grid counts as empty only when both spacings and both counts are zero.
                If mvarDla = 0 And mvarDlo = 0 And Me.Nla = 0 And Me.Nlo = 0 Then EstaVacia = True Else EstaVacia = False
            Else
                If mvarSiteList.NumerodeSitios <= 0 Then EstaVacia = True Else EstaVacia = False
            End If
        End Function

        ''' <summary>
        ''' Indica si el punto pertenece a los vertices de la malla
        ''' Cuando el sitio pertenece a la malla regresa true, de lo 
        ''' contrario, regresa falso
        ''' </summary>
        ''' <param name="Sitio"></param>
        ''' <returns>Boolean: true is the site is in the grid, false otherwise</returns>
        ''' <remarks></remarks>
        Public Function PuntoFueCalculado(ByVal Sitio As PointType) As Boolean

            ' In list mode, a point counts as calculated only if it matches a listed site's
            ' coordinates exactly.
            If mvarTipoSites = TipoSitios.Lista Then
                Dim newPoint As Point = New Point()

                newPoint = SacaIndices(Sitio, TipoInterpolacion.Exacta)

                If newPoint.X = -1 Or newPoint.Y = -1 Then Return False Else Return True

            End If

            ' A grid point must lie within the grid bounds and must also get a nonzero result from
            ' DentroPoligonosReductores.
            If PerteneceMalla(Sitio) = False Then Return False

            If Me.DentroPoligonosReductores(Sitio) = 0 Then
                PuntoFueCalculado = False
            Else
                PuntoFueCalculado = True
            End If

        End Function

        Public Sub PonTipoSitios(ByVal tipo As TipoSitios)
            mvarTipoSites = tipo
        End Sub

        ''' <summary>
        ''' Add one more grid reduction polygon to the array AT A TIME
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AddPolygon()
            Dim EndOfPoly As Integer = NPolGrid

            ' At most Max_Poligonos polygons; a new slot starts as an empty polygon.
            If EndOfPoly = Max_Poligonos Then
                MsgBox("Only " & CStr(Max_Poligonos) & " grid-reduction polygons are supported. This polygon will not be added")
            Else
                ReDim Preserve mvarPolGrid(EndOfPoly + 1)
                mvarPolGrid(EndOfPoly + 1) = New Poligono(0)
            End If

        End Sub

        Public Sub RemovePolygon(ByVal index As Integer)

            Dim EndOfPoly As Integer = NPolGrid

            ' index must be 1..NPolGrid. Later polygons are shifted down by copying their
            ' contents, then the last slot is dropped.
            For I As Integer = index + 1 To EndOfPoly
                mvarPolGrid(I - 1).IgualaCon(mvarPolGrid(I))
            Next

            ReDim Preserve mvarPolGrid(EndOfPoly - 1)

        End Sub

        ''' <summary>
        ''' Returns the longitude of a given point in Grid configuration
        ''' </summary>
        ''' <param name="I">Index of the longitude</param>
        ''' <returns>Double: Longitude in degrees</returns>
        ''' <remarks></remarks>
        Public Function Longitud(ByVal I As Integer) As Double
            ' Example: Loi = -100, Dlo = 0.5 and I = 3 give -99.
            Return mvarLoi + (I - 1) * mvarDlo
        End Function

        ''' <summary>
        ''' Returns the latitude of a given point
        ''' </summary>
        ''' <param name="J">Index of the latitude</param>
        ''' <returns>Double: Latitude in degrees</returns>
        ''' <remarks></remarks>
        Public Function Latitud(ByVal J As Integer) As Double
            Return mvarLai + (J - 1) * mvarDla
        End Function

        ''' <summary>
        ''' Returns the longitude and the latitude of a given point or retrieve the PointType
        ''' of a site in the list
        ''' </summary>
        ''' <param name="ILon">If in the grid mode, returns the position of the longitude in the 
        ''' grid of sites. If in list mode, determines the site to work with.</param>
        ''' <param name="ILat">If in the grid mode, returns the position of the latitude in the 
        ''' grid of sites. Ignored in list mode.</param>
        ''' <returns>PointType</returns>
        ''' <remarks></remarks>
        Public Function LongLat(ByVal ILon As Integer, ByVal ILat As Integer) As PointType
            Dim xsit, ysit As Double

            If TipoSites = TipoSitios.malla Then
                xsit = Longitud(ILon)
                ysit = Latitud(ILat)

            Else
                xsit = Site_List.Sitio(ILon).Posicion.x
                ysit = Site_List.Sitio(ILon).Posicion.y
            End If
            Return New PointType(xsit, ysit, 0)

        End Function

        Public ReadOnly Property Laf() As Double
            Get
                Return mvarLai + (Nla - 1) * mvarDla
            End Get
        End Property

        Public ReadOnly Property Lof() As Double
            Get
                Return mvarLoi + (Nlo - 1) * mvarDlo
            End Get
        End Property

        ''' <summary>
        ''' Indicates if the site belongs to the grid of sites
        ''' </summary>
        ''' <param name="sitio"></param>
        ''' <returns>Boolean: true if the point is in the grid</returns>
        ''' <remarks></remarks>
        Public Function PerteneceMalla(ByVal sitio As PointType) As Boolean
            If Me.PerteneceEnX(sitio.x) = False Then Return False
            If Me.PerteneceEnY(sitio.y) = False Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Indica si la longitud pertenece a la malla, sin importar que
        ''' la latitud le corresponda o no.
        ''' </summary>
        ''' <param name="x">Double: Value of the longitude</param>
        ''' <returns>Boolean: true if tehe longitude is in the grid</returns>
        ''' <remarks></remarks>
        Public Function PerteneceEnX(ByVal x As Double) As Boolean
            ' A non-positive product means x lies between Loi and Lof inclusive, whichever way the
            ' spacing runs. Example: Loi = -100, Lof = -95, x = -97 gives 3 × -2 < 0, so x is
            ' inside.
            If (x - mvarLoi) * (x - Lof) > 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Indica si la latitud especificada pertenece a la malla o no
        ''' </summary>
        ''' <param name="y">Double: value of the latitude</param>
        ''' <returns>Boolean: True is the latitude is in the grid</returns>
        ''' <remarks></remarks>
        Public Function PerteneceEnY(ByVal y As Double) As Boolean
            If (y - mvarLai) * (y - Laf) > 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Cuenta exactamente cuantos poligonos hay alrededor del punto
        ''' </summary>
        ''' <param name="sitio"></param>
        ''' <returns>Integer: Number of polygons enclosing the site</returns>
        ''' <remarks></remarks>
        Public Function DentroPoligonosReductores(ByVal sitio As PointType) As Integer

            Return Crisis.Geometry.Poligono.InsideArrayOfPolygons(sitio, mvarPolGrid, False)

        End Function

        ''' <summary>
        ''' Regresa los indices del sitio de la malla mas cercano al punto P0 dado.
        ''' </summary>
        ''' <param name="P0">PointType indicating the location of the site of interest</param>
        ''' <param name="Tipo">TipoInterpolacion (From module FileTypes) Option of indexing</param>
        ''' <returns>Point: the index of the site required</returns>
        ''' <remarks>If no site is found in list mode returns X=-1. Indices are
        ''' clamped to the limits of the grid</remarks>
        Public Function SacaIndices(ByVal P0 As PointType, ByVal Tipo As TipoInterpolacion) As Point

            Dim ilo, ila, ind As Integer
            Dim d, dmin As Double

            If TipoSites = TipoSitios.Lista Then
                Select Case Tipo
                    ' Both options require exact coordinate equality in list mode; no match
                    ' returns (-1, -1).
                    Case TipoInterpolacion.Exacta, TipoInterpolacion.nepVecino
                        For ilo = 1 To mvarSiteList.NumerodeSitios
                            If mvarSiteList.Sitio(ilo).Posicion.x = P0.x And mvarSiteList.Sitio(ilo).Posicion.y = P0.y Then
                                Dim newPoint As Point = New Point(ilo, 1)
                                SacaIndices = newPoint
                                Exit Function
                            End If
                        Next ilo
                        Dim newPoint2 As Point = New Point(-1, -1)
                        SacaIndices = newPoint2
                    ' Nearest listed site by distance. An empty list returns index 0.
                    Case TipoInterpolacion.PromInv
                        dmin = 1.0E+20
                        For ilo = 1 To mvarSiteList.NumerodeSitios
                            d = mvarSiteList.Sitio(ilo).Posicion.KiloNormaliza(P0).Magnitud()
                            If d < dmin Then
                                dmin = d
                                ind = ilo
                            End If
                        Next ilo
                        Dim newPoint3 As Point = New Point(ind, 1)
                        SacaIndices = newPoint3
                End Select
            Else
                Select Case Tipo
                    Case TipoInterpolacion.nepVecino
                        ' Int floors, giving the lower-left node of the containing cell. Example:
                        ' Loi = 0, Dlo = 0.5, x = 1.4 gives Int(2.8) + 1 = 3.
                        If mvarDlo = 0 Then ilo = 1 Else ilo = CInt(Int((P0.x - mvarLoi) / mvarDlo) + 1)
                        If mvarDla = 0 Then ila = 1 Else ila = CInt(Int((P0.y - mvarLai) / mvarDla) + 1)
                        If ilo < 1 Then ilo = 1
                        If ila < 1 Then ila = 1
                        ' The upper clamp at Nlo - 1 keeps index + 1 inside the grid for
                        ' interpolation. With a single line it yields 0, because it runs after the
                        ' lower clamp.
                        If ilo >= Nlo Then ilo = Nlo - 1
                        If ila >= Nla Then ila = Nla - 1

                        Dim newPoint As Point = New Point(ilo, ila)
                        SacaIndices = newPoint
                    Case TipoInterpolacion.PromInv, TipoInterpolacion.Exacta
                        ' CInt rounds to the nearest node, with halves going to even. Example: x =
                        ' 1.4 with the grid above gives CInt(2.8) + 1 = 4.
                        If mvarDlo = 0 Then ilo = 1 Else ilo = CInt((P0.x - mvarLoi) / mvarDlo) + 1
                        If mvarDla = 0 Then ila = 1 Else ila = CInt((P0.y - mvarLai) / mvarDla) + 1
                        If ilo < 1 Then ilo = 1
                        If ila < 1 Then ila = 1
                        If ilo >= Nlo Then ilo = Nlo
                        If ila >= Nla Then ila = Nla
                        Dim newPoint As Point = New Point(ilo, ila)
                        SacaIndices = newPoint
                End Select
            End If

        End Function

        ''' <summary>
        ''' Devuelve el peso correspondiente a cada uno de los
        ''' cuatro vertices que rodean al punto en cuestion
        ''' </summary>
        ''' <param name="X">Longitud del sitio en cuestion</param>
        ''' <param name="Y">Latitud del sitio en cuestion</param>
        ''' <param name="Kini">Indice de la longitud a la izquierda del punto analizado</param>
        ''' <param name="Lini">Indice de la latitud a la infeior del punto analizado</param>
        ''' <returns>Double: Arreglo con los pesos correspondientes a cada punto</returns>
        ''' <remarks>El arreglo de pesos que se regresa es 1 based. Para llamarlo
        ''' es necesario hacerlo como Peso(I), I=1,2,3,4.
        ''' Los valores deben tomarse accesando la matriz
        ''' (K,L),(K+1,L),(K+1,L+1),(K,L+1).
        ''' Se debe cuidar que estos ultimos tres puntos tambien existan.</remarks>
        Public Function SacaPesos4pts(ByVal X As Double, ByVal Y As Double, ByRef Kini As Integer, ByRef Lini As Integer) As Double()

            Dim kti, lti, wk1, wk2, wl1, wl2 As Double
            Dim Peso(4) As Double

            ' Bilinear weights, which requires nonzero Dlo and Dla. Example: Loi = 0, Dlo = 1, X =
            ' 2.25 gives Kini = 3, wk2 = 0.25 and wk1 = 0.75.
            kti = (X - mvarLoi) / mvarDlo
            Kini = CInt(Int(kti) + 1)
            ' Only the upper side is clamped. Points past the last cell get weights outside 0 to
            ' 1, which extrapolates.
            If Kini > Nlo - 1 Then Kini = Nlo - 1
            wk2 = kti - Kini + 1
            wk1 = 1 - wk2
            lti = (Y - mvarLai) / mvarDla
            Lini = CInt(Int(lti) + 1)
            If Lini > Nla - 1 Then Lini = Nla - 1
            wl2 = lti - Lini + 1
            wl1 = 1 - wl2
            ' The four weights always sum to 1, since they expand (wk1 + wk2)(wl1 + wl2).
            Peso(1) = wk1 * wl1
            Peso(2) = wk2 * wl1
            Peso(3) = wk2 * wl2
            Peso(4) = wk1 * wl2
            Return Peso
        End Function

        ''' <summary>
        ''' Asegura que los valores de la malla sean razonables
        ''' </summary>
        ''' <param name="List1">Listbox where the information will be displayed</param>
        ''' <param name="Letrero">String to which the information is concatenated</param>
        ''' <returns>Integer: number of consistent checks (4 if the grid is correct)</returns>
        ''' <remarks></remarks>
        Public Function RevisaMalla(ByRef List1 As ListBox, ByRef Letrero As String) As Integer
            Dim Contador, Ok As Integer

            ' Counts passed checks; 4 means the grid or list is usable.
            Contador = 0
            If TipoSites = TipoSitios.malla Then
                If Nla < 1 Then
                    Ok = 0
                    List1.Items.Add("Wrong number of lines of the grid of sites, in the latitude direction")
                    Letrero = Letrero & "Wrong number of lines of the grid of sites, in the latitude direction" & vbCr
                Else
                    Ok = 1
                End If
                Contador = Contador + Ok
                ' With a single line, the spacing is not checked, and Ok still holds 1 from the
                ' count check, so it counts as a pass.
                If Nla > 1 Then
                    If mvarDla <= 0 Then
                        Ok = 0
                        List1.Items.Add("Wrong latitude increment in the grid of sites")
                        Letrero = Letrero & "Wrong latitude increment in the grid of sites" & vbCr
                    Else
                        Ok = 1
                    End If
                End If
                Contador = Contador + Ok
                If Nlo < 1 Then
                    Ok = 0
                    List1.Items.Add("Wrong number of lines of the grid of sites, in the longitude direction")
                    Letrero = Letrero & "Wrong number of lines of the grid of sites, in the longitude direction" & vbCr
                Else
                    Ok = 1
                End If
                Contador = Contador + Ok
                If Nlo > 1 Then
                    If mvarDlo <= 0 Then
                        Ok = 0
                        List1.Items.Add("Wrong longitude increment in the grid of sites")
                        Letrero = Letrero & "Wrong longitude increment in the grid of sites" & vbCr
                    Else
                        Ok = 1
                    End If
                End If
                Contador = Contador + Ok
            Else
                'Verifica que el archivo contenga datos validos
                If Site_List.LeeArchSitios = False Then
                    Ok = 0
                    List1.Items.Add("File with list of computation sites cannot be found or contains no computation sites")
                    Letrero = Letrero & "File with list of computation sites cannot be found or contains no computation sites" & vbCr
                Else
                    ' A readable list counts as all four checks. Reading it here reloads the list
                    ' from its file.
                    Ok = 4
                End If
                Contador = Contador + Ok

            End If


            'Se considera la posibilidad de que falte algun dato en la malla de calculo
            Return Contador

        End Function

        ''' <summary>
        ''' Returns a string with the geographic coordinates of the
        ''' specified site
        ''' </summary>
        ''' <param name="Ilon">Longitude Index (in list mode it is the index of the site itself)</param>
        ''' <param name="Ilat">Latitude Index (ignored in list mode)</param>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Function SitioToString(ByVal Ilon As Integer, ByVal Ilat As Integer) As String
            Dim Sitio As PointType
            Sitio = Me.LongLat(Ilon, Ilat)
            Dim mstr As String = ""
            ' Coordinates are right-justified in ten columns with four decimals.
            mstr = Crisis.GeneralFunctions.Text.NumberRightJustified(Sitio.x, "#0.0000", 10) & "   " & _
                    Crisis.GeneralFunctions.Text.NumberRightJustified(Sitio.y, "#0.0000", 10)
            If Me.TipoSites = TipoSitios.Lista Then
                mstr = mstr & "  " & Site_List.Sitio(Ilon).Ciudad & "  " & Site_List.Sitio(Ilon).Estado
            End If
            Return mstr
        End Function


    End Class

    ''' <summary>
    ''' Clase que soporta los metodos de dibujo y conversión de archivos de lineas 
    ''' costeñas a estructura Mapita.
    ''' </summary>
    <CLSCompliant(True)> Public Class Mapita
        ''' <summary>
        ''' Cap on the total number of points read into one map.
        ''' </summary>
        Public Shared Max_Vertices As Integer = 1264000

        ''' <summary>
        ''' The path is kept in logical (map) coordinates; drawing transforms a clone.
        ''' </summary>
        Private mvarRegionPath As GraphicsPath = New GraphicsPath()
        Private mvarArchivo As String

        Public Sub New()
            mvarRegionPath.Reset()
            mvarArchivo = ""
        End Sub

        ''' <summary>
        ''' Accessor to the name of the file being handled
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Archivo() As String
            Get
                Archivo = mvarArchivo
            End Get
        End Property

        Public ReadOnly Property Cuadro() As System.Drawing.RectangleF
            Get
                Return mvarRegionPath.GetBounds
            End Get
        End Property

        ''' <summary>
        ''' Returns a copy of the region being drawn
        ''' </summary>
        ''' <returns>System.Drawing.Drawing2D.GraphicsPath</returns>
        ''' <remarks></remarks>
        Public Function ClonaRegion() As GraphicsPath
            Return CType(mvarRegionPath.Clone(), GraphicsPath)
        End Function

        ''' <summary>
        ''' Draws the mapita with the specified line and fill colors 
        ''' </summary>
        ''' <param name="Picture1">Windows.Picture on which the polygonal map will be drawn</param>
        ''' <param name="G_Picture1">Graphicsuite associated to the Picture</param>
        ''' <param name="Nfrontera">Color for the border of the map to be drawn</param>
        ''' <param name="Nrelleno">Color to fill the interior of a given map</param>
        ''' <param name="Ancho">Width in pixels of the border of the map</param>
        ''' <remarks></remarks>
        Public Sub Dibuja(ByRef Picture1 As PictureBox, ByRef G_Picture1 As GRAPH_MOS, ByVal Nfrontera As Color, ByVal Nrelleno As Color, ByVal Ancho As Short)
            Dim Brush1 As SolidBrush = New SolidBrush(Nrelleno)
            Dim pn As Pen = New Pen(Nfrontera)
            If Me.IsEmpty Then Exit Sub
            ' The clone is transformed so the stored path stays in map coordinates.
            Dim RegionPath As GraphicsPath = ClonaRegion()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Scale and offset from logical to pixel coordinates: pixel = (x - Left) × Mxx.
            ' Example: Left = -100, logical width 10 and 500 pixels give Mxx = 50, so x = -95
            ' lands at 250.
            Dim Mxx As Single = G_Picture1.EscPixels.Width / G_Picture1.EscLogica.Width
            Dim Mxy As Single = 0
            Dim Oix As Single = -G_Picture1.EscLogica.Left * Mxx
            Dim Myx As Single = 0
            Dim Myy As Single = G_Picture1.EscPixels.Height / G_Picture1.EscLogica.Height
            Dim Oiy As Single = -G_Picture1.EscLogica.Top * Myy
            Dim transformO As Drawing2D.Matrix = New Drawing2D.Matrix(Mxx, Mxy, Myx, Myy, Oix, Oiy)

            RegionPath.Transform(transformO)

            ' Drawing goes to the bitmap, and Muestra then shows it in the picture box.
            Dim Graph1 As Graphics = Graphics.FromImage(G_Picture1.BM)
            Graph1.FillPath(Brush1, RegionPath)
            Graph1.DrawPath(pn, RegionPath)
            G_Picture1.Muestra(Picture1)

            Graph1.Dispose()

            Brush1.Dispose()
            pn.Dispose()
            RegionPath.Dispose()
            System.Windows.Forms.Cursor.Current = Cursors.Default

        End Sub

        ''' <summary>
        ''' Returns info on whether a file is empty and not yet read
        ''' </summary>
        ''' <returns>Boolean: true if the name of the file avalaible to this map is empty
        ''' or if the file avalaible to this map does not exist</returns>
        ''' <remarks></remarks>
        Public Function IsEmpty() As Boolean

            ' The map counts as empty when its file is missing, even if a path was loaded earlier.
            If mvarArchivo = "" Then Return True
            If My.Computer.FileSystem.FileExists(mvarArchivo) = True Then Return False
            Return True

        End Function

        ''' <summary>
        ''' Deifines the coastal map variable from a file
        ''' </summary>
        ''' <param name="ArchMapa">String containing the file name containing the map data</param>
        ''' <returns>Boolean: True if the map file was succesfully read</returns>
        ''' <remarks>The file may contain either ESRI shapefile data or ASCII data</remarks>
        Public Function LeeMapaFile(Optional ByVal ArchMapa As String = "MySelf") As Boolean
            Dim kSalida As Boolean = True
            ' "MySelf" means re-read the current file.
            If ArchMapa = "MySelf" Then ArchMapa = mvarArchivo
            kSalida = False
            ' Cleared before reading, so any failure leaves the map marked empty.
            mvarArchivo = ""

            If ArchMapa = "" Then
                kSalida = False
                Exit Function
            End If

            If Not My.Computer.FileSystem.FileExists(ArchMapa) Then
                MsgBox("Map file " & ArchMapa & " does not exist", MsgBoxStyle.Critical, "Problems reading map file")
                kSalida = False
                Exit Function
            End If

            ' The extension is compared case-insensitively; anything that is not SHP is read as
            ' ASCII.
            If UCase(SacaExtension(ArchMapa)) = "SHP" Then
                kSalida = LeeSHP(ArchMapa)
            Else
                kSalida = LeeASCII(ArchMapa)
            End If

            LeeMapaFile = kSalida
        End Function

        ''' <summary>
        ''' Lee las coordenadas de la region costeña en formato SHP
        ''' </summary>
        ''' <param name="ArchMapa">String the file name containing the ESRI shapefile map data</param>
        ''' <returns>Boolean: True if the map file was succesfully read</returns>
        ''' <remarks></remarks>
        Public Function LeeSHP(ByVal ArchMapa As String) As Boolean
            Dim tiempo As Double
            Dim archivo As String
            Dim mShape As Shape = New Shape()

            Dim k As Boolean
            Dim tipo As Integer

            archivo = QuitaExtension(ArchMapa)

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            k = mShape.OpenRead(QuitaExtension(ArchMapa))

            If Not k Then
                MsgBox("Errors in file " & ArchMapa, MsgBoxStyle.Critical, "Reading shape file")
                mShape.Close()
                Return False
            End If

            tipo = mShape.ShapeType()
            ' Shapefile type 5 is Polygon; other types are rejected.
            If (tipo <> 5) Then
                MsgBox("File " & ArchMapa & " does not contain polygons", MsgBoxStyle.Critical, "Reading shape file")
                mShape.Close()
                Return False
            End If

            tiempo = DateAndTime.Timer
            From_SHP_to_Mapita(mShape)

            tiempo = DateAndTime.Timer - tiempo
            System.Windows.Forms.Cursor.Current = Cursors.Default
            mvarArchivo = ArchMapa

            mShape.Close()

            Return True

        End Function

        'Funcion que lee las coordenadas de la region costeña en formato ASCII
        Public Function LeeASCII(ByVal ArchMapa As String) As Boolean

            Dim How As Integer
            Dim I, Cua, Cuantos, mS As Integer

            Me.mvarRegionPath.Reset()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor


            'Contamos los puntos que tiene. Podria saberse facilmente con una extension shp
            Try


                How = FreeFile()

                ' Format: a figure count, then for each figure a line read and discarded, its
                ' point count, and that many x, y pairs.
                FileOpen(How, ArchMapa, OpenMode.Input)
                Input(How, Cua)
                mS = 0
                For I = 1 To Cua
                    Dim st As String = LineInput(How)
                    Input(How, Cuantos)
                    mS = mS + Cuantos
                    ' Truncation stops before the figure that exceeds the cap. Figures already
                    ' added are kept, and the read still reports success.
                    If mS > Crisis.GeneralClasses.Mapita.Max_Vertices Then
                        MsgBox("The map file contains more than " & Crisis.GeneralClasses.Mapita.Max_Vertices & ". It will be truncated to " & "this number of points", MsgBoxStyle.Information)
                        GoTo SeAcabo
                    End If

                    Me.mvarRegionPath.StartFigure()

                    Dim X1, X2, y1, y2 As Single
                    Input(How, X1)
                    Input(How, y1)
                    ' Consecutive points are joined, and each figure is closed below.
                    For J As Integer = 2 To Cuantos
                        Input(How, X2)
                        Input(How, y2)
                        Me.mvarRegionPath.AddLine(X1, y1, X2, y2)
                        X1 = X2
                        y1 = y2
                    Next J

                    mvarRegionPath.CloseFigure()
                Next
SeAcabo:


                FileClose(How)

                System.Windows.Forms.Cursor.Current = Cursors.Default


                mvarArchivo = ArchMapa

                LeeASCII = True

                Exit Function

                'Si se brinca a este renglon, hubo un error
            Catch ex As Exception
                System.Windows.Forms.Cursor.Current = Cursors.Default
                MsgBox("The following error was found reading map file " & ArchMapa & ": " & ex.Message, MsgBoxStyle.Critical, "Problems reading map file")
                FileClose(How)
                Me.mvarArchivo = ""
                LeeASCII = False
                Exit Function
            End Try

        End Function


        Public Sub From_SHP_to_Mapita(ByVal S As Shape)

            Dim irv, ipart As Integer
            Dim Acoun, iRecord, iRecordcount, mS As Integer
            Dim Truncated As Boolean
            Dim Prev, pos As PointType

            Truncated = False
            'Llenemos la variable de mapita con la lista recuperada de shapes
            Me.mvarRegionPath.Reset()
            ' Acoun counts points across all records and parts.
            iRecordcount = S.NumRecords()

            For iRecord = 1 To iRecordcount   'Para cada una delas lineas del shape
                S.LeeRecordSHP(iRecord)
                For ipart = 1 To S.RecordSHP.NumParts
                    mS = S.RecordSHP.NumPointsOfPart(ipart)
                    Acoun = Acoun + mS
                    ' Exceeding the cap stops both loops; earlier parts are kept.
                    If (Acoun > Crisis.GeneralClasses.Mapita.Max_Vertices) Then
                        MsgBox("The map file contains more than " & Crisis.GeneralClasses.Mapita.Max_Vertices & ". It will be truncated to " & "this number of points", MsgBoxStyle.Information)
                        Truncated = True
                        Exit For
                    End If

                    'Comenzamos a recuperar los puntos de la linea
                    Me.mvarRegionPath.StartFigure()

                    Prev = S.RecordSHP.GetPoint(1, ipart)
                    For irv = 2 To mS
                        pos = S.RecordSHP.GetPoint(irv, ipart)
                        ' Coordinates are narrowed to Single for the path.
                        Me.mvarRegionPath.AddLine(CType(Prev.x, Single), CType(Prev.y, Single), CType(pos.x, Single), CType(pos.y, Single))
                        Prev.x = pos.x : Prev.y = pos.y
                    Next irv

                    Me.mvarRegionPath.CloseFigure()

                Next ipart
                If Truncated = True Then Exit For
            Next iRecord

        End Sub
    End Class

    ''' <summary>
    ''' Class including a list of sites, encountered in a file or built from a coastal
    ''' map
    ''' </summary>
    <CLSCompliant(True)> Public Class Lista

        ''' <summary>
        ''' Cap on listed sites. Sites are stored at indices 1..NumerodeSitios.
        ''' </summary>
        Public Shared Max_Sitios As Integer = 500

        Private mvarSitio() As DatoCiudad
        Private mvarArchivo As String = ""

        Public Sub New()
            ReDim mvarSitio(0)
        End Sub

        ''' <summary>
        ''' Returns an spceified site of the list Lista.Sitio(index)
        ''' </summary>
        ''' <value>DatoCiudad</value>
        ''' <param name="index">Integer specifying the site</param>
        ''' <returns>DatoCiudad</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.IndexerName("Sitio")> Default Public ReadOnly Property Sitio(ByVal index As Integer) As DatoCiudad
            Get
                Sitio = mvarSitio(index)
            End Get
        End Property

        Public ReadOnly Property Archivo() As String
            Get
                Archivo = mvarArchivo
            End Get
        End Property

        Public ReadOnly Property Bounds() As RectangleF
            Get
                Dim Pmax, Pmin As PointType
                Pmin = New PointType
                Pmax = New PointType()
                SacaMaxMinLista(Pmax, Pmin)
                Return RectangleF.FromLTRB(CType(Pmin.x, Single), _
                            CType(Pmin.y, Single), CType(Pmax.x, Single), CType(Pmax.y, Single))
            End Get
        End Property

        Public ReadOnly Property NumerodeSitios() As Integer
            Get
                If mvarSitio Is Nothing Then
                    NumerodeSitios = 0
                Else
                    ' Index 0 is a placeholder, so UBound is the site count.
                    NumerodeSitios = UBound(mvarSitio)
                End If
                If NumerodeSitios < 0 Then NumerodeSitios = 0
            End Get
        End Property

        ''' <summary>
        ''' Adds one more site to the site list
        ''' </summary>
        ''' <param name="newSitio">The new SItio object to be added to the list</param>
        ''' <remarks></remarks>
        Public Sub AddSitio(ByVal newSitio As DatoCiudad)

            Dim EndOfList As Integer = NumerodeSitios

            If EndOfList = Crisis.GeneralClasses.Lista.Max_Sitios Then
                MsgBox("Only " & CStr(Crisis.GeneralClasses.Lista.Max_Sitios) & " sites are supported in the list. " & _
                        "This site will not be added")
            Else
                ' Each site is stored as a copy, so later changes to newSitio do not reach the
                ' list.
                ReDim Preserve mvarSitio(EndOfList + 1)
                mvarSitio(EndOfList + 1) = New DatoCiudad(newSitio)
            End If

        End Sub

        ''' <summary>
        ''' eliminates all the sites from the list and does not assign a file to the lista variable
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Clear()
            mvarArchivo = ""
            ReDim mvarSitio(0)
        End Sub

        'Find the maximum and minimum coordinates of the site list 'S'
        Public Sub SacaMaxMinLista(ByRef Pmax As PointType, ByRef Pmin As PointType)

            Dim I As Integer

            Dim NSitios As Integer = NumerodeSitios
            ' On an empty list, Pmax and Pmin are left as passed.
            If NSitios <= 0 Then Exit Sub
            Pmax = New PointType(-1.0E+20, -1.0E+20, 0)
            Pmin = New PointType(1.0E+20, 1.0E+20, 0)

            For I = 1 To NSitios
                Pmax.x = System.Math.Max(Pmax.x, mvarSitio(I).Posicion.x)
                Pmax.y = System.Math.Max(Pmax.y, mvarSitio(I).Posicion.y)
                Pmin.x = System.Math.Min(Pmin.x, mvarSitio(I).Posicion.x)
                Pmin.y = System.Math.Min(Pmin.y, mvarSitio(I).Posicion.y)
            Next

        End Sub

        ''' <summary>
        ''' Asigna el nombre del archivo de la lista de sitios
        ''' </summary>
        ''' <param name="Arch">String containing the name of the file containing the sites</param>
        ''' <remarks></remarks>
        Public Sub PonArchivo(ByVal Arch As String)
            mvarArchivo = Arch
        End Sub

        ''' <summary>
        ''' Indica si el objeto sitios tiene marcado un archivo en
        ''' el que se pueda leer una lista de sitios, o si este no
        ''' </summary>
        ''' <returns>Boolean: true if hay name of the file is empty or the file does not exist</returns>
        ''' <remarks></remarks>
        Public Function IsEmpty() As Boolean

            If mvarArchivo = "" Then Return True
            If My.Computer.FileSystem.FileExists(mvarArchivo) = True Then Return False
            Return True

        End Function


        ''' <summary>
        ''' Lee el archivo de sitios desde un archivo SHP o ASCII
        ''' </summary>
        ''' <param name="ArchSitios">String containing the name of the file to be read</param>
        ''' <returns>Boolean: true if the file was read</returns>
        ''' <remarks></remarks>
        Public Function LeeArchSitios(Optional ByVal ArchSitios As String = "MySelf") As Boolean
            Dim kSalida As Boolean

            ' The current file name must be taken before it is cleared below.
            If ArchSitios = "MySelf" Then ArchSitios = mvarArchivo

            kSalida = False
            ' The list and file name are cleared first, so a failed read leaves an empty list.
            mvarArchivo = ""
            Clear()

            If ArchSitios = "" Then
                kSalida = False
                Exit Function
            End If

            If Not My.Computer.FileSystem.FileExists(ArchSitios) Then
                MsgBox("List file " & ArchSitios & " does not exist", MsgBoxStyle.Critical, "Problems reading list file")
                kSalida = False
                Exit Function
            End If

            If UCase(SacaExtension(ArchSitios)) = "SHP" Then
                kSalida = LeeSHP(ArchSitios)
            Else
                kSalida = LeeASCII(ArchSitios)
            End If
            LeeArchSitios = kSalida

        End Function

        Public Sub From_SHP_to_Lista(ByVal S As Shape)

            Dim City As String
            Dim State As String
            Dim P As PointType = New PointType()
            Dim Dum As DatoCiudad = New DatoCiudad()
            Dim iRecordCount, iRecord As Integer
            Dim indCity, indState As Integer

            Dim mipunto As PointType = New PointType()

            Me.Clear()
            ' The CITY and STATE fields are located case-insensitively. A missing field gets a
            ' generated name, "City n" or "State 1".
            For I As Integer = 1 To S.NumCampos
                If UCase(S.Field(I).Nombre) = "CITY" Then indCity = I
                If UCase(S.Field(I).Nombre) = "STATE" Then indState = I
            Next

            iRecordCount = S.NumRecords
            For iRecord = 1 To iRecordCount   'Para cada una de los sitios del archivo
                S.LeeRecord(iRecord)
                ' Each record contributes its first point.
                P = S.RecordSHP.GetPoint(1, 0)
                mipunto = New PointType(P.x, P.y, 0)

                Dum = New DatoCiudad(mipunto, "", "")

                Me.AddSitio(Dum)
                ' A full list has refused the site, with its message, so reading stops here.
                If NumerodeSitios < iRecord Then Exit For

                If indCity = 0 And indState = 0 Then
                    State = "State 1"
                    City = "City " & CStr(iRecord)
                    ' Record n is read back from mvarSitio(n), which relies on each AddSitio
                    ' having appended exactly one site.
                    Dim mX As DatoCiudad = mvarSitio(iRecord)
                    mvarSitio(iRecord) = New DatoCiudad(mX.Posicion, City, State)
                Else
                    If indCity <> 0 Then
                        City = Trim(CStr(S.RecordDBF.Valor(indCity)))
                    Else
                        City = "City " & CStr(iRecord)
                    End If
                    If indState <> 0 Then
                        State = Trim(CStr(S.RecordDBF.Valor(indState)))
                    Else
                        State = "State 1"
                    End If
                    Dim mX As DatoCiudad = mvarSitio(iRecord)
                    mvarSitio(iRecord) = New DatoCiudad(mX.Posicion, City, State)
                End If

            Next iRecord


        End Sub

        'Lee archivos *.shp dados por el usuario.
        Public Function LeeSHP(ByVal ArchSitios As String) As Boolean

            Dim archivo As String
            Dim mShape As Shape = New Shape()

            Dim k As Boolean
            Dim tipo As Integer

            archivo = QuitaExtension(ArchSitios)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            k = mShape.OpenRead(archivo)

            If Not k Then
                MsgBox("Errors reading file " & ArchSitios, MsgBoxStyle.Critical, "Reading shape file")
                mShape.Close()
                Return False
            End If

            tipo = mShape.ShapeType()
            ' Shapefile type 1 is Point; other types are rejected.
            If (tipo <> 1) Then
                MsgBox("File " & ArchSitios & " does not contain points", MsgBoxStyle.Critical, "Reading shape file")
                mShape.Close()
                Return False
            End If

            From_SHP_to_Lista(mShape)

            System.Windows.Forms.Cursor.Current = Cursors.Default
            mvarArchivo = ArchSitios

            mShape.Close()
            Return True
        End Function

        Public Function LeeASCII(ByVal ArchSitios As String) As Boolean

            Dim How, Cuantos, I As Integer
            Dim Estado, Ciudad As String
            Dim P1 As PointType
            Dim D1 As DatoCiudad

            If ArchSitios = "MySelf" Then ArchSitios = mvarArchivo

            Me.Clear()

            If ArchSitios = "" Then Return False

            If My.Computer.FileSystem.FileExists(ArchSitios) = False Then
                MsgBox("List file " & ArchSitios & " does not exist", MsgBoxStyle.Critical, "Problems reading list file")
                Return False
            End If


            Try
                How = FreeFile()

                FileOpen(How, ArchSitios, OpenMode.Input)
                Input(How, Cuantos)
                ' Sites beyond the cap are not read.
                If Cuantos > Crisis.GeneralClasses.Lista.Max_Sitios Then
                    Cuantos = Crisis.GeneralClasses.Lista.Max_Sitios
                    MsgBox("The number of sites was truncated to " & CStr(Crisis.GeneralClasses.Lista.Max_Sitios), MsgBoxStyle.Information, "Reading list file")
                End If


                Ciudad = ""
                Estado = ""
                P1 = New PointType()
                D1 = New DatoCiudad()
                Me.Clear()

                ' Each site is read as city, state, x and y, in that order.
                For I = 1 To Cuantos
                    Input(How, Ciudad)
                    Input(How, Estado)
                    Input(How, P1.x)
                    Input(How, P1.y)
                    D1 = New DatoCiudad(P1, Ciudad, Estado)
                    Me.AddSitio(D1)
                Next I

                FileClose(How)
                mvarArchivo = ArchSitios
                Return True

            Catch ex As Exception
                MsgBox("The following error was found reading list file " & ArchSitios & ": " & ex.Message, MsgBoxStyle.Critical, "Problems reading map file")
                FileClose(How)
                mvarArchivo = ""
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Draws the sites of the lis on a picture, given a point in logical coordinates
        ''' </summary>
        ''' <param name="X">Double with the longitude in logical coordinates of the current point</param>
        ''' <param name="Y">Double with the latitude in logical coordinates of the current point</param>
        ''' <param name="P">System.WindowsForms.PictureBox</param>
        ''' <param name="G_P">Graphics system associated to P </param>
        ''' <param name="Ciudad">Color to be used to draw sites not identified</param>
        ''' <param name="CiudadActiva">Color to be used to draw the identified site</param>
        ''' <returns>String: containing the name of the city and state of the site near to the
        ''' indicated point</returns>
        ''' <remarks>At present the function is somewhat inefficient. Sould be improved by making
        ''' a logical list of sorted sites</remarks>
        Public Function Dibuja(ByVal X As Double, ByVal Y As Double, ByRef P As PictureBox, _
                ByRef G_P As GRAPH_MOS, ByVal Ciudad As Color, ByVal CiudadActiva As Color) As String
            Dim I, IND As Integer
            Dim radio, d As Double
            IND = 0
            Dibuja = ""
            If Me.IsEmpty Then Exit Function
            For I = 1 To NumerodeSitios
                G_P.CirculoMOS(P, mvarSitio(I).Posicion.x, mvarSitio(I).Posicion.y, Ciudad, 5S)
            Next
            ' Pick radius is 2% of the logical height.
            radio = System.Math.Abs(0.02 * G_P.EscLogica.Height())
            ' All sites are drawn first. Then the first site within the radius is highlighted and
            ' named; if none is close, an empty string is returned.
            For I = 1 To NumerodeSitios
                d = System.Math.Sqrt((X - mvarSitio(I).Posicion.x) ^ 2 + (Y - mvarSitio(I).Posicion.y) ^ 2)
                If d < radio Then
                    Dibuja = mvarSitio(I).Ciudad & ", " & mvarSitio(I).Estado
                    G_P.CirculoMOS(P, mvarSitio(I).Posicion.x, mvarSitio(I).Posicion.y, CiudadActiva, 5S)
                    Exit For
                End If
            Next I
            G_P.Muestra(P)
        End Function

    End Class

    ''' <summary>
    ''' Attributes of one of the blocks composing the segments
    ''' </summary>
    <CLSCompliant(True)> Public Class ParamJB
        ''' <summary>
        ''' For a ParamJB from SacaPosDistFocalMinima, e1..e3 are the unit vectors of the closest
        ''' element.
        ''' </summary>
        Private e1 As PointType
        Private e2 As PointType
        Private e3 As PointType

        Public Centroide As PointType

        Private REpi As Double
        Private RFoc As Double
        Private RDes As Double

        Private mvarPeso As Double

        Private mvarMagnitud As Double

        Public Sub SetCentro(ByVal p As PointType)
            Centroide.IgualaCon(p)
        End Sub

        Public Sub IgualaCon(ByVal newParam As ParamJB)
            ' Magnitud is not copied; the target keeps its own.
            e1.IgualaCon(newParam.e1)
            e2.IgualaCon(newParam.e2)
            e3.IgualaCon(newParam.e3)
            Centroide.IgualaCon(newParam.Centroide)
            REpi = newParam.REpi
            RFoc = newParam.RFoc
            RDes = newParam.RDes
            mvarPeso = newParam.mvarPeso
        End Sub

        Public Property Magnitud() As Double
            Get
                Return mvarMagnitud
            End Get
            Set(ByVal Value As Double)
                mvarMagnitud = Value
            End Set
        End Property

        <System.Runtime.CompilerServices.IndexerName("VectorUnitario")> Default Public ReadOnly Property VectorUnitario(ByVal index As Integer) As PointType
            Get
                Select Case index
                    Case 1
                        Return e1
                    Case 2
                        Return e2
                    Case 3
                        Return e3
                    Case Else
                        Throw New IndexOutOfRangeException("Unit vector " & CStr(index) & " does not exist")
                End Select
            End Get
        End Property

        Public ReadOnly Property Centro() As PointType
            Get
                Return Me.Centroide
            End Get
        End Property

        Public ReadOnly Property Peso() As Double
            Get
                Return mvarPeso
            End Get
        End Property

        Public ReadOnly Property DistDesagrega() As Double
            Get
                Return RDes
            End Get
        End Property

        Public Sub New()
            e1 = New PointType()
            e2 = New PointType()
            e3 = New PointType()
            Centroide = New PointType()
            REpi = 0
            RFoc = 0
            RDes = 0
            mvarPeso = 0
            mvarMagnitud = 0
        End Sub

        ''' <summary>
        ''' Creates a ParamJB
        ''' </summary>
        ''' <param name="newT">Triangulo object describing the tiangle composing the source </param>
        ''' <param name="newCen">PointType that localizes the CENTROID of the triangle</param>
        ''' <param name="Epi">Double indicating the ERpi distance</param>
        ''' <param name="Foc">Double indicating the RFoc distance</param>
        ''' <param name="Des">Double indicating the RDes distance</param>
        ''' <param name="newPeso">Double giving the peso of the element</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal newT As Geometry.Triangulo, ByVal newCen As PointType, ByVal Epi As Double, ByVal Foc As Double, ByVal Des As Double, ByVal newPeso As Double)
            ' New points are created, so the ParamJB does not share vertices with newT.
            e1 = New PointType(newT.Vertice(1))
            e2 = New PointType(newT.Vertice(2))
            e3 = New PointType(newT.Vertice(3))
            Centroide = New PointType(newCen)
            REpi = Epi
            RFoc = Foc
            RDes = Des
            mvarPeso = newPeso
        End Sub

        ''' <summary>
        ''' Computes the RDes and and returns the distance used in attenuation
        ''' </summary>
        ''' <param name="TipoRegion">TipoSource</param>
        ''' <param name="K1">Double Parameter of the Finite rupuure model</param>
        ''' <param name="K2">Double Parameter of the Finite rupuure model</param>
        ''' <param name="TipoDis">TipoDistancia distance used in attenuation</param>
        ''' <param name="Sitio">PointType position of the site</param>
        ''' <param name="Mag">Double magnitude of the source</param>
        ''' <param name="TipoDistDes">TipoDistancia Distance used in disaggregation</param>
        ''' <param name="FuerzaCalculodeDistancias">Boolean</param>
        ''' <returns>Double Distance used in attenuation</returns>
        ''' <remarks>The disaggregation distance is stored in the RDes variable</remarks>
        Public Function SacaRDCalaca(ByVal TipoRegion As TipoSource, ByVal K1 As Double, ByVal K2 As Double, _
                ByVal TipoDis As TipoDistancia, ByVal Sitio As PointType, ByVal Mag As Double, _
                ByVal TipoDistDes As TipoDistancia, Optional ByVal FuerzaCalculodeDistancias As Boolean = False) As Double

            Dim pj As PointType = New PointType()
            Dim RP As Double

            ' RFoc and REpi are recomputed only when forced. Otherwise they keep the values set at
            ' construction or by IgualaCon, which must refer to the same site.
            If FuerzaCalculodeDistancias Then
                RFoc = (Centroide - Sitio).Magnitud
                ' The centroid is moved to the site's depth, so REpi is a horizontal distance.
                pj = New PointType(Centroide.x, Centroide.y, Sitio.z)
                REpi = (Sitio - pj).Magnitud
            End If


            ' If TipoDistDes is none of the four handled types, RDes keeps its previous value.
            Select Case TipoDis
                Case TipoDistancia.Rhipo
                    RP = RFoc
                Case TipoDistancia.Repi
                    RP = REpi
                Case TipoDistancia.Rjb
                    RP = RJB(Sitio, Mag, TipoRegion, K1, K2)
                Case TipoDistancia.Rrup
                    RP = RRup(Sitio, Mag, TipoRegion, K1, K2)
                Case Else
                    RP = RFoc
            End Select

            'Calculo de la Rdes
            Select Case TipoDistDes
                Case TipoDistancia.Rhipo
                    RDes = RFoc
                Case TipoDistancia.Repi
                    RDes = REpi
                Case TipoDistancia.Rjb
                    ' When attenuation and disaggregation use the same finite-rupture distance,
                    ' the value already computed is reused instead of being evaluated twice.
                    If TipoDis = TipoDistancia.Rjb Then
                        RDes = RP
                    Else
                        RDes = RJB(Sitio, Mag, TipoRegion, K1, K2)
                    End If
                Case TipoDistancia.Rrup
                    If TipoDis = TipoDistancia.Rrup Then
                        RDes = RP
                    Else
                        RDes = RRup(Sitio, Mag, TipoRegion, K1, K2)
                    End If
            End Select

            Return RP
        End Function


        ''' <summary>
        ''' Computes RJB
        ''' </summary>
        ''' <param name="Sitio">PointType Position of the site</param>
        ''' <param name="Mag">Double magnitude</param>
        ''' <param name="TipoSource">TipoSource of the source</param>
        ''' <param name="K1">Double m(dummy coefficient)</param>
        ''' <param name="K2">Double m(dummy coefficient)</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Function RJB(ByVal Sitio As PointType, ByVal Mag As Double, ByVal TipoSource As TipoSource, ByVal K1 As Double, ByVal K2 As Double) As Double
            Select Case TipoSource
                Case TipoSource.areal
                    Return RJBArea(Sitio, Mag, K1, K2)
                Case TipoSource.lineal
                    Return RrupLine(Sitio, Mag, K1, K2, True)
                Case TipoSource.Puntual
                    Return REpi
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' Computes RJB for areal sources
        ''' </summary>
        ''' <param name="Sitio">PointType containing the site position</param>
        ''' <param name="Mag">Double Magnitude of the source</param>
        ''' <param name="K1"></param>
        ''' <param name="K2"></param>
        ''' <returns></returns>
        ''' <remarks>This function changes from version 3.8 and lower, the inclusion of 
        ''' a specific function that, although slower, is more robust</remarks>
        Public Function RJBArea(ByVal Sitio As PointType, ByVal Mag As Double, ByVal K1 As Double, ByVal K2 As Double) As Double

            Dim I As Integer
            Dim RmaxEsp, dpi, cosa As Double
            Dim DistSub, DminSub As Double
            Dim AUX As PointType = New PointType()
            Dim DeltaPosMin As PointType = New PointType()
            Dim PAuxX As PointType = New PointType()
            Dim AUX1 As PointType = New PointType()
            Dim SubTri As Geometry.Poligono = New Geometry.Poligono(11)

            'Se construye un poligono de diez lados con radio igual a la longitud
            'de ruptura alrededor del centroide y se obtiene la distancia minima
            'del sitio a ese poligono.
            'TODAS LAS DISTANCIAS SE EXPRESAN CON RESPECTO AL CENTROIDE

            If REpi <= 0 Then Return 0.01
            ' Rupture radius grows exponentially with magnitude. With the default K1 = 0.005642
            ' and K2 = 1.1513, magnitude 7 gives about 17.8.
            RmaxEsp = K1 * System.Math.Exp(K2 * Mag)
            ' A rupture smaller than 2.5% of REpi is treated as a point. Example: a radius of 17.8
            ' returns REpi for any REpi above about 713.
            If RmaxEsp / REpi < 0.025 Then Return REpi

            ' All positions below are relative to the centroid.
            DeltaPosMin = Sitio - Centroide

            ' 2π/10, so the ten vertices close a full turn.
            dpi = 0.6283185308
            For I = 1 To 10
                cosa = (I - 1) * dpi
                AUX.x = RmaxEsp * System.Math.Cos(cosa)
                AUX.y = RmaxEsp * System.Math.Sin(cosa)
                AUX.z = 0
                ' AntiRota takes the circle from the source's local axes e1, e2, e3 back to global
                ' orientation.
                AUX1.IgualaCon(AUX.AntiRota(e1, e2, e3))
                ' Each vertex is set to the site's vertical offset, so the containment test and
                ' the segment distances below are horizontal.
                AUX1.z = DeltaPosMin.z
                SubTri.AddVertice(I, AUX1)
            Next

            SubTri.AddVertice(11, SubTri.Vertice(1))

            'Si el sitio esta dentro del poligono la distancia es minima
            If SubTri.InsidePol(DeltaPosMin) Then Return 0.01

            ' Reached only when the site is outside the ring. Inside the ring, and when REpi is
            ' not positive, the result is floored at 0.01 rather than 0.
            DminSub = 1.0E+20
            For I = 1 To 10 'Obtenemos la distancia mas cercana
                DistSub = DeltaPosMin.MinDistToSegment(New Geometry.Segmento(SubTri.Vertice(I), SubTri.Vertice(I + 1)), PAuxX)
                If DistSub < DminSub Then DminSub = DistSub
            Next

            Return DminSub

        End Function


        ''' <summary>
        ''' Computes Rrup
        ''' </summary>
        ''' <param name="Sitio">PointType Position of the site</param>
        ''' <param name="Mag">Double magnitude</param>
        ''' <param name="TipoSource">TipoSource of the source</param>
        ''' <param name="K1">Double m(dummy coefficient)</param>
        ''' <param name="K2">Double m(dummy coefficient)</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Function RRup(ByVal Sitio As PointType, ByVal Mag As Double, _
                        ByVal TipoSource As TipoSource, ByVal K1 As Double, _
                        ByVal K2 As Double) As Double
            Select Case TipoSource
                Case TipoSource.areal
                    Return RrupArea(Sitio, Mag, K1, K2)
                Case TipoSource.lineal
                    Return RrupLine(Sitio, Mag, K1, K2, False)
                Case TipoSource.Puntual
                    Return Me.REpi
                Case Else
                    Return 0
            End Select
        End Function


        ''' <summary>
        ''' Computes the finite fault distance for an areal region
        ''' </summary>
        ''' <param name="Sitio">PointType position of the site</param>
        ''' <param name="Mag">Double magnitude</param>
        ''' <param name="K1">Double m(dummy coefficient)</param>
        ''' <param name="K2">Double m(dummy coefficient)</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Function RrupArea(ByVal Sitio As PointType, ByVal Mag As Double, ByVal K1 As Double, ByVal K2 As Double) As Double
            Dim rmaxa, dmina, Dmax, DminSc, DmaxSc As Double
            Dim P1Sitio As PointType = New PointType()
            Dim Ppsit As PointType = New PointType()
            Dim P2Sitio As PointType = New PointType()
            Dim P2vert As PointType = New PointType()
            Dim Dist1 As PointType = New PointType()
            Dim Dist2 As PointType = New PointType()

            ' This uses the same rupture radius formula as RJBArea, but the small-rupture test
            ' below compares it with RFoc instead of REpi.
            rmaxa = K1 * System.Math.Exp(K2 * Mag)
            If rmaxa / RFoc < 0.025 Then Return Me.RFoc

            P1Sitio = Sitio - Centroide
            ' P2Sitio is the zero vector, so P2vert is the centroid's own position in the rotated
            ' frame.
            P2Sitio = Centroide - Centroide

            ' Rota expresses the site in the source's local axes. In that frame x and y lie in the
            ' source plane and z is the offset normal to it.
            Ppsit = P1Sitio.Rota(e1, e2, e3)
            P2vert = P2Sitio.Rota(e1, e2, e3)

            dmina = System.Math.Sqrt((Ppsit.x - P2vert.x) ^ 2 + (Ppsit.y - P2vert.y) ^ 2)

            ' A site whose in-plane projection falls within the rupture radius is separated from
            ' the rupture only by its normal offset.
            If dmina <= rmaxa Then Return System.Math.Abs(Ppsit.z)

            ' Dist1 and Dist2 are the two points where the line from the centroid toward the site
            ' crosses the rupture circle. Example: dmina = 30 and rmaxa = 10 put Dist1 10 units
            ' from the centroid toward the site.
            Dmax = rmaxa / dmina
            Dist1 = (Ppsit - P2vert) * Dmax + P2vert
            Dist2 = (Ppsit - P2vert) * -Dmax + P2vert
            ' Both crossing points are forced onto the source plane before their distances to the
            ' site are measured.
            Dist1.z = 0
            Dist2.z = 0

            DminSc = (Dist1 - Ppsit).Magnitud
            DmaxSc = (Dist2 - Ppsit).Magnitud

            ' The nearer crossing point is the closest point of the rupture circle along that
            ' line.
            Return System.Math.Min(DminSc, DmaxSc)
        End Function


        '----------------------------------------------------------------------------
        ' Esta funcion calcula la distancia que se requiere para la atenuacion de un
        ' modelo que se trata de una falla lineal
        ' Se encuentra el valor del punto minimo del sitio hacia la linea y se regresa
        ' ese valor. Además que si la longitud de ruptura es muy chica comparada con
        ' la distancia epicentral, entonces se regresa la distancia epicentral
        ' puesto que hay un margen error menor que el 2.5 %
        Public Function RrupLine(ByVal Sitio As PointType, ByVal Mag As Double, _
                        ByVal K3 As Double, ByVal K4 As Double, ByVal CalculaJB As Boolean) As Double

            'Como se propaga simultáneamente en dos direcciones
            '----------------------------------------------------------------------------

            Dim rmaxa As Double
            Dim P1 As PointType = New PointType()
            Dim AuxmasLe As PointType = New PointType()
            Dim AuxmenosLe As PointType = New PointType()
            Dim Posmin As PointType = New PointType()
            Dim Leee, Af, cosa, seno As Double
            Dim AUX As PointType = New PointType()

            ' Rupture length from the same exponential form. K3 and K4 play the roles of K1 and
            ' K2.
            rmaxa = K3 * System.Math.Exp(K4 * Mag)
            If REpi <= 0 Then Return 0.01
            If rmaxa / REpi < 0.025 Then Return REpi

            ' P1 runs from e1 to e2, and Leee is its length.
            P1 = e2 - e1
            Leee = P1.Magnitud

            ' Af is half the rupture length as a fraction of the segment, and the rupture is
            ' centred on the segment midpoint. Example: rmaxa = 20 and Leee = 100 give Af = 0.1,
            ' so the rupture spans 0.4 to 0.6 of the segment. Af is not clamped, so a rupture
            ' longer than the segment extends past its ends.
            Af = rmaxa / 2 / Leee
            cosa = 0.5 + Af : seno = 0.5 - Af
            AuxmasLe = P1 * cosa + e1
            AuxmenosLe = P1 * seno + e1

            ' For the Joyner-Boore case, both rupture ends are brought to the site's depth, making
            ' the result a horizontal distance.
            If (CalculaJB) Then
                'Proyectamos sobre el plano del sitio.
                AuxmasLe.z = Sitio.z
                AuxmenosLe.z = Sitio.z
            End If

            AUX = Sitio - Centroide
            Return AUX.MinDistToSegment(New Geometry.Segmento(AuxmasLe, AuxmenosLe), Posmin)

        End Function


        ''' <summary>
        ''' Returns the depth of the source as the absolute difference between the
        ''' vertical coordinate of the centroid and the site.
        ''' </summary>
        ''' <param name="Sitio">PointType containing the site location</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Function SacaProf(ByVal Sitio As PointType) As Double
            Return System.Math.Abs(Centroide.z - Sitio.z)
        End Function

        Public Sub SetPeso(ByVal newPeso As Double)
            mvarPeso = newPeso
        End Sub

    End Class

    ''' <summary>
    ''' Site location object
    ''' </summary>
    <CLSCompliant(True)> Public Class DatoCiudad

        'Datos de una ciudad en cada sitio en el que se requiere hacer un calculo
        Dim mvarPosicion As PointType
        Dim mvarCiudad As String
        Dim mvarEstado As String

        Public ReadOnly Property Ciudad() As String
            Get
                Return mvarCiudad
            End Get
        End Property

        Public ReadOnly Property Estado() As String
            Get
                Return mvarEstado
            End Get
        End Property

        Public ReadOnly Property Posicion() As PointType
            Get
                Return mvarPosicion
            End Get
        End Property

        Public Sub New()
            mvarPosicion = New PointType
            mvarPosicion = New PointType
            mvarCiudad = ""
            mvarEstado = ""
        End Sub

        Public Sub New(ByVal newPosicion As PointType, ByVal newCiudad As String, ByVal newEstado As String)
            mvarPosicion = New PointType
            mvarPosicion = New PointType(newPosicion)
            mvarCiudad = newCiudad
            mvarEstado = newEstado
        End Sub

        ''' <summary>
        ''' Crea una replica de una ciudad
        ''' </summary>
        ''' <param name="newCiudad">Ciudad con que nos queremos igualar</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal newCiudad As DatoCiudad)
            ' Makes a full copy of the position.
            mvarPosicion = New PointType()
            mvarPosicion.IgualaCon(newCiudad.mvarPosicion)
            mvarCiudad = newCiudad.mvarCiudad
            mvarEstado = newCiudad.mvarEstado
        End Sub

    End Class


    ''' <summary>
    ''' Object including the persistent element of a list defining the sites of a given scenario
    ''' </summary>
    <CLSCompliant(True)> Public Structure EscenarioSismico
        Public Nombre As String
        Public RegionOrigen As Integer
        Public FrecuenciaAnual As Double
        Public Magnitud As Double
        Public Foco As ParamJB
        Public RegTri As RegionSismo
        Public Active As Boolean

        Public Sub Initialize()
            Me.Nombre = ""

            Me.RegionOrigen = 0
            Me.FrecuenciaAnual = 0
            Me.Magnitud = 0
            ' RegTri is not set here and stays Nothing.
            Me.Foco = New ParamJB()
            Me.Active = True

        End Sub

    End Structure

    ''' <summary>
    ''' Structure used to hold the Hazard arrays resulting from computations
    ''' </summary>
    <CLSCompliant(True)> Public Structure HazardResults
        Public AnuEsp(,,) As Double
        Public AnuVar(,) As Double
        Public Desagrega(,,,) As Double
        Public SisMaxAce(,) As Double
        Public SisMaxMag(,) As Double
        Public SisMaxDis(,) As Double
        Public SisMaxSrc(,) As Double

        Public Sub New(ByVal Na As Integer, ByVal Nt As Integer, ByVal Neps As Integer, ByVal NMDes As Integer, ByVal NrDes As Integer)
            ' AnuEsp(ordinate, period, epsilon), AnuVar(ordinate, period), Desagrega(period,
            ' magnitude bin, distance bin, ordinate). Index 0 is allocated in every dimension;
            ' only the epsilon dimension uses it.
            ReDim AnuEsp(Na, Nt, Neps)
            ReDim AnuVar(Na, Nt)
            ReDim Desagrega(Nt, NMDes, NrDes, Na)
            ReDim SisMaxAce(Neps, Nt)
            ReDim SisMaxMag(Neps, Nt)
            ReDim SisMaxDis(Neps, Nt)
            ReDim SisMaxSrc(Neps, Nt)

        End Sub
    End Structure

    ''' <summary>
    ''' Object keeping the parameters of the Poisson seismicity model
    ''' </summary>
    <CLSCompliant(True)> Public Structure SismicidadPoisson
        Public Lambda0 As Double
        Public EBeta As Double
        Public cBeta As Double
        Public Emu As Double
        Public sMu As Double
        Public M0 As Double
        Public M1 As Double
        Public M2 As Double

        Public Function Lambda(ByVal mag As Double) As Double
            Dim e0, e1, e2 As Double
            ' Cumulative rate is Lambda0 at M0, falls to 0 at Emu, and goes negative beyond Emu.
            ' Example: Lambda0 = 2, EBeta = 2, M0 = 4, Emu = 8 and mag = 6 give about 0.036.
            e2 = System.Math.Exp(-EBeta * Emu)
            e1 = System.Math.Exp(-EBeta * M0)
            e0 = System.Math.Exp(-EBeta * mag)
            ' EBeta = 0 or M0 = Emu make the denominator zero; Valida rejects both.
            Return Lambda0 * (e0 - e2) / (e1 - e2)
        End Function

        Public Sub Iguala(ByVal old As SismicidadPoisson)
            Lambda0 = old.Lambda0
            EBeta = old.EBeta
            cBeta = old.cBeta
            Emu = old.Emu
            sMu = old.sMu
            M0 = old.M0
            M1 = old.M1
            M2 = old.M2
        End Sub

        Public Function Valida(ByRef List1 As ListBox, ByVal K As Integer) As Integer
            Dim aux As String
            Dim kOk, Cont As Integer
            Dim M2Tmp As Double
            kOk = 0
            Cont = 0
            ' Returns the number of passed checks, which is 5 when all pass.
            If Lambda0 <= 0 Then
                aux = "The Lambda(0) value can´t be less or equal than zero, in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk
            If EBeta <= 0 Then
                aux = "The beta value can´t be less or equal to zero, in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk
            If cBeta < 0 Then
                aux = "The coeficient of variation of beta can´t be less than zero, in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk
            If M0 >= Emu Then
                aux = "The threshold magnitude can´t be grater or equal than the maximum magnitude, in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk

            ' Emu plus the largest node offset used by SacaConcentracionesMu. If M1 is above it,
            ' every node would be excluded. Example: Emu = 7.5 and sMu = 0.2 give 8.47.
            M2Tmp = Emu + 4.859 * sMu
            If ((M2Tmp < M1) Or (M1 > M2)) Then
                aux = "The maximum observed magnitude is too large compared to the expected maximum magnitude or the lower limit of Mu is greater than it's upper limit" & "in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If

            Cont = Cont + kOk
            Return Cont
        End Function

    End Structure

    ''' <summary>
    ''' Structure including the information relevant to the characteristic earthquake
    ''' </summary>
    <CLSCompliant(True)> Public Structure SismicidadCaracteristica

        Public EMt As Double
        Public sMt As Double
        Public T0 As Double
        Public D As Double
        Public F As Double
        Public M0 As Double
        Public Mu As Double

        Public Sub Iguala(ByVal old As SismicidadCaracteristica)
            EMt = old.EMt
            sMt = old.sMt
            T0 = old.T0
            D = old.D
            F = old.F
            M0 = old.M0
            Mu = old.Mu
        End Sub

        Public Function Lambda(ByVal Mag As Double) As Double
            Dim mMedia, Per As Double
            Dim oldVar As VariableAleatoria = New VariableAleatoria(TipoDistribucion.uniforme)

            ' Example: D = 7, F = 0.1 and T0 = 50 give about 7.39. T0 must be positive for the
            ' logarithm; Valida checks this.
            mMedia = D + F * System.Math.Log(T0)

            oldVar.Llena(mMedia, sMt, M0, Mu, 0, TipoDistribucion.Triangular, True)
            ' Exceedance probability divided by EMt, which turns it into an annual rate.
            Per = oldVar.ProbEx(Mag) / EMt
            Return Per

        End Function

        Public Function Valida(ByRef List1 As ListBox, ByVal K As Integer) As Integer
            Dim aux As String
            Dim mMedia As Double
            Dim kOk, Cont As Integer

            kOk = 0
            Cont = 0
            ' Returns the number of passed checks, which is 5 when all pass.
            If EMt <= 0 Then
                aux = "The median value of the time between characteristic earthquakes, can´t be less or equal to zero, in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk
            If T0 <= 0 Then
                aux = "The time elapsed since the last ocurrence of a characteristic earthquake, can´t be less or equal to zero, in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk
            If sMt <= 0 Then
                aux = "Standard deviation of the magnitude of a characteristic earthquake can´t be less or equal to zero, in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk
            If M0 >= Mu Then
                aux = "Minimum possible magnitude of a CE can´t be grater or equal than maximum magnitude, of the CE in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk

            ' A zero T0 falls back to D here, though the check above already counts it as a
            ' failure.
            If T0 <> 0 Then mMedia = D + F * System.Math.Log(T0) Else mMedia = D
            If mMedia > Mu Or mMedia < M0 Then
                aux = "Expected magnitude of the Characteristic Earthquake must be between M0 and Mu in source number " & CStr(K)
                List1.Items.Add(aux)
                kOk = 0
            Else
                kOk = 1
            End If
            Cont = Cont + kOk
            Return Cont
        End Function

    End Structure


End Module
