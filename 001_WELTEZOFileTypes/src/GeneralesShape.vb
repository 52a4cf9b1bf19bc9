Imports System.IO

'This function will allow to load the pieces of a big file (more than 32 767
' Usage: Call FileGetBig(file_number, TheNumber)
Friend Module GeneralesShape

  ''' <summary>
  ''' Reads four bytes, most significant first. A top byte of 128 or more subtracts 2^32 overall, so
  ''' FF FF FF FF gives -1.
  ''' </summary>
  Public Sub FileGetBig(ByVal ifile As Integer, ByRef number As Integer)
    Dim b1, b2, b3, b4 As Byte

    FileGet(ifile, b4)
    FileGet(ifile, b3)
    FileGet(ifile, b2)
    FileGet(ifile, b1)

    If b4 < 128 Then
      number = b1 + 256 * (b2 + 256 * (b3 + 256 * b4))
    Else
      number = b1 + 256 * (b2 + 256 * (b3 + 256 * b4 - 65536))
    End If
  End Sub


  ' This function will put (ecrire) big files in pieces
  ' Usage: Call FilePutBig(file_number, TheNumber)

  Public Sub FilePutBig(ByVal ifile As Integer, ByVal Number As Integer)
    Dim InvertIt As Boolean
    Dim b1, b2, b3, b4 As Byte

    ' A negative is stored as the complement of -Number - 1, so -1 becomes four 255 bytes.
    If Number < 0 Then
      Number = (0 - Number) - 1
      InvertIt = True
    End If

    b4 = Number \ 16777216
    Number = Number Mod 16777216
    b3 = Number \ 65536
    Number = Number Mod 65536
    b2 = Number \ 256
    Number = Number Mod 256
    b1 = Number

    If InvertIt Then
      b1 = 255 - b1
      b2 = 255 - b2
      b3 = 255 - b3
      b4 = 255 - b4
    End If

    ' The bytes go out most significant first: 300 is written 00 00 01 2C.
    FilePut(ifile, b4)
    FilePut(ifile, b3)
    FilePut(ifile, b2)
    FilePut(ifile, b1)
  End Sub


End Module
