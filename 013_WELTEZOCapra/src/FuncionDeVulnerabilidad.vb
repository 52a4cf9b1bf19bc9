' One vulnerability curve: points 0..NumPuntos of intensity, mean damage ratio and its standard deviation.
Public Class FuncionDeVulnerabilidad
    Public Intensity() As Double = {0}
    Public MDR() As Double = {0}
    Public StdDev() As Double = {0}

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

    Public Sub Llena(n As Integer, int() As Double, mdr() As Double, std() As Double)
        Dim i(n) As Double, m(n) As Double, s(n) As Double
        Array.Copy(int, i, n + 1)
        Array.Copy(mdr, m, n + 1)
        Array.Copy(std, s, n + 1)
        Intensity = i : Me.MDR = m : StdDev = s
    End Sub
End Class
