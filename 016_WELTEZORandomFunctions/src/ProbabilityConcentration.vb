' Point mass (value, weight) of a discretised distribution; arrays are 1-based with index 0 unused.
Public Structure ProbabilityConcentration
    Public Value As Double
    Public Weight As Double

    Public Shared Function MomentosDeConcentraciones(ByVal c() As ProbabilityConcentration, ByVal k As Integer) As Double
        Dim s As Double = 0
        For i As Integer = 1 To UBound(c)
            s += c(i).Weight * c(i).Value ^ k
        Next
        Return s
    End Function
End Structure
