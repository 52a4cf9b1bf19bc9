'
'Function InterpolaSacaX (x (), Y(), N, YDado, BanLogX, BanlogY, Resultado)
'Con esto se calcula, conocido el valor YDado, el valor correspondiente en la curva
'definida por X(int), y(Int), (N). Se asume que las curvas tienen el mismo número de puntos.
'Los valores de salida son:
'       Resultado = 1  No ha sido posible interposar
'       Resultado = 0  Salida en el valor devuelto

Imports System
Public Module Interpolation
    ''' <summary>
    ''' Reads the abscissa at which the curve reaches level Te. Arrays are used from index 1, X
    ''' holds logarithms, and ln Y is interpolated linearly against X, with Y scanned as a
    ''' decreasing curve. Nbin is 0 when Te is bracketed, 1 when extrapolated from an end segment, 2
    ''' when 0 is returned. Example: X = ln 0.01, ln 1, Y = 0.1, 0.001, Te = 0.01; ln Te is halfway,
    ''' so the result is Exp of the X midpoint, 0.1.
    ''' </summary>
    Public Function AInterpola(ByVal X() As Double, ByVal Y() As Double, ByVal Na As Integer, ByVal Te As Double, ByRef Nbin As Integer) As Double
        'C AInterpola (X(), Y (), Na, Te, Nbin, aInterpola)
        'C     INPUT PARAMETERS:
        '  C          X()
        ' C          Y()
        ' C          Na
        ' C          Te      Valor del Espectro que queremos calcular
        ' C
        ' C     OLD PARAMETERS:
        '  C          Nbin    0 = Solo valor exacto
        '  C                  1 = Interpolado en intervalos logaritmicos
        '  C                  2 = Calculo de valor logaritmico anterior al primero
        '  C                  3 = Calculo a la derecha de la última Y <> 0
        ' C          aInterpola      a no ser que Nbin sea diferente de 1
        ' C                          valdra el valor de Y
        Nbin = 0
        If Y(1) <= 0 Then
            ainterpola = 0.0R
            Nbin = 2
        Else
            'C Buscamos donde hay valores menores de 0
            Dim Nant As Integer
            ' The curve is cut before the first Y that is not positive, since its logarithm is
            ' needed; Nant is the last usable point.
            Nant = NA
            For I = 1 To NA
                If Y(I) <= 0 Then
                    Nant = i - 1
                    Exit For
                End If
            Next
            ' At least two positive points are needed to form a segment.
            If Nant <= 1 Then
                ainterpola = 0.0R
                Nbin = 2
            Else
                'C Buscamos los valores de y, tales que ya valor
                Dim Xini As Double, Xfin As Double, Yini As Double, Yfin As Double
                Dim Iini As Integer, Ifin As Integer
                ' Te at or above the first level uses the first segment; Te below the last usable
                ' level uses the last one.
                If Y(1) <= Te Then
                    Nbin = 1
                    Iini = 1
                    Ifin = 2
                ElseIf Y(Nant) > Te Then
                    Nbin = 1
                    Iini = Nant - 1
                    Ifin = Nant
                Else
                    Nbin = 0
                    Dim Nanti As Integer
                    Nanti = Nant
                    ' Y(Nant) <= Te here, so this loop always finds a segment.
                    For I = 2 To Nanti
                        If Y(I) <= Te Then
                            Iini = I - 1
                            Ifin = I
                            Exit For
                        End If
                    Next
                End If
                Yini = Y(Iini)
                Yfin = Y(Ifin)
                Xini = X(Iini)
                Xfin = X(Ifin)
                If Yfin <= 0.0R Then
                    ainterpola = Math.Exp(Xfin)
                    Nbin = 1
                ElseIf Yini <= 0.0R Then
                    ainterpola = Math.Exp(Xini)
                    Nbin = 1
                Else
                    Yini = Math.Log(Yini)
                    Yfin = Math.Log(Yfin)
                    Dim Pend As Double
                    Pend = (Yfin - Yini) / (Xfin - Xini)
                    ' A flat segment would give a zero slope, so Exp(Xini) is returned instead.
                    If Yini = Yfin Then
                        ainterpola = Xini
                    Else
                        ' Te must be positive because its logarithm is taken.
                        ainterpola = Xini + (Math.Log(Te) - Yini) / Pend
                    End If
                    ' Any result beyond Xfin is capped at Exp(Xfin), which limits extrapolation
                    ' past the last usable point; results below Xini are left as computed.
                    If ainterpola > Xfin Then
                        ainterpola = Math.Exp(Xfin)
                    Else
                        ainterpola = Math.Exp(ainterpola)
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Finds the X at which the curve reaches YDado. BanLogX and BanLogY interpolate on logarithms
    ''' of that axis. Resultado is 0 on success and 1 when nothing could be interpolated.
    ''' </summary>
    Public Function InterpolaSacaX(ByVal x() As Double, ByVal Y() As Double, ByVal N As Integer, ByVal YDado As Double, ByVal BanLogX As Boolean, ByVal BanLogY As Boolean, ByRef Resultado As Int16) As Double
        InterpolaSacaX = 0
        ' Resultado starts at 1 so every early exit and a search with no bracket report failure,
        ' with 0 returned.
        Resultado = 1
        Dim I As Integer
        For I = 2 To N
            ' The product is zero or negative only when the given value lies between the two ends,
            ' ends included, whatever the sign of the slope. The first such segment from index 1
            ' upward wins.
            If (((YDado - Y(I)) * (YDado - Y(I - 1))) <= 0.0R) Then
                Dim EnX0, EnX1, Pend, EnY0, EnY1, yd As Double
                Try
                    If BanLogX Then
                        EnX0 = Math.Log(x(I - 1))
                        EnX1 = Math.Log(x(I))
                    Else
                        EnX0 = x(I - 1)
                        EnX1 = x(I)
                    End If
                    If BanLogY Then
                        If ((Y(I - 1) <= 0) Or (Y(I) <= 0.0R)) Then
                            Resultado = 1
                            InterpolaSacaX = 0
                            Exit Function
                        End If
                        EnY0 = Math.Log(Y(I - 1))
                        EnY1 = Math.Log(Y(I))
                        ' YDado needs no check of its own: a bracketed segment with both Y
                        ' positive forces it to be positive too.
                        yd = Math.Log(YDado)
                    Else
                        EnY0 = Y(I - 1)
                        EnY1 = Y(I)
                        yd = YDado
                    End If
                    Pend = (EnY1 - EnY0) / (EnX1 - EnX0)
                Catch ex As Exception
                    Resultado = 1
                    InterpolaSacaX = 0.0R
                    Exit Function
                End Try
                InterpolaSacaX = EnX0 + (yd - EnY0) / Pend
                If BanLogX Then InterpolaSacaX = Math.Exp(InterpolaSacaX)
                Resultado = 0
                Exit Function
            End If
        Next
        InterpolaSacaX = 0.0R
    End Function
    ''' <summary>
    ''' Same bracketing search over x for XDada, returning the interpolated Y. Example with both
    ''' flags set: x = 1, 100, y = 10, 1000, XDada = 10 gives 100.
    ''' </summary>
    Public Function InterpolaSacaY(ByVal x() As Double, ByVal Y() As Double, ByVal N As Integer, ByVal XDada As Double, ByVal BanLogX As Boolean, ByVal BanLogY As Boolean, ByRef Resultado As Int16) As Double
        InterpolaSacaY = 0.0R
        Resultado = 1
        Dim I As Integer
        For I = 2 To N
            If (((XDada - x(I))) * ((XDada - x(I - 1))) <= 0.0R) Then
                Dim EnX0, EnX1, Pend, EnY0, EnY1, XD As Double
                Try
                    If BanLogX Then
                        EnX0 = Math.Log(x(I - 1))
                        EnX1 = Math.Log(x(I))
                        XD = Math.Log(XDada)
                    Else
                        EnX0 = x(I - 1)
                        EnX1 = x(I)
                        XD = XDada
                    End If
                    If BanLogY Then
                        If ((Y(I - 1) <= 0) Or (Y(I) <= 0.0R)) Then
                            Resultado = 1
                            InterpolaSacaY = 0.0R
                            Exit Function
                        End If
                        EnY0 = Math.Log(Y(I - 1))
                        EnY1 = Math.Log(Y(I))
                    Else
                        EnY0 = Y(I - 1)
                        EnY1 = Y(I)
                    End If
                    Pend = (EnY1 - EnY0) / (EnX1 - EnX0)
                Catch ex As Exception
                    Resultado = 1
                    InterpolaSacaY = 0.0R
                    Exit Function
                End Try
                InterpolaSacaY = EnY0 + (XD - EnX0) * Pend
                If BanLogY Then InterpolaSacaY = Math.Exp(InterpolaSacaY)
                Resultado = 0
                Exit Function
            End If
        Next
        Resultado = 1
        InterpolaSacaY = 0.0R
    End Function
    
    ''' <summary>
    ''' Reads Y at abscissa Acel. X holds logarithms, so Acel is compared as Log(Acel), and ln Y is
    ''' interpolated linearly against X ascending from index 1. Nbin has the same meaning as in
    ''' AInterpola. Example: X = ln 0.1, ln 1, Y = 0.5, 0.05, Acel = 0.316 lies halfway and gives
    ''' about 0.158.
    ''' </summary>
    Public Function Acte(ByVal X() As Double, ByVal Y() As Double, ByVal Na As Integer, ByVal Acel As Double, ByRef Nbin As Integer) As Double
        'C Acte (X(), Y (), Na, Acel, Nbin, Acte)
        'C     INPUT PARAMETERS:
        '  C          X()     Valores en logaritmo
        ' C          Y()
        ' C          Na
        ' C          Acel    Valor para el que queremos calcular Y
        ' C
        ' C     OLD PARAMETERS:
        '  C          Nbin    0 = Solo valor exacto
        '  C                  1 = Interpolado en intervalos logaritmicos
        '  C                  2 = Calculo de valor logaritmico anterior al primero
        '  C                  3 = Calculo a la derecha de la última Y <> 0
        ' C          Acte    a no ser que Nbin sea diferente de 1
        ' C                  valdra el valor de Y
        Nbin = 0
        ' A non-positive Acel has no logarithm, so 0 is returned with Nbin = 2.
        If Y(1) <= 0 Or Acel <= 0.0R Then
            Acte = 0.0R
            Nbin = 2
        Else
            Dim LAbuscada As Double
            LAbuscada = Math.Log(Acel)
            'C Buscamos donde hay valores menores de 0
            Dim Nant As Integer
            Nant = NA
            For I = 1 To NA
                If Y(I) <= 0.0R Then
                    Nant = i - 1
                    Exit For
                End If
            Next
            If Nant <= 1 Then
                Acte = 0.0R
                Nbin = 2
            Else
                'C Buscamos los valores de y, tales que ya valor
                Dim Xini As Double, Xfin As Double, Yini As Double, Yfin As Double
                Dim Iini As Integer, Ifin As Integer
                ' Acel outside the usable X range is extrapolated from the end segment with no
                ' cap, unlike AInterpola.
                If LAbuscada <= X(1) Then
                    Nbin = 1
                    Iini = 1
                    Ifin = 2
                ElseIf LAbuscada > X(Nant) Then
                    Nbin = 1
                    Iini = Nant - 1
                    Ifin = Nant
                Else
                    Nbin = 0
                    Dim Nanti As Integer
                    Nanti = Nant
                    ' LAbuscada <= X(Nant) here, so this loop always finds a segment.
                    For I = 2 To Nanti
                        If LAbuscada <= X(I) Then
                            Iini = I - 1
                            Ifin = I
                            Exit For
                        End If
                    Next
                End If
                Yini = Y(Iini)
                Yfin = Y(Ifin)
                Xini = X(Iini)
                Xfin = X(Ifin)
                If Yfin <= 0.0R Then
                    Acte = Y(Ifin)
                    Nbin = 1
                ElseIf Yini <= 0.0R Then
                    Acte = Y(Iini)
                    Nbin = 1
                Else
                    Yini = Math.Log(Yini)
                    Yfin = Math.Log(Yfin)
                    Dim Pend As Double
                    Pend = (Yfin - Yini) / (Xfin - Xini)
                    If Yini = Yfin Then
                        Acte = Math.Exp(Yini)
                    Else
                        Acte = Math.Exp((LAbuscada - Xini) * Pend + Yini)
                    End If
                End If
            End If
        End If
    End Function
End Module
