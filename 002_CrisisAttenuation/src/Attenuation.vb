' Describes and evaluates ground-motion attenuation models for a seismic hazard computation.
' Ordenadas holds spectral ordinate ranges and generates log-spaced intensity levels.
' ModeloAtenuacion either loads a user table from text or binary data or selects a built-in model,
' and Calaca then returns a lognormal random variable for a period, magnitude, distance and depth.
' Table models are stored in natural logs and interpolated over period, magnitude and log
' distance; built-in models delegate to ModelosBuiltIn, whose coefficient tables are filled by
' Initialize and shared through the MODBI array. MODBI entries must be initialized and TipoBuiltIn
' set before either reader runs, and a reader must run before Calaca.
Imports Crisis.GeneralFunctions
Imports Crisis.GeneralFunctions.Enumerations
Imports Crisis.GeneralFunctions.Text
Imports WELTEZO.RandomFunctions
Imports System.IO

<CLSCompliant(True)> Public Module Attenuation

	''' <summary>
	''' Module-wide instance of the bilinear factor lookup; its constructor fills the FT, M and T
	''' tables when the instance is created.
	''' </summary>
	Private DF As New ESitioDF

#Region "Ordenadas Espectrales"
	''' <summary>
	''' Holds one spectral ordinate: a structural period T, the smallest and largest intensity
	''' (Amin, Amax) and their units. The number of intensity levels NA is shared by every instance,
	''' so SetNA affects all ordinates at once.
	''' </summary>
	<CLSCompliant(True)> Public Structure Ordenadas
		' Define una ordenada espectral
		' En cada caso pueden ser o desplazamientos, O ACELERACIONES
		Public Shared NCMAX As Short = 100
		Private mvarAmin As Double
		Private mvarAmax As Double
		Private mvarT As Double
		Private mvarUnidades As String
		''' <summary>
		''' Shared rather than per instance, so Iguala, Llena and Limpia leave it untouched.
		''' </summary>
		Private Shared mvarNA As Integer
		' Copie los valores de las nuevas variables
		Public Sub Iguala(ByVal newOspec As Ordenadas)
			mvarAmin = newOspec.mvarAmin
			mvarAmax = newOspec.mvarAmax
			mvarT = newOspec.mvarT
			mvarUnidades = newOspec.mvarUnidades
		End Sub
		Public ReadOnly Property Unidades() As String
			Get
				Unidades = mvarUnidades
			End Get
		End Property
		Public ReadOnly Property Amin() As Double
			Get
				Amin = mvarAmin
			End Get
		End Property
		Public Shared ReadOnly Property NA() As Integer
			Get
				NA = mvarNA
			End Get
		End Property
		''' <summary>
		''' Logarithmic step between consecutive intensity levels: ln(Amax/Amin) split into NA - 1
		''' equal parts. A finite step needs Amin &gt; 0, Amax &gt; 0 and NA of at least 2.
		''' </summary>
		Private ReadOnly Property Delta() As Double
			Get
				Delta = Math.Log(mvarAmax / mvarAmin) / (mvarNA - 1)
			End Get
		End Property
		Public ReadOnly Property Amax() As Double
			Get
				Amax = mvarAmax
			End Get
		End Property
		Public ReadOnly Property T() As Double
			Get
				T = mvarT
			End Get
		End Property
		''' <summary>
		''' Sets the level count for every ordinate; call it before IntensityLevel, since Delta
		''' divides by NA - 1.
		''' </summary>
		Public Shared Sub SetNA(ByVal newNA As Integer)
			mvarNA = newNA
		End Sub
		''' <summary>
		''' Sets all fields at once without checks; IsValid reports whether the result forms a
		''' usable range.
		''' </summary>
		Public Sub Llena(ByVal newAmin As Double, ByVal newAmax As Double, _
		ByVal newT As Double, ByVal newUnidades As String)
			mvarAmin = newAmin
			mvarAmax = newAmax
			mvarT = newT
			mvarUnidades = newUnidades
		End Sub
		''' <summary>
		''' Resets to zeros and an empty unit string, a state that IsValid rejects.
		''' </summary>
		Public Sub Limpia()
			mvarAmin = 0
			mvarAmax = 0
			mvarT = 0
			mvarUnidades = ""
		End Sub
		''' <summary>
		''' Returns the Ia-th level of a geometric sequence running from Amin to Amax. Example: Amin
		''' = 1, Amax = 100, NA = 3 gives Delta = ln(100)/2 ≈ 2.303, so the levels are 1, 10 and 100
		''' for Ia = 1, 2, 3. An Ia outside 1..NA extrapolates the same sequence.
		''' </summary>
		Public Function IntensityLevel(ByVal Ia As Integer) As Double
			' Calcula el valor de a para Ia = 1, 2 , ... , NumIntCalculos
			IntensityLevel = Amin * Math.Exp((Ia - 1) * Delta)
		End Function

		''' <summary>
		''' Builds a text row in the order T, Amin, Amax, units. DescifraLinea splits on commas, so
		''' only a row written with Separador = "," can be read back by it; the default of two
		''' spaces cannot.
		''' </summary>
		Public Function ToLine(Optional ByVal Separador As String = "  ") As String
			' Escribe una linea de texto para la tabla de ordenadas
			ToLine = ""
			ToLine += Format(mvarT, "scientific") & Separador
			ToLine += Format(mvarAmin, "scientific") & Separador
			ToLine += Format(mvarAmax, "scientific") & Separador
			ToLine += mvarUnidades
		End Function
		''' <summary>
		''' Parses a comma-separated row in the order T, Amin, Amax, units, the same order ToLine
		''' writes. A row with fewer than four fields raises an index exception. CDbl follows the
		''' current culture's number format, and the unit field keeps any surrounding spaces.
		''' </summary>
		Public Shared Function DescifraLinea(ByRef Linea As String) As Ordenadas
			' Lee una linea de texto para la tabla de ordenadas
			Dim Trozos As String(), Unidades As String
			Dim Amin As Double, Amax As Double, T As Double
			DescifraLinea = New Ordenadas
			Trozos = Split(Linea, ",")
			T = CDbl(Trozos(0))
			Amin = CDbl(Trozos(1))
			Amax = CDbl(Trozos(2))
			Unidades = Trozos(3)
			DescifraLinea.Llena(Amin, Amax, T, Unidades)
		End Function
		''' <summary>
		''' True only when both bounds are positive and Amax exceeds Amin, which Delta and
		''' IntensityLevel need for a finite, increasing sequence.
		''' </summary>
		Public Function IsValid() As Boolean
			If mvarAmin > 0 And mvarAmax > 0 And mvarAmax > mvarAmin Then
				Return True
			Else
				Return False
			End If
		End Function
	End Structure
#End Region

#Region "ESitioDF"
	''' <summary>
	''' Bilinear lookup of a factor over magnitude (the rows of FT, matched to M) and period (the
	''' columns, matched to T). All arrays are used from index 1, and index 0 stays unused.
	''' </summary>
	<CLSCompliant(True)>
	Public Class ESitioDF

		''' <summary>
		''' FT(I, J) is the factor for magnitude M(I) and period T(J).
		''' </summary>
		Private FT(3, 10) As Double
		Private M(3) As Double, T(10) As Double

		Public Sub New()
			' Periodo especifico: 0.01 s
			FT(1, 1) = 0.8 : FT(1, 2) = 0.9 : FT(1, 3) = 1.0
			FT(1, 4) = 1.2 : FT(1, 5) = 1.5 : FT(1, 6) = 2.3 : FT(1, 7) = 2.3
			FT(1, 8) = 1.6 : FT(1, 9) = 1.3 : FT(1, 10) = 1.1
			' Periodo especifico: 0.1 s
			FT(2, 1) = 0.8 : FT(2, 2) = 0.9 : FT(2, 3) = 1.0
			FT(2, 4) = 1.2 : FT(2, 5) = 1.5 : FT(2, 6) = 2.3 : FT(2, 7) = 2.3
			FT(2, 8) = 1.6 : FT(2, 9) = 1.3 : FT(2, 10) = 1.1
			' Periodo especifico: 0.3 s
			FT(3, 1) = 0.8 : FT(3, 2) = 0.9 : FT(3, 3) = 1.0
			FT(3, 4) = 1.2 : FT(3, 5) = 1.5 : FT(3, 6) = 2.3 : FT(3, 7) = 2.3
			FT(3, 8) = 1.6 : FT(3, 9) = 1.3 : FT(3, 10) = 1.1
			' M and T must ascend so that the searches in a find the bracketing pair.
			M(1) = 6 : M(2) = 7 : M(3) = 8
			T(1) = 0.01 : T(2) = 0.1 : T(3) = 0.3 : T(4) = 0.5 : T(5) = 1
			T(6) = 2 : T(7) = 3 : T(8) = 4 : T(9) = 5 : T(10) = 6
		End Sub

		''' <summary>
		''' Interpolates FT bilinearly. Inputs below the first or above the last grid value are
		''' clamped to the edge row or column, so there is no extrapolation. Example: Magnitud = 6.5
		''' and Periodo = 0.75 give I1 = 1, I2 = 2, eta = 0.5 and J1 = 4, J2 = 5, csi = 0.5. The
		''' four corners are 1.2, 1.2, 1.5 and 1.5, each with weight 0.25, so a = 1.35.
		''' </summary>
		Public Function a(ByVal Magnitud As Double, ByVal Periodo As Double) As Double
			Dim I1, I2, J1, J2 As Integer, eta, csi As Double
			Dim eta1, csi1, F11, F21, F22, F12 As Double
			' The magnitude weight eta is 0 at the lower row and 1 at the upper row. Outside the
			' range both rows are the same edge row, so eta only picks that row.
			If Magnitud < M(1) Then
				I1 = 1 : I2 = 1 : eta = 0
			ElseIf Magnitud > M(3) Then
				I1 = 3 : I2 = 3 : eta = 1
			Else
				For I As Integer = 2 To 3
					If Magnitud <= M(I) Then
						I1 = I - 1 : I2 = I
						eta = (Magnitud - M(I1)) / (M(I2) - M(I1))
						Exit For
					End If
				Next I
			End If
			If Periodo < T(1) Then
				J1 = 1 : J2 = 1 : csi = 0
			ElseIf Periodo > T(10) Then
				J1 = 10 : J2 = 10 : csi = 1
			Else
				' The first T(J) not below Periodo closes the interval. Periodo equal to T(1)
				' gives the pair 1, 2 with csi = 0; equal to an interior T(J) gives csi = 1 at the
				' upper end.
				For J As Integer = 2 To 10
					If Periodo <= T(J) Then
						J1 = J - 1 : J2 = J
						csi = (Periodo - T(J1)) / (T(J2) - T(J1))
						Exit For
					End If
				Next J
			End If
			eta1 = 1 - eta : csi1 = 1 - csi
			F11 = FT(I1, J1) : F21 = FT(I2, J1) : F22 = FT(I2, J2) : F12 = FT(I1, J2)
			' Standard bilinear weights; they sum to 1, so four equal corner values return that
			' value unchanged.
			a = eta1 * csi1 * F11 + csi1 * eta * F21 + csi * eta * F22 + eta1 * csi * F12
		End Function

	End Class
#End Region

#Region "Tablas"
	''' <summary>
	''' Wraps a one-dimensional array so that an array of these can hold one vector per period.
	''' </summary>
	<CLSCompliant(True)>
	Public Structure Tabla1D
		Public Valor() As Double
	End Structure
	''' <summary>
	''' Wraps a two-dimensional array so that an array of these can hold one magnitude-by-distance
	''' grid per period.
	''' </summary>
	<CLSCompliant(True)>
	Public Structure Tabla2D
		Public Valor(,) As Double
	End Structure
#End Region

#Region "Modelos de Atenuacion"
	''' <summary>
	''' One attenuation model. TipoBuiltIn 0 means a table read from a file into the log-space
	''' arrays below; values 1 to NUM_MODBI select an entry of the shared MODBI array, whose
	''' coefficients give the motion directly. All per-period arrays are used from index 1.
	''' </summary>
	<CLSCompliant(True)>
	Public Structure ModeloAtenuacion
		Public Shared NUM_MODBI As Short = 4
		''' <summary>
		''' Upper limits for NMag and NRaD, checked by both readers.
		''' </summary>
		Public Shared Max_No_Mag As Short = 20
		Public Shared Max_No_R As Short = 50
		''' <summary>
		''' Shared by every ModeloAtenuacion and sized NUM_MODBI + 1, so entries 1 to NUM_MODBI line
		''' up with TipoBuiltIn and entry 0 is not selected by any built-in number. Each entry needs
		''' ModelosBuiltIn.Initialize before use.
		''' </summary>
		Public Shared MODBI() As ModelosBuiltIn = New ModelosBuiltIn(NUM_MODBI) {}
		Public NombreModelo As String
		Public Acel() As Tabla2D
		''' <summary>
		''' When Sla(J).Valor(0) &gt; 0 it is a single sigma for period J; a value of 0 or less
		''' means per-magnitude sigmas are held in Valor(1 to NMag).
		''' </summary>
		Public Sla() As Tabla1D
		''' <summary>
		''' Truncation rule per period: 0 means none, a positive value is an absolute upper limit,
		''' and a negative value sets the limit that many sigmas above the median (see Calaca).
		''' </summary>
		Public WAmax() As Double
		''' <summary>
		''' Coefficient added in log space per unit of |H|, one per period.
		''' </summary>
		Public CoefH() As Double
		Public Periodos() As Double
		''' <summary>
		''' Magnitude grid: Minf plus (I - 1) * DMag for I = 1 to NMag.
		''' </summary>
		Public Minf As Double, DMag As Double
		Public NMag As Integer
		''' <summary>
		''' Distance grid in natural logs: Rinf plus (L - 1) * DRad; both are stored as logs after
		''' reading.
		''' </summary>
		Public Rinf As Double, DRad As Double
		Public NRaD As Integer
		Public TipoDis As TipoDistancia
		Public TipoBuiltIn As Short
		''' <summary>
		''' Model options passed to the built-in formulas; ModelosBuiltIn.NombreParametroBuiltIn
		''' gives their meaning for each model.
		''' </summary>
		Public Parametros() As Double
		''' <summary>
		''' WAmaxBI is the truncation value for built-in models; CoefUnidades divides the built-in
		''' median to change its units.
		''' </summary>
		Public WAmaxBI, CoefUnidades As Double

		''' <summary>
		''' Sizes the table arrays for a known number of periods, magnitudes and distances, all from
		''' index 1. Parametros gets slots 1 to 3.
		''' </summary>
		Public Sub Initialize(ByVal NPeriodos As Integer, ByVal NMagnitudes As Integer, ByVal NDistancias As Integer)
			' Dimensiona los arrays de los valores de los periodos y los parametros de la ley
			ReDim Parametros(3)
			ReDim Acel(NPeriodos)
			ReDim Sla(NPeriodos)
			' Dimensiona los valores
			For J As Integer = 1 To NPeriodos
				ReDim Acel(J).Valor(NMagnitudes, NDistancias)
				ReDim Sla(J).Valor(NMagnitudes)
			Next J
			ReDim WAmax(NPeriodos)
			ReDim CoefH(NPeriodos)
			ReDim Periodos(NPeriodos)
		End Sub

		''' <summary>
		''' For a table model this is the upper bound of Periodos, which equals the period count
		''' because index 0 is not used. For a built-in model it comes from MODBI.
		''' </summary>
		Public ReadOnly Property NumPeriodos() As Integer
			Get
				Select Case TipoBuiltIn
					Case 0
						If Periodos Is Nothing Then
							NumPeriodos = 0
						Else
							NumPeriodos = UBound(Periodos)
						End If
					Case Else
						NumPeriodos = MODBI(TipoBuiltIn).NumPeriodos
				End Select
			End Get
		End Property

		''' <summary>
		''' Loads the model and returns an empty string on success or the accumulated error text
		''' otherwise. For TipoBuiltIn 0 the text file holds Minf, Mmax and NMag; then a line with
		''' Rmin, Rmax, NRaD and an optional distance-type code; then, for each period, a header
		''' line with period, sigma, optional WAmax and CoefH. Each header is followed by NMag times
		''' NRaD values, magnitude outer and distance inner, and, when sigma is 0 or less, by NMag
		''' sigmas.
		''' </summary>
		Public Function LeeTablaAtenuacion(ByVal OrdEsp() As Ordenadas) As String
			Dim FDat As Integer, M2 As Double
			Dim Mensaje As String, Mensaje2 As String
			Const Rmin As Integer = 20, Rmax As Double = 200
			Dim A As String, NumDatos As Integer
			' Receives the fields of one parsed line; the code reads them from index 1.
			Dim Mag(10) As Object
			Dim J As Integer
			Dim SiNegativo As Boolean
			Dim Msg(8) As String
			Msg(1) = "Blank file name for attenuation model "
			Msg(2) = "File for attenuation model does not exist "
			Msg(3) = "Wrong number of magnitudes in attenuation model "
			Msg(4) = "Wrong number of distances in attenuation model "
			Msg(5) = "Wrong format in attenuation model "
			Msg(6) = "Intensities equal to zero are not valid in attenuation model "
			Msg(7) = "A value of standard deviation is cero in model "
			Msg(8) = "Inconsistency in the periods of attenuation table "
			Mensaje = "" : Mensaje2 = "" : LeeTablaAtenuacion = ""
			Try
				Select Case TipoBuiltIn
					Case 0
						' Lee los datos del archivo de la tabla
						FDat = FreeFile()
						Mensaje2 = NombreModelo
						' An empty file name ends the call with a message before anything is read.
						If Mensaje2 = "" Then
							LeeTablaAtenuacion = "Blank file for attenuation model"
							FileClose(FDat)
							Exit Function
						End If
						' Checking existence first returns a message instead of letting FileOpen
						' throw.
						If (My.Computer.FileSystem.FileExists(Mensaje2) = False) And TipoBuiltIn = 0 Then
							LeeTablaAtenuacion = "File " & Mensaje2 & " does not exist"
							FileClose(FDat)
							Exit Function
						End If
						FileOpen(FDat, Mensaje2, OpenMode.Input)
						Input(FDat, Minf)
						Input(FDat, M2)
						Input(FDat, NMag)
						' DMag is derived before the NMag check. Invalid counts are reported, but
						' reading continues so that every problem ends up in one message. Example:
						' Minf = 5, Mmax = 8, NMag = 7 gives DMag = 0.5.
						DMag = (M2 - Minf) / (NMag - 1)
						If NMag < 2 Or NMag > Max_No_Mag Then
							Mensaje = "Wrong number of magnitudes in attenuation model " & Mensaje2 & ". Number of magnitudes must be between 2 and " & Max_No_Mag
						End If
						' Lee las distancias y la columna de errores
						A = LineInput(FDat)
						' The returned count is treated as the number of fields on the line, so a
						' fourth field selects the distance type.
						NumDatos = Descifra(A, Mag)
						Rinf = CDbl(Mag(1))
						M2 = CDbl(Mag(2))
						NRaD = CInt(Mag(3))
						If NumDatos = 4 Then
							' Codes 0 and 1 both mean TipoDistancia.RR; any unlisted code leaves
							' TipoDis as it was.
							Select Case CInt(Mag(4))
								Case 0, 1
									TipoDis = TipoDistancia.RR
								Case 2
									TipoDis = TipoDistancia.EPI
								Case 3
									TipoDis = TipoDistancia.JB
								Case 4
									TipoDis = TipoDistancia.Meanoflog
							End Select
						Else
							TipoDis = TipoDistancia.RR
						End If
						' Distances become logs so that the grid is evenly spaced in ln R.
						' Example: Rmin = 1, Rmax = 200, NRaD = 20 gives Rinf = 0 and DRad =
						' ln(200)/19 ≈ 0.279.
						Rinf = Math.Log(Rinf)
						M2 = Math.Log(M2)
						DRad = (M2 - Rinf) / (NRaD - 1)
						If NRaD < 2 Or NRaD > Max_No_R Then
							Mensaje = Mensaje & Chr(13) & "Wrong number of distances in attenuation model " & Mensaje2 & ". Number of distances must be between 2 and " & Max_No_R
						End If
						' J counts the periods read so far and becomes the upper bound of every
						' per-period array.
						J = 0
						' Each pass reads one period block. The file does not store the number of
						' periods; it is set by how many blocks appear before end of file.
						Do While (Not (EOF(FDat)))
							J = J + 1
							' Preserve keeps earlier periods, and Acel(J) and Sla(J) are then
							' sized fresh for the new period only.
							ReDim Preserve Periodos(J)
							ReDim Preserve Acel(J)
							ReDim Preserve Sla(J)
							ReDim Acel(J).Valor(NMag, NRaD)
							ReDim Sla(J).Valor(NMag)

							ReDim Preserve WAmax(J), CoefH(J)

							A = LineInput(FDat)
							NumDatos = Descifra(A, Mag)
							Periodos(J) = CDbl(Mag(1))
							Sla(J).Valor(0) = CDbl(Mag(2))
							' Missing WAmax or CoefH fields default to 0, which means no
							' truncation and no depth term.
							If NumDatos >= 3 Then WAmax(J) = CDbl(Mag(3)) Else WAmax(J) = 0
							If NumDatos >= 4 Then CoefH(J) = CDbl(Mag(4)) Else CoefH(J) = 0

							SiNegativo = False
							For I As Integer = 1 To NMag
								For L As Integer = 1 To NRaD
									Input(FDat, M2)
									' Values of zero or less are replaced by 1E-20 before the log,
									' so the stored value is about -46.
									If M2 <= 0 Then M2 = 1.0E-20
									If M2 <= 0 Then
										If Not SiNegativo Then
											Mensaje = Mensaje & Chr(13) & Chr(10) & Msg(6) & Mensaje2
											SiNegativo = True
											Acel(J).Valor(I, L) = 1.0E-20
										End If
									Else
										Acel(J).Valor(I, L) = Math.Log(M2)
									End If
								Next L
							Next I
							' The header's sigma field decides whether NMag per-magnitude sigmas
							' follow the value block.
							If Sla(J).Valor(0) <= 0 Then
								SiNegativo = False
								For I As Integer = 1 To NMag
									Input(FDat, Sla(J).Valor(I))
									If Sla(J).Valor(I) <= 0 Then
										If Not SiNegativo Then
											Mensaje = Mensaje & Chr(13) & Msg(7) & Mensaje2
											SiNegativo = True
										End If
									End If
								Next I
							End If
						Loop
						' OrdEsp is read from index 1 with its last entry at UBound. The table
						' must start at or below the first computation period and end at or above
						' the last.
						Dim SizeOrdEsp As Integer = UBound(OrdEsp)
						If Periodos(1) > OrdEsp(1).T Or Periodos(NumPeriodos) < OrdEsp(SizeOrdEsp).T Then
							Mensaje = Mensaje & Chr(13) & "Range of periods given in attenuation table " & Mensaje2 & "does not contain the range of the computation spectral periods"
						End If
						FileClose(FDat)
						LeeTablaAtenuacion = Mensaje
					' Built-in models read no file. The distance grid is fixed at 20 log-spaced
					' points from MODBI.Rmin to 200, and every period gets WAmaxBI as its
					' truncation value.
					Case 1 To NUM_MODBI
						NRaD = Rmin
						Rinf = Math.Log(MODBI(TipoBuiltIn).Rmin)
						M2 = Math.Log(Rmax)
						DRad = (M2 - Rinf) / (NRaD - 1)
						TipoDis = MODBI(TipoBuiltIn).TipoDis
						Dim NP As Integer = MODBI(TipoBuiltIn).NumPeriodos
						ReDim WAmax(NP), CoefH(NP)

						For J = 1 To NP
							WAmax(J) = WAmaxBI
						Next J
					Case Else
						Throw New IndexOutOfRangeException("Invalid attenuation model number")
				End Select
			Catch ex As Exception
				LeeTablaAtenuacion = Mensaje & Chr(13) & ex.Message & "  " & Mensaje2
				FileClose(FDat)
			End Try
		End Function


		''' <summary>
		''' Binary counterpart of LeeTablaAtenuacion that reads the layout WriteTablaBinaria writes
		''' and returns a list of messages, empty on success. Unlike the text form, the data store
		''' the period count and the distance type, and always include both WAmax and CoefH.
		''' </summary>
		Public Function LlenaTablaAtenuacionBinaria(ByVal br As BinaryReader, ByVal ordEsp() As Ordenadas) As ArrayList
			Dim lista As New ArrayList
			Dim M2 As Double
			Try
				Select Case TipoBuiltIn
					Case 0
						Minf = br.ReadDouble()
						M2 = br.ReadDouble()
						NMag = br.ReadInt32()
						DMag = (M2 - Minf) / (NMag - 1)
						If NMag < 2 Or NMag > Max_No_Mag Then
							lista.Add("Wrong number of magnitudes in attenuation model " & NombreModelo & ". Number of magnitudes must be between 2 and " & Max_No_Mag)
						End If
						Rinf = br.ReadDouble()
						M2 = br.ReadDouble()
						NRaD = br.ReadInt32()
						' The distance type is stored as its integer enum value.
						TipoDis = CType(br.ReadInt32, TipoDistancia)
						Rinf = Math.Log(Rinf)
						M2 = Math.Log(M2)
						DRad = (M2 - Rinf) / (NRaD - 1)
						If NRaD < 2 Or NRaD > Max_No_R Then
							lista.Add("Wrong number of distances in attenuation model " & NombreModelo & ". Number of distances must be between 2 and " & Max_No_R)
						End If
						' Period count, as written from NumPeriodos by WriteTablaBinaria.
						Dim numValores As Integer = br.ReadInt32()
						For J As Integer = 1 To numValores
							ReDim Preserve Periodos(J)
							ReDim Preserve Acel(J)
							ReDim Preserve Sla(J)
							ReDim Acel(J).Valor(NMag, NRaD)
							ReDim Sla(J).Valor(NMag)
							ReDim Preserve WAmax(J), CoefH(J)

							Periodos(J) = br.ReadDouble()
							Sla(J).Valor(0) = br.ReadDouble()
							WAmax(J) = br.ReadDouble() : CoefH(J) = br.ReadDouble()
							For I As Integer = 1 To NMag
								For L As Integer = 1 To NRaD
									M2 = br.ReadDouble
									' A zero becomes 1E-20 so its log is finite. A negative value
									' is reported with its period, magnitude and distance indices
									' and stored as ln(1E-20).
									If M2 = 0 Then M2 = 1.0E-20
									If M2 < 0 Then
										lista.Add("Negative value found in attenuation table. J, K, L = " & J & ", " & I & ", " & L)
										Acel(J).Valor(I, L) = Math.Log(1.0E-20)
									Else
										Acel(J).Valor(I, L) = Math.Log(M2)
									End If
								Next L
							Next I
							If Sla(J).Valor(0) <= 0 Then
								For I As Integer = 1 To NMag
									Sla(J).Valor(I) = br.ReadDouble()
									If Sla(J).Valor(I) <= 0 Then
										lista.Add("A negative sigma value was found. J, K =" & J & ", " & I)
									End If
								Next I
							End If
						Next J
						Return lista
					' Uses the same fixed 20-point grid up to 200, and the same WAmaxBI fill, as
					' the text reader does for built-in models.
					Case 1 To NUM_MODBI
						Dim Rmin As Integer = 20
						Dim Rmax As Double = 200.0
						NRaD = Rmin
						Rinf = Math.Log(MODBI(TipoBuiltIn).Rmin)
						M2 = Math.Log(Rmax)
						DRad = (M2 - Rinf) / (NRaD - 1)
						TipoDis = MODBI(TipoBuiltIn).TipoDis

						Dim NP As Integer = MODBI(TipoBuiltIn).NumPeriodos
						ReDim WAmax(NP), CoefH(NP)

						For J As Integer = 1 To NP
							WAmax(J) = WAmaxBI
						Next J
						Return lista
					Case Else
						Throw New IndexOutOfRangeException("Invalid attenuation model number")
				End Select
			Catch ex As Exception
				lista.Add(ex.Message & " found in " & NombreModelo)
				Return lista
			End Try
		End Function


		''' <summary>
		''' Writes the table in the layout LlenaTablaAtenuacionBinaria reads. The upper magnitude
		''' and both distance bounds are rebuilt from the grid, and log values are turned back with
		''' Exp. A read followed by a write therefore returns the original numbers, apart from
		''' rounding and any values the reader replaced with 1E-20.
		''' </summary>
		Public Sub WriteTablaBinaria(ByVal bw As BinaryWriter)
			bw.Write(Minf)
			Dim M3 As Double = Minf + (NMag - 1) * DMag
			bw.Write(M3)
			bw.Write(NMag)
			' Example: Rinf = 0, DRad = 0.279 and NRaD = 20 give R1 = 1 and R2 = exp(19 * 0.279) ≈
			' 200.
			Dim R1 As Double = Math.Exp(Rinf)
			Dim R2 As Double = Math.Exp(Rinf + (NRaD - 1) * DRad)
			bw.Write(R1)
			bw.Write(R2)
			bw.Write(NRaD)
			bw.Write(CInt(TipoDis))
			bw.Write(NumPeriodos)
			For J As Integer = 1 To NumPeriodos
				bw.Write(Periodos(J))
				bw.Write(Sla(J).Valor(0))
				bw.Write((WAmax(J)))
				bw.Write(CoefH(J))
				For I As Integer = 1 To NMag
					For L As Integer = 1 To NRaD
						bw.Write(CType(Math.Exp(Acel(J).Valor(I, L)), Double))
					Next L
				Next I
				' Per-magnitude sigmas are written only under the condition the reader uses to
				' expect them.
				If Sla(J).Valor(0) <= 0 Then
					For I As Integer = 1 To NMag
						bw.Write(Sla(J).Valor(I))
					Next I
				End If
			Next J
		End Sub

		''' <summary>
		''' Returns the lognormal variable for spectral period T, magnitude, distance and depth H.
		''' Table models interpolate the log values linearly in period, magnitude and log distance
		''' across the eight surrounding grid points, then take Exp of the sum. Built-in models go
		''' to Calaquin. Distances below the table's first distance are raised to it.
		''' </summary>
		Public Function Calaca(ByVal T As Double, ByVal Mag As Double, _
		ByVal Distancia As Double, ByVal H As Double) As VariableAleatoria
			' Implementa el calculo de atenuacion lognormal a 2D
			Dim Acel1 As Double, Acel2 As Double, Acel3 As Double, Acel4 As Double
			Dim Acel5 As Double, Acel6 As Double, Acel7 As Double, Acel8 As Double
			Dim Dist As Double
			Dim ITinf, ITsup, K1, K2, M1, M2 As Integer
			Dim A1, A2, B1, B2, x, RR, RJ, Mj, E1, E2, E3, GraT, GraMag, GraRR As Double
			Dim WAmaxT As Double

			If Distancia < Math.Exp(Rinf) Then Dist = Math.Exp(Rinf) Else Dist = Distancia
			If TipoBuiltIn = 0 Then
				' ITinf is the lower of the two bracketing periods; clamping ITsup keeps a
				' single-period table inside its arrays.
				ITinf = SacaPeriodosInterpolacion(T)
				ITsup = ITinf + 1
				ITsup = Math.Min(ITsup, NumPeriodos)
				' Magnitude cell index, kept between 1 and NMag - 1 so that M2 is a valid row.
				' Example: Minf = 5, DMag = 0.5 and Mag = 6.2 give Int(2.4) + 1 = 3, Mj = 6 and
				' GraMag = 0.4. For Mag = 9 with NMag = 5, index 9 is clamped to 4, Mj = 6.5 and
				' GraMag = 5, so the edge cell is extrapolated.
				M1 = CInt(Int((Mag - Minf) / DMag) + 1)
				M1 = Math.Max(M1, 1)
				M1 = Math.Min(M1, NMag - 1)
				M2 = M1 + 1
				RR = Math.Log(Dist)
				' The same cell search on log distance. Above the last distance it extrapolates;
				' below the first it does not, because Dist was already raised to exp(Rinf).
				K1 = CInt(Int((RR - Rinf) / DRad) + 1)
				K1 = Math.Max(K1, 1)
				K1 = Math.Min(K1, NRaD - 1)
				K2 = K1 + 1
				' With one period, ITsup equals ITinf and GraT = 1 puts all the weight on that
				' period.
				If Not ITsup = ITinf Then
					GraT = (T - Periodos(ITinf)) / (Periodos(ITsup) - Periodos(ITinf))
				Else
					GraT = 1
				End If
				E1 = 1 - GraT
				Mj = Minf + (M1 - 1) * DMag
				GraMag = (Mag - Mj) / DMag
				E2 = 1 - GraMag
				RJ = Rinf + (K1 - 1) * DRad
				GraRR = (RR - RJ) / DRad
				E3 = 1 - GraRR
				' The depth term uses |H|, so the sign of H has no effect.
				x = Math.Abs(H)
				' Each corner value gets its period's depth term before weighting. The eight
				' weights are products of (E1 or GraT), (E2 or GraMag) and (E3 or GraRR), and they
				' sum to 1.
				Acel1 = (Acel(ITinf).Valor(M1, K1) + CoefH(ITinf) * x) * E1 * E2 * E3
				Acel2 = (Acel(ITinf).Valor(M2, K1) + CoefH(ITinf) * x) * E1 * GraMag * E3
				Acel3 = (Acel(ITinf).Valor(M2, K2) + CoefH(ITinf) * x) * E1 * GraMag * GraRR
				Acel4 = (Acel(ITinf).Valor(M1, K2) + CoefH(ITinf) * x) * E1 * E2 * GraRR
				Acel5 = (Acel(ITsup).Valor(M1, K1) + CoefH(ITsup) * x) * GraT * E2 * E3
				Acel6 = (Acel(ITsup).Valor(M2, K1) + CoefH(ITsup) * x) * GraT * GraMag * E3
				Acel7 = (Acel(ITsup).Valor(M2, K2) + CoefH(ITsup) * x) * GraT * GraMag * GraRR
				Acel8 = (Acel(ITsup).Valor(M1, K2) + CoefH(ITsup) * x) * GraT * E2 * GraRR
				Calaca.Central = Math.Exp(Acel1 + Acel2 + Acel3 + Acel4 + Acel5 + Acel6 + Acel7 + Acel8)
				' Sigma is interpolated over period and magnitude only, not distance, with the
				' same weights as the median.
				If Sla(ITinf).Valor(0) > 0 Then
					' Varianza constante
					A1 = Sla(ITinf).Valor(0) : A2 = A1
				Else
					A1 = Sla(ITinf).Valor(M1)
					A2 = Sla(ITinf).Valor(M2)
				End If
				If Sla(ITsup).Valor(0) > 0 Then
					B1 = Sla(ITsup).Valor(0) : B2 = B1
				Else
					B1 = Sla(ITsup).Valor(M1)
					B2 = Sla(ITsup).Valor(M2)
				End If

				A1 = A1 * E1 * E2 : A2 = A2 * E1 * GraMag
				B1 = B1 * GraT * E2 : B2 = B2 * GraT * GraMag

				Calaca.Dispersion = A1 + A2 + B1 + B2
				Calaca.Tipo = TipoDistribucion.Lognormal
				' Calcula el valor de WAmax para Sa(T), cT.... hay que interpolar
				WAmaxT = WAmax(ITinf)
				If WAmaxT = 0 Then
					Calaca.Truncada = False
				ElseIf WAmaxT > 0 Then
					Calaca.Truncada = True
					Calaca.Xmin = 0 : Calaca.Xmax = WAmax(ITinf)
				ElseIf WAmaxT < 0 Then
					Calaca.Truncada = True
					Calaca.Xmin = 0
					' A negative WAmax puts the upper limit |WAmax| sigmas above the median in log
					' terms. Example: WAmax = -3, Dispersion = 0.6 and Central = 100 give Xmax =
					' 100 * exp(1.8) ≈ 605.
					Calaca.Xmax = Math.Exp(Math.Abs(WAmax(ITinf)) * Calaca.Dispersion) * Calaca.Central
				End If
			Else
				' Calcula la atenuacion para los modelos built in
				Calaca = Calaquin(T, Mag, Dist, H)
			End If
		End Function

		''' <summary>
		''' Built-in attenuation. It finds the two bracketing built-in periods, evaluates the
		''' selected model at both, and interpolates median and sigma linearly in T. Below the first
		''' period the first two periods are extrapolated; at or above the last period both indices
		''' are the last one.
		''' </summary>
		Public Function Calaquin(ByVal T As Double, ByVal Mag As Double, _
		ByVal RR As Double, ByVal H As Double) As VariableAleatoria
			Dim cT As Double, dcT As Double, d2cT As Double
			Dim ITinf, ITsup As Integer
			Dim V1, V2 As VariableAleatoria
			' MODBI(TipoBuiltIn) must already be initialized. The call returns cT and dcT as the
			' bracketing periods, and ITinf and ITsup as their indices.
			MODBI(TipoBuiltIn).SacaPeriodosInterpolacion(T, cT, dcT, ITinf, ITsup)
			Select Case TipoBuiltIn
				Case 1
					V1 = MODBI(1).CalABSI(Mag, RR, ITinf, Parametros)
					V2 = MODBI(1).CalABSI(Mag, RR, ITsup, Parametros)
				Case 2
					V1 = MODBI(2).CalSEA99(Mag, RR, ITinf, Parametros)
					V2 = MODBI(2).CalSEA99(Mag, RR, ITsup, Parametros)
				Case 3
					V1 = MODBI(3).CalDANIEL(Mag, RR, H, ITinf, Parametros)
					V2 = MODBI(3).CalDANIEL(Mag, RR, H, ITsup, Parametros)
				Case 4
					V1 = MODBI(4).CalYOUNGS(Mag, RR, H, ITinf, Parametros)
					V2 = MODBI(4).CalYOUNGS(Mag, RR, H, ITsup, Parametros)
			End Select
			If ITinf <> ITsup Then
				d2cT = dcT - cT
				' Interpolation is linear in T on the medians themselves, not on their logs.
				' Example: periods 0.1 and 0.2 with medians 300 and 200 give 250 at T = 0.15.
				Calaquin.Central = V1.Central + (V2.Central - V1.Central) / d2cT * (T - cT)
				Calaquin.Dispersion = V1.Dispersion + (V2.Dispersion - V1.Dispersion) / d2cT * (T - cT)
			Else
				' At or above the last period the median is scaled by (cT / T)^2; for cT = 5 and T
				' = 10 it becomes a quarter of the value at 5. Sigma keeps the last period's
				' value.
				Calaquin.Central = V1.Central * (cT * cT) / (T * T)
				Calaquin.Dispersion = V1.Dispersion
			End If
			' Built-in formulas give cm/s/s, as recorded in UnidadesOriginales; CoefUnidades
			' converts the median to the units in use.
			Calaquin.Central /= CoefUnidades
			Calaquin.Tipo = TipoDistribucion.Lognormal
			' Calcula el valor de WAmax para Sa(T), cT.... hay que interpolar
			Select Case WAmaxBI
				Case Is = 0
					Calaquin.Truncada = False
				Case Is > 0
					Calaquin.Truncada = True
					Calaquin.Xmin = 0
					Calaquin.Xmax = WAmaxBI
				Case Is < 0
					Calaquin.Truncada = True
					Calaquin.Xmin = 0
					Calaquin.Xmax = Math.Exp(Math.Abs(WAmax(ITinf)) * Calaquin.Dispersion) * Calaquin.Central
			End Select
		End Function

		Private Function SacaPeriodosInterpolacion(ByVal Tdeseado As Double) As Integer
			Dim I As Integer, MinimoOK As Boolean
			MinimoOK = (Tdeseado <= Periodos(1))

			' Caso mas corriente: T esta dentro de la tabla
			If MinimoOK Then
				' Returns the lower index of the interpolation pair. Periods outside the table use
				' the end pair, so Calaca extrapolates linearly in T. At or above the last period
				' the lower index is NumPeriodos - 1, never below 1; Calaca keeps ITsup inside the table.
				' Periodos must ascend.
				SacaPeriodosInterpolacion = 1
			ElseIf Tdeseado >= Periodos(NumPeriodos) Then
				SacaPeriodosInterpolacion = Math.Max(NumPeriodos - 1, 1)
			Else
				' Stops at the first period strictly greater than Tdeseado, so a value equal to an
				' interior period pairs with the next one. Example: Periodos 0.1, 0.2, 0.5 and
				' Tdeseado 0.2 give 2, which makes GraT 0 in Calaca.
				For I = 2 To NumPeriodos
					If Periodos(I) > Tdeseado Then
						SacaPeriodosInterpolacion = I - 1
						Exit For
					End If
				Next I
			End If
		End Function
	End Structure
#End Region

#Region "Built In"
	''' <summary>
	''' Coefficient tables and formulas for the built-in models. Initialize fills the tables for one
	''' model number. Each Cal function takes magnitude, distance, a period index into those tables
	''' and the calling model's Parametros, and returns median and sigma.
	''' </summary>
	<CLSCompliant(True)>
	Public Structure ModelosBuiltIn
		Public Nombre As String
		Public UnidadesOriginales As String
		Public NumParametros As Integer
		Public NumPeriodos As Integer
		Public NumBuiltIn As Integer
		Public TipoDis As TipoDistancia
		Public Rmin As Double
		Public Periodo() As Double
		Public Coef_1() As Double
		Public Coef_2() As Double
		Public Coef_3() As Double
		Public Coef_4() As Double
		Public Coef_5() As Double
		Public Coef_6() As Double
		Public Coef_7() As Double
		Public Coef_8() As Double
		Public Coef_9() As Double
		Public Coef_10() As Double
		Public Coef_11() As Double
		Public Coef_12() As Double
		Public Coef_13() As Double
		Public Coef_B1() As Double
		Public Coef_B2() As Double
		Public Coef_B3() As Double
		Public Coef_B4() As Double
		Public Coef_B5() As Double
		Public Coef_B6() As Double
		Public Coef_C1() As Double
		Public Coef_C2() As Double
		Public Coef_C3() As Double
		Public Coef_C4() As Double
		Public Coef_C5() As Double
		Public Coef_N() As Double
		Public Coef_Sigma() As Double

		''' <summary>
		''' Fills the name, units, parameter count, period list, distance type, Rmin and only the
		''' coefficient arrays that the model's formula reads; the other arrays stay Nothing. An
		''' unknown number sets only NumBuiltIn.
		''' </summary>
		Public Sub Initialize(ByVal TipoBuiltIn As Integer)
			NumBuiltIn = TipoBuiltIn
			Select Case TipoBuiltIn
				Case 1
					Nombre = "Abrahamson & Silva (1997)"
					UnidadesOriginales = "cm/s/s"
					NumParametros = 3
					NumPeriodos = 28
					TipoDis = TipoDistancia.Meanoflog
					Rmin = 1.0

					ReDim Periodo(NumPeriodos)
					Periodo(1) = 0.01 : Periodo(2) = 0.02 : Periodo(3) = 0.03
					Periodo(4) = 0.04 : Periodo(5) = 0.05 : Periodo(6) = 0.06
					Periodo(7) = 0.075 : Periodo(8) = 0.09 : Periodo(9) = 0.1
					Periodo(10) = 0.12 : Periodo(11) = 0.15 : Periodo(12) = 0.17
					Periodo(13) = 0.2 : Periodo(14) = 0.24 : Periodo(15) = 0.3
					Periodo(16) = 0.36 : Periodo(17) = 0.4 : Periodo(18) = 0.46
					Periodo(19) = 0.5 : Periodo(20) = 0.6 : Periodo(21) = 0.75
					Periodo(22) = 0.85 : Periodo(23) = 1.0 : Periodo(24) = 1.5
					Periodo(25) = 2.0 : Periodo(26) = 3.0 : Periodo(27) = 4.0
					Periodo(28) = 5.0
					ReDim Coef_1(28)
					Coef_1(1) = 1.64 : Coef_1(2) = 1.64 : Coef_1(3) = 1.69 : Coef_1(4) = 1.78
					Coef_1(5) = 1.87 : Coef_1(6) = 1.94 : Coef_1(7) = 2.037 : Coef_1(8) = 2.1
					Coef_1(9) = 2.16 : Coef_1(10) = 2.272 : Coef_1(11) = 2.407 : Coef_1(12) = 2.43
					Coef_1(13) = 2.406 : Coef_1(14) = 2.293 : Coef_1(15) = 2.114
					Coef_1(16) = 1.955 : Coef_1(17) = 1.86 : Coef_1(18) = 1.717
					Coef_1(19) = 1.615 : Coef_1(20) = 1.428 : Coef_1(21) = 1.16
					Coef_1(22) = 1.02 : Coef_1(23) = 0.828 : Coef_1(24) = 0.26
					Coef_1(25) = -0.15 : Coef_1(26) = -0.69 : Coef_1(27) = -1.13
					Coef_1(28) = -1.46
					ReDim Coef_2(28)
					' Constant columns are filled with a loop. Tables are 1-based, matching the
					' period index passed to CalABSI.
					For J As Integer = 1 To NumPeriodos : Coef_2(J) = 0.512 : Next J

					ReDim Coef_3(28)
					Coef_3(1) = -1.145 : Coef_3(2) = -1.145 : Coef_3(3) = -1.145
					Coef_3(4) = -1.145 : Coef_3(5) = -1.145 : Coef_3(6) = -1.145
					Coef_3(7) = -1.145 : Coef_3(8) = -1.145 : Coef_3(9) = -1.145
					Coef_3(10) = -1.145 : Coef_3(11) = -1.145 : Coef_3(12) = -1.135
					Coef_3(13) = -1.115 : Coef_3(14) = -1.079 : Coef_3(15) = -1.035
					Coef_3(16) = -1.0052 : Coef_3(17) = -0.988 : Coef_3(18) = -0.9652
					Coef_3(19) = -0.9515 : Coef_3(20) = -0.9218 : Coef_3(21) = -0.8852
					Coef_3(22) = -0.8684 : Coef_3(23) = -0.8383 : Coef_3(24) = -0.7721
					Coef_3(25) = -0.725 : Coef_3(26) = -0.725 : Coef_3(27) = -0.725
					Coef_3(28) = -0.725

					ReDim Coef_4(28)
					For J As Integer = 1 To NumPeriodos : Coef_4(J) = -0.144 : Next J

					ReDim Coef_5(28)
					Coef_5(1) = 0.61 : Coef_5(2) = 0.61 : Coef_5(3) = 0.61
					Coef_5(4) = 0.61 : Coef_5(5) = 0.61 : Coef_5(6) = 0.61
					Coef_5(7) = 0.61 : Coef_5(8) = 0.61 : Coef_5(9) = 0.61
					Coef_5(10) = 0.61 : Coef_5(11) = 0.61 : Coef_5(12) = 0.61
					Coef_5(13) = 0.61 : Coef_5(14) = 0.61 : Coef_5(15) = 0.61
					Coef_5(16) = 0.61 : Coef_5(17) = 0.61 : Coef_5(18) = 0.592
					Coef_5(19) = 0.581 : Coef_5(20) = 0.557 : Coef_5(21) = 0.528
					Coef_5(22) = 0.512 : Coef_5(23) = 0.49 : Coef_5(24) = 0.438
					Coef_5(25) = 0.4 : Coef_5(26) = 0.4 : Coef_5(27) = 0.4 : Coef_5(28) = 0.4

					ReDim Coef_6(28)
					Coef_6(1) = 0.26 : Coef_6(2) = 0.26 : Coef_6(3) = 0.26
					Coef_6(4) = 0.26 : Coef_6(5) = 0.26 : Coef_6(6) = 0.26
					Coef_6(7) = 0.26 : Coef_6(8) = 0.26 : Coef_6(9) = 0.26
					Coef_6(10) = 0.26 : Coef_6(11) = 0.26 : Coef_6(12) = 0.26
					Coef_6(13) = 0.26 : Coef_6(14) = 0.232 : Coef_6(15) = 0.198
					Coef_6(16) = 0.17 : Coef_6(17) = 0.154 : Coef_6(18) = 0.132
					Coef_6(19) = 0.119 : Coef_6(20) = 0.091 : Coef_6(21) = 0.057
					Coef_6(22) = 0.038 : Coef_6(23) = 0.013 : Coef_6(24) = -0.049
					Coef_6(25) = -0.094 : Coef_6(26) = -0.156 : Coef_6(27) = -0.2
					Coef_6(28) = -0.2

					ReDim Coef_9(28)
					Coef_9(1) = 0.37 : Coef_9(2) = 0.37 : Coef_9(3) = 0.37
					Coef_9(4) = 0.37 : Coef_9(5) = 0.37 : Coef_9(6) = 0.37
					Coef_9(7) = 0.37 : Coef_9(8) = 0.37 : Coef_9(9) = 0.37
					Coef_9(10) = 0.37 : Coef_9(11) = 0.37 : Coef_9(12) = 0.37
					Coef_9(13) = 0.37 : Coef_9(14) = 0.37 : Coef_9(15) = 0.37
					Coef_9(16) = 0.37 : Coef_9(17) = 0.37 : Coef_9(18) = 0.37
					Coef_9(19) = 0.37 : Coef_9(20) = 0.37
					Coef_9(21) = 0.331 : Coef_9(22) = 0.309 : Coef_9(23) = 0.281
					Coef_9(24) = 0.21 : Coef_9(25) = 0.16 : Coef_9(26) = 0.089
					Coef_9(27) = 0.039 : Coef_9(28) = 0.0

					ReDim Coef_10(28)
					Coef_10(1) = -0.417 : Coef_10(2) = -0.417 : Coef_10(3) = -0.47
					Coef_10(4) = -0.555 : Coef_10(5) = -0.62 : Coef_10(6) = -0.665
					Coef_10(7) = -0.628 : Coef_10(8) = -0.609 : Coef_10(9) = -0.598
					Coef_10(10) = -0.591 : Coef_10(11) = -0.577 : Coef_10(12) = -0.522
					Coef_10(13) = -0.445 : Coef_10(14) = -0.35 : Coef_10(15) = -0.219
					Coef_10(16) = -0.123 : Coef_10(17) = -0.065 : Coef_10(18) = 0.02
					Coef_10(19) = 0.085 : Coef_10(20) = 0.194 : Coef_10(21) = 0.32
					Coef_10(22) = 0.37 : Coef_10(23) = 0.423 : Coef_10(24) = 0.6
					Coef_10(25) = 0.61 : Coef_10(26) = 0.63 : Coef_10(27) = 0.64
					Coef_10(28) = 0.664

					ReDim Coef_11(28)
					Coef_11(1) = -0.23 : Coef_11(2) = -0.23 : Coef_11(3) = -0.23
					Coef_11(4) = -0.251 : Coef_11(5) = -0.267 : Coef_11(6) = -0.28
					Coef_11(7) = -0.28 : Coef_11(8) = -0.28 : Coef_11(9) = -0.28
					Coef_11(10) = -0.28 : Coef_11(11) = -0.28 : Coef_11(12) = -0.265
					Coef_11(13) = -0.245 : Coef_11(14) = -0.223 : Coef_11(15) = -0.195
					Coef_11(16) = -0.173 : Coef_11(17) = -0.16 : Coef_11(18) = -0.136
					Coef_11(19) = -0.121 : Coef_11(20) = -0.089 : Coef_11(21) = -0.05
					Coef_11(22) = -0.028 : Coef_11(23) = 0.0 : Coef_11(24) = 0.04
					Coef_11(25) = 0.04 : Coef_11(26) = 0.04 : Coef_11(27) = 0.04
					Coef_11(28) = 0.04

					ReDim Coef_12(28)
					Coef_12(1) = 0.0 : Coef_12(2) = 0.0 : Coef_12(3) = 0.0143
					Coef_12(4) = 0.0245 : Coef_12(5) = 0.028 : Coef_12(6) = 0.03
					Coef_12(7) = 0.03 : Coef_12(8) = 0.03 : Coef_12(9) = 0.028
					Coef_12(10) = 0.018 : Coef_12(11) = 0.005 : Coef_12(12) = -0.004
					Coef_12(13) = -0.0138 : Coef_12(14) = -0.0238 : Coef_12(15) = -0.036
					Coef_12(16) = -0.046 : Coef_12(17) = -0.0518 : Coef_12(18) = -0.0594
					Coef_12(19) = -0.0635 : Coef_12(20) = -0.074 : Coef_12(21) = -0.0862
					Coef_12(22) = -0.0927 : Coef_12(23) = -0.102 : Coef_12(24) = -0.12
					Coef_12(25) = -0.14 : Coef_12(26) = -0.1726 : Coef_12(27) = -0.1956
					Coef_12(28) = -0.215

					ReDim Coef_13(28)
					Coef_13(1) = 0.17 : Coef_13(2) = 0.17 : Coef_13(3) = 0.17
					Coef_13(4) = 0.17 : Coef_13(5) = 0.17 : Coef_13(6) = 0.17
					Coef_13(7) = 0.17 : Coef_13(8) = 0.17 : Coef_13(9) = 0.17
					Coef_13(10) = 0.17 : Coef_13(11) = 0.17 : Coef_13(12) = 0.17
					Coef_13(13) = 0.17 : Coef_13(14) = 0.17 : Coef_13(15) = 0.17
					Coef_13(16) = 0.17 : Coef_13(17) = 0.17 : Coef_13(18) = 0.17
					Coef_13(19) = 0.17 : Coef_13(20) = 0.17 : Coef_13(21) = 0.17
					Coef_13(22) = 0.17 : Coef_13(23) = 0.17 : Coef_13(24) = 0.17
					Coef_13(25) = 0.17 : Coef_13(26) = 0.17 : Coef_13(27) = 0.17
					Coef_13(28) = 0.17

					ReDim Coef_C1(28)
					Coef_C1(1) = 6.4 : Coef_C1(2) = 6.4 : Coef_C1(3) = 6.4
					Coef_C1(4) = 6.4 : Coef_C1(5) = 6.4 : Coef_C1(6) = 6.4
					Coef_C1(7) = 6.4 : Coef_C1(8) = 6.4 : Coef_C1(9) = 6.4
					Coef_C1(10) = 6.4 : Coef_C1(11) = 6.4 : Coef_C1(12) = 6.4
					Coef_C1(13) = 6.4 : Coef_C1(14) = 6.4 : Coef_C1(15) = 6.4
					Coef_C1(16) = 6.4 : Coef_C1(17) = 6.4 : Coef_C1(18) = 6.4
					Coef_C1(19) = 6.4 : Coef_C1(20) = 6.4 : Coef_C1(21) = 6.4
					Coef_C1(22) = 6.4 : Coef_C1(23) = 6.4
					Coef_C1(24) = 6.4 : Coef_C1(25) = 6.4 : Coef_C1(26) = 6.4
					Coef_C1(27) = 6.4 : Coef_C1(28) = 6.4

					ReDim Coef_C4(28)
					Coef_C4(1) = 5.6 : Coef_C4(2) = 5.6 : Coef_C4(3) = 5.6
					Coef_C4(4) = 5.6 : Coef_C4(5) = 5.6 : Coef_C4(6) = 5.6
					Coef_C4(7) = 5.58 : Coef_C4(8) = 5.54 : Coef_C4(9) = 5.5
					Coef_C4(10) = 5.39 : Coef_C4(11) = 5.27 : Coef_C4(12) = 5.19
					Coef_C4(13) = 5.1 : Coef_C4(14) = 4.97 : Coef_C4(15) = 4.8
					Coef_C4(16) = 4.62 : Coef_C4(17) = 4.52 : Coef_C4(18) = 4.38
					Coef_C4(19) = 4.3 : Coef_C4(20) = 4.12 : Coef_C4(21) = 3.9
					Coef_C4(22) = 3.81 : Coef_C4(23) = 3.7 : Coef_C4(24) = 3.55
					Coef_C4(25) = 3.5 : Coef_C4(26) = 3.5 : Coef_C4(27) = 3.5
					Coef_C4(28) = 3.5

					ReDim Coef_C5(28)
					Coef_C5(1) = 0.03 : Coef_C5(2) = 0.03 : Coef_C5(3) = 0.03
					Coef_C5(4) = 0.03 : Coef_C5(5) = 0.03 : Coef_C5(6) = 0.03
					Coef_C5(7) = 0.03 : Coef_C5(8) = 0.03 : Coef_C5(9) = 0.03
					Coef_C5(10) = 0.03 : Coef_C5(11) = 0.03 : Coef_C5(12) = 0.03
					Coef_C5(13) = 0.03 : Coef_C5(14) = 0.03 : Coef_C5(15) = 0.03
					Coef_C5(16) = 0.03 : Coef_C5(17) = 0.03 : Coef_C5(18) = 0.03
					Coef_C5(19) = 0.03 : Coef_C5(20) = 0.03 : Coef_C5(21) = 0.03
					Coef_C5(22) = 0.03 : Coef_C5(23) = 0.03 : Coef_C5(24) = 0.03
					Coef_C5(25) = 0.03 : Coef_C5(26) = 0.03 : Coef_C5(27) = 0.03
					Coef_C5(28) = 0.03

					ReDim Coef_B5(28)
					Coef_B5(1) = 0.7 : Coef_B5(2) = 0.7 : Coef_B5(3) = 0.7
					Coef_B5(4) = 0.71 : Coef_B5(5) = 0.71 : Coef_B5(6) = 0.72
					Coef_B5(7) = 0.73 : Coef_B5(8) = 0.74 : Coef_B5(9) = 0.74
					Coef_B5(10) = 0.74 : Coef_B5(11) = 0.75 : Coef_B5(12) = 0.75
					Coef_B5(13) = 0.77 : Coef_B5(14) = 0.77 : Coef_B5(15) = 0.78
					Coef_B5(16) = 0.79 : Coef_B5(17) = 0.79 : Coef_B5(18) = 0.8
					Coef_B5(19) = 0.8 : Coef_B5(20) = 0.81 : Coef_B5(21) = 0.81
					Coef_B5(22) = 0.82 : Coef_B5(23) = 0.83 : Coef_B5(24) = 0.84
					Coef_B5(25) = 0.85 : Coef_B5(26) = 0.87 : Coef_B5(27) = 0.88
					Coef_B5(28) = 0.89
					ReDim Coef_B6(28)
					Coef_B6(1) = 0.135 : Coef_B6(2) = 0.135 : Coef_B6(3) = 0.135
					Coef_B6(4) = 0.135 : Coef_B6(5) = 0.135 : Coef_B6(6) = 0.135
					Coef_B6(7) = 0.135 : Coef_B6(8) = 0.135 : Coef_B6(9) = 0.135
					Coef_B6(10) = 0.135 : Coef_B6(11) = 0.135 : Coef_B6(12) = 0.135
					Coef_B6(13) = 0.135 : Coef_B6(14) = 0.135 : Coef_B6(15) = 0.135
					Coef_B6(16) = 0.135 : Coef_B6(17) = 0.135 : Coef_B6(18) = 0.132
					Coef_B6(19) = 0.13 : Coef_B6(20) = 0.127 : Coef_B6(21) = 0.123
					Coef_B6(22) = 0.121 : Coef_B6(23) = 0.118
					Coef_B6(24) = 0.11 : Coef_B6(25) = 0.105 : Coef_B6(26) = 0.097
					Coef_B6(27) = 0.092 : Coef_B6(28) = 0.087

					ReDim Coef_N(28)
					Coef_N(1) = 2.0 : Coef_N(2) = 2.0 : Coef_N(3) = 2.0
					Coef_N(4) = 2.0 : Coef_N(5) = 2.0 : Coef_N(6) = 2.0
					Coef_N(7) = 2.0 : Coef_N(8) = 2.0 : Coef_N(9) = 2.0
					Coef_N(10) = 2.0 : Coef_N(11) = 2.0 : Coef_N(12) = 2.0
					Coef_N(13) = 2.0 : Coef_N(14) = 2.0 : Coef_N(15) = 2.0
					Coef_N(16) = 2.0 : Coef_N(17) = 2.0 : Coef_N(18) = 2.0
					Coef_N(19) = 2.0 : Coef_N(20) = 2.0 : Coef_N(21) = 2.0
					Coef_N(22) = 2.0 : Coef_N(23) = 2.0 : Coef_N(24) = 2.0
					Coef_N(25) = 2.0 : Coef_N(26) = 2.0 : Coef_N(27) = 2.0
					Coef_N(28) = 2.0

				Case 2
					Nombre = "SEA99 (1997)"
					UnidadesOriginales = "cm/s/s"
					NumParametros = 1
					NumPeriodos = 47
					TipoDis = TipoDistancia.JB
					Rmin = 1.0

					ReDim Periodo(NumPeriodos), Coef_1(NumPeriodos), Coef_2(NumPeriodos)
					ReDim Coef_3(NumPeriodos), Coef_5(NumPeriodos), Coef_6(NumPeriodos)
					ReDim Coef_N(NumPeriodos), Coef_Sigma(NumPeriodos)
					'Period		C1			C2			C3		C5			C6		c_n		c_sigma
					Periodo(1) = 0.00 : Coef_1(1) = 3.291 : Coef_2(1) = 0.229 : Coef_3(1) = 0.0 : Coef_5(1) = -1.052 : Coef_6(1) = 0.112 : Coef_N(1) = 7.27 : Coef_Sigma(1) = 0.468
					Periodo(2) = 0.10 : Coef_1(2) = 3.942 : Coef_2(2) = 0.327 : Coef_3(2) = -0.098 : Coef_5(2) = -1.25 : Coef_6(2) = 0.064 : Coef_N(2) = 9.99 : Coef_Sigma(2) = 0.630
					Periodo(3) = 0.11 : Coef_1(3) = 3.912 : Coef_2(3) = 0.318 : Coef_3(3) = -0.100 : Coef_5(3) = -1.207 : Coef_6(3) = 0.064 : Coef_N(3) = 9.84 : Coef_Sigma(3) = 0.610
					Periodo(4) = 0.12 : Coef_1(4) = 3.884 : Coef_2(4) = 0.313 : Coef_3(4) = -0.101 : Coef_5(4) = -1.173 : Coef_6(4) = 0.065 : Coef_N(4) = 9.69 : Coef_Sigma(4) = 0.591
					Periodo(5) = 0.13 : Coef_1(5) = 3.858 : Coef_2(5) = 0.309 : Coef_3(5) = -0.101 : Coef_5(5) = -1.145 : Coef_6(5) = 0.067 : Coef_N(5) = 9.54 : Coef_Sigma(5) = 0.580
					Periodo(6) = 0.14 : Coef_1(6) = 3.835 : Coef_2(6) = 0.307 : Coef_3(6) = -0.100 : Coef_5(6) = -1.122 : Coef_6(6) = 0.069 : Coef_N(6) = 9.39 : Coef_Sigma(6) = 0.568
					Periodo(7) = 0.15 : Coef_1(7) = 3.813 : Coef_2(7) = 0.305 : Coef_3(7) = -0.099 : Coef_5(7) = -1.103 : Coef_6(7) = 0.072 : Coef_N(7) = 9.25 : Coef_Sigma(7) = 0.558
					Periodo(8) = 0.16 : Coef_1(8) = 3.793 : Coef_2(8) = 0.305 : Coef_3(8) = -0.098 : Coef_5(8) = -1.088 : Coef_6(8) = 0.075 : Coef_N(8) = 9.12 : Coef_Sigma(8) = 0.551
					Periodo(9) = 0.17 : Coef_1(9) = 3.774 : Coef_2(9) = 0.305 : Coef_3(9) = -0.096 : Coef_5(9) = -1.075 : Coef_6(9) = 0.078 : Coef_N(9) = 8.99 : Coef_Sigma(9) = 0.546
					Periodo(10) = 0.18 : Coef_1(10) = 3.755 : Coef_2(10) = 0.306 : Coef_3(10) = -0.094 : Coef_5(10) = -1.064 : Coef_6(10) = 0.081 : Coef_N(10) = 8.86 : Coef_Sigma(10) = 0.542
					Periodo(11) = 0.19 : Coef_1(11) = 3.737 : Coef_2(11) = 0.308 : Coef_3(11) = -0.092 : Coef_5(11) = -1.055 : Coef_6(11) = 0.085 : Coef_N(11) = 8.74 : Coef_Sigma(11) = 0.539
					Periodo(12) = 0.20 : Coef_1(12) = 3.721 : Coef_2(12) = 0.309 : Coef_3(12) = -0.090 : Coef_5(12) = -1.047 : Coef_6(12) = 0.088 : Coef_N(12) = 8.63 : Coef_Sigma(12) = 0.536
					Periodo(13) = 0.22 : Coef_1(13) = 3.690 : Coef_2(13) = 0.313 : Coef_3(13) = -0.086 : Coef_5(13) = -1.036 : Coef_6(13) = 0.095 : Coef_N(13) = 8.41 : Coef_Sigma(13) = 0.532
					Periodo(14) = 0.24 : Coef_1(14) = 3.660 : Coef_2(14) = 0.318 : Coef_3(14) = -0.082 : Coef_5(14) = -1.029 : Coef_6(14) = 0.102 : Coef_N(14) = 8.22 : Coef_Sigma(14) = 0.531
					Periodo(15) = 0.26 : Coef_1(15) = 3.633 : Coef_2(15) = 0.323 : Coef_3(15) = -0.078 : Coef_5(15) = -1.024 : Coef_6(15) = 0.108 : Coef_N(15) = 8.04 : Coef_Sigma(15) = 0.531
					Periodo(16) = 0.28 : Coef_1(16) = 3.608 : Coef_2(16) = 0.329 : Coef_3(16) = -0.073 : Coef_5(16) = -1.021 : Coef_6(16) = 0.115 : Coef_N(16) = 7.87 : Coef_Sigma(16) = 0.532
					Periodo(17) = 0.30 : Coef_1(17) = 3.584 : Coef_2(17) = 0.334 : Coef_3(17) = -0.070 : Coef_5(17) = -1.020 : Coef_6(17) = 0.121 : Coef_N(17) = 7.72 : Coef_Sigma(17) = 0.534
					Periodo(18) = 0.32 : Coef_1(18) = 3.561 : Coef_2(18) = 0.340 : Coef_3(18) = -0.066 : Coef_5(18) = -1.019 : Coef_6(18) = 0.126 : Coef_N(18) = 7.58 : Coef_Sigma(18) = 0.534
					Periodo(19) = 0.34 : Coef_1(19) = 3.539 : Coef_2(19) = 0.345 : Coef_3(19) = -0.062 : Coef_5(19) = -1.020 : Coef_6(19) = 0.132 : Coef_N(19) = 7.45 : Coef_Sigma(19) = 0.536
					Periodo(20) = 0.36 : Coef_1(20) = 3.518 : Coef_2(20) = 0.350 : Coef_3(20) = -0.059 : Coef_5(20) = -1.021 : Coef_6(20) = 0.137 : Coef_N(20) = 7.33 : Coef_Sigma(20) = 0.539
					Periodo(21) = 0.38 : Coef_1(21) = 3.497 : Coef_2(21) = 0.356 : Coef_3(21) = -0.055 : Coef_5(21) = -1.023 : Coef_6(21) = 0.142 : Coef_N(21) = 7.22 : Coef_Sigma(21) = 0.543
					Periodo(22) = 0.40 : Coef_1(22) = 3.478 : Coef_2(22) = 0.361 : Coef_3(22) = -0.052 : Coef_5(22) = -1.025 : Coef_6(22) = 0.147 : Coef_N(22) = 7.11 : Coef_Sigma(22) = 0.545
					Periodo(23) = 0.42 : Coef_1(23) = 3.460 : Coef_2(23) = 0.365 : Coef_3(23) = -0.049 : Coef_5(23) = -1.027 : Coef_6(23) = 0.151 : Coef_N(23) = 7.02 : Coef_Sigma(23) = 0.548
					Periodo(24) = 0.44 : Coef_1(24) = 3.442 : Coef_2(24) = 0.370 : Coef_3(24) = -0.047 : Coef_5(24) = -1.030 : Coef_6(24) = 0.155 : Coef_N(24) = 6.93 : Coef_Sigma(24) = 0.550
					Periodo(25) = 0.46 : Coef_1(25) = 3.424 : Coef_2(25) = 0.375 : Coef_3(25) = -0.044 : Coef_5(25) = -1.032 : Coef_6(25) = 0.159 : Coef_N(25) = 6.85 : Coef_Sigma(25) = 0.555
					Periodo(26) = 0.48 : Coef_1(26) = 3.408 : Coef_2(26) = 0.379 : Coef_3(26) = -0.042 : Coef_5(26) = -1.035 : Coef_6(26) = 0.163 : Coef_N(26) = 6.77 : Coef_Sigma(26) = 0.556
					Periodo(27) = 0.50 : Coef_1(27) = 3.391 : Coef_2(27) = 0.384 : Coef_3(27) = -0.039 : Coef_5(27) = -1.038 : Coef_6(27) = 0.166 : Coef_N(27) = 6.70 : Coef_Sigma(27) = 0.559
					Periodo(28) = 0.55 : Coef_1(28) = 3.352 : Coef_2(28) = 0.394 : Coef_3(28) = -0.034 : Coef_5(28) = -1.044 : Coef_6(28) = 0.174 : Coef_N(28) = 6.55 : Coef_Sigma(28) = 0.566
					Periodo(29) = 0.60 : Coef_1(29) = 3.315 : Coef_2(29) = 0.403 : Coef_3(29) = -0.030 : Coef_5(29) = -1.051 : Coef_6(29) = 0.181 : Coef_N(29) = 6.42 : Coef_Sigma(29) = 0.574
					Periodo(30) = 0.65 : Coef_1(30) = 3.280 : Coef_2(30) = 0.411 : Coef_3(30) = -0.026 : Coef_5(30) = -1.057 : Coef_6(30) = 0.187 : Coef_N(30) = 6.32 : Coef_Sigma(30) = 0.579
					Periodo(31) = 0.70 : Coef_1(31) = 3.247 : Coef_2(31) = 0.418 : Coef_3(31) = -0.023 : Coef_5(31) = -1.062 : Coef_6(31) = 0.192 : Coef_N(31) = 6.23 : Coef_Sigma(31) = 0.585
					Periodo(32) = 0.75 : Coef_1(32) = 3.215 : Coef_2(32) = 0.425 : Coef_3(32) = -0.020 : Coef_5(32) = -1.067 : Coef_6(32) = 0.197 : Coef_N(32) = 6.17 : Coef_Sigma(32) = 0.592
					Periodo(33) = 0.80 : Coef_1(33) = 3.185 : Coef_2(33) = 0.431 : Coef_3(33) = -0.018 : Coef_5(33) = -1.071 : Coef_6(33) = 0.200 : Coef_N(33) = 6.11 : Coef_Sigma(33) = 0.598
					Periodo(34) = 0.85 : Coef_1(34) = 3.156 : Coef_2(34) = 0.437 : Coef_3(34) = -0.016 : Coef_5(34) = -1.075 : Coef_6(34) = 0.203 : Coef_N(34) = 6.07 : Coef_Sigma(34) = 0.602
					Periodo(35) = 0.90 : Coef_1(35) = 3.128 : Coef_2(35) = 0.442 : Coef_3(35) = -0.015 : Coef_5(35) = -1.078 : Coef_6(35) = 0.206 : Coef_N(35) = 6.04 : Coef_Sigma(35) = 0.607
					Periodo(36) = 0.95 : Coef_1(36) = 3.100 : Coef_2(36) = 0.446 : Coef_3(36) = -0.014 : Coef_5(36) = -1.081 : Coef_6(36) = 0.208 : Coef_N(36) = 6.02 : Coef_Sigma(36) = 0.615
					Periodo(37) = 1.00 : Coef_1(37) = 3.074 : Coef_2(37) = 0.450 : Coef_3(37) = -0.014 : Coef_5(37) = -1.083 : Coef_6(37) = 0.210 : Coef_N(37) = 6.01 : Coef_Sigma(37) = 0.620
					Periodo(38) = 1.10 : Coef_1(38) = 3.024 : Coef_2(38) = 0.457 : Coef_3(38) = -0.013 : Coef_5(38) = -1.085 : Coef_6(38) = 0.213 : Coef_N(38) = 6.01 : Coef_Sigma(38) = 0.628
					Periodo(39) = 1.20 : Coef_1(39) = 2.977 : Coef_2(39) = 0.462 : Coef_3(39) = -0.014 : Coef_5(39) = -1.086 : Coef_6(39) = 0.214 : Coef_N(39) = 6.03 : Coef_Sigma(39) = 0.640
					Periodo(40) = 1.30 : Coef_1(40) = 2.932 : Coef_2(40) = 0.466 : Coef_3(40) = -0.015 : Coef_5(40) = -1.085 : Coef_6(40) = 0.214 : Coef_N(40) = 6.07 : Coef_Sigma(40) = 0.650
					Periodo(41) = 1.40 : Coef_1(41) = 2.889 : Coef_2(41) = 0.469 : Coef_3(41) = -0.017 : Coef_5(41) = -1.083 : Coef_6(41) = 0.213 : Coef_N(41) = 6.13 : Coef_Sigma(41) = 0.658
					Periodo(42) = 1.50 : Coef_1(42) = 2.848 : Coef_2(42) = 0.471 : Coef_3(42) = -0.019 : Coef_5(42) = -1.079 : Coef_6(42) = 0.212 : Coef_N(42) = 6.21 : Coef_Sigma(42) = 0.669
					Periodo(43) = 1.60 : Coef_1(43) = 2.809 : Coef_2(43) = 0.472 : Coef_3(43) = -0.022 : Coef_5(43) = -1.075 : Coef_6(43) = 0.210 : Coef_N(43) = 6.29 : Coef_Sigma(43) = 0.679
					Periodo(44) = 1.70 : Coef_1(44) = 2.771 : Coef_2(44) = 0.473 : Coef_3(44) = -0.025 : Coef_5(44) = -1.070 : Coef_6(44) = 0.207 : Coef_N(44) = 6.39 : Coef_Sigma(44) = 0.689
					Periodo(45) = 1.80 : Coef_1(45) = 2.735 : Coef_2(45) = 0.472 : Coef_3(45) = -0.029 : Coef_5(45) = -1.063 : Coef_6(45) = 0.204 : Coef_N(45) = 6.49 : Coef_Sigma(45) = 0.699
					Periodo(46) = 1.90 : Coef_1(46) = 2.699 : Coef_2(46) = 0.472 : Coef_3(46) = -0.032 : Coef_5(46) = -1.056 : Coef_6(46) = 0.201 : Coef_N(46) = 6.60 : Coef_Sigma(46) = 0.708
					Periodo(47) = 2.00 : Coef_1(47) = 2.665 : Coef_2(47) = 0.471 : Coef_3(47) = -0.037 : Coef_5(47) = -1.049 : Coef_6(47) = 0.197 : Coef_N(47) = 6.71 : Coef_Sigma(47) = 0.718

				Case 3	' García et al (2005)
					Nombre = "García et al (2005)"
					UnidadesOriginales = "cm/s/s"
					NumParametros = 0
					NumPeriodos = 16
					TipoDis = TipoDistancia.Meanoflog
					Rmin = 1.0

					ReDim Periodo(NumPeriodos), Coef_1(NumPeriodos), Coef_2(NumPeriodos)
					ReDim Coef_3(NumPeriodos), Coef_4(NumPeriodos), Coef_5(NumPeriodos), Coef_Sigma(NumPeriodos)

					Periodo(1) = 0.0 : Coef_1(1) = -0.2 : Coef_2(1) = 0.59
					Coef_3(1) = -0.0039 : Coef_4(1) = 1.0 : Coef_5(1) = 0.008 : Coef_Sigma(1) = 0.645

					Periodo(2) = 0.04 : Coef_1(2) = 0.03 : Coef_2(2) = 0.59
					Coef_3(2) = -0.0043 : Coef_4(2) = 1.0 : Coef_5(2) = 0.007 : Coef_Sigma(2) = 0.737

					Periodo(3) = 0.05 : Coef_1(3) = 0.1 : Coef_2(3) = 0.58
					Coef_3(3) = -0.0043 : Coef_4(3) = 1.0 : Coef_5(3) = 0.008 : Coef_Sigma(3) = 0.783

					Periodo(4) = 0.075 : Coef_1(4) = 0.2 : Coef_2(4) = 0.57
					Coef_3(4) = -0.0043 : Coef_4(4) = 1.0 : Coef_5(4) = 0.008 : Coef_Sigma(4) = 0.783

					Periodo(5) = 0.1 : Coef_1(5) = 0.4 : Coef_2(5) = 0.55
					Coef_3(5) = -0.0041 : Coef_4(5) = 1.0 : Coef_5(5) = 0.008 : Coef_Sigma(5) = 0.76

					Periodo(6) = 0.2 : Coef_1(6) = 0.05 : Coef_2(6) = 0.59
					Coef_3(6) = -0.0037 : Coef_4(6) = 1.0 : Coef_5(6) = 0.007 : Coef_Sigma(6) = 0.645

					Periodo(7) = 0.3 : Coef_1(7) = -0.3 : Coef_2(7) = 0.63
					Coef_3(7) = -0.0033 : Coef_4(7) = 1.0 : Coef_5(7) = 0.005 : Coef_Sigma(7) = 0.645

					Periodo(8) = 0.4 : Coef_1(8) = -0.6 : Coef_2(8) = 0.64
					Coef_3(8) = -0.0028 : Coef_4(8) = 1.0 : Coef_5(8) = 0.005 : Coef_Sigma(8) = 0.622

					Periodo(9) = 0.5 : Coef_1(9) = -0.8 : Coef_2(9) = 0.67
					Coef_3(9) = -0.0024 : Coef_4(9) = 1.0 : Coef_5(9) = 0.004 : Coef_Sigma(9) = 0.599

					Periodo(10) = 0.752 : Coef_1(10) = -1.3 : Coef_2(10) = 0.71
					Coef_3(10) = -0.002 : Coef_4(10) = 1.0 : Coef_5(10) = 0.004 : Coef_Sigma(10) = 0.622

					Periodo(11) = 1.0 : Coef_1(11) = -1.7 : Coef_2(11) = 0.75
					Coef_3(11) = -0.0017 : Coef_4(11) = 1.0 : Coef_5(11) = 0.003 : Coef_Sigma(11) = 0.645

					Periodo(12) = 1.493 : Coef_1(12) = -2.3 : Coef_2(12) = 0.81
					Coef_3(12) = -0.0014 : Coef_4(12) = 1.0 : Coef_5(12) = 0.002 : Coef_Sigma(12) = 0.645

					Periodo(13) = 2.0 : Coef_1(13) = -2.7 : Coef_2(13) = 0.85
					Coef_3(13) = -0.0012 : Coef_4(13) = 1.0 : Coef_5(13) = 0.001 : Coef_Sigma(13) = 0.599

					Periodo(14) = 3.0 : Coef_1(14) = -3.3 : Coef_2(14) = 0.89
					Coef_3(14) = -0.0009 : Coef_4(14) = 1.0 : Coef_5(14) = 0.001 : Coef_Sigma(14) = 0.599

					Periodo(15) = 4.0 : Coef_1(15) = -3.9 : Coef_2(15) = 0.94
					Coef_3(15) = -0.0008 : Coef_4(15) = 1.0 : Coef_5(15) = 0.001 : Coef_Sigma(15) = 0.576

					Periodo(16) = 5.0 : Coef_1(16) = -4.3 : Coef_2(16) = 0.97
					Coef_3(16) = -0.0007 : Coef_4(16) = 1.0 : Coef_5(16) = 0.001 : Coef_Sigma(16) = 0.576

				Case 4
					Nombre = "Youngs et al (1997)"
					UnidadesOriginales = "cm/s/s"
					NumParametros = 2
					NumPeriodos = 12
					TipoDis = TipoDistancia.Meanoflog
					Rmin = 1.0	' No se que valor tomar

					ReDim Periodo(NumPeriodos), Coef_1(NumPeriodos), Coef_2(NumPeriodos), Coef_3(NumPeriodos), Coef_4(NumPeriodos), Coef_5(NumPeriodos)
					ReDim Coef_B1(NumPeriodos), Coef_B2(NumPeriodos), Coef_B3(NumPeriodos), Coef_B4(NumPeriodos), Coef_B5(NumPeriodos)

					Periodo(1) = 0.0 : Coef_1(1) = 0.0 : Coef_2(1) = 0.0 : Coef_3(1) = -2.552 : Coef_4(1) = 1.45 : Coef_5(1) = -0.1
					Periodo(2) = 0.075 : Coef_1(2) = 1.275 : Coef_2(2) = 0.0 : Coef_3(2) = -2.707 : Coef_4(2) = 1.45 : Coef_5(2) = -0.1
					Periodo(3) = 0.1 : Coef_1(3) = 1.188 : Coef_2(3) = -0.0011 : Coef_3(3) = -2.655 : Coef_4(3) = 1.45 : Coef_5(3) = -0.1
					Periodo(4) = 0.2 : Coef_1(4) = 0.722 : Coef_2(4) = -0.0027 : Coef_3(4) = -2.528 : Coef_4(4) = 1.45 : Coef_5(4) = -0.1
					Periodo(5) = 0.3 : Coef_1(5) = 0.246 : Coef_2(5) = -0.0036 : Coef_3(5) = -2.454 : Coef_4(5) = 1.45 : Coef_5(5) = -0.1
					Periodo(6) = 0.4 : Coef_1(6) = -0.115 : Coef_2(6) = -0.0043 : Coef_3(6) = -2.401 : Coef_4(6) = 1.45 : Coef_5(6) = -0.1
					Periodo(7) = 0.5 : Coef_1(7) = -0.4 : Coef_2(7) = -0.0048 : Coef_3(7) = -2.36 : Coef_4(7) = 1.45 : Coef_5(7) = -0.1
					Periodo(8) = 0.75 : Coef_1(8) = -1.149 : Coef_2(8) = -0.0057 : Coef_3(8) = -2.286 : Coef_4(8) = 1.45 : Coef_5(8) = -0.1
					Periodo(9) = 1.0 : Coef_1(9) = -1.736 : Coef_2(9) = -0.0064 : Coef_3(9) = -2.234 : Coef_4(9) = 1.45 : Coef_5(9) = -0.1
					Periodo(10) = 1.5 : Coef_1(10) = -2.634 : Coef_2(10) = -0.0073 : Coef_3(10) = -2.16 : Coef_4(10) = 1.5 : Coef_5(10) = -0.1
					Periodo(11) = 2.0 : Coef_1(11) = -3.328 : Coef_2(11) = -0.008 : Coef_3(11) = -2.107 : Coef_4(11) = 1.55 : Coef_5(11) = -0.1
					Periodo(12) = 3.0 : Coef_1(12) = -4.511 : Coef_2(12) = -0.0089 : Coef_3(12) = -2.033 : Coef_4(12) = 1.65 : Coef_5(12) = -0.1

					' The Coef_B columns are the set CalYOUNGS uses when Parametros(2) is 1.
					Coef_B1(1) = 0.0 : Coef_B2(1) = 0.0 : Coef_B3(1) = -2.329 : Coef_B4(1) = 1.45 : Coef_B5(1) = -0.1
					Coef_B1(2) = 2.4 : Coef_B2(2) = -0.0019 : Coef_B3(2) = -2.697 : Coef_B4(2) = 1.45 : Coef_B5(2) = -0.1
					Coef_B1(3) = 2.516 : Coef_B2(3) = -0.0019 : Coef_B3(3) = -2.697 : Coef_B4(3) = 1.45 : Coef_B5(3) = -0.1
					Coef_B1(4) = 1.549 : Coef_B2(4) = -0.0019 : Coef_B3(4) = -2.464 : Coef_B4(4) = 1.45 : Coef_B5(4) = -0.1
					Coef_B1(5) = 0.793 : Coef_B2(5) = -0.002 : Coef_B3(5) = -2.327 : Coef_B4(5) = 1.45 : Coef_B5(5) = -0.1
					Coef_B1(6) = 0.144 : Coef_B2(6) = -0.002 : Coef_B3(6) = -2.23 : Coef_B4(6) = 1.45 : Coef_B5(6) = -0.1
					Coef_B1(7) = -0.438 : Coef_B2(7) = -0.0035 : Coef_B3(7) = -2.14 : Coef_B4(7) = 1.45 : Coef_B5(7) = -0.1
					Coef_B1(8) = -1.704 : Coef_B2(8) = -0.0048 : Coef_B3(8) = -1.952 : Coef_B4(8) = 1.45 : Coef_B5(8) = -0.1
					Coef_B1(9) = -2.87 : Coef_B2(9) = -0.0066 : Coef_B3(9) = -1.785 : Coef_B4(9) = 1.45 : Coef_B5(9) = -0.1
					Coef_B1(10) = -5.101 : Coef_B2(10) = -0.0114 : Coef_B3(10) = -1.47 : Coef_B4(10) = 1.5 : Coef_B5(10) = -0.1
					Coef_B1(11) = -6.433 : Coef_B2(11) = -0.0164 : Coef_B3(11) = -1.29 : Coef_B4(11) = 1.55 : Coef_B5(11) = -0.1
					Coef_B1(12) = -6.672 : Coef_B2(12) = -0.0221 : Coef_B3(12) = -1.347 : Coef_B4(12) = 1.65 : Coef_B5(12) = -0.1
			End Select
		End Sub

		''' <summary>
		''' Returns labels for the options in Parametros in slots 1 to 4 of a five-element array;
		''' slot 0 is never set. Slots a model does not use stay Nothing, except for model 3, which
		''' sets all four to empty strings.
		''' </summary>
		Public Function NombreParametroBuiltIn(ByVal Parametros() As Double) As String()
			Dim Nombre(4) As String, I As Double
			Select Case NumBuiltIn
				Case 1
					' Parametros(1) is compared as a number, so any value other than 0, 1 or 2 is
					' labelled undefined.
					I = Parametros(1)
					If I = 0 Then
						Nombre(1) = "Reverse fault"
					ElseIf I = 1 Then
						Nombre(1) = "Reverse/Oblique fault"
					ElseIf I = 2 Then
						Nombre(1) = "Other type of fault"
					Else
						Nombre(1) = "Undefined value"
					End If
					If Parametros(2) = 0 Then ' No hay efecto del colgante
						Nombre(2) = "Not in the hanging wall"
					Else
						Nombre(2) = "In the hanging wall"
					End If
					If Parametros(3) = 0 Then ' 0 Roca o suelo superficial
						Nombre(3) = "Rock or shallow soil"
					Else
						Nombre(3) = "Deep soil"
					End If
					Nombre(4) = "Truncation coefficient"
				Case 2
					If Parametros(1) = 0 Then
						Nombre(1) = "Rock"
					Else
						Nombre(1) = "Soil"
					End If
				Case 3
					' No tiene parametros
					Nombre(1) = "" : Nombre(2) = "" : Nombre(3) = "" : Nombre(4) = ""
				Case 4
					If Parametros(1) = 0 Then
						Nombre(1) = "Interface"
					Else
						Nombre(1) = "Intraslab"
					End If
					If Parametros(2) = 0 Then
						Nombre(2) = "Rock"
					Else
						Nombre(2) = "Soil"
					End If
				Case Else
					Nombre(1) = "Undefined value"
					Nombre(2) = "Undefined value"
					Nombre(3) = "Undefined value"
					Nombre(4) = "Undefined value"
			End Select
			NombreParametroBuiltIn = Nombre
		End Function

		''' <summary>
		''' Finds the bracketing period indices and their periods for built-in interpolation. Below
		''' the first period it returns 1 and 2, so Calaquin extrapolates. At or above the last
		''' period it returns the last index twice, which Calaquin handles by scaling with (cT /
		''' T)^2.
		''' </summary>
		Friend Sub SacaPeriodosInterpolacion(ByVal Tdeseado As Double, _
		 ByRef TInicial As Double, ByRef TFinal As Double, _
		 ByRef MInicial As Integer, ByRef MFinal As Integer)
			Dim I As Integer, MinimoOK As Boolean
			MinimoOK = (Tdeseado <= Periodo(1))

			' Caso mas corriente: T esta dentro de la tabla
			If MinimoOK Then
				MInicial = 1 : MFinal = 2
			ElseIf Tdeseado >= Periodo(NumPeriodos) Then
				MInicial = NumPeriodos : MFinal = NumPeriodos
			Else
				For I = 2 To NumPeriodos
					If Periodo(I) > Tdeseado Then
						MInicial = I - 1 : MFinal = I
						Exit For
					End If
				Next I
			End If
			' TInicial and TFinal are the periods at the chosen indices; they are equal at or
			' above the last period.
			TInicial = Periodo(MInicial) : TFinal = Periodo(MFinal)
		End Sub

		''' <summary>
		''' Median and sigma for model 4 at period index I. Parametros(2) selects the 0 or 1
		''' coefficient set, and Parametros(1) enters with a fixed weight. Exp(ln) is multiplied by
		''' 981 to match the cm/s/s recorded in UnidadesOriginales.
		''' </summary>
		Public Function CalYOUNGS(ByVal Mag As Double, ByVal RRup As Double, ByVal H As Double, ByVal I As Integer, ByVal Parametros() As Double) As VariableAleatoria
			Dim RR As Double, ln As Double
			Dim Factor As Double = Parametros(1)
			Select Case Parametros(2)	' 0=rock, 1=soil
				Case 0
					' TABLE 6 and TABLE 4 of YOUNGS (1997 SRL for rock)
					RR = RRup + 1.7818 * Math.Exp(0.554 * Mag)
					ln = 0.2418 + 1.414 * Mag + Coef_1(I) + Coef_2(I) * ((10 - Mag) ^ 3) + _
					Coef_3(I) * Math.Log(RR) + 0.00607 * H + 0.3846 * Factor
					' Math.Min caps the magnitude at 8 for sigma only; the median uses Mag as
					' given. Example for I = 1 in the first set: 1.45 - 0.1 * 7 = 0.75 at Mag 7,
					' and 0.65 at Mag 9.
					CalYOUNGS.Dispersion = Coef_4(I) + Coef_5(I) * Math.Min(Mag, 8)
				Case 1
					' TABLE 7 and TABLE 5 of YOUNGS (1997 SRL for soil)
					RR = RRup + 1.097 * Math.Exp(0.617 * Mag)
					ln = -0.6687 + 1.438 * Mag + Coef_B1(I) + Coef_B2(I) * ((10 - Mag) ^ 3) + _
					Coef_B3(I) * Math.Log(RR) + 0.00648 * H + 0.3643 * Factor
					CalYOUNGS.Dispersion = Coef_B4(I) + Coef_B5(I) * Math.Min(Mag, 8)
			End Select
			CalYOUNGS.Central = Math.Exp(ln) * 981
		End Function

		''' <summary>
		''' Median and sigma for model 3 at period index I, in base-10 logs. R combines RRup with a
		''' magnitude-dependent term c. For Mag 7, c = 0.0075 * 10^3.549 ≈ 26.5, so RRup = 10 gives
		''' R ≈ 28.3. The median is 10^logSa, and sigma is taken directly from Coef_Sigma.
		''' </summary>
		Public Function CalDANIEL(ByVal Mag As Double, ByVal RRup As Double, ByVal H As Double, ByVal I As Integer, ByVal Parametros() As Double) As VariableAleatoria
			Dim c As Double, R As Double, logSa As Double
			c = 0.0075 * Math.Pow(10, 0.507 * Mag)
			R = Math.Sqrt(RRup ^ 2 + c ^ 2)
			logSa = Coef_1(I) + Coef_2(I) * Mag + Coef_3(I) * R - _
			Coef_4(I) * Math.Log10(R) + Coef_5(I) * H
			CalDANIEL.Central = Math.Pow(10, logSa)
			CalDANIEL.Dispersion = Coef_Sigma(I)
		End Function

		''' <summary>
		''' Median and sigma for model 2 from the Joyner-Boore distance, in base-10 logs centred on
		''' Mag 6, with Coef_N added to RJB in quadrature. Parametros(1) multiplies Coef_6, so 0
		''' removes that term and 1 adds it in full. Example for I = 1, Mag 6, RJB 0: R = 7.27 and
		''' logSa = 3.291 - 1.052 * log10(7.27) ≈ 2.385, a median of about 243.
		''' </summary>
		Public Function CalSEA99(ByVal Mag As Double, ByVal RJB As Double, ByVal I As Integer, ByVal Parametros() As Double) As VariableAleatoria
			Dim R As Double, logSa As Double
			R = Math.Sqrt((RJB ^ 2) + (Coef_N(I) ^ 2))	'rjb Joyner-Boore distance
			logSa = Coef_1(I) + Coef_2(I) * (Mag - 6) + Coef_3(I) * _
			((Mag - 6) ^ 2) + Coef_5(I) * Math.Log10(R) + Coef_6(I) * Parametros(1)
			' 0=roca, 1=suelo
			CalSEA99.Central = Math.Pow(10, logSa)
			CalSEA99.Dispersion = Coef_Sigma(I)
		End Function

		''' <summary>
		''' Median and sigma for model 1 at period index M1. The result combines a magnitude and
		''' distance term F2, a term F3 weighted by W, a term F4 weighted by Parametros(2), and,
		''' when Parametros(3) is not 0, a soil term that needs a second evaluation with
		''' Parametros(3) set to 0. The result is multiplied by 981 into cm/s/s.
		''' </summary>
		Public Function CalABSI(ByVal Mag As Double, ByVal RRUP As Double, ByVal M1 As Integer, ByVal Parametros() As Double) As VariableAleatoria
			' Esta funcion calcula la atenuacion para el modelo de
			' Atenuacion de espectros de Abrahamson y Silva
			Dim SS, HW, Z2, W, R, V30, F2, F3, F4, HWM, HWR, ln As Double
			SS = Parametros(1)
			' Parametros(1) of 0, 1 or 2 gives W of 1, 0.5 or 0; any other value leaves W at its
			' default of 0.
			If SS = 0 Then
				W = 1
			ElseIf SS = 1 Then
				W = 0.5
			ElseIf SS = 2 Then
				W = 0
			End If
			HW = Parametros(2) ' 0=no hay efecto del colgante, 1=si hay, pero se promedia.
			Z2 = Parametros(3) ' 0=roca o suelo superficial 1=suelo profundo
			' Sigma falls linearly from Coef_B5 at Mag 5 to Coef_B5 - 2 * Coef_B6 at Mag 7 and is
			' flat outside that range. Example for M1 = 1 at Mag 6: 0.7 - 0.135 = 0.565.
			Select Case Mag
				Case Is <= 5
					CalABSI.Dispersion = Coef_B5(M1)
				Case Is >= 7
					CalABSI.Dispersion = Coef_B5(M1) - 2 * Coef_B6(M1)
				Case Else
					CalABSI.Dispersion = Coef_B5(M1) - Coef_B6(M1) * (Mag - 5)
			End Select

			' R adds Coef_C4 to the rupture distance in quadrature; for M1 = 1 and RRUP = 0 it is
			' 5.6.
			R = Math.Sqrt((RRUP ^ 2) + (Coef_C4(M1) ^ 2))
			' The magnitude slope switches from Coef_2 to Coef_4 at the hinge Coef_C1. The (8.5 -
			' Mag)^Coef_N term and the log-distance slope keep the same form on both sides.
			Select Case Mag
				Case Is <= Coef_C1(M1)
					F2 = Coef_1(M1) + Coef_2(M1) * (Mag - Coef_C1(M1)) + Coef_12(M1) * (8.5 - Mag) ^ Coef_N(M1) _
					+ (Coef_3(M1) + Coef_13(M1) * (Mag - Coef_C1(M1))) * Math.Log(R)
				Case Else
					F2 = Coef_1(M1) + Coef_4(M1) * (Mag - Coef_C1(M1)) + Coef_12(M1) * (8.5 - Mag) ^ Coef_N(M1) _
					+ (Coef_3(M1) + Coef_13(M1) * (Mag - Coef_C1(M1))) * Math.Log(R)
			End Select
			' F3 ramps linearly from Coef_5 at Mag 5.8 to Coef_6 at Coef_C1.
			Select Case Mag
				Case Is <= 5.8
					F3 = Coef_5(M1)
				Case Is >= Coef_C1(M1)
					F3 = Coef_6(M1)
				Case Else
					F3 = Coef_5(M1) + (Coef_6(M1) - Coef_5(M1)) / (Coef_C1(M1) - 5.8) * (Mag - 5.8)
			End Select
			' HWM rises linearly from 0 at Mag 5.5 to 1 at Mag 6.5.
			Select Case Mag
				Case Is <= 5.5
					HWM = 0
				Case Is >= 6.5
					HWM = 1
				Case Else
					HWM = Mag - 5.5
			End Select
			' The first matching Case wins. RRUP = 8 takes the 4-to-8 ramp, which already equals
			' Coef_9 there, and RRUP = 18 takes the flat branch; between 18 and 24 the value
			' tapers over a width of 7.
			Select Case RRUP
				Case Is < 4
					HWR = 0
				Case 4 To 8
					HWR = Coef_9(M1) * (RRUP - 4) / 4
				Case 8 To 18
					HWR = Coef_9(M1)
				Case 18 To 24
					HWR = Coef_9(M1) * (1 - (RRUP - 18) / 7)
				Case Else
					HWR = 0
			End Select
			F4 = HWM * HWR
			ln = F2 + W * F3 + HW * F4
			If Z2 = 0 Then
				CalABSI.Central = Math.Exp(ln) * 981
			Else
				' Deep soil adds a term in ln(rock value in g + Coef_C5), using the rock value at
				' the first period as the peak value.
				Dim ParRoca() As Double = CType(Parametros.Clone(), Double())
				ParRoca(3) = 0
				V30 = Coef_10(M1) + Coef_11(M1) * Math.Log(CalABSI(Mag, RRUP, 1, ParRoca).Central / 981 + Coef_C5(M1))
				ln = ln + V30
				CalABSI.Central = Math.Exp(ln) * 981
			End If
		End Function
	End Structure
#End Region

End Module
