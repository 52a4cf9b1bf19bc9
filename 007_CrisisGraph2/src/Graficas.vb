' Computes axis limits and tick steps for linear and logarithmic plots, rewriting the caller's
' values through ByRef arguments.
Option Explicit On

Imports System.Drawing.Drawing2D
Imports Crisis.Geometry
Imports WELTEZO.FileTypes



Public Module Graficas

#Region "Rutinas Publicas"

    Private Function PointFXY(ByVal u As Double, ByVal v As Double) As PointF
        PointFXY.X = u
        PointFXY.Y = v
    End Function

#Region "Leyendas y Limites de Graficas"

    Friend Sub LimGrafLog(ByRef Xmin As Double, ByRef Xmax As Double, ByRef Nx As Integer, ByRef Dx As Double)
        'Redefine escala de graficas logaritmicas
        Xmax = CInt(Int(Math.Log10(Xmax)) + 1)
        Xmin = CInt(Int(Math.Log10(Xmin)))
        If Xmin = Xmax - 1 Then Xmin = Xmin - 1
        Nx = Xmax - Xmin + 1
        Dx = 1
    End Sub

    Public Sub LimGraf(ByRef Xmin As Double, ByRef Xmax As Double, _
          ByRef Na As Integer, ByRef Dx As Double)
        'Redefine Escala de Graficas Lineales
        'Rutina creada para escalas en Kmts.
        Dim Xmxa As Double = Math.Abs(Xmax)
        Dim Xmia As Double = Math.Abs(Xmin)
        Dim Exponente As Integer

        ' The larger magnitude sets the step; if both are zero, 1 is used so the logarithm stays
        ' finite.
        If Xmia > Xmxa Then SwapS(Xmia, Xmxa)
        If Xmxa = 0 Then Xmxa = Xmia + 1

        ' The step is a power of ten just below the magnitude; for 0 to 37 the exponent is 1, so
        ' Xmax becomes 40, Xmin 0 and Dx 10.
        Exponente = Int(Math.Log(Xmxa) / Math.Log(10) - 0.3)
        Xmax = Int(CSng(Xmax / (10 ^ Exponente) + 0.9999)) * CSng(10 ^ Exponente)
        Xmin = Int(CSng(Xmin / (10 ^ Exponente))) * CSng(10 ^ Exponente)
        Dx = CSng(10 ^ Exponente)

        If Xmax = Xmin Then
            Xmax = Xmin + Dx / 2
            Xmin = Xmin - Dx / 2
        End If
1:          Na = CShort(1.001 + (Xmax - Xmin) / Dx)
        Xmax = Xmin + (Na - 1) * Dx

        ' Five to eleven ticks are accepted (0 to 40 gives 5); fewer halve the step and more
        ' double it before recounting.
        If Na >= 5 And Na <= 11 Then
        ElseIf Na < 6 Then
            Dx = Dx / 2
            GoTo 1
        Else
            Dx = Dx * 2
            GoTo 1
        End If

    End Sub

    Private Sub SwapS(ByRef X As Double, ByRef Y As Double)
        Dim Z As Double
        Z = X : X = Y : Y = Z
    End Sub

#End Region

#End Region

End Module
