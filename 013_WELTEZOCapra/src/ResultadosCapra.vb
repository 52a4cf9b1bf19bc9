' Holds the loss results of a run split by temporality and writes them, one loss class at a time,
' to a text report. Per-temporality results live in PerdidasPorAmenaza. Each loss class has its
' loss values in an abscissa array and its exceedance rates in a table whose column 0 is printed
' as the total and whose columns 1..n belong to each temporality. The constructor sizes every
' array, and all arrays are read from index 1, so the count properties return upper bounds.
' EscribeResultados reads these arrays plus the worst-scenario lists, and NuABeta inverts one rate
' curve to find the loss for a target rate.
Imports WELTEZO.LossFunctions

Public Class ResultadosCapra
    Public PerdidasPorAmenaza() As WELTEZO.LossFunctions.ResultadosAmenaza
    Public PerdidaAbscisasFis() As Double      ' x = exp
    Public PerdidaAbscisasHum() As Double      ' x = exp
    ''' <summary>
    ''' Rows are curve points 1..NumPuntosDeCurva; column 0 is the total curve and columns 1..n are
    ''' the temporalities, matching the header written by EscribeResultados.
    ''' </summary>
    Public PerdidaTasasFis(,) As Double
    Public PerdidaTasasHum(,) As Double
    ''' <summary>
    ''' Array de mayor a menor de resultados ResultadosEscenarioParciales
    ''' </summary>
    ''' <remarks></remarks>
    Public PeoresFisica As New ArrayList
    Public PeoresHumana As New ArrayList

    ''' <summary>
    ''' Fixed value handed to ConvierteEnIndividual for every scenario written to the report.
    ''' </summary>
    Private Const Rho As Double = 0.2

#Region " Propiedades "

    Public ReadOnly Property NumPuntosDeCurva() As Integer
        Get
            If PerdidaAbscisasFis Is Nothing Then Return 0
            ' Index 0 is never used as a curve point, so the upper bound equals the point count;
            ' constructing with 20 loss values gives 20.
            Return UBound(PerdidaAbscisasFis)
        End Get
    End Property

    Public ReadOnly Property NumTemporalidades() As Integer
        Get
            If PerdidasPorAmenaza Is Nothing Then Return 0
            Return UBound(PerdidasPorAmenaza)
        End Get
    End Property

    Public ReadOnly Property PrimaTotal() As WELTEZO.LossFunctions.PrimaMultiple
        Get
            Dim total As WELTEZO.LossFunctions.PrimaMultiple
            ' The accumulator is cleared before each temporality's premium is added with the
            ' type's + operator; with no temporalities the cleared value is returned.
            total.Clear()
            For i As Integer = 1 To NumTemporalidades
                total += PerdidasPorAmenaza(i).Prima
            Next
            Return total
        End Get
    End Property

#End Region

#Region " Constructores "

    Public Sub New(ByVal numTemporalities As Integer, ByVal numValoresPerdida As Integer)

        ' Every array gets one slot beyond its 1-based range; in the rate tables that extra column
        ' 0 holds the total curve.
        ReDim PerdidasPorAmenaza(numTemporalities)
        ReDim PerdidaAbscisasFis(numValoresPerdida)
        ReDim PerdidaTasasFis(numValoresPerdida, numTemporalities)
        ReDim PerdidaAbscisasHum(numValoresPerdida)
        ReDim PerdidaTasasHum(numValoresPerdida, numTemporalities)
    End Sub

#End Region

#Region " Mètodos "

    Public Sub EscribeResultados(ByVal ArchivoBase As String, ByVal clase As WELTEZO.LossFunctions.ClaseDePerdida, Optional ByVal PMLPorAmenaza As Boolean = True)

        ' A base of "out" with class Fisica gives out_Fisica.res, so each class writes its own
        ' file.
        Dim Archivo As String = ArchivoBase & "_" & clase.ToString & ".res"
        Dim i, j, z As Integer
        Dim sLinea As String
        Dim file As Integer = FreeFile()
        ' The file is opened before the Try, so the Finally closes only a handle that was really
        ' opened, even if writing fails.
        FileOpen(file, Archivo, OpenMode.Output, OpenAccess.Write)
        Try
        PrintLine(file, "No. de temporalidades:             " & NumTemporalidades)
        PrintLine(file, "No. de puntos:               " & NumPuntosDeCurva)
        PrintLine(file, "                             ")
        PrintLine(file, "Escenarios de todas las temporalidades. Lás pérdidas incluyen todos los archivos de exposición")
        PrintLine(file, "Temporalidad            Escenario                           Frecuencia       EP          VarP        a           b          EXP")
        For i = 1 To NumTemporalidades
            For j = 1 To PerdidasPorAmenaza(i).NumEscenarios
                ' Aquí no siempre existe PerdidaClacc, solo si era un escenario de hecho
                If PerdidasPorAmenaza(i).Perdida(j).PorClase(clase).Expuesto > 0 Then
                    Dim Perd As PerdidaIndividual
                    Perd = PerdidasPorAmenaza(i).Perdida(j).PorClase(clase).ConvierteEnIndividual(Rho)
                    Dim a, b As Double
                    ' a and b come back through ByRef arguments and fill the a and b columns.
                    Perd.ObtenerABFicticia(a, b)
                    ' Indices are zero-padded and the name is cut to 40 characters, then TAB(60)
                    ' starts the numeric columns at column 60 whatever the name length.
                    sLinea = "   " & Format(i, "00") & "    " & Format(j, "00000") & "  " & Mid(PerdidasPorAmenaza(i).NombreEscenario(j), 1, 40) & " "
                    Print(file, sLinea, TAB(60), Format(PerdidasPorAmenaza(i).Frecuencia(j), " 0.00000E+00") & _
                        Format(Perd.Esperanza, " 0.00000E+00") & _
                        Format(Perd.DesviacionEstandar ^ 2, " 0.00000E+00") & _
                        Format(a, " 0.00000E+00") & _
                        Format(b, " 0.00000E+00") & _
                        Format(Perd.ValorExpuesto, " 0.00000E+00"))
                    PrintLine(file, " ")
                End If
            Next
        Next
        PrintLine(file, "  ")
        PrintLine(file, "  ")
        PrintLine(file, "Curva de pérdidas globales (todos los archivos de exposición")
        Print(file, "Pérdida        Total    ")
        ' The same flag gates both this header and each row below, which keeps the per-temporality
        ' columns under their titles.
        If PMLPorAmenaza Then
            For i = 1 To NumTemporalidades
                Print(file, "Temporalidad " & i & "  ")
            Next
        End If
        PrintLine(file, "  ")
        For z = 1 To NumPuntosDeCurva
            Select Case clase
                Case WELTEZO.LossFunctions.ClaseDePerdida.Fisica
                    ' Rate column 0 fills the Total column; the class chooses which abscissa and
                    ' rate arrays are read.
                    Print(file, Format(PerdidaAbscisasFis(z), "scientific"), Format(PerdidaTasasFis(z, 0), "scientific") & "   ")
                Case WELTEZO.LossFunctions.ClaseDePerdida.Humana
                    Print(file, Format(PerdidaAbscisasHum(z), "scientific"), Format(PerdidaTasasHum(z, 0), "scientific") & "   ")
            End Select
            If PMLPorAmenaza Then
                For i = 1 To NumTemporalidades
                    Select Case clase
                        Case WELTEZO.LossFunctions.ClaseDePerdida.Fisica
                            Print(file, Format(PerdidaTasasFis(z, i), "scientific") & "   ")
                        Case WELTEZO.LossFunctions.ClaseDePerdida.Humana
                            Print(file, Format(PerdidaTasasHum(z, i), "scientific") & "   ")
                    End Select
                Next
            End If
            PrintLine(file, "  ")
        Next
        PrintLine(file, "  ")
        PrintLine(file, "  ")
        PrintLine(file, "Primas")
        For i = 1 To NumTemporalidades
            PrintLine(file, "  ")
            PrintLine(file, "Amenaza ", i)
            PrintLine(file, "Prima total  :", Format(PerdidasPorAmenaza(i).Prima.PorClase(clase), "currency"))
        Next
        PrintLine(file, "  ")
        PrintLine(file, "Todas las temporalidades y archivos de exposición")
        Dim PrimaFis As WELTEZO.LossFunctions.PrimaMultiple
        ' PrimaTotal adds up the premiums of all temporalities, and only this class's share is
        ' printed.
        PrimaFis = PrimaTotal
        PrintLine(file, "Prima total  :", Format(PrimaFis.PorClase(clase), "currency"))
        PrintLine(file, "  ")
        PrintLine(file, "  ")
        PrintLine(file, "Escenarios críticos")
        PrintLine(file, " N   Tmp   Esc     Frec      E(P)    Nombre")
        ' At most five worst scenarios are listed. The limit comes from the list of the class
        ' being written, PeoresHumana for Humana and PeoresFisica otherwise.
        Dim LastElement As Integer = Math.Min(5, If(clase = LossFunctions.ClaseDePerdida.Humana, PeoresHumana.Count, PeoresFisica.Count))
        For i = 1 To LastElement
            ' A placeholder makes sure the variable is set; the Select replaces it with the list
            ' entry for Fisica or Humana.
            Dim resultados As New WELTEZO.LossFunctions.ResultadosEscenarioParciales(New LossFunctions.PerdidaColectivaMultiple, 0, "", 0, 0)
            Select Case clase
                Case LossFunctions.ClaseDePerdida.Fisica
                    ' ArrayList is zero-based, so rank i reads item i-1.
                    resultados = DirectCast(PeoresFisica.Item(i - 1), ResultadosEscenarioParciales)
                Case LossFunctions.ClaseDePerdida.Humana
                    resultados = DirectCast(PeoresHumana.Item(i - 1), ResultadosEscenarioParciales)
            End Select
            PrintLine(file, Format(i, "000") & "  " & Format(resultados.Tempo, "000") & "  " & _
                          Format(resultados.Escenario, "00000") & "  " & Format(resultados.Frecuencia, "scientific") & "  " & _
                          Format(resultados.Perdida.PorClase(clase).Esperanza, "scientific") & "  " & resultados.Nombre)
        Next
        Finally
        FileClose(file)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Calcula el nivel de pérdida para el cual, la tasa de excedencia toma un valor objetivo
    ''' </summary>
    ''' <param name="tasaObjetivo"></param>
    ''' <param name="indexCurva">Número de amenaza</param>
    ''' <param name="clase">Clase de la Pérdida</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NuABeta(ByVal tasaObjetivo As Double, ByVal indexCurva As Integer, _
                            ByVal clase As WELTEZO.LossFunctions.ClaseDePerdida) As Double

        ' Index 0 is accepted and selects the total curve in column 0.
        If indexCurva < 0 Or indexCurva > NumTemporalidades Then Throw New System.IndexOutOfRangeException("No existe la amenaza " & indexCurva)

        Dim NumPuntosUtilizados As Integer = 0, ElementoCero As Integer
        ' The arrays mirror the 1-based curve layout, with index 0 left unused.
        Dim Abcisas() As Double = New Double(NumPuntosDeCurva) {}
        Dim Ordenadas() As Double = New Double(NumPuntosDeCurva) {}
        For ElementoCero = 1 To NumPuntosDeCurva
            Select Case clase
                Case WELTEZO.LossFunctions.ClaseDePerdida.Fisica
                    Abcisas(ElementoCero) = PerdidaAbscisasFis(ElementoCero)
                    Ordenadas(ElementoCero) = PerdidaTasasFis(ElementoCero, indexCurva)
                Case WELTEZO.LossFunctions.ClaseDePerdida.Humana
                    Abcisas(ElementoCero) = PerdidaAbscisasHum(ElementoCero)
                    Ordenadas(ElementoCero) = PerdidaTasasHum(ElementoCero, indexCurva)
            End Select
            ' Only the leading run of positive rates is kept, because the logarithms below are
            ' undefined for zero or negative rates.
            If Ordenadas(ElementoCero) <= 0 Then
                Exit For
            Else
                NumPuntosUtilizados = ElementoCero
            End If
        Next
        ' Trims both arrays so that their last index is the last positive point.
        ReDim Preserve Abcisas(NumPuntosUtilizados)
        ReDim Preserve Ordenadas(NumPuntosUtilizados)

        ' At least two points are needed to form a segment; with fewer, the result is 0.
        If NumPuntosUtilizados < 2 Then Return 0

        ' Targets outside the curve's rate range are clamped to the first or last kept loss
        ' instead of being extrapolated.
        If tasaObjetivo > Ordenadas(1) Then
            Return Abcisas(1)
        ElseIf tasaObjetivo < Ordenadas(NumPuntosUtilizados) Then
            Return Abcisas(NumPuntosUtilizados)
        End If

        For i As Integer = 1 To NumPuntosUtilizados - 1
            ' A product of zero or less means the target lies between these two rates, endpoints
            ' included.
            If (tasaObjetivo - Ordenadas(i)) * (tasaObjetivo - Ordenadas(i + 1)) <= 0 Then
                Dim dr As Double = Math.Log(Ordenadas(i + 1) / Ordenadas(i))
                Dim dln_val As Double = Math.Log(Abcisas(i + 1) / Abcisas(i))
                ' ka is the local log-log slope, so within the segment the rate follows r =
                ' r_i·(x/x_i)^(-ka).
                Dim ka As Double = -dr / dln_val
                ' Inverts that power law; with points (1, 0.1) and (10, 0.01) and a target of
                ' 0.03, ka = 1 and the loss is 1·(0.1/0.03) ≈ 3.33.
                Return Abcisas(i) * (Ordenadas(i) / tasaObjetivo) ^ (1 / ka)
            End If
        Next

        ' Reached only when no segment brackets the target, for example a NaN target.
        Throw New IndexOutOfRangeException("Falla inesperada en NuABeta " & indexCurva)

    End Function

End Class
