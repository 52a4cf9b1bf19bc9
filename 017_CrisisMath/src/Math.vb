' Numerical helpers of the hazard engine: magnitude density, Simpson integration, Gauss-Laguerre concentrations.
Imports WELTEZO.RandomFunctions

Public Module Math

    ' Density of the exponential magnitude distribution truncated to [m0, mu]
    Public Function PM(ByVal m As Double, ByVal m0 As Double, ByVal beta As Double, ByVal mu As Double) As Double
        If m < m0 Or m > mu Then Return 0
        Return beta * System.Math.Exp(-beta * m) / (System.Math.Exp(-beta * m0) - System.Math.Exp(-beta * mu))
    End Function

    ' Composite Simpson 1/3 over f(1..n) with step h; an even n closes with Simpson 3/8 (or a trapezoid for n = 2)
    Public Function SimpsonTercioVector(ByVal f() As Double, ByVal n As Integer, ByVal h As Double) As Double
        Dim g(n) As Double
        For i As Integer = 1 To n : g(i) = f(i) : Next
        Return Simpson(g, n, h)
    End Function

    Public Function SimpsonTercioMatriz(ByVal f(,) As Double, ByVal col As Integer, ByVal n As Integer, ByVal h As Double) As Double
        Dim g(n) As Double
        For i As Integer = 1 To n : g(i) = f(i, col) : Next
        Return Simpson(g, n, h)
    End Function

    Private Function Simpson(ByVal f() As Double, ByVal n As Integer, ByVal h As Double) As Double
        If n < 2 Then Return 0
        If n = 2 Then Return h * (f(1) + f(2)) / 2
        Dim last As Integer = If(n Mod 2 = 1, n, n - 3)
        Dim s As Double = 0
        For i As Integer = 1 To last - 2 Step 2
            s += h / 3 * (f(i) + 4 * f(i + 1) + f(i + 2))
        Next
        If last < n Then s += 3 * h / 8 * (f(n - 3) + 3 * f(n - 2) + 3 * f(n - 1) + f(n))
        Return s
    End Function

    ' Integral from ma to mb of f, linear between samples at m0 + (i - 1) h (i = 1..n) and 0 outside them
    Public Function CalContriV(ByVal ma As Double, ByVal mb As Double, ByVal f() As Double, ByVal m0 As Double, ByVal h As Double, ByVal n As Integer) As Double
        Dim s As Double = 0
        For i As Integer = 1 To n - 1
            Dim x1 As Double = m0 + (i - 1) * h, x2 As Double = x1 + h
            Dim a As Double = System.Math.Max(ma, x1), b As Double = System.Math.Min(mb, x2)
            If b > a Then
                Dim fa As Double = f(i) + (f(i + 1) - f(i)) * (a - x1) / h
                Dim fb As Double = f(i) + (f(i + 1) - f(i)) * (b - x1) / h
                s += (fa + fb) / 2 * (b - a)
            End If
        Next
        Return s
    End Function

    ' n-point Gauss-Laguerre concentrations (Golub-Welsch) of a Gamma with shape a1 and rate a0; 1-based, weights sum to 1
    Public Function LAGUER(ByVal n As Integer, ByVal a1 As Double, ByVal a0 As Double) As ProbabilityConcentration()
        Dim alfa As Double = a1 - 1
        Dim J(n - 1, n - 1) As Double, V(n - 1, n - 1) As Double
        For i As Integer = 0 To n - 1
            J(i, i) = 2 * i + alfa + 1
            V(i, i) = 1
            If i > 0 Then
                J(i, i - 1) = System.Math.Sqrt(i * (i + alfa))
                J(i - 1, i) = J(i, i - 1)
            End If
        Next
        JacobiEigen(J, V, n)
        Dim c(n) As ProbabilityConcentration
        For i As Integer = 1 To n
            c(i).Value = J(i - 1, i - 1) / a0
            c(i).Weight = V(0, i - 1) ^ 2
        Next
        Array.Sort(c, 1, n, Comparer(Of ProbabilityConcentration).Create(Function(p, q) p.Value.CompareTo(q.Value)))
        Return c
    End Function

    ' Cyclic Jacobi rotations: A ends diagonal (eigenvalues), V holds the eigenvectors in columns
    Private Sub JacobiEigen(ByVal A(,) As Double, ByVal V(,) As Double, ByVal n As Integer)
        For sweep As Integer = 1 To 100
            Dim off As Double = 0
            For p As Integer = 0 To n - 2
                For q As Integer = p + 1 To n - 1
                    off += A(p, q) ^ 2
                Next
            Next
            If off < 1.0E-30 Then Exit For
            For p As Integer = 0 To n - 2
                For q As Integer = p + 1 To n - 1
                    If A(p, q) = 0 Then Continue For
                    Dim theta As Double = (A(q, q) - A(p, p)) / (2 * A(p, q))
                    Dim t As Double = System.Math.Sign(theta) / (System.Math.Abs(theta) + System.Math.Sqrt(theta * theta + 1))
                    If theta = 0 Then t = 1
                    Dim c As Double = 1 / System.Math.Sqrt(t * t + 1), s As Double = t * c
                    For k As Integer = 0 To n - 1
                        Dim akp As Double = A(k, p), akq As Double = A(k, q)
                        A(k, p) = c * akp - s * akq
                        A(k, q) = s * akp + c * akq
                    Next
                    For k As Integer = 0 To n - 1
                        Dim apk As Double = A(p, k), aqk As Double = A(q, k)
                        A(p, k) = c * apk - s * aqk
                        A(q, k) = s * apk + c * aqk
                    Next
                    For k As Integer = 0 To n - 1
                        Dim vkp As Double = V(k, p), vkq As Double = V(k, q)
                        V(k, p) = c * vkp - s * vkq
                        V(k, q) = s * vkp + c * vkq
                    Next
                Next
            Next
        Next
    End Sub

    ' Angle of the vector (x, y)
    Public Function Atn2(ByVal x As Double, ByVal y As Double) As Double
        Return System.Math.Atan2(y, x)
    End Function

    ' Pass-throughs so that unqualified Math.Sqrt/Min/Max in Crisis.* code still bind
    Public Function Sqrt(ByVal d As Double) As Double
        Return System.Math.Sqrt(d)
    End Function

    Public Function Min(ByVal a As Double, ByVal b As Double) As Double
        Return System.Math.Min(a, b)
    End Function

    Public Function Max(ByVal a As Double, ByVal b As Double) As Double
        Return System.Math.Max(a, b)
    End Function

End Module
