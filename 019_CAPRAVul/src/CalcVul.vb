' Vulnerability-curve calculations, text export and the functions database (MySQL-protocol server or Access file).
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Globalization
Imports MySqlConnector
Imports WELTEZO.Capra
Imports WELTEZO.HazardGrid
Imports WELTEZO.RandomFunctions

Public Class CalcVul
    Public Shared DB_User As String = ""
    Public Shared DB_Pass As String = ""
    Public Shared DeltaInt As Double
    Public Shared NoPoints As Integer
    Public Shared LastError As String = ""

    ' Variance factor k of every method: StdDev = Sqrt(k * MDR * (1 - MDR)), the variance of a beta
    ' distribution of the damage ratio with mean MDR and precision 1/k - 1.
    Private Const VarFactor As String = "Var_factor"
    Private Const VarInicial As Double = 0.2

    ' One parameter of a method; Potencia is the power of the intensity unit in its value
    ' (1 for an intensity, -1 for a rate per unit of intensity, 0 for a pure number).
    Private Class DefParametro
        Public Nombre As String, Descripcion As String, Inicial As Double, Min As Double, Max As Double, Potencia As Integer
        Public Sub New(n As String, d As String, ini As Double, mi As Double, ma As Double, Optional p As Integer = 0)
            Nombre = n : Descripcion = d : Inicial = ini : Min = mi : Max = ma : Potencia = p
        End Sub
    End Class

    Private Shared ReadOnly Metodos As Dictionary(Of TipoMetodoVul, DefParametro()) = DefineMetodos()

    Public Sub New()
    End Sub

    Private Shared Function DefineMetodos() As Dictionary(Of TipoMetodoVul, DefParametro())
        Const IMax As Double = 10000
        Dim k As New DefParametro(VarFactor, "Variance factor k: StdDev = Sqrt(k MDR (1 - MDR))", VarInicial, 0, 0.95)
        Dim d As New Dictionary(Of TipoMetodoVul, DefParametro())
        d(TipoMetodoVul.Capacity) = {New DefParametro("Iy", "Yield intensity", 0.1, 0.001, IMax, 1), New DefParametro("Mu_u", "Ultimate ductility", 4, 1.01, 50), k}
        d(TipoMetodoVul.Fragility) = {New DefParametro("S1", "Median intensity, slight damage (2 %)", 0.1, 0.001, IMax, 1), New DefParametro("S2", "Median intensity, moderate damage (10 %)", 0.25, 0.001, IMax, 1),
                                      New DefParametro("S3", "Median intensity, extensive damage (50 %)", 0.5, 0.001, IMax, 1), New DefParametro("S4", "Median intensity, complete damage (100 %)", 1, 0.001, IMax, 1),
                                      New DefParametro("Beta", "Lognormal standard deviation", 0.6, 0.05, 2), k}
        d(TipoMetodoVul.Damage) = {New DefParametro("Dmax", "Largest damage ratio", 1, 0, 1), New DefParametro("I50", "Median intensity", 0.4, 0.001, IMax, 1), New DefParametro("Beta", "Lognormal standard deviation", 0.6, 0.05, 2), k}
        d(TipoMetodoVul.Vulnerability_1) = {New DefParametro("Gamma0", "Intensity of 50 % damage", 0.4, 0.001, IMax, 1), New DefParametro("Rho", "Shape exponent", 2, 0.1, 10), k}
        d(TipoMetodoVul.Vulnerability_2) = {New DefParametro("I0", "Threshold intensity", 0.05, 0, IMax, 1), New DefParametro("Gamma0", "Intensity of 50 % damage", 0.5, 0.001, IMax, 1), New DefParametro("Rho", "Shape exponent", 2, 0.1, 10), k}
        d(TipoMetodoVul.By_points) = {}
        d(TipoMetodoVul.Generic) = {New DefParametro("I100", "Intensity of total loss", 1, 0.001, IMax, 1), New DefParametro("N", "Exponent", 1.5, 0.1, 10), k}
        d(TipoMetodoVul.Flood) = {New DefParametro("Hff", "First-floor height", 0.3, 0, IMax, 1), New DefParametro("H0", "Characteristic depth", 1.5, 0.001, IMax, 1), New DefParametro("Dmax", "Largest damage ratio", 0.8, 0, 1), k}
        d(TipoMetodoVul.Wind) = {New DefParametro("Vth", "Threshold speed", 25.7, 0, IMax, 1), New DefParametro("Vhalf", "Speed of 50 % damage", 74.7, 0.001, IMax, 1), k}
        d(TipoMetodoVul.Deaths_EQ) = {New DefParametro("Theta", "Median intensity of the fatality rate", 13, 0.1, IMax, 1), New DefParametro("Beta", "Lognormal standard deviation", 0.2, 0.01, 2), k}
        d(TipoMetodoVul.Deaths) = {New DefParametro("Fmax", "Largest mortality", 0.34, 0, 1), New DefParametro("A", "Logistic offset", 20.37, 0, 100), New DefParametro("B", "Logistic slope per unit of intensity", 6.18, 0, IMax, -1), k}
        d(TipoMetodoVul.Datos_empiricos) = {}
        d(TipoMetodoVul.Interval) = {New DefParametro("Imin", "Intensity where damage starts", 0.1, 0, IMax, 1), New DefParametro("Imax", "Intensity of total loss", 1, 0.001, IMax, 1), k}
        Return d
    End Function

    Private Shared Sub Falla(msg As String)
        LastError = msg
        Throw New ArgumentException(msg)
    End Sub

    Private Shared Function Definicion(method As TipoMetodoVul) As DefParametro()
        If Not Metodos.ContainsKey(method) Then Falla("No calculation method " & method.ToString())
        Return Metodos(method)
    End Function

    ''' <summary>key "Calc_method_N": row i = parameter i of method N, column 0 its minimum, column 1 its maximum.</summary>
    Public Shared Function GetParamLimits(key As String) As Double(,)
        Dim n As Integer
        If Not (key.StartsWith("Calc_method_") AndAlso Integer.TryParse(key.Substring(12), n)) Then Falla("Unknown key " & key)
        Dim defs() As DefParametro = If(n = TipoMetodoVul.Empty, New DefParametro() {}, Definicion(CType(n, TipoMetodoVul)))
        Dim lim(defs.Length - 1, 1) As Double
        For i As Integer = 0 To defs.Length - 1
            lim(i, 0) = defs(i).Min
            lim(i, 1) = defs(i).Max
        Next
        Return lim
    End Function

    ''' <summary>The parameters of a method at their starting values; Nothing for Empty.</summary>
    Public Shared Function Change_method(method As TipoMetodoVul) As ParameterGroup
        If method = TipoMetodoVul.Empty Then Return Nothing
        Dim pg As New ParameterGroup With {.Method = method}
        For Each p As DefParametro In Definicion(method)
            pg.Parameters.Add(New Parameter(p.Nombre, p.Inicial, p.Descripcion))
        Next
        Return pg
    End Function

    ''' <summary>The curve of the group's method at intensities 0, DeltaInt, ..., NoPoints*DeltaInt; By_points and Datos_empiricos resample fv's own points.</summary>
    Public Shared Function Change_parameters(pg As ParameterGroup, fv As FuncionDeVulnerabilidad) As FuncionDeVulnerabilidad
        If pg Is Nothing Then Falla("No parameter group")
        If NoPoints < 1 Or Not DeltaInt > 0 Then Falla("Bad intensity grid: " & NoPoints & " points apart by " & DeltaInt)
        Dim defs() As DefParametro = Definicion(pg.Method)
        If pg.Parameters.Count <> defs.Length Then Falla(pg.Method.ToString() & " takes " & defs.Length & " parameters, not " & pg.Parameters.Count)
        Dim v(defs.Length - 1) As Double
        For j As Integer = 0 To defs.Length - 1
            v(j) = pg.Parameters(j).Value
            If v(j) < defs(j).Min Or v(j) > defs(j).Max Or Double.IsNaN(v(j)) Then Falla(defs(j).Nombre & " = " & v(j) & " is outside [" & defs(j).Min & ", " & defs(j).Max & "]")
        Next
        Select Case pg.Method
            Case TipoMetodoVul.Vulnerability_2 : If v(1) <= v(0) Then Falla("Gamma0 must exceed I0")
            Case TipoMetodoVul.Wind : If v(1) <= v(0) Then Falla("Vhalf must exceed Vth")
            Case TipoMetodoVul.Interval : If v(1) <= v(0) Then Falla("Imax must exceed Imin")
            Case TipoMetodoVul.By_points, TipoMetodoVul.Datos_empiricos : If fv Is Nothing Then Falla("No points to resample")
        End Select
        Dim x(NoPoints) As Double, m(NoPoints) As Double, s(NoPoints) As Double
        For i As Integer = 0 To NoPoints
            x(i) = i * DeltaInt
            If defs.Length = 0 Then
                m(i) = Math.Min(1, Math.Max(0, FuncionDeVulnerabilidad.Interpola(fv.Intensity, fv.MDR, x(i))))
                s(i) = Math.Max(0, FuncionDeVulnerabilidad.Interpola(fv.Intensity, fv.StdDev, x(i)))
            Else
                m(i) = Math.Min(1, Math.Max(0, Formula(pg.Method, v, x(i))))
                s(i) = Math.Sqrt(v(defs.Length - 1) * m(i) * (1 - m(i)))
            End If
        Next
        Dim res As New FuncionDeVulnerabilidad
        res.Llena(NoPoints, x, m, s)
        Return res
    End Function

    Private Shared Function Phi(z As Double) As Double
        Return VariableAleatoria.FNorAc(z)
    End Function

    Private Shared Function LnRatio(x As Double, med As Double) As Double
        Return If(x > 0, Math.Log(x / med), Double.NegativeInfinity)
    End Function

    ' Mean damage ratio of method at intensity x, v = the parameter values in the order of DefineMetodos.
    Private Shared Function Formula(method As TipoMetodoVul, v() As Double, x As Double) As Double
        Select Case method
            Case TipoMetodoVul.Capacity
                ' Ductility damage index (Powell and Allahabadi, 1988), (mu - 1) / (mu_u - 1), with the
                ' demand ductility mu = I / Iy of the equal-displacement rule.
                Return (x / v(0) - 1) / (v(1) - 1)
            Case TipoMetodoVul.Fragility
                ' Lognormal fragility curves of four damage states (HAZUS form), weighted by the rise of
                ' damage ratio 2, 10, 50, 100 % from one state to the next: sum (DR_d - DR_d-1) P(DS >= d | I).
                Dim dr() As Double = {0, 0.02, 0.1, 0.5, 1}, r As Double = 0
                For d As Integer = 1 To 4
                    r += (dr(d) - dr(d - 1)) * Phi(LnRatio(x, v(d - 1)) / v(4))
                Next
                Return r
            Case TipoMetodoVul.Damage
                ' Lognormal damage-ratio curve (ATC-13 / FEMA P-58 consequence form): Dmax Phi(ln(I / I50) / beta).
                Return v(0) * Phi(LnRatio(x, v(1)) / v(2))
            Case TipoMetodoVul.Vulnerability_1
                ' Weibull vulnerability (Miranda, 1999; Ordaz, 2000): 1 - 0.5 ^ ((I / gamma0) ^ rho).
                Return 1 - Math.Pow(0.5, Math.Pow(x / v(0), v(1)))
            Case TipoMetodoVul.Vulnerability_2
                ' The same with a threshold: 1 - 0.5 ^ (((I - I0) / (gamma0 - I0)) ^ rho) above I0.
                If x <= v(0) Then Return 0
                Return 1 - Math.Pow(0.5, Math.Pow((x - v(0)) / (v(1) - v(0)), v(2)))
            Case TipoMetodoVul.Generic
                ' Power law reaching total loss at I100: (I / I100) ^ n.
                Return Math.Pow(x / v(0), v(1))
            Case TipoMetodoVul.Flood
                ' Exponential depth-damage curve above the first floor: Dmax (1 - exp(-(h - Hff) / H0)).
                If x <= v(0) Then Return 0
                Return v(2) * (1 - Math.Exp(-(x - v(0)) / v(1)))
            Case TipoMetodoVul.Wind
                ' Emanuel (2011): f = vn^3 / (1 + vn^3), vn = max(V - Vth, 0) / (Vhalf - Vth).
                Dim vn As Double = Math.Max(x - v(0), 0) / (v(1) - v(0))
                Return vn ^ 3 / (1 + vn ^ 3)
            Case TipoMetodoVul.Deaths_EQ
                ' Empirical fatality rate of PAGER (Jaiswal and Wald, 2010): Phi(ln(S / theta) / beta).
                Return Phi(LnRatio(x, v(0)) / v(1))
            Case TipoMetodoVul.Deaths
                ' Logistic mortality function (Boyd, 2005, for flood depth): Fmax / (1 + exp(A - B h)).
                Return v(0) / (1 + Math.Exp(v(1) - v(2) * x))
            Case Else
                ' Interval: damage threshold uniform between Imin and Imax, (I - Imin) / (Imax - Imin).
                Return (x - v(0)) / (v(1) - v(0))
        End Select
    End Function

    ''' <summary>Relabels the intensity type; False when the item already holds another type, as no conversion between types is defined.</summary>
    Public Shared Function Change_intensity(newType As TipoIntensidad, item As VulnerabilityItem) As Boolean
        Dim actual As TipoIntensidad = item.MetaData.IntensityType
        If newType = TipoIntensidad.Empty Or (actual <> TipoIntensidad.Empty And actual <> newType) Then Return False
        item.MetaData.IntensityType = newType
        Return True
    End Function

    ' Quantity and size in SI units of each unit.
    Private Shared Function Unidad(u As TipoUnidad, ByRef magnitud As String) As Double
        Select Case u
            Case TipoUnidad.Acceleration_of_Gravity : magnitud = "a" : Return 9.81
            Case TipoUnidad.Gal : magnitud = "a" : Return 0.01
            Case TipoUnidad.m_s2 : magnitud = "a" : Return 1
            Case TipoUnidad.m_s : magnitud = "v" : Return 1
            Case TipoUnidad.Km_h : magnitud = "v" : Return 1 / 3.6
            Case TipoUnidad.m : magnitud = "l" : Return 1
            Case TipoUnidad.cm : magnitud = "l" : Return 0.01
            Case TipoUnidad.Pa : magnitud = "p" : Return 1
            Case TipoUnidad.Psi : magnitud = "p" : Return 6894.757
            Case TipoUnidad.Dimensionless : magnitud = "1" : Return 1
            Case Else : magnitud = "" : Return 0
        End Select
    End Function

    ''' <summary>Converts the intensity axis of both curves and the intensity-valued parameters to newUnit (g = 981 gal = 9.81 m/s2); False between different quantities.</summary>
    Public Shared Function Change_intensity_unit(newUnit As TipoUnidad, item As VulnerabilityItem) As Boolean
        Dim actual As TipoUnidad = item.MetaData.IntensityUnits
        Dim ma As String = "", mn As String = ""
        Dim fa As Double = Unidad(actual, ma), fn As Double = Unidad(newUnit, mn)
        If mn = "" Then Return False
        If ma <> "" Then
            If ma <> mn Then Return False
            Dim f As Double = fa / fn
            For Each fv As FuncionDeVulnerabilidad In {item.FVFisica, item.FVHumana}
                For i As Integer = 0 To fv.NumPuntos
                    fv.Intensity(i) *= f
                Next
            Next
            For Each pg As ParameterGroup In {item.MetaData.PhysicalParameters, item.MetaData.HumanParameters}
                If pg Is Nothing OrElse Not Metodos.ContainsKey(pg.Method) Then Continue For
                Dim defs() As DefParametro = Metodos(pg.Method)
                For j As Integer = 0 To Math.Min(defs.Length, pg.Parameters.Count) - 1
                    pg.Parameters(j).Value *= f ^ defs(j).Potencia
                Next
            Next
        End If
        item.MetaData.IntensityUnits = newUnit
        Return True
    End Function

    ''' <summary>Sets the standard deviation of both curves to Sqrt(k MDR (1 - MDR)), k the group's Var_factor (0.2 without one).</summary>
    Public Shared Sub Adjust_Sigma(item As VulnerabilityItem)
        For Each par As KeyValuePair(Of FuncionDeVulnerabilidad, ParameterGroup) In {New KeyValuePair(Of FuncionDeVulnerabilidad, ParameterGroup)(item.FVFisica, item.MetaData.PhysicalParameters),
                                                                                      New KeyValuePair(Of FuncionDeVulnerabilidad, ParameterGroup)(item.FVHumana, item.MetaData.HumanParameters)}
            Dim k As Double = VarInicial
            If par.Value IsNot Nothing Then
                For Each p As Parameter In par.Value.Parameters
                    If p.Name = VarFactor Then k = p.Value
                Next
            End If
            Dim fv As FuncionDeVulnerabilidad = par.Key
            For i As Integer = 0 To fv.NumPuntos
                Dim m As Double = Math.Min(1, Math.Max(0, fv.MDR(i)))
                fv.StdDev(i) = Math.Sqrt(k * m * (1 - m))
            Next
        Next
    End Sub

    ''' <summary>Text form of a function: "key TAB value" header lines, then per curve a line "Physical|Human TAB method TAB points" and one line "intensity TAB MDR TAB StdDev" per point.</summary>
    Public Shared Sub WriteFvuTxt(item As VulnerabilityItem, path As String)
        Dim ci As CultureInfo = CultureInfo.InvariantCulture
        Using w As New System.IO.StreamWriter(path, False, New System.Text.UTF8Encoding(False))
            w.WriteLine("Description" & vbTab & item.Description)
            w.WriteLine("HazardType" & vbTab & item.HazardType.ToString())
            w.WriteLine("IntensityType" & vbTab & item.MetaData.IntensityType.ToString())
            w.WriteLine("IntensityUnits" & vbTab & item.MetaData.IntensityUnits.ToString())
            w.WriteLine("IntensityMeasure" & vbTab & item.IntensityMeasure)
            w.WriteLine("Creator" & vbTab & item.MetaData.Creator)
            w.WriteLine("CreationDate" & vbTab & item.MetaData.CreationDate.ToString("yyyy-MM-dd HH:mm:ss", ci))
            For Each c As Tuple(Of String, FuncionDeVulnerabilidad, ParameterGroup) In {Tuple.Create("Physical", item.FVFisica, item.MetaData.PhysicalParameters), Tuple.Create("Human", item.FVHumana, item.MetaData.HumanParameters)}
                Dim fv As FuncionDeVulnerabilidad = c.Item2
                w.WriteLine(c.Item1 & vbTab & If(c.Item3 Is Nothing, TipoMetodoVul.Empty, c.Item3.Method).ToString() & vbTab & (fv.NumPuntos + 1))
                For i As Integer = 0 To fv.NumPuntos
                    w.WriteLine(fv.Intensity(i).ToString("R", ci) & vbTab & fv.MDR(i).ToString("R", ci) & vbTab & fv.StdDev(i).ToString("R", ci))
                Next
            Next
        End Using
    End Sub

    Private Shared Function ConexionMySql(user As String, pass As String) As DbConnection
        Dim b As New MySqlConnectionStringBuilder With {.Server = My.Settings.DB_Host, .Port = CUInt(My.Settings.DB_Port), .Database = My.Settings.DB_Name, .UserID = user, .Password = pass}
        Return New MySqlConnection(b.ConnectionString)
    End Function

    Private Shared Function ConexionAccess() As DbConnection
        If Not System.IO.File.Exists(My.Settings.AccessFile) Then Throw New System.IO.FileNotFoundException("No such Access file: " & My.Settings.AccessFile, My.Settings.AccessFile)
        Return New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & My.Settings.AccessFile)
    End Function

    ' Runs sql on cn, opening it if needed, with the values bound in order to its "?" placeholders.
    Private Shared Function Consulta(cn As DbConnection, sql As String, ParamArray valores() As Object) As DataTable
        If cn.State <> ConnectionState.Open Then cn.Open()
        Using cmd As DbCommand = cn.CreateCommand()
            cmd.CommandText = sql
            For Each v As Object In valores
                Dim p As DbParameter = cmd.CreateParameter()
                p.Value = v
                cmd.Parameters.Add(p)
            Next
            Dim t As New DataTable
            Using r As DbDataReader = cmd.ExecuteReader()
                t.Load(r)
            End Using
            Return t
        End Using
    End Function

    Public Shared Function Read_from_MySqlDB(sql As String, user As String, pass As String) As DataTable
        Using cn As DbConnection = ConexionMySql(user, pass)
            Return Consulta(cn, sql)
        End Using
    End Function

    Public Shared Function Read_from_AccessDB(sql As String) As DataTable
        Using cn As DbConnection = ConexionAccess()
            Return Consulta(cn, sql)
        End Using
    End Function

    ''' <summary>Rebuilds function id from FUNCTIONS, FUNCTION_POINTS and FUNCTION_PARAMETERS (CAPRAVul.sql); Nothing when there is no such row.</summary>
    Public Shared Function ReadFromDatabase(id As Integer, useMySql As Boolean) As VulnerabilityItem
        Using cn As DbConnection = If(useMySql, ConexionMySql(DB_User, DB_Pass), ConexionAccess())
            Return LeeFuncion(cn, id)
        End Using
    End Function

    Private Shared Function LeeFuncion(cn As DbConnection, id As Integer) As VulnerabilityItem
        Dim lee As Func(Of String, DataTable) = Function(sql) Consulta(cn, sql, id)
        Dim f As DataTable = lee("SELECT * FROM FUNCTIONS WHERE ID_fvu = ?")
        If f.Rows.Count = 0 Then Return Nothing
        Dim r As DataRow = f.Rows(0)
        Dim item As New VulnerabilityItem
        item.FileName = r("FileName").ToString()
        item.Description = r("Description").ToString()
        item.HazardType = CType(CInt(r("ID_Ame")), TipoAmenaza)
        item.IntensityMeasure = CInt(r("IntensityMeasure"))
        item.MetaData.IntensityType = CType(CInt(r("IntensityType")), TipoIntensidad)
        item.MetaData.IntensityUnits = CType(CInt(r("IntensityUnits")), TipoUnidad)
        item.MetaData.Creator = r("Creator").ToString()
        If Not IsDBNull(r("CreationDate")) Then item.MetaData.CreationDate = CDate(r("CreationDate"))
        item.MetaData.PhysicalParameters.Method = CType(CInt(r("MetPhy")), TipoMetodoVul)
        item.MetaData.HumanParameters.Method = CType(CInt(r("MetHum")), TipoMetodoVul)
        For Each p As DataRow In lee("SELECT * FROM FUNCTION_PARAMETERS WHERE ID_fvu = ? ORDER BY Curve, Num").Rows
            Dim pg As ParameterGroup = If(p("Curve").ToString() = "F", item.MetaData.PhysicalParameters, item.MetaData.HumanParameters)
            pg.Parameters.Add(New Parameter(p("Name").ToString(), CDbl(p("Value")), p("Description").ToString()))
        Next
        Dim puntos As DataTable = lee("SELECT * FROM FUNCTION_POINTS WHERE ID_fvu = ? ORDER BY Curve, Num")
        For Each c As String In {"F", "H"}
            Dim filas() As DataRow = puntos.Select("Curve = '" & c & "'", "Num")
            If filas.Length = 0 Then Continue For
            Dim n As Integer = filas.Length - 1
            Dim x(n) As Double, m(n) As Double, s(n) As Double
            For i As Integer = 0 To n
                x(i) = CDbl(filas(i)("Intensity")) : m(i) = CDbl(filas(i)("MDR")) : s(i) = CDbl(filas(i)("StdDev"))
            Next
            If c = "F" Then item.FVFisica.Llena(n, x, m, s) Else item.FVHumana.Llena(n, x, m, s)
        Next
        Return item
    End Function
End Class
