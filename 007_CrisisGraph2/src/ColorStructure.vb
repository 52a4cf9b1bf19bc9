' Maps a value within a range to a color by blending color stops placed at relative levels from 0
' to 1. The constructor or the Niveles and Colores setters fill two parallel arrays, and the
' setters and NumColores keep their lengths equal. GetColor normalizes z against Zmin and Zmax,
' finds the two stops around it and blends their RGB values using the shared opacity. Shared
' factory functions build ready-made palettes and store that opacity directly.
Option Explicit On

<CLSCompliant(True)> _
Public Class ColorStructure

    ''' <summary>
    ''' Color stops parallel to mvarZrel, so entry n is the color at relative level mvarZrel(n).
    ''' </summary>
    Private mvarMatrizColores() As Color
    ''' <summary>
    ''' Relative levels in ascending order, which the search in GetColor depends on; each preset
    ''' runs them from 0 to 1.
    ''' </summary>
    Private mvarZrel() As Double
    ''' <summary>
    ''' Alpha given to every blended color; the end stops that GetColor returns unblended keep their
    ''' own alpha.
    ''' </summary>
    Private mvarOpacidad As Byte = 255

    Public Sub New(ByVal newMat() As Color, ByVal newZrel() As Double)
        mvarMatrizColores = newMat
        mvarZrel = newZrel
    End Sub

    ''' <summary>
    ''' The count comes from the levels array; a positive value truncates or extends both arrays and
    ''' keeps existing entries, while zero or less empties both.
    ''' </summary>
    Public Property NumColores() As Integer
        Get
            If mvarZrel Is Nothing Then
                Return 0
            Else
                Return mvarZrel.Count
            End If
        End Get
        Set(ByVal newValue As Integer)
            If newValue > 0 Then
                ReDim Preserve mvarMatrizColores(newValue - 1)
                ReDim Preserve mvarZrel(newValue - 1)
            Else
                ReDim mvarMatrizColores(-1)
                ReDim mvarZrel(-1)
            End If
        End Set
    End Property

    Public Property Niveles() As Double()
        Get
            Return mvarZrel
        End Get
        Set(ByVal newValue As Double())
            mvarZrel = newValue
            ' Colors are resized to match, so index n stays valid in both arrays.
            ReDim Preserve mvarMatrizColores(newValue.Count - 1)
            Dim dummy As Integer = NumColores
        End Set
    End Property

    Public Property Colores() As Color()
        Get
            Return mvarMatrizColores
        End Get
        Set(ByVal newValue As Color())
            mvarMatrizColores = newValue
            ReDim Preserve mvarZrel(newValue.Count - 1)
            Dim dummy As Integer = NumColores
        End Set
    End Property
    Public Property Opacidad() As Byte
        Get
            Return mvarOpacidad
        End Get
        Set(ByVal newValue As Byte)
            mvarOpacidad = newValue
            For n As Integer = 0 To NumColores - 1
                mvarMatrizColores(n) = Color.FromArgb(newValue, mvarMatrizColores(n))
            Next
        End Set
    End Property

    Public Function GetColor(ByVal z As Double, _
                             ByVal Zmax As Double, ByVal Zmin As Double) As Color
        Dim cRed As Double, cGreen As Double, cBlue As Double
        Dim n As Integer
        Dim mRed As Byte, mGreen As Byte, mBlue As Byte

        Dim nmax As Integer = NumColores - 1
        Dim zrelativa As Double

        ' A zero-width range would divide by zero, so the first stop is returned.
        If Zmax = Zmin Then
            Return mvarMatrizColores(0)
        End If

        zrelativa = (z - Zmin) / (Zmax - Zmin)

        ' Values at or beyond either end of the range get the end stops without blending.
        If zrelativa <= 0.0# Then
            Return mvarMatrizColores(0)
        ElseIf zrelativa >= 1.0# Then
            Return mvarMatrizColores(NumColores - 1)
        End If

        ' Finds the first level at or above zrelativa, so stops n-1 and n enclose it.
        For n = 1 To nmax
            If zrelativa <= mvarZrel(n) Then GoTo ObtenerColor
        Next
ObtenerColor:
        ' Per-channel slope between the two stops. With DefaultStructure, z=35, Zmin=0 and
        ' Zmax=100, zrelativa is 0.35 and the search stops at n=3; red goes from 0 at level 0.3 to
        ' 255 at level 0.6, a slope of 850.
        cRed = (CDbl(mvarMatrizColores(n).R) - CDbl(mvarMatrizColores(n - 1).R)) / (mvarZrel(n) - mvarZrel(n - 1))
        cGreen = (CDbl(mvarMatrizColores(n).G) - CDbl(mvarMatrizColores(n - 1).G)) / (mvarZrel(n) - mvarZrel(n - 1))
        cBlue = (CDbl(mvarMatrizColores(n).B) - CDbl(mvarMatrizColores(n - 1).B)) / (mvarZrel(n) - mvarZrel(n - 1))

        ' Adds slope times distance past the lower level: red 850*0.05=42.5, green about 149, blue
        ' about 53, each converted to Byte.
        mRed = mvarMatrizColores(n - 1).R + cRed * (zrelativa - mvarZrel(n - 1))
        mGreen = mvarMatrizColores(n - 1).G + cGreen * (zrelativa - mvarZrel(n - 1))
        mBlue = mvarMatrizColores(n - 1).B + cBlue * (zrelativa - mvarZrel(n - 1))

        Return Color.FromArgb(mvarOpacidad, mRed, mGreen, mBlue)

    End Function


    ''' <summary>
    ''' Six stops, with white at level 0 and red at level 1; Opacity is stored too, so blended
    ''' colors share the stops' alpha.
    ''' </summary>
    Public Shared Function DefaultStructure(Optional ByVal Opacity As Byte = 255) As ColorStructure

        Dim vectormatriz(5) As Color
        Dim vectores(5) As Double

        'Intensity levels
        vectores(0) = 0.0#
        vectores(1) = 0.1
        vectores(2) = 0.3
        vectores(3) = 0.6
        vectores(4) = 0.8
        vectores(5) = 1.0#

        'Color setup 
        vectormatriz(0) = Color.FromArgb(Opacity, 255, 255, 255)
        vectormatriz(1) = Color.FromArgb(Opacity, 0, 200, 200)
        vectormatriz(2) = Color.FromArgb(Opacity, 0, 128, 64)
        vectormatriz(3) = Color.FromArgb(Opacity, 255, 255, 0)
        vectormatriz(4) = Color.FromArgb(Opacity, 255, 128, 0)
        vectormatriz(5) = Color.FromArgb(Opacity, 255, 0, 0)

        DefaultStructure = New Crisis.Graph2.ColorStructure(vectormatriz, vectores)
        DefaultStructure.mvarOpacidad = Opacity
    End Function

    ''' <summary>
    ''' Two stops from black to white, with alpha 128 by default.
    ''' </summary>
    Public Shared Function CapraTopoStructure(Optional ByVal A As Byte = 128) As ColorStructure

        Dim vectormatriz(1) As Color
        Dim vectores(1) As Double

        'Intensity levels
        vectores(0) = 0.0#
        vectores(1) = 1.0#

        'Color setup 
        vectormatriz(0) = Color.FromArgb(A, 0, 0, 0)
        vectormatriz(1) = Color.FromArgb(A, 255, 255, 255)

        CapraTopoStructure = New Crisis.Graph2.ColorStructure(vectormatriz, vectores)
        CapraTopoStructure.mvarOpacidad = A

    End Function

    ''' <summary>
    ''' Red at 0, white at 0.5 and blue at 1.
    ''' </summary>
    Public Shared Function RedBlueStructure(ByVal A As Byte) As ColorStructure

        Dim vectormatriz(2) As Color
        Dim vectores(2) As Double

        'Intensity levels
        vectores(0) = 0.0#
        vectores(1) = 0.5
        vectores(2) = 1.0#

        'Color setup 
        vectormatriz(0) = Color.FromArgb(A, 255, 0, 0)
        vectormatriz(1) = Color.FromArgb(A, 255, 255, 255)
        vectormatriz(2) = Color.FromArgb(A, 0, 0, 255)

        RedBlueStructure = New Crisis.Graph2.ColorStructure(vectormatriz, vectores)
        RedBlueStructure.mvarOpacidad = A
    End Function

    ''' <summary>
    ''' Yellow to red, built from the RGB values of the named colors.
    ''' </summary>
    Public Shared Function MicrozoningStructure(Optional ByVal opacity As Byte = &HFF) As ColorStructure

        Dim vectormatriz(1) As Color
        Dim vectores(1) As Double

        'Intensity levels
        vectores(0) = 0.0#
        vectores(1) = 1.0#

        'Color setup 
        vectormatriz(0) = Color.FromArgb(opacity, Color.Yellow.R, Color.Yellow.G, Color.Yellow.B)
        vectormatriz(1) = Color.FromArgb(opacity, Color.Red.R, Color.Red.G, Color.Red.B)

        MicrozoningStructure = New ColorStructure(vectormatriz, vectores)
        MicrozoningStructure.mvarOpacidad = opacity
    End Function


End Class
