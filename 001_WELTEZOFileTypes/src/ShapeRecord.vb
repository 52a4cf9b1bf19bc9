' Holds one shapefile record in memory as a type code, a bounding box, a flat array of points and
' an array of part start indices, plus Z ranges and M values for the Z shape types. Records are
' built either point by point through New, AddPoint and StartPart, or filled from a FileStream by
' the Lee routines. The Lee routines expect the stream positioned at a record header and leave it
' just past the record. Escribe writes the record back in the same layout, sizing the header from
' ContentLength, so the counts, Parts, Points and mvarM must agree before writing. GetPoint,
' NumPointsOfPart and the geometry tests all read the same Parts offsets.
Imports Crisis.Geometry
Imports System.IO
Imports System.Net
 
''' <summary>
''' Tipo registro Shapefile
''' </summary>
<CLSCompliant(True)> _
<Serializable()> Public Class ShapeRecord


   ''' <summary>
   ''' Shape type code compared against TiposShape; it decides which read, write, length and
   ''' geometry branch applies.
   ''' </summary>
   Private mvarType As Int32
   Private mvarBox As BoundingBox
   ''' <summary>
   ''' Parts has this many entries; types without parts keep it at 1 with Parts(0) = 0.
   ''' </summary>
   Private mvarNumParts As Int32
   Private mvarNumPoints As Int32

   ''' <summary>
   ''' Zero-based index into Points where each part starts, in increasing order; part n runs up to
   ''' the next start minus one, or to the last point for the final part.
   ''' </summary>
   Private Parts() As Int32 ' Puntos de cada Part
   ''' <summary>
   ''' All vertices of all parts in sequence; for 2D types only x and y are set, and z stays at
   ''' whatever a new PointType holds.
   ''' </summary>
   Private Points() As PointType  ' Puntos


   'Para gestionar formatos Z
   Private mvarZmin As Double
   ''' <summary>
   ''' These Z and M ranges are updated by AddPoint and LeeZ and written as they stand by the
   ''' PolygonZ, PolyLineZ and MultiPointZ writers.
   ''' </summary>
   Private mvarZmax As Double
   Private mvarMmin As Double
   Private mvarMmax As Double
   ''' <summary>
   ''' One M value per point, parallel to Points, sized only for the Z types.
   ''' </summary>
   Private mvarM() As Double

   ''' <summary>
   ''' Copy all file of the newRec into the current object 
   ''' </summary>
   Public Sub Iguala(ByVal newRec As ShapeRecord)
      ' The type is copied first because EsFamiliaZ below reads this record's own type to decide
      ' whether M data exists.
      mvarType = newRec.mvarType
      mvarBox.Iguala(newRec.mvarBox)
      mvarNumParts = newRec.mvarNumParts
      mvarNumPoints = newRec.mvarNumPoints


      ' Fresh arrays are allocated, so a later AddPoint or StartPart on either record does not
      ' resize the other's arrays.
      ReDim Parts(mvarNumParts - 1) ' Puntos de cada Part
      For I = 0 To mvarNumParts - 1
         Parts(I) = newRec.Parts(I)
      Next


      ReDim Points(mvarNumPoints - 1)
      For I = 0 To mvarNumPoints - 1
         Points(I) = newRec.Points(I)
      Next

      ' Z and M ranges and values are copied only for the Z types; for other types mvarM is left
      ' as it was.
      If EsFamiliaZ Then
         ReDim mvarM(mvarNumPoints - 1)
         mvarZmin = newRec.mvarZmin
         mvarZmax = newRec.mvarZmax
         mvarMmin = newRec.mvarMmin
         mvarMmax = newRec.mvarMmax

         For I = 0 To mvarNumPoints - 1
            mvarM(I) = newRec.mvarM(I)
         Next

      End If


   End Sub


   ''' <summary>
   ''' New type of shape
   ''' </summary>
   ''' <param name="newtype">Tipo Predeterminado para rellenar el registro con cosas</param>
   Public Sub New(ByVal newtype As Int32)
      mvarType = newtype
      ' Starts with huge opposite extremes, which the Math.Min and Math.Max in AddPoint narrow to
      ' the real extent once points arrive.
      mvarBox = New BoundingBox(1.0E+20, -1.0E+20, 1.0E+20, -1.0E+20)
      mvarNumParts = 1
      mvarNumPoints = 0

      ' One empty part beginning at point 0, so AddPoint can fill it directly and StartPart only
      ' has to open further parts.
      ReDim Parts(mvarNumParts - 1) ' Puntos de cada Part
      Parts(0) = 0

      ' ReDim to -1 gives an empty Points array rather than Nothing, so NumPoints = 0 matches its
      ' length.
      ReDim Points(mvarNumPoints - 1)

   End Sub


   ''' <summary>
   ''' Return bounding box of the record
   ''' </summary>
   ReadOnly Property Box() As BoundingBox
      Get
         Return mvarBox
      End Get
   End Property
   ''' <summary>
   ''' Return type of shape of the record
   ''' </summary>
   ReadOnly Property ShapeType() As Int32
      Get
         Return mvarType
      End Get
   End Property
   ''' <summary>
   ''' Return number of parts of the record
   ''' </summary>
   ReadOnly Property NumParts() As Int32
      Get
         Return mvarNumParts
      End Get
   End Property
   ''' <summary>
   ''' Return numer of poinst of the record
   ''' </summary>
   ReadOnly Property NumPoints() As Int32
      Get
         Return mvarNumPoints
      End Get
   End Property
   ''' <summary>
   ''' Return num points of a given part
   ''' </summary>
   Default ReadOnly Property NumPointsOfPart(ByVal Parte As Int32) As Int32
      Get
         ' Parte is 1-based. With Parts = {0, 4} and 9 points, part 1 spans 0..3 and gives 4, and
         ' part 2 spans 4..8 and gives 5. Because this is the Default property, rec(2) reads the
         ' same count.
         Dim Inicio As Int32
         Dim Final As Int32

         Inicio = Parts(Parte - 1)
         If Parte = mvarNumParts Then
            Final = mvarNumPoints - 1
         Else
            Final = Parts(Parte) - 1
         End If
         Return Final - Inicio + 1
      End Get
   End Property

   ReadOnly Property Part(ByVal n As Int32) As Int32
      Get
         ' Same count as NumPointsOfPart, with n 1-based.
         Return NumPointsOfPart(n)
      End Get
   End Property

   ''' <summary>
   ''' True si el registro tiene coordenada M
   ''' </summary>
   ReadOnly Property EsFamiliaZ() As Boolean
      Get
         ' Only the four Z types count; the M-only types return False, so they carry no mvarM and
         ' GetM returns 0 for them.
         Select Case mvarType
            Case TiposShape.PolyLineZ, TiposShape.PolygonZ, _
                 TiposShape.MultiPointZ, TiposShape.PointZ
               Return True
            Case Else
               Return False
         End Select
      End Get
   End Property


   ''' <summary>
   ''' Rejection sampling: picks a uniform point in the bounding box with Rnd and repeats until
   ''' InsideShapePolygon accepts it. Only plain Polygon records are allowed; every other type
   ''' throws.
   ''' </summary>
   Function SacaPuntoDentro() As PointType
      If ShapeType <> TiposShape.Polygon Then
         Throw New InvalidCastException("No se pueden generar puntos dentro más que de polígonos")
      End If

      Dim Sitio As New PointType()
      Dim TesteoX As Double
      Dim TesteoY As Double

      ' The loop returns only once a sample lands inside the polygon.
      Do
         TesteoX = Rnd()
         TesteoY = Rnd()

         Sitio.x = Box.Xmin + (Box.Xmax - Box.Xmin) * TesteoX
         Sitio.y = Box.Ymin + (Box.Ymax - Box.Ymin) * TesteoY
         If InsideShapePolygon(Sitio) Then
            Return Sitio
         End If

      Loop


   End Function


   Function InsideRecordBounds(ByVal Sitio As PointType) As Boolean

      ' Both differences have the same sign only when the coordinate lies beyond one edge. With
      ' Xmin = 0 and Xmax = 10, x = 12 gives (-2)(-12) = 24 > 0 and is rejected, while x = 5 gives
      ' 5(-5) = -25. A point exactly on an edge gives 0 and passes.
      If (Me.mvarBox.Xmax - Sitio.x) * (Me.mvarBox.Xmin - Sitio.x) > 0 Then
         Return False
      End If
      If (Me.mvarBox.Ymax - Sitio.y) * (Me.mvarBox.Ymin - Sitio.y) > 0 Then
         Return False
      End If
      Return True
   End Function


   ''' <summary>
   ''' Ray-casting test. It counts crossings of a ray toward positive x from Sitio with each ring,
   ''' takes each ring's parity and then the parity of the summed rings, so a point inside an outer
   ''' ring and one hole counts 2 and is outside. Non-polygon types return False.
   ''' </summary>
   Function InsideShapePolygon(ByVal Sitio As PointType) As Boolean
      Select Case Me.mvarType
         Case TiposShape.PolygonZ, TiposShape.Polygon, TiposShape.PolygonM
         Case Else
            Return False
      End Select

      ' Cheap box rejection before walking any edges.
      If Not InsideRecordBounds(Sitio) Then Return False

      Dim ncontheta As Int32
      Dim ncontSuma As Int32

      Dim n As Int32
      Dim nextpart As Int32
      Dim Inicio As Int32
      Dim vx() As Double
      Dim vy() As Double

      Dim lastpart As Int32
      Dim IndiceytRecto As Int32

      Dim i As Int32

      Dim Pcont As PointType
      Dim y As Double

      Dim ncont As Int32

      ncont = 0


      For n = 1 To Me.NumParts
         ncontheta = 0


         nextpart = Me.NumPointsOfPart(n)

         ' Rings with fewer than three points enclose nothing and are skipped.
         If nextpart < 3 Then
            Continue For
         End If

         ReDim vx(nextpart - 1)

         ReDim vy(nextpart - 1)


         ' Vertices are shifted so Sitio is the origin; the ray is then the positive x axis.
         For i = 1 To nextpart

            Pcont = Me.GetPoint(i, n)

            vx(i - 1) = Pcont.x - Sitio.x
            vy(i - 1) = Pcont.y - Sitio.y
         Next

         ncontSuma = 0
         For lastpart = 0 To nextpart - 1
            ' Index of the previous vertex, wrapping: for vertex 0 it is nextpart - 1, so the edge
            ' from the last vertex back to the first is always tested even if the ring does not
            ' repeat its first point.
            IndiceytRecto = (lastpart + nextpart - 1) Mod nextpart


            ' And binds tighter than Or, so this reads as (a And b) Or (c And d): the edge's ends
            ' lie on opposite sides of y = 0, with y = 0 counted as below, so a vertex lying on
            ' the ray is not counted twice. It also guarantees the divisor below is not zero.
            If vy(lastpart) > 0 And vy(IndiceytRecto) <= 0 Or _
               vy(IndiceytRecto) > 0 And vy(lastpart) <= 0 Then
               ' X where the edge meets y = 0. For ends a = (2, 1) and b = (2, -1) this gives
               ' (2*(-1) - 2*1) / (-1 - 1) = 2, which is positive, so the crossing is on the ray
               ' and counts.
               y = (vx(lastpart) * vy(IndiceytRecto) - _
                    vx(IndiceytRecto) * vy(lastpart)) / (vy(IndiceytRecto) - vy(lastpart))

               If y > 0 Then ncontSuma = ncontSuma + 1

            End If
         Next lastpart
         ' An odd number of crossings means Sitio is inside this ring.
         If ncontSuma Mod 2 = 1 Then
            ncontheta = 1
         Else
            ncontheta = 0
         End If
         ncont = ncont + ncontheta

      Next

      ' Parity over rings: a point inside an odd number of rings is inside the polygon.
      Return (ncont Mod 2) <> 0

   End Function
   ''' <summary>
   ''' Devuelve la longitud que cantaria el registro
   ''' </summary>
   Function ContentLength() As Int32

      ' Length of the record content in 16-bit words, without the 8-byte record header. A Polygon
      ' with 1 part and 5 points gives (44 + 4 + 80) \ 2 = 64. The 44 bytes are the type, the
      ' 32-byte box and the two counts; Z types add Zmin, Zmax, Mmin, Mmax and one z and one m per
      ' point.
      Select Case mvarType
            ' Longitud de contenido en 16 bit words 
         Case TiposShape.Punto
            ' The type (4 bytes) plus x and y (16 bytes) make 20 bytes.
            Return 10
         Case TiposShape.MultiPoint
            Return (40 + 16 * NumPoints) \ 2
         Case TiposShape.Polygon, TiposShape.PolyLine
            Return (44 + 4 * NumParts + 16 * NumPoints) \ 2
         Case TiposShape.PointZ
            ' The type plus x, y, z and m make 36 bytes.
            Return 18
         Case TiposShape.MultiPointZ
            Return (40 + 16 * NumPoints + 2 * (16 + 8 * NumPoints)) \ 2
         Case TiposShape.PolygonZ, TiposShape.PolyLineZ
            Return (44 + 4 * NumParts + 16 * NumPoints + 2 * (16 + 8 * NumPoints)) \ 2

         Case Else
            ' M-only types and unknown codes throw here.
            Throw New System.Exception("No podemos determinar longitud en tipo de shape " + Me.mvarType.ToString())
      End Select

   End Function

   ''' <summary>
   ''' Devuelve punto solicitado
   ''' </summary>
   ''' <param name="Vertex">Vertice del punto solicitado (comienza en 1)</param>
   ''' <param name="Part">Part del punto solicitado (comienza en 1)</param>
   Function GetPoint(ByVal Vertex As Int32, Optional ByVal Part As Int32 = 0) As PointType

      Dim IndicePunto As Int32
      Dim InicioPart As Int32


      ' Vertex is 1-based. For multi-part types, a Part above 0 offsets from that part's start:
      ' with Parts = {0, 4}, GetPoint(2, 2) returns Points(5). Part = 0, the default, indexes the
      ' whole point array, as does every other type.
      Select Case mvarType
         Case TiposShape.Polygon, TiposShape.PolyLine, _
              TiposShape.PolygonZ, TiposShape.PolyLineZ, _
              TiposShape.PolygonM, TiposShape.PolyLineM

            If Part > 0 Then
               InicioPart = Parts(Part - 1)
               IndicePunto = InicioPart + Vertex - 1
               Return Points(IndicePunto)
            Else
               Return Points(Vertex - 1)

            End If

         Case Else
            Return Points(Vertex - 1)
      End Select


   End Function

   ''' <summary>
   ''' Saca el valor de M para familias Z
   ''' </summary>
   ''' <param name="Vertex">Vertice del punto solicitado (comienza en 1)</param>
   ''' <param name="Part">Part del punto solicitado (comienza en 1)</param>
   Function GetM(ByVal Vertex As Int32, Optional ByVal Part As Int32 = 0) As Double

      ' Non-Z records hold no M array, so 0 is returned instead of indexing it.
      If Not EsFamiliaZ Then Return 0

      Dim IndicePunto As Int32
      Dim InicioPart As Int32


      Select Case mvarType
         ' Only PolygonZ and PolyLineZ apply the part offset; MultiPointZ and PointZ index mvarM
         ' directly.
         Case TiposShape.PolygonZ, TiposShape.PolyLineZ
            If Part > 0 Then
               InicioPart = Parts(Part - 1)
               IndicePunto = InicioPart + Vertex - 1
               Return mvarM(IndicePunto)
            Else
               Return mvarM(Vertex - 1)
            End If

         Case Else
            Return mvarM(Vertex - 1)
      End Select


   End Function

   ''' <summary>
   ''' Adds a point to the record (last part)
   ''' </summary>
   ''' <param name="P">Puntro a añadir</param>
   ''' <param name="M"> valor de M (0 si no se especifica)</param>
   Sub AddPoint(ByVal P As PointType, Optional ByVal M As Double = 0)
      ' Appends to the last part, since parts are delimited only by the start indices in Parts.
      Dim Last As Int32 = mvarNumPoints

      ReDim Preserve Points(Last)
      ' The coordinates are copied into a fresh PointType, so the stored point does not share an
      ' instance with P.
      Points(Last) = New PointType
      Points(Last).x = P.x
      Points(Last).y = P.y
      Points(Last).z = P.z
      mvarNumPoints = Last + 1

      ' The box grows to include the new point.
      With mvarBox
         .Xmin = Math.Min(.Xmin, P.x)
         .Ymin = Math.Min(.Ymin, P.y)
         .Xmax = Math.Max(.Xmax, P.x)
         .Ymax = Math.Max(.Ymax, P.y)
      End With

      If EsFamiliaZ Then
         ReDim Preserve mvarM(Last)
         mvarM(Last) = M

         ' For the first point the ranges are seeded from it; otherwise they would start from the
         ' fields' initial 0 and always include 0.
         If Last = 0 Then
            mvarZmin = P.z
            mvarZmax = P.z
            mvarMmin = M
            mvarMmax = M
         Else
            mvarZmin = Math.Min(Me.mvarZmin, P.z)
            mvarZmax = Math.Max(Me.mvarZmax, P.z)
            mvarMmin = Math.Min(Me.mvarMmin, M)
            mvarMmax = Math.Max(Me.mvarMmax, M)
         End If
      End If

   End Sub

   ''' <summary>
   ''' Starts a new Part
   ''' </summary>
   Sub StartPart()
      Dim N As Int32

      ' Only multi-part types open parts; call this between runs of AddPoint. If the current last
      ' part is still empty nothing changes, so repeated calls never create empty parts. Otherwise
      ' the new part starts at the current point count: after 4 points, Parts becomes {0, 4}.
      Select Case mvarType
         Case TiposShape.Polygon, TiposShape.PolyLine, _
              TiposShape.PolygonZ, TiposShape.PolyLineZ
            N = Me.NumPointsOfPart(mvarNumParts)

            ' Nos cargamos esta parte si esta vacía
            If N = 0 Then Exit Sub
            ' Aumentamos el número total de Parts
            mvarNumParts += 1

            ' Hacemos sitio en la lista de Parts
            ReDim Preserve Parts(mvarNumParts - 1)
            Parts(mvarNumParts - 1) = mvarNumPoints
      End Select


   End Sub

   ''' <summary>
   ''' Returns a Single. For polylines the result is the summed DistGeo between consecutive vertices
   ''' within each part, with no segment joining one part to the next. For polygons it is the signed
   ''' area; points give 1 and other types 0.
   ''' </summary>
   Function Area() As Single
      Dim Suma As Single
      Dim Parte As Int32
      Dim Inicio As Int32
      Dim J As Int32
      Dim FinJ As Int32

      Dim PFrom As PointType
      Dim PTo As PointType
      Dim Dist As Single

      Suma = 0

      Select Case ShapeType
         Case TiposShape.PolyLine, TiposShape.PolyLineZ
            For Parte = 1 To NumParts
               Inicio = 1
               FinJ = Me.NumPointsOfPart(Parte) - 1

               For J = Inicio To FinJ
                  PFrom = Me.GetPoint(J, Parte)
                  PTo = Me.GetPoint(J + 1, Parte)
                  Suma += PFrom.DistGeo(PTo)
               Next
            Next
         Case TiposShape.Polygon, TiposShape.PolygonM, TiposShape.PolygonZ
            ' In the units of the coordinates. Outer rings run clockwise and count positive,
            ' and holes run the other way and are taken off.
            For Parte = 1 To NumParts
               ' Each ring adds trapezoids between consecutive vertices, so a ring must repeat its
               ' first point last for its closing edge to count. For the square
               ' (0,0),(0,1),(1,1),(1,0),(0,0), only the edge from (0,1) to (1,1) gives a nonzero
               ' term: (1 - 0) * 2 / 2 = 1.
               For J = 1 To Me.NumPointsOfPart(Parte) - 1
                  PFrom = Me.GetPoint(J, Parte)
                  PTo = Me.GetPoint(J + 1, Parte)
                  Suma += (PTo.x - PFrom.x) * (PTo.y + PFrom.y) / 2
               Next
            Next
         Case TiposShape.Punto, TiposShape.PointZ
            Suma = 1
         Case Else
            Suma = 0
      End Select
      Return Suma
   End Function


#Region "Lectura de Records"

   ''' <summary>
   ''' Eight-byte header before each record, holding the record number and the content length, both
   ''' big-endian on disk, while the record body after it is little-endian.
   ''' </summary>
   Private Class SHPRecordHeader
      Public RecordNumber As Int32
      Public ContentLength As Int32 ' Longitud de contenido en 16 bit words 

      Public Sub Lee(ByVal fs As FileStream)
         ' The reader is not disposed, since disposing it would close fs; the caller's stream
         ' stays open and positioned after the header.
         Dim br As New BinaryReader(fs)

         ' NetworkToHostOrder turns the big-endian values into host order.
         RecordNumber = IPAddress.NetworkToHostOrder(br.ReadInt32)
         ContentLength = IPAddress.NetworkToHostOrder(br.ReadInt32) ' Longitud de contenido en 16 bit words 
      End Sub
      Public Sub Escribe(ByVal fs As FileStream)
         Dim bw As New BinaryWriter(fs)

         ' Byte swapping is its own inverse, so the same call turns host-order values back into
         ' big-endian for writing.
         bw.Write(IPAddress.NetworkToHostOrder(RecordNumber))
         bw.Write(IPAddress.NetworkToHostOrder(ContentLength)) ' Longitud de contenido en 16 bit words 
      End Sub
   End Class


   ''' <summary>
   ''' Lee un poligono o polyline 2D
   ''' </summary>
   Friend Function LeePolygonPolyLine(ByVal fs As FileStream) As Int32
      Dim RecordHeader As New SHPRecordHeader
      Dim Punto As New PointType


      Dim br As New BinaryReader(fs)

      ' The header is consumed but its fields are not used; the counts come from the record body.
      RecordHeader.Lee(fs)

      ' The type is taken from the file, overwriting whatever the record was constructed with.
      mvarType = br.ReadInt32
      mvarBox.Lee(fs)
      mvarNumParts = br.ReadInt32
      mvarNumPoints = br.ReadInt32
      ' The counts are checked against the bytes left in the stream before any array is sized.
      ' Long arithmetic keeps large counts from overflowing, and negative counts are rejected too.
      If mvarNumParts < 0 OrElse mvarNumPoints < 0 OrElse _
         4L * mvarNumParts + 16L * mvarNumPoints > fs.Length - fs.Position Then
         Throw New InvalidDataException("Número de partes o puntos incorrecto en el registro")
      End If
      ' Parts entries are read as stored, in the same zero-based form that GetPoint and
      ' NumPointsOfPart use.
      ReDim Parts(NumParts - 1)
      For I = 1 To Me.NumParts
         Parts(I - 1) = br.ReadInt32
      Next
      ReDim Points(NumPoints - 1)
      For I = 1 To Me.NumPoints  ' Lee todos los puntos (x,y) en secuencia a partir de ParT1
         Points(I - 1) = New PointType
         Points(I - 1).x = br.ReadDouble
         Points(I - 1).y = br.ReadDouble
      Next


      ' Words consumed including the 8-byte header, so 44 + 8 = 52. For 1 part and 5 points this
      ' is 68, four more than ContentLength.
      Return (52 + 4 * NumParts + 16 * NumPoints) \ 2
   End Function


   ''' <summary>
   ''' Lee un MU
   ''' </summary>
   Friend Function LeeMultiPoint(ByVal fs As FileStream) As Int32
      Dim RecordHeader As New SHPRecordHeader
      Dim br As New BinaryReader(fs)
      RecordHeader.Lee(fs)

      ' A multipoint has no parts array on disk, so a single part starting at 0 is set up for the
      ' part-based accessors.
      mvarNumParts = 1
      ReDim Parts(0)
      Parts(0) = 0

      mvarType = br.ReadInt32
      mvarBox.Lee(fs)
      mvarNumPoints = br.ReadInt32
      If mvarNumPoints < 0 OrElse 16L * mvarNumPoints > fs.Length - fs.Position Then
         Throw New InvalidDataException("Número de puntos incorrecto en el registro")
      End If
      ReDim Points(NumPoints - 1)
      For I = 1 To Me.NumPoints  ' Lee todos los puntos (x,y) en secuencia a partir de ParT1
         Points(I - 1) = New PointType
         Points(I - 1).x = br.ReadDouble
         Points(I - 1).y = br.ReadDouble
      Next
      ' The 40 bytes of type, box and count plus the 8 header bytes give 48.
      Return (48 + 16 * NumPoints) \ 2

   End Function
   ''' <summary>
   ''' Lee punto
   ''' </summary>
   Friend Function LeePoint(ByVal fs As FileStream) As Int32
      Dim RecordHeader As New SHPRecordHeader
      Dim br As New BinaryReader(fs)
      RecordHeader.Lee(fs)

      mvarNumParts = 1
      mvarNumPoints = 1
      ReDim Parts(0)   ' Puntos de cada Part
      Parts(0) = 0

      ReDim Points(0)

      mvarType = br.ReadInt32
      Points(0) = New PointType
      Points(0).x = br.ReadDouble
      Points(0).y = br.ReadDouble
      ' Point records carry no box on disk, so a zero-size box is built at the point.
      mvarBox = New BoundingBox(Points(0).x, Points(0).x, Points(0).y, Points(0).y)

      ' 8 header bytes, 4 type bytes and 16 coordinate bytes make 28 bytes, which is 14 words.
      Return 14
   End Function
   ''' <summary>
   ''' Lee record con coordenadas Z
   ''' </summary>
   Friend Function LeeZ(ByVal fs As FileStream) As Int32

      ' Reads the Z and M block that follows the x-y data. It must run right after LeeMultiPoint
      ' or LeePolygonPolyLine on the same stream, which leave Points sized to mvarNumPoints.
      Dim br As New BinaryReader(fs)

      mvarZmin = br.ReadDouble
      mvarZmax = br.ReadDouble
      For I = 0 To mvarNumPoints - 1  ' Lee todos los puntos (x,y) en secuencia a partir de ParT1
         Points(I).z = br.ReadDouble
      Next

      ReDim mvarM(mvarNumPoints - 1)
      mvarMmin = br.ReadDouble
      mvarMmax = br.ReadDouble
      For I = 0 To mvarNumPoints - 1
         mvarM(I) = br.ReadDouble
      Next

      ' Zmin and Zmax (16 bytes), N z values, Mmin and Mmax (16 bytes) and N m values make 32 +
      ' 16N bytes, so 16 + 8N words.
      Return (2 * (16 + 8 * mvarNumPoints)) \ 2
      ' 16 bytes Zmin,Zmax, 8*NumPoints Zarray, 16 bytes m del primer "part" 8*NumPoints M array
   End Function
   Friend Function LeePointZ(ByVal fs As FileStream) As Int32
      Dim Longitud As Int32

      Longitud = LeePoint(fs)   ' Lee record x-y habitual

      Dim br As New BinaryReader(fs)

      ' z and m follow x and y, adding 16 bytes; the Z and M range fields are not set for points.
      Points(0).z = br.ReadDouble
      ReDim mvarM(0)
      mvarM(0) = br.ReadDouble

      ' 14 + 8 = 22 words: the 18 of ContentLength plus the 4-word header.
      Return Longitud + 8
   End Function

   Friend Function LeeMultiPointZ(ByVal fs As FileStream) As Int32
      Dim Longitud As Int32

      Longitud = LeeMultiPoint(fs)  ' Lee record x-y habitual

      Return Longitud + LeeZ(fs)
   End Function

   Friend Function LeePolygonPolylineZ(ByVal fs As FileStream) As Int32
      Dim Longitud As Int32
      Longitud = LeePolygonPolyLine(fs) ' Lee record x-y habitual
      Return Longitud + LeeZ(fs)
   End Function

#End Region

#Region "Escritura de Records"

   ''' <summary>
   ''' Dispatches on type; M-only and unknown types write nothing at all, not even a header.
   ''' </summary>
   Friend Sub Escribe(ByVal fs As FileStream, ByVal recNumb As Int32)


      Select Case mvarType
         Case TiposShape.Punto
            EscribePunto(fs, recNumb)
         Case TiposShape.MultiPoint
            EscribeMultipoint(fs, recNumb)
         Case TiposShape.Polygon, TiposShape.PolyLine
            EscribePolygonPolyLine(fs, recNumb)
         Case TiposShape.PointZ
            EscribePuntoZ(fs, recNumb)
         Case TiposShape.MultiPointZ
            EscribeMultipointZ(fs, recNumb)
         Case TiposShape.PolygonZ, TiposShape.PolyLineZ
            EscribePolygonPolyLineZ(fs, recNumb)

      End Select
   End Sub


   Private Sub EscribePolygonPolyLine(ByVal fs As FileStream, ByVal recnumb As Int32)
      Dim RecordHeader As New SHPRecordHeader

      ' The header's length field comes from ContentLength, which excludes the header, so it must
      ' match exactly what the lines below write.
      RecordHeader.RecordNumber = recnumb
      RecordHeader.ContentLength = ContentLength()
      RecordHeader.Escribe(fs)

      Dim bw As New BinaryWriter(fs)

      ' Body fields go out in the same order LeePolygonPolyLine reads them; BinaryWriter writes
      ' them little-endian.
      bw.Write(mvarType)
      mvarBox.Escribe(fs)
      bw.Write(mvarNumParts)
      bw.Write(mvarNumPoints)
      For I = 1 To mvarNumParts
         bw.Write(Parts(I - 1))
      Next
      For I = 1 To mvarNumPoints
         bw.Write(Points(I - 1).x)
         bw.Write(Points(I - 1).y)
      Next

   End Sub
   Private Sub EscribePolygonPolyLineZ(ByVal fs As FileStream, ByVal recnumb As Int32)
      Dim RecordHeader As New SHPRecordHeader

      RecordHeader.RecordNumber = recnumb
      RecordHeader.ContentLength = ContentLength()
      RecordHeader.Escribe(fs)

      Dim bw As New BinaryWriter(fs)

      bw.Write(mvarType)
      mvarBox.Escribe(fs)
      bw.Write(mvarNumParts)
      bw.Write(mvarNumPoints)
      For I = 1 To mvarNumParts
         bw.Write(Parts(I - 1))  ' index to first point data for rings
      Next
      For I = 1 To mvarNumPoints
         bw.Write(Points(I - 1).x)
         bw.Write(Points(I - 1).y)
      Next
      ' The range fields come from AddPoint or LeeZ, and mvarM must hold mvarNumPoints values for
      ' the loop below.
      bw.Write(mvarZmin)
      bw.Write(mvarZmax)
      For I = 1 To mvarNumPoints
         bw.Write(Points(I - 1).z)    ' z array
      Next
      bw.Write(mvarMmin)
      bw.Write(mvarMmax)
      For I = 1 To mvarNumPoints
         bw.Write(mvarM(I - 1))
      Next
   End Sub

   Private Sub EscribeMultipoint(ByVal fs As FileStream, ByVal recNumb As Int32)
      Dim RecordHeader As New SHPRecordHeader

      RecordHeader.RecordNumber = recNumb
      RecordHeader.ContentLength = ContentLength()
      RecordHeader.Escribe(fs)

      Dim bw As New BinaryWriter(fs)
      bw.Write(mvarType)
      mvarBox.Escribe(fs)
      bw.Write(mvarNumPoints)

      For I = 1 To mvarNumPoints
         bw.Write(Points(I - 1).x)
         bw.Write(Points(I - 1).y)
      Next
   End Sub


   Private Sub EscribeMultipointZ(ByVal fs As FileStream, ByVal recNumb As Int32)
      Dim RecordHeader As New SHPRecordHeader

      RecordHeader.RecordNumber = recNumb
      RecordHeader.ContentLength = ContentLength()
      RecordHeader.Escribe(fs)

      Dim bw As New BinaryWriter(fs)
      bw.Write(mvarType)
      mvarBox.Escribe(fs)
      bw.Write(mvarNumPoints)
      For I = 1 To mvarNumPoints
         bw.Write(Points(I - 1).x)
         bw.Write(Points(I - 1).y)
      Next
      ' Same Z and M block layout that LeeZ reads.
      bw.Write(mvarZmin)
      bw.Write(mvarZmax)
      For I = 1 To mvarNumPoints
         bw.Write(Points(I - 1).z)  ' optional
      Next
      bw.Write(mvarMmin)
      bw.Write(mvarMmax)
      For I = 1 To mvarNumPoints
         bw.Write(mvarM(I - 1))
      Next
   End Sub


   Private Sub EscribePunto(ByVal fs As FileStream, ByVal recNumb As Int32)
      Dim RecordHeader As New SHPRecordHeader

      RecordHeader.RecordNumber = recNumb
      RecordHeader.ContentLength = ContentLength()
      RecordHeader.Escribe(fs)

      Dim bw As New BinaryWriter(fs)
      ' No box is written for a point, matching LeePoint, which rebuilds the box from the
      ' coordinates.
      bw.Write(mvarType)
      bw.Write(Points(0).x)
      bw.Write(Points(0).y)

   End Sub
 

   Private Sub EscribePuntoZ(ByVal fs As FileStream, ByVal recNumb As Int32)
      Dim RecordHeader As New SHPRecordHeader

      RecordHeader.RecordNumber = recNumb
      RecordHeader.ContentLength = ContentLength()
      RecordHeader.Escribe(fs)

      Dim bw As New BinaryWriter(fs)
      bw.Write(mvarType)
      bw.Write(Points(0).x)
      bw.Write(Points(0).y)
      bw.Write(Points(0).z)   ' optional
      ' mvarM(0) exists only after AddPoint on a PointZ record or after LeePointZ.
      bw.Write(mvarM(0))   ' optional
   End Sub
#End Region


   ''' <summary>
   ''' Writes the polygon as text through PrintLine to the already open file number ifile. Output is
   ''' a header line with two quoted names and a point count, then one x y line per point.
   ''' </summary>
   Public Sub EscribePoligonoBNA(ByVal ifile As Integer)
      Dim Comillas As String = Chr(34)

      Dim Tipo As String
      Dim NumPuntosPoligono As Int32
      Dim IndicePunto As Int32
      Dim Limite As Int32
      Dim InicioP As Int32
      Dim FinalP As Int32

      'Si el polígono es sólo de una parte o no.
      If NumParts = 1 Then
         Tipo = Comillas & "Poligono" & Comillas & "," & _
                Comillas & "Polígono " & Comillas & "," & NumPoints
         PrintLine(ifile, Tipo)
         For IndicePunto = 1 To Me.NumPoints
            PrintLine(ifile, Me.Points(IndicePunto - 1).x, Me.Points(IndicePunto - 1).y)
         Next
      Else
         ' Each island ring is followed by a repeat of Points(0), adding one line per part after
         ' the first: 3 parts and 12 points give 14.
         NumPuntosPoligono = Me.NumPoints + (Me.NumParts - 1)
         Tipo = Comillas & "Poligono Compuesto" & Comillas & "," & _
                Comillas & "Polígono " & Comillas & "," & NumPuntosPoligono
         PrintLine(ifile, Tipo)


         'El primer vértice que se lee en el shp es el contorno,
         'antes de los números se llama al punto periférico.
         InicioP = 0
         ' The first part ends just before Parts(1), the start of the second part.
         FinalP = Parts(1) - 1

         For IndicePunto = InicioP To FinalP
            PrintLine(ifile, Me.Points(IndicePunto).x, Me.Points(IndicePunto).y)
         Next

         'Una vez se tiene el punto periférico se obtienen 
         'los restantes puntos que son los contornos de los islas
         For j = 2 To Me.NumParts

            InicioP = Parts(j - 1)

            If j = Me.NumParts Then
               FinalP = Me.NumPoints - 1
            Else
               FinalP = Me.Parts(j) - 1
            End If

            For IndicePunto = InicioP To FinalP
               PrintLine(ifile, Me.Points(IndicePunto).x, Me.Points(IndicePunto).y)
            Next

            ' Returns to the first outer vertex after each island, so all rings join into one
            ' point sequence.
            PrintLine(ifile, Me.Points(0).x, Me.Points(0).y)
         Next

      End If


   End Sub

   ''' <summary>
   ''' Writes each part as its own record, with a quoted name numbered from 1 and the part's point
   ''' count written negated. With Parts = {0, 3} and 7 points, the headers carry -3 and -4.
   ''' </summary>
   Public Sub EscribePolilineaBNA(ByVal karch As Integer)
      Dim Comillas As String = Chr(34)

      Dim Tipo As String
      Dim Limite As Int32
      Dim i As Integer
      Dim InicioP As Int32
      Dim FinalP As Int32

      'ciclo que lee las líneas

      For i = 1 To Me.NumParts
         InicioP = Me.Parts(i - 1)
         If i = Me.NumParts Then
            FinalP = Me.NumPoints - 1
         Else
            FinalP = Me.Parts(i) - 1
         End If

         ' Points in this part, from its start index up to the next part's start minus one.
         Limite = FinalP - InicioP + 1

         Tipo = Comillas & "Línea " & i & Comillas & "," & _
                          Comillas & "Linea " & Comillas & "," & -Limite
         PrintLine(karch, Tipo)

         For IndicePunto = InicioP To FinalP
            PrintLine(karch, Me.Points(IndicePunto).x, Me.Points(IndicePunto).y)
         Next


      Next

   End Sub



End Class
