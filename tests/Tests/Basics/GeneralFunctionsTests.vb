Imports Crisis.GeneralFunctions

Public Class GeneralFunctionsTests
    ' Decreasing hazard curve: levels 0.1, 0.01, 0.001 at intensities 0.01, 0.1, 1 (X holds logarithms, 1-based).
    Private Shared ReadOnly X As Double() = {0, Math.Log(0.01), Math.Log(0.1), Math.Log(1.0)}
    ''' <summary>
    ''' The arrays are 1-based: element 0 of X and Y is padding, and the count 3 passed to
    ''' AInterpola covers elements 1 to 3.
    ''' </summary>
    Private Shared ReadOnly Y As Double() = {0, 0.1, 0.01, 0.001}

    <Fact>
    Public Sub AInterpola_Bracketed_Extrapolated_And_Failed()
        Dim Nbin As Integer
        ' Level 0.01 falls exactly on the second point, so the result is e^X(2) = 0.1. Nbin 0
        ' marks a level that lies inside the curve.
        Assert.Equal(0.1, Interpolation.AInterpola(X, Y, 3, 0.01, Nbin), 6)
        Assert.Equal(0, Nbin)
        ' Level sqrt(0.01·0.001) is the log midpoint of levels 2 and 3. The expected sqrt(0.1·1) ≈
        ' 0.316 is the log midpoint of their intensities, so interpolation is linear in log-log.
        Assert.Equal(Math.Sqrt(0.1 * 1.0), Interpolation.AInterpola(X, Y, 3, Math.Sqrt(0.01 * 0.001), Nbin), 6)
        Assert.Equal(0, Nbin)
        ' Above the first level: extrapolated on the first segment.
        Assert.Equal(0.001, Interpolation.AInterpola(X, Y, 3, 1.0, Nbin), 6)
        Assert.Equal(1, Nbin)
        ' Below the last level: capped at the last intensity.
        Assert.Equal(1.0, Interpolation.AInterpola(X, Y, 3, 0.00001, Nbin), 6)
        Assert.Equal(1, Nbin)
        ' Fewer than two positive levels: no curve.
        Assert.Equal(0.0, Interpolation.AInterpola(X, New Double() {0, 0.1, 0, 0}, 3, 0.01, Nbin))
        ' Nbin 2 marks a curve with fewer than two positive levels, and the result is then 0.
        Assert.Equal(2, Nbin)
    End Sub

    <Fact>
    Public Sub Descifra_Splits_Numbers_And_Words()
        Dim Valores(10) As Object
        Dim Linea As String = "  12.5" & vbTab & "abc, 7   fin "
        ' Spaces, tabs and a comma all act as separators, and leading and trailing blanks are
        ' dropped. Descifra returns the count of pieces and stores them as strings from
        ' Valores(1).
        Assert.Equal(4, Text.Descifra(Linea, Valores))
        Assert.Equal("12.5", Valores(1))
        Assert.Equal("abc", Valores(2))
        Assert.Equal("7", Valores(3))
        Assert.Equal("fin", Valores(4))
        Assert.Equal(0, Text.Descifra("   ", Valores))
    End Sub

    <Fact>
    Public Sub QuitaExtension_Of_A_Bare_Name_Stays_In_The_Current_Folder()
        Assert.Equal("corrida", Text.QuitaExtension("corrida.dat"))
    End Sub

    <Fact>
    Public Sub QuitaPath_Takes_Name_After_Last_Slash()
        Assert.Equal("Atenuacion.atn", Text.QuitaPath("/tmp/modelos/Atenuacion.atn"))
    End Sub
End Class
