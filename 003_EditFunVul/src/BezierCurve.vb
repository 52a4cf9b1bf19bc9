' Smooths a series of equally spaced values with the Bezier curve that takes them as control points.
Public Class BezierCurve

    ''' <summary>
    ''' Fills Salida(0 .. 2 * cpts - 1) with the Bezier curve of the control values Entrada at
    ''' t = k / (2 * cpts); at t = 1 the curve ends on the last control value.
    ''' </summary>
    Public Sub Bezier2D(ByVal Entrada() As Double, ByVal cpts As Integer, ByVal Salida() As Double)
        Dim n As Integer = Entrada.Length - 1
        Dim Pasos As Integer = 2 * cpts
        For k As Integer = 0 To Pasos - 1
            Dim t As Double = k / Pasos
            Dim Suma As Double = 0
            Dim Coef As Double = 1
            For j As Integer = 0 To n
                If j > 0 Then Coef = Coef * (n - j + 1) / j
                Suma += Coef * t ^ j * (1 - t) ^ (n - j) * Entrada(j)
            Next
            Salida(k) = Suma
        Next
    End Sub

End Class
