' Random variable (lognormal, uniform, triangular) with optional truncation, used by the attenuation and hazard parts.
Public Enum TipoDistribucion
    LogNormal = 2
    Uniforme = 3
    Triangular = 4
End Enum

Public Structure VariableAleatoria
    Public Central As Double
    Public Dispersion As Double
    Public Tipo As TipoDistribucion
    Public Truncada As Boolean
    Public Xmin As Double
    Public Xmax As Double

    ''' <summary>
    ''' Only Tipo is set; the other fields start at zero and Truncada at False.
    ''' </summary>
    Public Sub New(ByVal t As TipoDistribucion)
        Tipo = t
    End Sub

    ''' <summary>
    ''' p5 is accepted but not stored.
    ''' </summary>
    Public Sub Llena(ByVal nCentral As Double, ByVal nDispersion As Double, ByVal nXmin As Double, ByVal nXmax As Double, ByVal p5 As Double, ByVal nTipo As TipoDistribucion, ByVal nTruncada As Boolean)
        Central = nCentral
        Dispersion = nDispersion
        Xmin = nXmin
        Xmax = nXmax
        Tipo = nTipo
        Truncada = nTruncada
    End Sub

    ' P(Y > y)
    Public Function ProbEx(ByVal y As Double) As Double
        If Not Truncada Then Return Supervivencia(y)
        If y <= Xmin Then Return 1
        If y >= Xmax Then Return 0
        ' Renormalises between Xmin and Xmax, giving P(Y > y | Xmin < Y < Xmax).
        Dim den As Double = Supervivencia(Xmin) - Supervivencia(Xmax)
        ' No mass in the range, or a NaN denominator, yields 0.
        If Not den > 0 Then Return 0
        ' The clamp absorbs rounding at the ends.
        Return System.Math.Max(0, System.Math.Min(1, (Supervivencia(y) - Supervivencia(Xmax)) / den))
    End Function

    Private Function Supervivencia(ByVal y As Double) As Double
        Select Case Tipo
            ' Uniform and triangular always use Xmin..Xmax as their support, whether truncated or
            ' not.
            Case TipoDistribucion.Uniforme
                If y <= Xmin Then Return 1
                If y >= Xmax Then Return 0
                Return (Xmax - y) / (Xmax - Xmin)
            Case TipoDistribucion.Triangular
                If y <= Xmin Then Return 1
                If y >= Xmax Then Return 0
                ' Central is the mode. Example: Xmin 0, Central 2, Xmax 4 and y = 1 give 1 - 1/8 =
                ' 0.875.
                If y <= Central Then Return 1 - (y - Xmin) ^ 2 / ((Xmax - Xmin) * (Central - Xmin))
                Return (Xmax - y) ^ 2 / ((Xmax - Xmin) * (Xmax - Central))
            Case Else
                ' Central is the median and Dispersion the standard deviation of ln Y; a
                ' non-positive or NaN Central gives 0, zero dispersion makes a step at Central,
                ' and y = Central gives FNorAc(0) = 0.5.
                If Not Central > 0 Then Return 0
                If y <= 0 Then Return 1
                If Dispersion <= 0 Then Return If(y < Central, 1.0, 0.0)
                Return FNorAc(-(System.Math.Log(y) - System.Math.Log(Central)) / Dispersion)
        End Select
    End Function

    ' Standard normal CDF, through a complementary error function with relative error below 1.2e-7 in the tails
    Public Shared Function FNorAc(ByVal z As Double) As Double
        ' Φ(z) = erfc(-z/√2)/2; the polynomial is evaluated at |x|, and erfc(-x) = 2 - erfc(x)
        ' covers negative x.
        Dim x As Double = -z / System.Math.Sqrt(2.0)
        Dim t As Double = 1.0 / (1.0 + 0.5 * System.Math.Abs(x))
        Dim erfc As Double = t * System.Math.Exp(-x * x - 1.26551223 + t * (1.00002368 + t * (0.37409196 + t * (0.09678418 + t * (-0.18628806 + t * (0.27886807 + t * (-1.13520398 + t * (1.48851587 + t * (-0.82215223 + t * 0.17087277)))))))))
        If x < 0 Then erfc = 2.0 - erfc
        Return 0.5 * erfc
    End Function
End Structure
