Imports System.Data
Imports CAPRAVul
Imports MySqlConnector
Imports WELTEZO.Capra
Imports WELTEZO.HazardGrid

Public Class CalcVulTests
    ''' <summary>
    ''' User name and password for the local MySQL database that Ejecuta seeds and the database test
    ''' reads back.
    ''' </summary>
    Private Const Usuario As String = "capravul", Clave As String = "capravul"

    <Fact>
    Public Sub EachMethodGivesARisingCurveInsideZeroOne()
        ' Empty, By_points and Datos_empiricos are skipped: Empty yields no parameter group, as
        ' checked after the loop, and By_points resamples a given curve instead of evaluating a
        ' formula.
        For Each met As TipoMetodoVul In [Enum].GetValues(GetType(TipoMetodoVul))
            If met = TipoMetodoVul.Empty Or met = TipoMetodoVul.By_points Or met = TipoMetodoVul.Datos_empiricos Then Continue For
            Dim pg As ParameterGroup = CalcVul.Change_method(met)
            ' The key is "Calc_method_" plus the enum's integer value. Row j holds the lower
            ' (column 0) and upper (column 1) bound of parameter j, so the row count must equal
            ' the parameter count.
            Dim lim(,) As Double = CalcVul.GetParamLimits("Calc_method_" & CInt(met))
            Assert.Equal(pg.Parameters.Count, lim.GetLength(0))
            For j As Integer = 0 To pg.Parameters.Count - 1
                Assert.InRange(pg.Parameters(j).Value, lim(j, 0), lim(j, 1))
            Next
            ' NoPoints and DeltaInt are shared settings that Change_parameters reads. Here 200
            ' steps of 1 give indices 0..200 and Xmax = 200 × 1 = 200.
            CalcVul.NoPoints = 200 : CalcVul.DeltaInt = 1
            Dim fv As FuncionDeVulnerabilidad = CalcVul.Change_parameters(pg, New FuncionDeVulnerabilidad)
            Assert.Equal(200, fv.NumPuntos)
            Assert.Equal(200.0, fv.Xmax)
            For i As Integer = 1 To fv.NumPuntos
                ' Using MDR(i - 1) as the lower bound checks that the curve never falls, and the
                ' upper bound caps it at 1.
                Assert.InRange(fv.MDR(i), fv.MDR(i - 1), 1.0)
                Assert.True(fv.StdDev(i) >= 0, met.ToString())
            Next
            ' A flat curve would pass the loop, so the last point must also exceed the first.
            Assert.True(fv.MDR(200) > fv.MDR(0), met.ToString())
        Next
        Assert.Null(CalcVul.Change_method(TipoMetodoVul.Empty))
    End Sub

    <Fact>
    Public Sub FormulaValuesAndSigma()
        Dim pg As ParameterGroup = CalcVul.Change_method(TipoMetodoVul.Vulnerability_1)
        ' Eight steps of 0.1 put index 4 at intensity 0.4.
        CalcVul.NoPoints = 8 : CalcVul.DeltaInt = 0.1
        Dim fv As FuncionDeVulnerabilidad = CalcVul.Change_parameters(pg, Nothing)
        Assert.Equal(0.5, fv.MDR(4), 12)
        ' Sigma is sqrt(0.2 × m × (1 - m)); with m = 0.5 that is sqrt(0.2 × 0.25).
        Assert.Equal(Math.Sqrt(0.2 * 0.25), fv.StdDev(4), 12)
        Assert.Equal(0.0, fv.MDR(0))
    End Sub

    <Fact>
    Public Sub BadInputSetsLastErrorAndThrows()
        Dim pg As ParameterGroup = CalcVul.Change_method(TipoMetodoVul.Damage)
        CalcVul.NoPoints = 10 : CalcVul.DeltaInt = 0.1
        pg.Parameters(0).Value = 1.5
        ' LastError is cleared first so the check sees only the failing call's message, which must
        ' name Dmax.
        CalcVul.LastError = ""
        Assert.Throws(Of ArgumentException)(Function() CalcVul.Change_parameters(pg, Nothing))
        Assert.Contains("Dmax", CalcVul.LastError)
        pg.Parameters(0).Value = 1
        ' A grid of zero steps is also rejected, even with valid parameters.
        CalcVul.NoPoints = 0
        CalcVul.LastError = ""
        Assert.Throws(Of ArgumentException)(Function() CalcVul.Change_parameters(pg, Nothing))
        Assert.NotEqual("", CalcVul.LastError)
        ' NoPoints is restored so that the next failure comes from the Interval bounds alone: a
        ' first bound of 2 above a second of 1.
        CalcVul.NoPoints = 10
        Dim iv As ParameterGroup = CalcVul.Change_method(TipoMetodoVul.Interval)
        iv.Parameters(0).Value = 2 : iv.Parameters(1).Value = 1
        Assert.Throws(Of ArgumentException)(Function() CalcVul.Change_parameters(iv, Nothing))
        ' An unknown method key throws instead of returning empty limits.
        Assert.Throws(Of ArgumentException)(Function() CalcVul.GetParamLimits("Calc_method_99"))
    End Sub

    <Fact>
    Public Sub ByPointsResamplesTheCurveOntoTheGrid()
        Dim fv As New FuncionDeVulnerabilidad
        ' The source curve has 2 steps: intensities 0, 1 and 2, MDR 0, 0.5 and 1.2, and sigma 0,
        ' 0.1 and 0.1.
        fv.Llena(2, {0, 1, 2}, {0, 0.5, 1.2}, {0, 0.1, 0.1})
        CalcVul.NoPoints = 4 : CalcVul.DeltaInt = 0.5
        Dim r As FuncionDeVulnerabilidad = CalcVul.Change_parameters(CalcVul.Change_method(TipoMetodoVul.By_points), fv)
        Assert.Equal({0, 0.5, 1, 1.5, 2}, r.Intensity)
        ' The resampling is linear: 0.25 at 0.5, and 0.85 at 1.5 (midway between 0.5 and 1.2). The
        ' 1.2 at intensity 2 comes back capped at 1, and rounding absorbs floating-point noise.
        Assert.Equal({0, 0.25, 0.5, 0.85, 1}, r.MDR.Select(Function(m) Math.Round(m, 12)).ToArray())
        ' Sigma is interpolated the same way, midway between 0 and 0.1 at intensity 0.5.
        Assert.Equal(0.05, r.StdDev(1), 12)
    End Sub

    ''' <summary>
    ''' Builds a seismic item in g. Its physical curve comes from the Capacity defaults on 4 steps
    ''' of 0.25 (intensities 0 to 1), and its human curve has one step. The shared grid settings are
    ''' reset on each call.
    ''' </summary>
    Private Shared Function Curva() As VulnerabilityItem
        Dim it As New VulnerabilityItem With {.Description = "w1", .HazardType = TipoAmenaza.Sismo}
        it.MetaData.IntensityUnits = TipoUnidad.Acceleration_of_Gravity
        it.MetaData.PhysicalParameters = CalcVul.Change_method(TipoMetodoVul.Capacity)
        CalcVul.NoPoints = 4 : CalcVul.DeltaInt = 0.25
        it.FVFisica = CalcVul.Change_parameters(it.MetaData.PhysicalParameters, Nothing)
        it.FVHumana.Llena(1, {0, 1}, {0, 0.01}, {0, 0})
        Return it
    End Function

    <Fact>
    Public Sub IntensityUnitGToGalAndBack()
        Dim it As VulnerabilityItem = Curva()
        Assert.True(CalcVul.Change_intensity_unit(TipoUnidad.Gal, it))
        Assert.Equal(TipoUnidad.Gal, it.MetaData.IntensityUnits)
        ' Gal is g × 981, so index 3 at 0.75 g becomes 735.75 Gal.
        Assert.Equal(981 * 0.75, it.FVFisica.Intensity(3), 9)
        Assert.Equal(981.0, it.FVHumana.Intensity(1), 9)
        ' The first Capacity parameter scales with the curve (0.1 g to 98.1 Gal), while the
        ' second, 4, is left as it is.
        Assert.Equal(98.1, it.MetaData.PhysicalParameters.Parameters(0).Value, 9)
        Assert.Equal(4.0, it.MetaData.PhysicalParameters.Parameters(1).Value)
        Assert.True(CalcVul.Change_intensity_unit(TipoUnidad.Acceleration_of_Gravity, it))
        Assert.Equal(0.75, it.FVFisica.Intensity(3), 12)
        Assert.Equal(0.1, it.MetaData.PhysicalParameters.Parameters(0).Value, 12)
        ' An unsupported target unit returns False and leaves the item's units unchanged.
        Assert.False(CalcVul.Change_intensity_unit(TipoUnidad.Km_h, it))
        Assert.Equal(TipoUnidad.Acceleration_of_Gravity, it.MetaData.IntensityUnits)
    End Sub

    <Fact>
    Public Sub AdjustSigmaFollowsTheMeanCurve()
        Dim it As VulnerabilityItem = Curva()
        ' Sigma at index 2 is spoiled and parameter 2 is set to 0.5, so only a recomputation from
        ' the mean curve can pass the next check.
        it.FVFisica.StdDev(2) = 0.9
        it.MetaData.PhysicalParameters.Parameters(2).Value = 0.5
        CalcVul.Adjust_Sigma(it)
        Dim m As Double = it.FVFisica.MDR(2)
        Assert.Equal(Math.Sqrt(0.5 * m * (1 - m)), it.FVFisica.StdDev(2), 12)
        ' The human curve has no parameter group set here and uses the factor 0.2: its MDR of 0.01
        ' gives sqrt(0.2 × 0.01 × 0.99).
        Assert.Equal(Math.Sqrt(0.2 * 0.01 * 0.99), it.FVHumana.StdDev(1), 12)
    End Sub

    <Fact>
    Public Sub WriteFvuTxtWritesTheCurvePoints()
        Dim it As VulnerabilityItem = Curva()
        Dim f As String = Path.Combine(Path.GetTempPath(), "capravul_" & Guid.NewGuid().ToString("N") & ".fvu")
        CalcVul.WriteFvuTxt(it, f)
        Dim lineas() As String = File.ReadAllLines(f)
        ' The header holds the section, the method name and the point count, which is 5 for the
        ' 4-step grid. Points follow one per line as intensity, MDR and sigma separated by tabs.
        Dim k As Integer = Array.FindIndex(lineas, Function(l) l.StartsWith("Physical" & vbTab))
        Assert.Equal("Physical" & vbTab & "Capacity" & vbTab & "5", lineas(k))
        For i As Integer = 0 To 4
            ' Parsing with the invariant culture expects a decimal point, and exact equality means
            ' the written text round-trips the doubles.
            Dim c() As Double = lineas(k + 1 + i).Split(vbTab(0)).Select(Function(t) Double.Parse(t, Globalization.CultureInfo.InvariantCulture)).ToArray()
            Assert.Equal({it.FVFisica.Intensity(i), it.FVFisica.MDR(i), it.FVFisica.StdDev(i)}, c)
        Next
        ' The human curve was filled directly by Llena, so it is written with method Empty and its
        ' 2 points.
        Assert.Equal("Human" & vbTab & "Empty" & vbTab & "2", lineas(k + 6))
        Assert.Contains("Description" & vbTab & "w1", lineas)
    End Sub

    ''' <summary>
    ''' Runs one SQL batch, which may hold several statements, against the local capravul database
    ''' with the test credentials.
    ''' </summary>
    Friend Shared Sub Ejecuta(sql As String)
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=capravul;User ID=" & Usuario & ";Password=" & Clave)
            cn.Open()
            Using cmd As New MySqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DatabaseReadsRowsAndRebuildsTheItem()
        ' Rows 9001 and 9002 are deleted before being inserted, so every run starts from the same
        ' data. Point rows carry curve F (physical) or H (human), then index, intensity, MDR and
        ' sigma.
        Ejecuta("DELETE FROM FUNCTIONS WHERE ID_fvu IN (9001, 9002); DELETE FROM FUNCTION_POINTS WHERE ID_fvu = 9001; DELETE FROM FUNCTION_PARAMETERS WHERE ID_fvu = 9001;" &
                "INSERT INTO FUNCTIONS VALUES (9001, 1, 'Adobe', 1, 0, 'S_Adobe(g).fvu', 1, 1, 2, 'ana', '2020-05-17 10:30:00'), (9002, 1, 'Steel', 4, 0, '', 0, 0, 1, '', NULL);" &
                "INSERT INTO FUNCTION_POINTS VALUES (9001, 'F', 0, 0, 0, 0), (9001, 'F', 1, 0.5, 0.2, 0.05), (9001, 'F', 2, 1, 0.6, 0.1), (9001, 'H', 0, 0, 0, 0), (9001, 'H', 1, 1, 0.01, 0.001);" &
                "INSERT INTO FUNCTION_PARAMETERS VALUES (9001, 'F', 0, 'Iy', 0.1, 'Yield intensity'), (9001, 'F', 1, 'Mu_u', 4, 'Ultimate ductility'), (9001, 'F', 2, 'Var_factor', 0.2, 'k');")
        Dim t As DataTable = CalcVul.Read_from_MySqlDB("SELECT * FROM FUNCTIONS WHERE ID_Ame = 1", Usuario, Clave)
        Dim ids As List(Of Integer) = t.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ID_fvu"))).ToList()
        Assert.Contains(9001, ids)
        Assert.Contains(9002, ids)
        ' ids was built in row order, so its index locates the row for 9002.
        Assert.Equal("Steel", t.Rows(ids.IndexOf(9002))("Description").ToString())

        ' ReadFromDatabase takes its credentials from these shared fields, not from arguments.
        CalcVul.DB_User = Usuario : CalcVul.DB_Pass = Clave
        Dim it As VulnerabilityItem = CalcVul.ReadFromDatabase(9001, True)
        Assert.Equal("Adobe", it.Description)
        Assert.Equal(TipoAmenaza.Sismo, it.HazardType)
        Assert.Equal(2, it.IntensityMeasure)
        Assert.Equal("S_Adobe(g).fvu", it.FileName)
        Assert.Equal(New Date(2020, 5, 17, 10, 30, 0), it.MetaData.CreationDate)
        Assert.Equal(TipoUnidad.Acceleration_of_Gravity, it.MetaData.IntensityUnits)
        Assert.Equal(TipoMetodoVul.Capacity, it.MetaData.PhysicalParameters.Method)
        Assert.Equal({"Iy", "Mu_u", "Var_factor"}, it.MetaData.PhysicalParameters.Parameters.Select(Function(p) p.ParameterName).ToArray())
        Assert.Equal(4.0, it.MetaData.PhysicalParameters.Parameters(1).Value)
        ' FUNCTION_PARAMETERS has no H rows, so the human group comes back empty, not Nothing.
        Assert.Empty(it.MetaData.HumanParameters.Parameters)
        Assert.Equal({0, 0.5, 1}, it.FVFisica.Intensity)
        Assert.Equal({0, 0.2, 0.6}, it.FVFisica.MDR)
        Assert.Equal({0, 0.001}, it.FVHumana.StdDev)
        ' An id with no row gives Nothing instead of an exception.
        Assert.Null(CalcVul.ReadFromDatabase(9999, True))

        ' A wrong password surfaces as an exception from the query call.
        Assert.ThrowsAny(Of Exception)(Function() CalcVul.Read_from_MySqlDB("SELECT * FROM FUNCTIONS WHERE ID_Ame = 1", Usuario, "wrong"))
    End Sub
End Class
