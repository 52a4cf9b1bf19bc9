' Holds a hazard scenario whose values are known at scattered points laid out section by section,
' with one Z value per point for each intensity and moment, and turns them into regular grids or
' bitmaps by linear interpolation over triangles. Loading, through the full constructor or Read,
' fills X, Y and Z, then builds the per-slice headers, then the cloud statistics, boundary polygon
' and triangle list; both steps must run before any lookup. GetZValueTriangular is the one
' interpolation path used by DrawBitMap and GetIntensityGrid, and it remembers the last triangle
' hit between calls. Write and Read share one binary record layout, which GetLengthNextScenario
' measures so a record can be skipped.
Imports WELTEZO.FileTypes
Imports Crisis.Geometry
Imports Crisis.Graph2
Imports System.IO
Imports System.Math
Imports System.Drawing
Public Class EscenarioLineal
	Private mvarEncabezado(,) As GridHeader
	Private X() As Double
	Private Y() As Double
	''' <summary>
	''' Arrays are 1-based: X(p), Y(p) and Z(p, intensity, moment) for point p; index 0 in every
	''' dimension is left unused.
	''' </summary>
	Private Z(,,) As Double 'por cada X,Y, almacena los valores de z de acuerdo a: Intensidad
	Private mvarNPorSeccion As Integer
	Private mvarFrequency As Double
	Private mvarName As String
	Public PolGen As New Poligono
	Public Triangulos As New ArrayList
	''' <summary>
	''' Index into Triangulos where the next lookup starts searching; successive nearby queries,
	''' such as a pixel scan, usually land in the same or an adjacent triangle.
	''' </summary>
	Private mvarUltimoTriangulo As Integer
	Private MuX As Double
	Private MuY As Double
	Private Sx As Double
	Private Sy As Double
	Private Ro As Double
	''' <summary>
	''' Inverse covariance matrix of the point cloud, used with indices 1 and 2 only; Eta uses it as
	''' a Mahalanobis distance.
	''' </summary>
	Private H(2, 2) As Double
	''' <summary>
	''' Largest Eta among the data points; query positions farther from the centroid than this are
	''' rejected before the polygon test.
	''' </summary>
	Private mvarEtamax As Double

	Public ReadOnly Property Frecuencia() As Double
		Get
			Return mvarFrequency
		End Get
	End Property

	Public ReadOnly Property Name() As String
		Get
			Return mvarName
		End Get
	End Property

	''' <summary>
	''' Shrinking X to one element makes NumPuntos return 0, so later loops over points do nothing.
	''' </summary>
	Public Sub Close()
		ReDim X(0)
		ReDim Y(0)
		ReDim Z(0, 0, 0)
		Triangulos.Clear()
		ReDim mvarEncabezado(0, 0)
	End Sub

	''' <summary>
	''' Sizes Z only so NumIntensities and NumMoments report the expected counts before Read or
	''' GetLengthNextScenario is called; there are no points yet.
	''' </summary>
	Public Sub New(ByVal numInt As Integer, ByVal numMom As Integer)
		ReDim X(0)
		ReDim Y(0)
		ReDim Z(0, numInt, numMom)
		ReDim mvarEncabezado(numInt, numMom)
		PolGen = New Poligono
	End Sub

	''' <summary>
	''' Copies from index 1 upward, so newX and newY need at least as many elements as the first
	''' dimension of newZ. mvarNPorSeccion must be set before PreparaTriangulos, which divides the
	''' point count by it.
	''' </summary>
	Public Sub New(ByVal newX() As Double, ByVal newY() As Double, ByVal newZ(,,) As Double, ByVal newPuntosPorSeccion As Integer, ByVal newFrequency As Double, ByVal newName As String)
		mvarFrequency = newFrequency
		mvarName = newName
		Dim N1 As Integer = newZ.GetUpperBound(0)
		Dim N2 As Integer = newZ.GetUpperBound(1)
		Dim N3 As Integer = newZ.GetUpperBound(2)
		ReDim X(N1)
		ReDim Y(N1)
		ReDim Z(N1, N2, N3)
		For i As Integer = 1 To N1
			X(i) = newX(i)
			Y(i) = newY(i)
			For j As Integer = 1 To N2
				For k As Integer = 1 To N3
					Z(i, j, k) = newZ(i, j, k)
				Next
			Next
		Next
		GeneraCabezas()
		mvarNPorSeccion = newPuntosPorSeccion
		PolGen = New Poligono
		PreparaTriangulos()
	End Sub

	''' <summary>
	''' Builds one GridHeader per intensity and moment, all sharing the cloud's X and Y bounding box
	''' and a 200 by 200 node count, each with its own Z range. The ±1.0E+20 sentinels are replaced
	''' by the first point seen; with no points they stay as they are.
	''' </summary>
	Private Sub GeneraCabezas()
		Dim Ni As Integer = NumIntensities
		Dim Ny As Integer = NumMoments
		Dim minX As Double = 1.0E+20
		Dim maxX As Double = -1.0E+20
		Dim minY As Double = 1.0E+20
		Dim maxY As Double = -1.0E+20
		Dim minZ(,) As Double
		Dim maxZ(,) As Double
		ReDim minZ(Ni, Ny)
		ReDim maxZ(Ni, Ny)
		For i As Integer = 1 To Ni
			For j As Integer = 1 To Ny
				minZ(i, j) = 1.0E+20
				maxZ(i, j) = -1.0E+20
			Next
		Next
		For p As Integer = 1 To NumPuntos
			minX = Min(minX, X(p))
			maxX = Max(maxX, X(p))
			minY = Min(minY, Y(p))
			maxY = Max(maxY, Y(p))
			For i As Integer = 1 To Ni
				For j As Integer = 1 To Ny
					maxZ(i, j) = Math.Max(maxZ(i, j), Z(p, i, j))
					minZ(i, j) = Math.Min(minZ(i, j), Z(p, i, j))
				Next
			Next
		Next
		ReDim mvarEncabezado(Ni, Ny)
		For i As Integer = 1 To Ni
			For j As Integer = 1 To Ny
				mvarEncabezado(i, j) = New GridHeader(Nx(), Nx(), minX, maxX, minY, maxY, minZ(i, j), maxZ(i, j))
			Next
		Next
	End Sub
	Default Public ReadOnly Property ValorZ(ByVal index As Integer, ByVal numInt As Integer, ByVal numMom As Integer) As Double
		Get
			Return Z(index, numInt, numMom)
		End Get
	End Property
	Public ReadOnly Property ArregloX() As Double()
		Get
			Return X
		End Get
	End Property
	Public ReadOnly Property ArregloY() As Double()
		Get
			Return Y
		End Get
	End Property
	Public ReadOnly Property ArregloZ() As Double(,,)
		Get
			Return Z
		End Get
	End Property

	Public Function CurrentScenarioHeader(ByVal numIntensity As Integer, ByVal numMoment As Integer) As GridHeader
		Return mvarEncabezado(numIntensity, numMoment)
	End Function

	''' <summary>
	''' Pixels where interpolation returns NaN are left untouched, so anything already in an
	''' existing bitmap stays visible outside the data area. Colours are scaled between the slice's
	''' Zlo and Zhi.
	''' </summary>
	Public Sub DrawBitMap(ByRef g As GraficaWELTEZO, ByVal numIntensity As Integer, ByVal numMoment As Integer, ByVal colorStr As ColorStructure)
		If g.BM Is Nothing Then
			g.BM = New Bitmap(g.EscalaPixels.Width, g.EscalaPixels.Height)
		End If
		Dim gh As GridHeader = CurrentScenarioHeader(numIntensity, numMoment)
		Dim point As New PointType
		Dim ColP As Color
		Dim zvalue As Double
		For i As Integer = 0 To g.EscalaPixels.Width - 1
			For j As Integer = 0 To g.EscalaPixels.Height - 1
				point.x = g.PixToLogX(i)
				point.y = g.PixToLogY(j)
				zvalue = GetZValueTriangular(point, numIntensity, numMoment)
				If Not Double.IsNaN(zvalue) Then
					ColP = colorStr.GetColor(zvalue, gh.Zhi, gh.Zlo)
					g.BM.SetPixel(i, j, ColP)
				End If
			Next
		Next

		' Triangle outlines are built from the first intensity and moment, whatever slice was
		' requested.
		For p As Integer = 0 To Triangulos.Count - 1
			Dim T1 As Crisis.Geometry.Triangulo = GetTriangulo(p, 1, 1)
			g.DibujaTriangulo(T1, Color.Gainsboro, 1)
		Next
	End Sub

	''' <summary>
	''' Samples the triangulated surface at every node of the slice's header; nodes outside the data
	''' area receive NaN.
	''' </summary>
	Public Sub GetIntensityGrid(ByRef grid(,) As Double, ByVal numIntensity As Integer, ByVal numMoment As Integer)
		Dim gh As GridHeader = mvarEncabezado(numIntensity, numMoment)
		ReDim grid(gh.Nx, gh.Ny)
		Dim point As PointType
		For i As Integer = 1 To gh.Nx
			For j As Integer = 1 To gh.Ny
				point = gh.GetCoordinates(i, j)
				grid(i, j) = GetZValueTriangular(point, numIntensity, numMoment)
			Next
		Next
	End Sub

	Public ReadOnly Property NumIntensities() As Integer
		Get
			If Z Is Nothing Then
				Return 0
			Else
				Return Z.GetUpperBound(1)
			End If
		End Get
	End Property

	Public ReadOnly Property NumMoments() As Integer
		Get
			If Z Is Nothing Then
				Return 0
			Else
				Return Z.GetUpperBound(2)
			End If
		End Get
	End Property

	''' <summary>
	''' Record layout: name, frequency, a grid header whose Nx holds the point count and Ny the
	''' points per section, then all X,Y pairs, then Z grouped by intensity, then moment, then
	''' point. The caller supplies the intensity and moment counts because the record does not store
	''' them.
	''' </summary>
	Public Sub Read(ByRef fs As FileStream, ByVal numIntensities As Integer, ByVal numMoments As Integer)
		Dim br As New BinaryReader(fs)

		mvarName = br.ReadString()
		mvarFrequency = br.ReadDouble()
		Dim gh As GridHeader = GridHeader.Read(fs)
		mvarNPorSeccion = gh.Ny
		Dim np As Integer = gh.Nx
		ReDim X(np), Y(np)
		ReDim Z(np, numIntensities, numMoments)
		For i As Integer = 1 To np
			X(i) = br.ReadDouble()
			Y(i) = br.ReadDouble()
		Next
		For intens As Integer = 1 To numIntensities
			For momen As Integer = 1 To numMoments
				For i As Integer = 1 To np
					Z(i, intens, momen) = br.ReadDouble()
				Next
			Next
		Next
		GeneraCabezas()
		PreparaTriangulos()
	End Sub

	''' <summary>
	''' Mirrors the layout Read expects; only the first slice's Z range goes into the header.
	''' Converting the counts to Short throws OverflowException above 32767.
	''' </summary>
	Public Sub Write(ByRef fs As FileStream)
		Dim bw As New BinaryWriter(fs)

		bw.Write(mvarName)
		bw.Write(mvarFrequency)
		Dim gh As GridHeader = mvarEncabezado(1, 1)
		bw.Write(ModGRN.getID(VersionesGRNSoportadas.Surfer_6))
		bw.Write(CType(NumPuntos(), Short))
		bw.Write(CType(mvarNPorSeccion, Short))
		bw.Write(gh.Xlo)
		bw.Write(gh.Xhi)
		bw.Write(gh.Ylo)
		bw.Write(gh.Yhi)
		bw.Write(gh.Zlo)
		bw.Write(gh.Zhi)
		gh = Nothing
		For i As Integer = 1 To NumPuntos
			bw.Write(X(i))
			bw.Write(Y(i))
		Next
		For intens As Integer = 1 To NumIntensities
			For momen As Integer = 1 To NumMoments
				For i As Integer = 1 To NumPuntos
					bw.Write(Z(i, intens, momen))
				Next
			Next
		Next
	End Sub

	Public ReadOnly Property NumPuntos() As Integer
		Get
			If X Is Nothing Then
				Return 0
			Else
				Return X.GetUpperBound(0)
			End If
		End Get
	End Property

	Public ReadOnly Property NumPuntosPorSeccion() As Integer
		Get
			Return mvarNPorSeccion
		End Get
	End Property

	''' <summary>
	''' Fits a bivariate normal to the cloud: means, standard deviations and correlation Ro, with H
	''' the inverse covariance matrix (det is Ro squared minus one). It then traces the outer
	''' polygon and splits each quad between adjacent sections into two triangles. With 4 points per
	''' section and 12 points: 3 sections, polygon vertices 1,5,9,10,11,12,8,4,3,2, and 2×3 quads
	''' giving 12 triangles, the first being (1,2,5) and (5,6,2).
	''' </summary>
	Private Sub PreparaTriangulos()
		Dim N As Integer = NumPuntos
		Dim eta As Double
		'_______CALCULO DE MEDIAS Y DESVIACIONES PATRON DE LA NUBE DE PUNTOS
		Dim SumX As Double = 0
		Dim SumY As Double = 0
		Dim SumXY As Double = 0
		Dim SumX2 As Double = 0
		Dim SumY2 As Double = 0
		For i As Integer = 1 To N
			SumX += X(i)
			SumY += Y(i)
			SumXY += X(i) * Y(i)
			SumX2 += X(i) * X(i)
			SumY2 += Y(i) * Y(i)
		Next
		MuX = SumX / N
		MuY = SumY / N
		Sx = Sqrt(SumX2 / N - MuX * MuX)
		Sy = Sqrt(SumY2 / N - MuY * MuY)
		Ro = (SumXY / N - MuX * MuY) / (Sx * Sy)
		Dim det As Double = -1.0# + Ro ^ 2
		H(1, 1) = -1.0# / ((Sx ^ 2) * det)
		H(1, 2) = Ro / (Sx * Sy * det)
		H(2, 1) = H(1, 2)
		H(2, 2) = -1.0# / ((Sy ^ 2) * det)
		'----encontrando la eta máxima dentro de la nube de puntos
		mvarEtamax = 0.0#
		For i As Integer = 1 To N
			eta = Me.Eta(X(i), Y(i))
			mvarEtamax = Max(mvarEtamax, eta)
		Next
		'__________________________________
		PolGen.Clear()
		Dim conta As Integer = 0
		' Integer division drops trailing points that do not fill a whole section.
		Dim NumSecciones As Integer = NumPuntos \ mvarNPorSeccion
		For i As Integer = 1 To NumSecciones
			conta += 1
			PolGen.AddVertice(conta, GetValueLinealIJ(i, 1))
		Next
		For j As Integer = 2 To mvarNPorSeccion - 1
			conta += 1
			PolGen.AddVertice(conta, GetValueLinealIJ(NumSecciones, j))
		Next
		For i As Integer = NumSecciones To 1 Step -1
			conta += 1
			PolGen.AddVertice(conta, GetValueLinealIJ(i, mvarNPorSeccion))
		Next
		For j As Integer = mvarNPorSeccion - 1 To 2 Step -1
			conta += 1
			PolGen.AddVertice(conta, GetValueLinealIJ(1, j))
		Next
		'---------------esto cuenta solo para las secciones regulares
		Triangulos.Clear()
		For i As Integer = 1 To NumSecciones - 1
			Dim ISeccion As Integer = i
			Dim ISeccionMenos1 As Integer = i + 1
			For j As Integer = 1 To mvarNPorSeccion - 1
				Dim JPunto As Integer = j
				Dim JPuntoMas1 As Integer = j + 1
				' Elements 1 to 3 hold point indices; element 0 is unused.
				Dim p1(3) As Integer
				Dim p2(3) As Integer
				p1(1) = GetIndiceLinealIJ(ISeccion, JPunto)
				p1(2) = GetIndiceLinealIJ(ISeccion, JPuntoMas1)
				p1(3) = GetIndiceLinealIJ(ISeccionMenos1, JPunto)
				p2(1) = GetIndiceLinealIJ(ISeccionMenos1, JPunto)
				p2(2) = GetIndiceLinealIJ(ISeccionMenos1, JPuntoMas1)
				p2(3) = GetIndiceLinealIJ(ISeccion, JPuntoMas1)
				Triangulos.Add(p1)
				Triangulos.Add(p2)
			Next
		Next
		mvarUltimoTriangulo = 1
	End Sub

	''' <summary>
	''' Square root of the quadratic form uᵀHu with u the offset from the mean, i.e. distance in
	''' standard deviations along the cloud's own axes.
	''' </summary>
	Private Function Eta(ByVal x As Double, ByVal y As Double) As Double
		Dim u1 As Double = x - MuX
		Dim u2 As Double = y - MuY
		Return Math.Sqrt((u1 * (u1 * H(1, 1) + u2 * H(2, 1))) + (u2 * (u1 * H(1, 2) + u2 * H(2, 2))))
	End Function

	''' <summary>
	''' Section i, position j maps to linear index (i−1)·NPorSeccion + j; with 4 per section,
	''' section 2, point 3 is index 7.
	''' </summary>
	Private Function GetValueLinealIJ(ByVal ISeccion As Integer, ByVal JPunto As Integer) As PointType
		Dim index As Integer = ((ISeccion - 1) * mvarNPorSeccion + JPunto)
		Return New PointType(X(index), Y(index), 0.0#)
	End Function

	Private Function GetIndiceLinealIJ(ByVal ISeccion As Integer, ByVal JPunto As Integer) As Integer
		Return (ISeccion - 1) * mvarNPorSeccion + JPunto
	End Function

	Private Function GetTriangulo(ByVal index As Integer, ByVal numInt As Integer, ByVal numMom As Integer) As Crisis.Geometry.Triangulo
		Dim triArr() As Integer = DirectCast(Triangulos(index), Integer())
		Dim p1 As New PointType(X(triArr(1)), Y(triArr(1)), Z(triArr(1), numInt, numMom))
		Dim p2 As New PointType(X(triArr(2)), Y(triArr(2)), Z(triArr(2), numInt, numMom))
		Dim p3 As New PointType(X(triArr(3)), Y(triArr(3)), Z(triArr(3), numInt, numMom))
		Return Crisis.Geometry.Triangulo.LlenaConVertices(p1, p2, p3)
	End Function

	''' <summary>
	''' Returns NaN outside the data area, tested first with the cheap Eta limit and then with the
	''' boundary polygon. Inside, it tries the cached triangle, then scans outward alternating one
	''' step back and one forward; the first triangle containing the point is cached and its plane
	''' gives Z through CalculaH.
	''' </summary>
	Public Function GetZValueTriangular(ByVal Posicion As PointType, ByVal numIntensity As Integer, ByVal numMoment As Integer) As Double
		Dim eta As Double = Me.Eta(Posicion.x, Posicion.y)
		If eta > mvarEtamax Then Return Double.NaN
		If Not PolGen.InsidePol(Posicion) Then 'si no está dentro del polígono externo. . .
			Return Double.NaN
		End If
		Dim Triangulo As Crisis.Geometry.Triangulo
		Triangulo = GetTriangulo(mvarUltimoTriangulo, numIntensity, numMoment)
		If Triangulo.InsideTriangulo(Posicion) Then
			Return Triangulo.CalculaH(Posicion.x, Posicion.y)
		Else
			Dim NextTri As Integer
			Dim NextTriPos As Integer
			Dim H As Double
			Dim count As Integer = 1
			Dim stillInside As Boolean = False
			Dim NumTriangulos As Integer
			Do
				stillInside = False
				'------PARA ATRAS
				NextTri = mvarUltimoTriangulo - count
				If NextTri >= 0 Then
					stillInside = True
					Triangulo = GetTriangulo(NextTri, numIntensity, numMoment)
					If Triangulo.InsideTriangulo(Posicion) Then
						mvarUltimoTriangulo = NextTri
						H = Triangulo.CalculaH(Posicion.x, Posicion.y)
						Return H
					End If
				End If
				'------HACIA ADELANTE
				NextTriPos = mvarUltimoTriangulo + count
				NumTriangulos = Triangulos.Count - 1
				If NextTriPos <= NumTriangulos Then
					stillInside = True
					Triangulo = GetTriangulo(NextTriPos, numIntensity, numMoment)
					If Triangulo.InsideTriangulo(Posicion) Then
						mvarUltimoTriangulo = NextTriPos
						H = Triangulo.CalculaH(Posicion.x, Posicion.y)
						Return H
					End If
				End If
				count += 1
			Loop While stillInside
			Beep()
			Return Double.NaN
		End If
	End Function


	''' <summary>
	''' Reads name and frequency into this object, then the grid header, leaving the stream just
	''' past the header, and returns the byte length of the whole record from its start.
	''' NumIntensities and NumMoments come from the current Z array, so the object must already be
	''' sized. With Nx 100, 2 intensities and 3 moments the data after the header is 8×100×(2+6) =
	''' 6400 bytes.
	''' </summary>
	Public Function GetLengthNextScenario(ByRef fs As FileStream) As Long
		Dim br As New BinaryReader(fs)
		Dim p As Long = fs.Position
		Dim tname As String = br.ReadString()
		Dim tfrequency As Double = br.ReadDouble()
		Dim length1 As Long = fs.Position - p
		mvarName = tname
		mvarFrequency = tfrequency
		Dim enc As GridHeader = GridHeader.Read(fs)
		Return length1 + ModGRN.Surfer6HeaderLength() + 8 * enc.Nx * (2 + NumIntensities * NumMoments)
	End Function

	''' <summary>
	''' Node count per axis for the generated headers.
	''' </summary>
	Public Shared Function Nx() As Short
		Return 200
	End Function
End Class
