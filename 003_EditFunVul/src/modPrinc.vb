' Shared helpers and module-wide state for working with curve files. The state includes the curve
' list, the current file name and edit flags. VistaPreviaVuls copies a curve's intensity and MDR
' points into a 2×N array, sets a data-range rectangle and passes both to GraficaXY. GraficaXY
' clears the image with BorrarImagen, maps the points into a plot box and uses IncrementoOptimo to
' space the axis ticks. NombreFILE and NomDirCorto shorten the file name used as the chart title,
' and ValNum reuses BuscaReemplaza to strip culture separators before parsing.
Option Strict On
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports WELTEZO.Capra
Imports WELTEZO.HazardGrid
Imports CAPRAVul

Module modPrinc

    ''' <summary>
    ''' Entry type for FunVuls: pairs a curve with its preview images and per-entry flags.
    ''' </summary>
    Structure FunVUL
        Dim Funcion As VulnerabilityItem
        Dim VistaPrevia() As System.Drawing.Image
        Dim Origen As Integer
        Dim Cambios As Boolean
        Dim SelVisual As Boolean
    End Structure

    Public TimoAmenaza As TipoAmenaza = CType(-1, TipoAmenaza)
    ''' <summary>
    ''' Declared with upper bound -1, so it starts as a zero-length array; Length checks and ReDim
    ''' Preserve work before any curve is added.
    ''' </summary>
    Public FunVuls(-1) As FunVUL
    Public Archivo As String = ""
    Public Cambios As Boolean = False
    Public Principal As frmPrincipal
    Public NoDeactive As Boolean = False

    Public Const EdicionLinea As Boolean = False
    Public IndCurva As Integer = 0
    Public CurvaEdit As Integer = -1
    Public TipoConex As Boolean = False
    Public MetaObjEdit As New MetaDATAVulner
    Public migCapraVur As CalcVul
    Friend PassUser As String = ""
    Friend UserUser As String = ""

    Public Const TimeIntro As Integer = 3
    Public TutorOBJ As Tutoring

    ''' <summary>
    ''' Reads the language setting from the registry (CAPRASIG/CAPRAVul/LENGUAJE) on every call.
    ''' Only "en-US" maps the uppercased Spanish hazard key to an English label; any other language
    ''' or unmatched word returns the input unchanged. Select Case uses the first matching Case, so
    ''' a repeated key takes its earlier label.
    ''' </summary>
    Public Function Traducir(ByVal Palabra As String) As String
        Dim leng As String = GetSetting("CAPRASIG", "CAPRAVul", "LENGUAJE")
        Dim Palabra2 = Palabra
        Select Case leng
            Case "en-US"
                Select Case UCase(Palabra)
                    Case "VACIA" : Palabra2 = "Empty"
                    Case "SISMO" : Palabra2 = "Seismic"
                    Case "VIENTO" : Palabra2 = "Wind"
                    Case "DESLIZAMIENTO" : Palabra2 = "Landslide"
                    Case "MAREADETORMENTA" : Palabra2 = "StormSurge"
                    Case "LLUVIANOHURACANADA" : Palabra2 = "RainNothurricanes"
                    Case "LLUVIAHURACANADA" : Palabra2 = "RainHurricanes"
                    Case "VOLCÁNCENIZAS" : Palabra2 = "Volcano Ashes"
                    Case "TSUNAMI" : Palabra2 = "Tsunami"
                    Case "DESLIZAMIENTOSISMO" : Palabra2 = "LandslideSeismic"
                    Case "DESLIZAMIENTOLLUVIA" : Palabra2 = "LandslideRain"
                    Case "INUNDACIÓN" : Palabra2 = "Inundation"
                    Case "SOCAVACIÓN" : Palabra2 = "Undermining"
                    Case "VOLCÁNLAVA" : Palabra2 = "VolcanoLava"

                    Case "DESLIZAMIENTO" : Palabra2 = "Landslide"
                    Case "MAREADETORMENTA" : Palabra2 = "StormSurge"
                    Case "LLUVIANOHURACANADA" : Palabra2 = "RainNothurricanes"
                    Case "LLUVIAHURACANADA" : Palabra2 = "RainNothurricanes"

                    Case "VOLCÁNCENIZAS" : Palabra2 = "Volcano Ashes"
                    Case "VOLCÁNFLUJOS" : Palabra2 = "VolcanoFlows"
                    Case "OTROS" : Palabra2 = "Others"
                    Case "GRANIZO" : Palabra2 = "Hail"
                End Select
        End Select
        Return Palabra2
    End Function

    ''' <summary>
    ''' Plots Datos into Destino. Row 0 holds X and row 1 holds Y for columns 0 to UBound(Datos, 2).
    ''' RectDib gives the data range (X to X+Width, Y to Y+Height), not pixels. The image is cleared
    ''' before any check, so a False return leaves it blank white.
    ''' </summary>
    Public Function GraficaXY(ByVal Destino As System.Drawing.Image, ByVal Fuente As System.Drawing.Font, ByVal NomEjeX As String, ByVal NomEjeY As String, ByVal Titulo As String, ByRef Datos(,) As Single, ByVal RectDib As System.Drawing.RectangleF) As Boolean
        Dim Brocha As New SolidBrush(Color.Black)
        Dim Incremento As Single
        Dim EscX, EscY As Double
        Dim FormatoX, FormatoY As String
        Dim Graf As Graphics
        Dim Cont As Single
        Dim Lapiz As New Pen(Color.FromArgb(200, 200, 200))
        Dim AnchoEtiqX As Integer = -1
        Dim AnchoEtiqY As Integer = -1
        Dim MaxX As Single
        Dim MaxY As Single = Single.NegativeInfinity
        Dim MinX As Single
        Dim MinY As Single = Single.PositiveInfinity
        MaxX = Single.NegativeInfinity
        MinX = Single.PositiveInfinity
        BorrarImagen(Destino)
        Graf = Graphics.FromImage(Destino)
        Dim NumPts As Integer
        Dim PosX, PosY As Single
        Dim Puntos() As PointF
        Dim Texto As String
        Dim Tamaño As SizeF = Graf.MeasureString("1.00", Fuente)
        NumPts = UBound(Datos, 2)
        Dim Xder, Xizq, Yinf, Ysup As Integer

        ' NumPts is the last column index, so a single point gives 0 and fails here. A zero width
        ' or height would make EscX or EscY divide by zero below.
        If NumPts < 1 Or RectDib.Width = 0 Or RectDib.Height = 0 Then Return False

        ' The axis range comes only from RectDib, overwriting the infinity starting values. Points
        ' outside it land beyond the plot box and are masked by the white margins later.
        MaxX = RectDib.Width + RectDib.X
        MinX = RectDib.X
        MaxY = RectDib.Height + RectDib.Y
        MinY = RectDib.Y

        ' The label format depends on the size of the axis maximum. For example, MaxX = 5 gives
        ' "0.00", MaxX = 500 gives "0" and MaxX = 20000 gives "0.0E0".
        If Math.Abs(MaxX) < 0.1 Then
            FormatoX = "0.0E0"
        ElseIf Math.Abs(MaxX) <= 9.999 Then
            FormatoX = "0.00"
        ElseIf Math.Abs(MaxX) > 9999.9 Then
            FormatoX = "0.0E0"
        ElseIf Math.Abs(MaxX) > 99999.9 Then
            FormatoX = "0.00E0"
        Else
            FormatoX = "0"
        End If
        ' The label width is the wider of the formatted max and min plus padding; it later sets
        ' how many ticks fit along the axis.
        Tamaño = Graf.MeasureString(Format(MaxX, FormatoX), Fuente)
        AnchoEtiqX = CInt(Tamaño.Width)
        Tamaño = Graf.MeasureString(Format(MinX, FormatoX), Fuente)
        If AnchoEtiqX < Tamaño.Width Then AnchoEtiqX = CInt(Tamaño.Width)
        AnchoEtiqX = AnchoEtiqX + 4

        ' Y has one extra tier: a maximum below 0.0001 uses "0.00E0".
        If Math.Abs(MaxY) < 0.0001 Then
            FormatoY = "0.00E0"
        ElseIf Math.Abs(MaxY) < 0.1 Then
            FormatoY = "0.0E0"
        ElseIf Math.Abs(MaxY) <= 9.999 Then
            FormatoY = "0.00"
        ElseIf Math.Abs(MaxY) > 9999.9 Then
            FormatoY = "0.0E0"
        ElseIf Math.Abs(MaxY) > 99999.9 Then
            FormatoY = "0.00E0"
        Else
            FormatoY = "0"
        End If
        Tamaño = Graf.MeasureString(Format(MaxY, FormatoY), Fuente)
        AnchoEtiqY = CInt(Tamaño.Width)
        Tamaño = Graf.MeasureString(Format(MinY, FormatoY), Fuente)
        If AnchoEtiqY < Tamaño.Width Then AnchoEtiqY = CInt(Tamaño.Width)
        AnchoEtiqY = AnchoEtiqY + 1

        ' Plot box in pixels. The left margin holds the Y labels and the rotated Y name, the top
        ' holds the title, 5% is kept free on the right, and the bottom holds the X labels and X
        ' name. Tamaño here is the last measured label, so its height stands for one text line.
        Xizq = CInt(AnchoEtiqY + 1.2 * Tamaño.Height + 2)
        Ysup = CInt(1.1 * Tamaño.Height + 2)
        Xder = CInt(Destino.Width * 0.95)
        Yinf = CInt(Destino.Height - (2 * Tamaño.Height + 10))

        ' Pixels per data unit. For example, a 300-pixel box over the range 0 to 60 gives EscX =
        ' 5.
        EscX = (Xder - Xizq) / (MaxX - MinX)
        EscY = (Yinf - Ysup) / (MaxY - MinY)

        ' Y is flipped because pixel rows grow downward, so MinY maps to Yinf. DrawCurve then
        ' draws a smooth spline through the points.
        Puntos = New PointF(NumPts) {}
        For Cont = 0 To NumPts
            Puntos(CInt(Cont)).X = CSng((Datos(0, CInt(Cont)) - MinX) * EscX + Xizq)
            Puntos(CInt(Cont)).Y = CSng(Yinf - (Datos(1, CInt(Cont)) - MinY) * EscY)
        Next
        Lapiz.Width = 2
        Lapiz.Color = Color.Blue
        Graf.DrawCurve(Lapiz, Puntos)
        Lapiz.Width = 1
        Lapiz.Color = Color.Black

        ' The curve is drawn first, and then the four margins are painted white. This cuts off
        ' spline overshoot and out-of-range data before the grid, labels and frame go on top.
        Brocha.Color = Color.White
        Graf.FillRectangle(Brocha, -10, 0, Destino.Width + 10, Ysup)
        Graf.FillRectangle(Brocha, -10, Yinf, Destino.Width + 10, Destino.Height + 10)
        Graf.FillRectangle(Brocha, -10, Ysup, Xizq, Destino.Height + 10)
        Graf.FillRectangle(Brocha, Xder, -10, Destino.Width + 10, Destino.Height + 10)
        Brocha.Color = Color.Black

        ' The target tick count is the box width divided by the label width, so labels don't
        ' overlap. IncrementoOptimo turns that count into a step in data units.
        Incremento = IncrementoOptimo(CInt((Xder - Xizq) / AnchoEtiqX), MaxX - MinX)
        ' Each X tick gets a short mark below the axis, a dashed grid line up to the top edge and
        ' a centred label. The dash style is reset each time so the later frame lines stay solid.
        For Cont = MinX To MaxX Step Incremento
            Texto = Format(Cont, FormatoX)
            Tamaño = Graf.MeasureString(Texto, Fuente)
            PosX = CSng(Xizq + Cont * EscX)
            Graf.DrawLine(Lapiz, PosX, Yinf, PosX, Yinf + 2)
            Lapiz.DashStyle = DashStyle.Dash
            Graf.DrawLine(Lapiz, PosX, Yinf, PosX, Ysup)
            Lapiz.DashStyle = DashStyle.Solid
            Graf.DrawString(Texto, Fuente, Brocha, PosX - Tamaño.Width / 2, Yinf + 4)
        Next

        ' Y ticks use the Y label width as the spacing per tick; labels are right-aligned just
        ' left of the axis.
        Incremento = IncrementoOptimo(CInt((Yinf - Ysup) / AnchoEtiqY), MaxY - MinY)
        For Cont = MinY To MaxY Step Incremento
            Texto = Format(Cont, FormatoY)
            Tamaño = Graf.MeasureString(Texto, Fuente)
            PosY = CSng(Yinf - Cont * EscY)
            Graf.DrawLine(Lapiz, Xizq, PosY, Xizq - 4, PosY)
            Lapiz.DashStyle = DashStyle.Dash
            Graf.DrawLine(Lapiz, Xizq, PosY, Xder, PosY)
            Lapiz.DashStyle = DashStyle.Solid
            Graf.DrawString(Texto, Fuente, Brocha, Xizq - 4 - Tamaño.Width, PosY - Tamaño.Height / 2)
        Next

        Graf.DrawRectangle(Lapiz, Xizq, Ysup, Xder - Xizq, Yinf - Ysup)
        Lapiz.Color = Color.Black
        Lapiz.Width = 2
        Graf.DrawLine(Lapiz, Xizq, Ysup, Xizq, Yinf)
        Graf.DrawLine(Lapiz, Xizq, Yinf, Xder, Yinf)

        Texto = NomEjeX
        Tamaño = Graf.MeasureString(Texto, Fuente)
        Brocha.Color = Color.Black
        Graf.DrawString(Texto, Fuente, Brocha, ((Xder - Xizq) - Tamaño.Width) / 2 + Xizq, Destino.Height - (Tamaño.Height + 3))

        Texto = NomEjeY
        Tamaño = Graf.MeasureString(Texto, Fuente)
        Brocha.Color = Color.Black
        ' The origin moves to the vertical centre plus half the text width, so after the -90
        ' rotation the upward-running text is centred on the plot height. ResetTransform keeps the
        ' title unrotated.
        Graf.TranslateTransform(0, CSng((Yinf + Ysup) / 2 + Tamaño.Width / 2))
        Graf.RotateTransform(-90)
        Graf.DrawString(Texto, Fuente, Brocha, 0, 0)
        Graf.ResetTransform()

        ' The title uses a new bold font 10% larger. Only this local font is disposed; the
        ' caller's font is untouched because Fuente was reassigned.
        Fuente = New Font(Fuente.Name, CSng(Fuente.Size * 1.1), FontStyle.Bold)
        Texto = Titulo
        Tamaño = Graf.MeasureString(Texto, Fuente)
        Brocha.Color = Color.Black
        Graf.DrawString(Texto, Fuente, Brocha, (Destino.Width - Tamaño.Width) / 2, 1)
        Fuente.Dispose()

        Graf.Dispose()
        Lapiz.Dispose()
        Brocha.Dispose()
        Tamaño = Nothing
        Graf = Nothing
        Lapiz = Nothing
        Brocha = Nothing
        ' Finalizers and a full collection run twice after each chart, and any exception from them
        ' is ignored.
        Try
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
        End Try
        Try
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Tries steps of 1, 2 or 5 times a power of ten, starting at 1e-6. It keeps the candidate
    ''' whose count Fix(Rango/step) comes closest to NumMax without exceeding it; on a tie, the
    ''' earlier candidate wins. Each inner loop raises the power until fewer than two divisions
    ''' remain. The result is Rango divided by the chosen count, so it spans the range exactly. For
    ''' example, NumMax = 6 and Rango = 60: step 10 gives 6 divisions with a gap of 0, so the result
    ''' is 10.
    ''' </summary>
    Private Function IncrementoOptimo(ByVal NumMax As Integer, ByVal Rango As Single) As Single
        Dim NumDivOpt As Integer
        Dim Bases() As Integer
        Dim k As Integer
        Dim Dif As Single = 1.0E+30
        Bases = New Integer(2) {}
        Bases(0) = 1
        Bases(1) = 2
        Bases(2) = 5
        Dim Potencia As Long
        Dim NumDiv, Base, PasoOpt As Double
        For k = 0 To Bases.Length - 1
            Base = Math.Abs(Bases(k) * 0.0000001)
            NumDiv = 10
            Potencia = 1
            If Base <> 0 Then
                Do While NumDiv > 1
                    Potencia = Potencia * 10
                    NumDiv = Rango / (Base * Potencia)
                    NumDiv = Fix(NumDiv)
                    If NumMax - NumDiv >= 0 And NumMax - NumDiv < Dif Then
                        Dif = CSng(NumMax - NumDiv)
                        NumDivOpt = CInt(NumDiv)
                        PasoOpt = Base * Potencia
                    End If
                Loop
            End If
        Next
        Return Rango / NumDivOpt
    End Function

    ''' <summary>
    ''' Fills the whole image with white. Errors from creating or clearing the Graphics are
    ''' swallowed, and the separate Try around Dispose covers the case where Graf was never created.
    ''' </summary>
    Public Sub BorrarImagen(ByVal Destino As System.Drawing.Image)
        Dim Graf As Graphics = Nothing
        If Destino IsNot Nothing Then
            Try
                Graf = Graphics.FromImage(Destino)
                Graf.Clear(Color.White)
            Catch ex As Exception
            End Try
            Try
                Graf.Dispose()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Creates a new 24-bit bitmap of the given size and plots either the physical or the human
    ''' curve as MDR percent against intensity. The title is the file name shortened to 25
    ''' characters. Points are read from index 1 through NumPuntos and stored in columns 0 to
    ''' NumPuntos-1.
    ''' </summary>
    Public Function VistaPreviaVuls(ByRef Curva As VulnerabilityItem, ByVal Fisica As Boolean, ByVal Ancho As Integer, ByVal Alto As Integer) As System.Drawing.Image
        Dim Rect As RectangleF
        Dim k As Integer
        Dim Datos(,) As Single
        Dim Imagen As System.Drawing.Image = New Bitmap(Ancho, Alto, PixelFormat.Format24bppRgb)
        Rect.Y = 0
        Rect.X = 0
        ' Physical branch: X runs from 0 to the largest intensity, and Y is fixed at 0 to 100
        ' percent.
        If Fisica Then
            Datos = New Single(1, Curva.FVFisica.NumPuntos - 1) {}
            For k = 0 To Curva.FVFisica.NumPuntos - 1
                Datos(0, k) = CSng(Curva.FVFisica.Intensity(k + 1))
                Datos(1, k) = CSng(Curva.FVFisica.MDR(k + 1) * 100)
                If Datos(0, k) > Rect.Width Then Rect.Width = Datos(0, k)
            Next
            Rect.Height = 100
        Else
            ' Human branch: Height starts at -100 and grows to the largest MDR percent, so Y runs
            ' from 0 to the curve's peak. For example, a peak MDR of 0.4 gives 0 to 40.
            Datos = New Single(1, Curva.FVHumana.NumPuntos - 1) {}
            Rect.Height = -100
            Rect.Height = -100
            For k = 0 To Curva.FVHumana.NumPuntos - 1
                Datos(0, k) = CSng(Curva.FVHumana.Intensity(k + 1))
                Datos(1, k) = CSng(Curva.FVHumana.MDR(k + 1) * 100)
                If Datos(1, k) > Rect.Height Then Rect.Height = Datos(1, k)
                If Datos(0, k) > Rect.Width Then Rect.Width = Datos(0, k)
            Next
        End If
        ' Using disposes the label font after drawing. GraficaXY's result is ignored, so a curve
        ' with fewer than two points yields a blank white image.
        Using FuenteEtiq As New Font("Arial", 7)
            GraficaXY(Imagen, FuenteEtiq, My.Resources.MultIdioma.String146, My.Resources.MultIdioma.String147, NomDirCorto(NombreFILE(Curva.FileName), 25), Datos, Rect)
        End Using
        Return Imagen
    End Function

    ''' <summary>
    ''' Busy-waits for Tiempo seconds, measured with Timer (seconds since midnight). When Eventos is
    ''' true, each pass pumps the message loop so the window keeps responding.
    ''' </summary>
    Public Sub Retardo(ByRef Tiempo As Single, Optional ByRef Eventos As Boolean = False)
        Dim Inicio As Single = CSng(DateAndTime.Timer)
        Do While Math.Abs(DateAndTime.Timer - Inicio) < Tiempo
            If Eventos Then Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Shortens a path for display. Names of MaxCar characters or fewer return unchanged. Longer
    ''' ones lose their spaces, are split on backslashes, and keep as many trailing parts as fit in
    ''' 70% of MaxCar, prefixed by the start of the path and "...".
    ''' </summary>
    Public Function NomDirCorto(ByVal Nombre As String, Optional ByVal MaxCar As Integer = 25) As String
        Dim Pos, PosAnt As Integer
        Dim Res As String
        Dim Partes(-1) As String
        If Len(Nombre) <= MaxCar Then
            Res = Nombre
        Else
            Nombre = BuscaReemplaza(Nombre, " ", "")
            Res = Nombre
            ReDim Partes(-1)
            Pos = InStr(1, Nombre, "\")
            PosAnt = 0
            Do While Pos > 0
                ReDim Preserve Partes(Partes.Length)
                Partes(Partes.Length - 1) = Mid(Nombre, PosAnt + 1, Pos - PosAnt - 1)
                PosAnt = Pos
                Pos = InStr(Pos + 1, Nombre, "\")
            Loop
            ' With no backslash, the result is the first (MaxCar-3)/2 characters, then "..", then
            ' the tail filling the rest. For MaxCar 25, that is 11 characters + ".." + the last 12
            ' = 25.
            If Partes.Length = 0 Then
                Res = Mid(Nombre, 1, CInt((MaxCar - 3) / 2)) & ".."
                Res &= Mid(Nombre, Len(Nombre) - (MaxCar - Len(Res)) + 1)
            Else
                Res = ""
                ' The file name becomes the last part. The loop walks back toward the root,
                ' prepending "\part" while the result stays under 0.7×MaxCar (17.5 for 25).
                ReDim Preserve Partes(Partes.Length)
                Partes(Partes.Length - 1) = NombreFILE(Nombre)
                Res = ""
                For Pos = Partes.Length - 1 To 0 Step -1
                    If Len(Res & "\" & Partes(Pos)) < MaxCar * 0.7 Then
                        Res = "\" & Partes(Pos) & Res
                    Else
                        ' When the next part doesn't fit and fewer than three characters would
                        ' remain for the head, the kept tail loses five characters. A non-empty
                        ' tail is prefixed with the head of the path and "..." to reach MaxCar; an
                        ' empty one falls back to the head/tail split.
                        If MaxCar - Len(Res) - 3 < 3 Then Res = Mid(Res, 1, Len(Res) - 5)
                        If Res <> "" Then
                            Res = Mid(Nombre, 1, MaxCar - Len(Res) - 3) & "..." & Res
                            Exit For
                        End If
                        Res = Mid(Nombre, 1, CInt((MaxCar - 3) / 2)) & "..."
                        Res &= Mid(Nombre, Len(Nombre) - (MaxCar - Len(Res)) + 1)
                        Exit For
                    End If
                Next
            End If
        End If
        Return Res
    End Function

    ''' <summary>
    ''' Returns the text after whichever separator, backslash or slash, comes last, or the whole
    ''' input if there is none. For example, "C:\a/b.txt" gives "b.txt".
    ''' </summary>
    Public Function NombreFILE(ByVal Archivo As String) As String
        Dim Pos As Integer = Math.Max(InStrRev(Archivo, "\"), InStrRev(Archivo, "/"))
        Dim Res As String
        If Pos > 0 Then
            Res = Mid(Archivo, Pos + 1)
        Else
            Res = Archivo
        End If
        Return Res
    End Function

    ''' <summary>
    ''' Without a backslash or slash the whole input is returned, not an empty string.
    ''' </summary>
    Public Function NombreDIR(ByVal Archivo As String) As String
        ' Returns the path up to, but not including, the last separator. For example, "C:\a\b.txt"
        ' gives "C:\a".
        Dim Pos As Integer = Math.Max(InStrRev(Archivo, "\"), InStrRev(Archivo, "/"))
        Dim Res As String
        If Pos > 0 Then
            Res = Mid(Archivo, 1, Pos - 1)
        Else
            Res = Archivo
        End If
        Return Res
    End Function

    ''' <summary>
    ''' Drops everything from the last dot onward. If the last backslash comes after that dot, the
    ''' dot belongs to a folder name and the input is returned whole. For example, "C:\d\f.txt"
    ''' gives "C:\d\f", while "C:\v1.2\f" is unchanged. Only backslash is checked here.
    ''' </summary>
    Public Function NombreRAIZ(ByVal Archivo As String) As String
        Dim Pos As Integer = InStrRev(Archivo, ".")
        Dim PosDir As Integer
        Dim Res As String
        If Pos > 0 Then
            Res = Mid(Archivo, 1, Pos - 1)
        Else
            Res = Archivo
        End If
        PosDir = InStrRev(Archivo, "\")
        If PosDir > Pos Then Res = Archivo
        Return Res
    End Function

    ''' <summary>
    ''' Replaces every Key with Sal, rescanning from the start after each replacement. Equal Key and
    ''' Sal return at once, since the loop would otherwise never end. With the defaults, commas
    ''' become dots.
    ''' </summary>
    Public Function BuscaReemplaza(ByVal Cadena As String, Optional ByVal Key As String = ",", Optional ByVal Sal As String = ".") As String
        Dim Pos As Integer
        If Key = Sal Then Return Cadena
        Do While InStr(1, Cadena, Key) > 0
            Pos = InStr(1, Cadena, Key)
            Cadena = Mid(Cadena, 1, Pos - 1) & Sal & Mid(Cadena, Pos + Len(Key))
        Loop
        Return Cadena
    End Function

    ''' <summary>
    ''' Wraps text near AnchoMax characters. A CRLF within AnchoMax+5 characters ends the line
    ''' there. Otherwise the line breaks at the first space at or after position AnchoMax, and that
    ''' space becomes a CRLF. Text with no space left, or no space past AnchoMax, is appended
    ''' unchanged.
    ''' </summary>
    Public Function FormatStr(ByVal Texto As String, Optional ByVal AnchoMax As Integer = 50) As String
        Dim Res As String = ""
        Do While Len(Texto) > 0
            Dim Pos As Integer = InStr(Texto, vbCrLf)
            If InStr(Texto, " ") = 0 Then Exit Do
            If Pos > 0 And Pos <= AnchoMax + 5 Then
                ' Pos + 1 keeps both the CR and the LF in the output.
                Res &= Mid(Texto, 1, Pos + 1)
                Texto = Mid(Texto, Pos + 2)
            Else
                Pos = InStr(AnchoMax, Texto, " ")
                If Pos = 0 Then Exit Do
                Res = Res & Mid(Texto, 1, Pos - 1) & vbCrLf
                Texto = Mid(Texto, Pos + 1)
            End If
        Loop
        Res &= Texto
        Return Res
    End Function

    ''' <summary>
    ''' Measures each item's text in the combo's font on a scratch bitmap and returns a dropdown
    ''' width. If every item fits, it returns the control's own width; otherwise it returns the
    ''' widest item plus 10 pixels.
    ''' </summary>
    Public Function AjustaAnchoComboList(ByRef Objecto As ComboBox) As Integer
        Dim Bmp As New Bitmap(100, 10, PixelFormat.Format24bppRgb)
        Dim Graf As Graphics = Graphics.FromImage(Bmp)
        Dim k As Integer
        Dim Tam As SizeF
        Dim Ancho As Integer = -1
        For k = 0 To Objecto.Items.Count - 1
            Tam = Graf.MeasureString(CStr(Objecto.Items(k)), Objecto.Font)
            If Tam.Width > Ancho Then Ancho = CInt(Tam.Width)
        Next
        If Ancho < Objecto.Width Then Ancho = Objecto.Width
        If Ancho > Objecto.Width Then Ancho = Ancho + 10
        Graf.Dispose()
        Bmp.Dispose()
        Graf = Nothing
        Return Ancho
    End Function

    ''' <summary>
    ''' Parses a number typed in the current culture. Currency and number group separators and the
    ''' currency symbol are removed, and the decimal separator becomes ".", because Val reads only a
    ''' dot decimal and stops at the first character it can't use. For example, with "," as decimal
    ''' and "." as group, "1.234,5" becomes "1234.5". An exception leaves 0.
    ''' </summary>
    Public Function ValNum(ByVal Texto As String) As Double
        Dim Sep As String
        Dim Res As Double = 0
        Sep = Application.CurrentCulture.NumberFormat.CurrencyGroupSeparator
        Texto = BuscaReemplaza(Texto, Sep, "")
        Sep = Application.CurrentCulture.NumberFormat.CurrencySymbol
        Texto = BuscaReemplaza(Texto, Sep, "")
        Sep = Application.CurrentCulture.NumberFormat.NumberGroupSeparator
        Texto = BuscaReemplaza(Texto, Sep, "")
        Sep = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Texto = BuscaReemplaza(Texto, Sep, ".")
        Try
            Res = Val(Texto)
        Catch ex As Exception
        End Try
        Return Res
    End Function

End Module
