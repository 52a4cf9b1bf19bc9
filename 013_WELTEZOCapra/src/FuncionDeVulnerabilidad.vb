' One vulnerability curve: points 0..NumPuntos of intensity, mean damage ratio and its standard deviation.
Public Class FuncionDeVulnerabilidad
    Public Intensity() As Double = {0}
    Public MDR() As Double = {0}
    Public StdDev() As Double = {0}

    ''' <summary>
    ''' This is the upper bound of Intensity, so a curve of n + 1 points reports n and the default
    ''' one-point curve reports 0.
    ''' </summary>
    Public ReadOnly Property NumPuntos As Integer
        Get
            Return UBound(Intensity)
        End Get
    End Property

    Public ReadOnly Property Xmax As Double
        Get
            Return Intensity.Max()
        End Get
    End Property

    Public ReadOnly Property Xmin As Double
        Get
            Return Intensity.Min()
        End Get
    End Property

    ''' <summary>
    ''' Copies n + 1 entries of each input into new arrays, so each input must hold at least that
    ''' many; later changes to the inputs do not reach the curve.
    ''' </summary>
    Public Sub Llena(n As Integer, int() As Double, mdr() As Double, std() As Double)
        Dim i(n) As Double, m(n) As Double, s(n) As Double
        Array.Copy(int, i, n + 1)
        Array.Copy(mdr, m, n + 1)
        Array.Copy(std, s, n + 1)
        Intensity = i : Me.MDR = m : StdDev = s
    End Sub

    ' Linear in the table, constant beyond its ends.
    Public Shared Function Interpola(x() As Double, y() As Double, v As Double) As Double
        ' x must be ascending. The loop finds the first x(j) not below v; e.g. x = {0, 1, 2}, y =
        ' {0, 10, 30}, v = 1.5 gives j = 2 and 10 + 20 × 0.5 = 20. A repeated x returns the
        ' right-hand y.
        Dim n As Integer = UBound(x)
        If v <= x(0) Then Return y(0)
        If v >= x(n) Then Return y(n)
        Dim j As Integer = 1
        While x(j) < v : j += 1 : End While
        If x(j) = x(j - 1) Then Return y(j)
        Return y(j - 1) + (y(j) - y(j - 1)) * (v - x(j - 1)) / (x(j) - x(j - 1))
    End Function
End Class
