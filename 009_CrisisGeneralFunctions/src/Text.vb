' Provides string helpers for file names, for splitting a line into tokens, for checking whether a
' character can start a number, and for left-padding numbers or text to a fixed width. The
' functions keep no shared state and do not call one another.
Option Strict
Imports System.IO
Imports System
Public Module Text
    Public Function QuitaExtension(ByVal A As String) As String
        Dim F As String
        Dim D As String
        D = System.IO.Path.GetDirectoryName(A)
        F = System.IO.Path.GetFileNameWithoutExtension(A)
        If D = "" Then
            QuitaExtension = F
        Else
            ' Rejoins with a backslash, so C:\data\run.dat gives C:\data\run, and a bare name
            ' gives only the name.
            QuitaExtension = D & "\" & F
        End If

        Exit Function

    End Function
    Public Function SacaExtension(ByVal A As String) As String
        'Saca la extension del nombre de un archivo
        Dim B As Integer
        ' Cuts at the first dot, so run.v2.dat gives v2.dat, and a name without a dot gives an
        ' empty string.
        B = InStr(A, ".")
        If B = 0 Then
            SacaExtension = ""
        Else
            SacaExtension = Mid(A, B + 1)
        End If
    End Function

    Public Function Descifra(ByRef Texto As String, ByRef Valores() As Object) As Int32
        Dim Esp As Int32
        Dim I As Int32
        Dim J As Int32
        Dim T As Int32
        Dim Alinea As String
        Dim S As String
        S = Trim(Texto)
        T = Len(S)
        For J = 1 To T
            Esp = Asc(Mid(S, J, 1))
            If Esp = 9 Or Esp = 32 Then
                ' Str(30) begins with a sign space, and the Mid statement copies one character, so
                ' every tab becomes a space.
                Mid(S, J, 1) = Str(30)
            End If
        Next
        Alinea = Trim(S)
        T = Len(Alinea)
        If T = 0 Then
            Return 0
        Else
            J = 0
            I = 1
            ' Tokens are stored from Valores(1) upward, so the caller must size the array. After
            ' each cut the rest is trimmed, so runs of spaces give no empty tokens. For 3 4 this
            ' fills Valores(1)=3 and Valores(2)=4 and returns 2.
            Do While I <= T
                If Mid(Alinea, I, 1) = " " Or Mid(Alinea, I, 1) = "," Or I = T Then
                    J = J + 1
                    If I <> T Then
                        Valores(J) = Mid(Alinea, 1, I - 1)
                    Else
                        Valores(J) = Mid(Alinea, 1, I)
                        Exit Do
                    End If
                    Alinea = Trim(Mid(Alinea, I + 1))
                    T = Len(Alinea)
                    If T = 0 Then Exit Do
                    I = 1
                Else
                    I = I + 1
                End If
            Loop
            Return J
        End If


    End Function
    Public Function DescifraLineaEnteros(ByVal Linea As String) As Int32()
        Dim D() As Int32
        ReDim D(0)
        Dim Valores As String()
        Dim C As Int32
        Dim I As Int32
        Dim T As Int32
        Valores = Split(Linea, " ")
        T = UBound(Valores)
        C = 0
        For I = 0 To T
            ' Repeated spaces leave empty pieces, which are skipped. Values start at D(1), so
            ' UBound(D) is the count. A non-numeric piece makes CType throw.
            If Valores(I) <> "" Then
                C = C + 1
                ReDim Preserve D(C)
                D(C) = CType(Valores(I), Int32)
            End If
        Next
        Return D
    End Function

    Public Function SignoValido(ByRef A As String) As Boolean
        Dim B As Int32
        B = Asc(A)

        Select Case B


            ' Accepts +, -, ., digits and uppercase E, judged on the first character only.
            Case 43, 45, 46, 48 To 57, 69

                SignoValido = True

            Case Else

                SignoValido = False
                Exit Function

        End Select

    End Function
    Public Function QuitaPath(ByRef A As String) As String
        Dim I As Int32
        Dim Lon As Int32

        Lon = Len(A)
        ' Scanning from the end makes the last backslash or slash win; a name without one is
        ' returned unchanged.
        For I = Lon To 1 Step -1
            If Mid(A, I, 1) = "\" Or Mid(A, I, 1) = "/" Then
                ' For C:\a\b.txt this returns b.txt.
                Return Mid(A, I + 1, Lon - I)
            End If
        Next I
        Return A
    End Function
    Public Function NumberRightJustified(ByRef Numero As Double, ByRef Fmt As String, ByRef Size As Int32) As String
        'Devuelve un valor alineado a la derecha
        'INPUT:
        '       Numero: Valor a alinear a la derecha 
        '       fmt   : formato del número, como se define en los %9 de 
        '               los formularios
        '       Size  : Tamaño a cubrir
        'OUTPUT:
        '       La cadena de datos

        Dim St As String
        Dim L As Int32
        Dim K As Int32
        Dim S As String
        St = Trim(Format(Numero, Fmt))
        L = Len(St)
        ' For Size 8 and 12.50, K is 4, giving three spaces then the number. A longer result
        ' starts at column 1 and is cut to Size characters.
        K = Size - L + 1
        If K < 1 Then K = 1
        S = Space(Size)
        Mid(S, K) = St
        Return S

    End Function
    Public Function TextRightJustified(ByVal A As String, ByVal Size As Int32) As String
        Dim L1 As Int32 'Longitud del texto a alinear

        Dim K As Int32
        Dim I As Int32
        Dim S As String = ""
        If A = "" Then A = " "
        L1 = Len(A)
        ' Text of Size characters or more is returned whole.
        If L1 >= Size Then Return (A)
        For I = 1 To Size
            S = S & " "
        Next I
        Mid(S, Size - L1 + 1) = A
        Return S
    End Function

End Module
