Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO


''' <summary>Contiene los atributos de un campo presente en un registro DBF</summary>
<Serializable(), System.CLSCompliant(True)> _
Public Class DBFFieldDescriptor
  ''' <summary>
  ''' Fields follow the descriptor order, 11+1+4+1+1+2+1+2+1+7+1 = 32 bytes, and Lee and Escribe
  ''' must keep this order.
  ''' </summary>
  Private FieldName() As Char
  Public FieldType As Char
  Private FieldDataAddress As Integer
  Public FieldLength As Byte
  Public DecimalCount As Byte
  Private Reserved_1 As Short
  Private WorkAreaID As Byte
  Private Reserved_2 As Short
  Private FlagSet As Byte
  Private Reserved_3() As Byte
  Private IndexFieldFlag As Byte


  Friend Sub Lee(ByVal fs As FileStream)
    ' ReadChars and ReadChar count decoded characters, not bytes. The 32-byte step holds only
    ' while each char is one byte in this encoding.
    Dim br As New System.IO.BinaryReader(fs, System.Text.Encoding.UTF7)
    ReDim Reserved_3(6)
    ReDim FieldName(10)
    FieldName = br.ReadChars(11)
    FieldType = br.ReadChar
    FieldDataAddress = br.ReadInt32
    FieldLength = br.ReadByte
    DecimalCount = br.ReadByte
    Reserved_1 = br.ReadInt16
    WorkAreaID = br.ReadByte
    Reserved_2 = br.ReadInt16
    FlagSet = br.ReadByte
    Reserved_3 = br.ReadBytes(7)
    IndexFieldFlag = br.ReadByte
  End Sub

  Friend Sub Escribe(ByVal fs As FileStream)
    ' This writer encodes chars as ISO-8859-1, one byte each, so exactly 32 bytes are written.
    ' Characters outside that set are written as "?".
    Dim bw As New BinaryWriter(fs, Encoding.GetEncoding("iso-8859-1"))

    bw.Write(FieldName)
    bw.Write(FieldType)
    bw.Write(FieldDataAddress)
    bw.Write(FieldLength)
    bw.Write(DecimalCount)
    bw.Write(Reserved_1)
    bw.Write(WorkAreaID)
    bw.Write(Reserved_2)
    bw.Write(FlagSet)
    bw.Write(Reserved_3)
    bw.Write(IndexFieldFlag)

  End Sub


  ''' <summary>Inicializa una instancia de la clase</summary>
  ''' <param name="newFieldName">Nombre del campo (máximo 10 caracteres)</param>
  ''' <param name="newFieldType">Tipo del campo</param>
  ''' <param name="newFieldLength">Longitud del campo</param>
  ''' <param name="newDecimalCount">Cantidad de decimales</param>
  Public Sub New(ByVal newFieldName As String, ByVal newFieldType As Char, ByVal newFieldLength As Byte, ByVal newDecimalCount As Byte)
    Dim i As Integer
    Dim tmp(10) As Char

    For i = 0 To 10
      tmp(i) = ControlChars.NullChar
    Next

    ' Poner nombre del campo: Se hace explícito el
    ' recorte ya que la misma línea puede recortar mal
    ' debido a un error que se repite en varias versiones
    ' del runtime de .NET
    ReDim FieldName(10)
    For i = 0 To 10
      ' Takes the first 11 characters. Past the end Mid returns an empty string, which converts to
      ' a null char, so short names are null-padded.
      FieldName(i) = Mid(newFieldName, i + 1, 1)
    Next

    ' Poner el tipo y tamaño del campo
    Select Case newFieldType
      Case "C"c ' Caracteres: hasta 253 bytes
        FieldType = newFieldType
        ' 253 bytes at most.
        FieldLength = Math.Min(&HFD, newFieldLength)
      Case "N"c ' Numéricos: hasta 17 bytes
        FieldType = newFieldType
        FieldLength = Math.Min(17, newFieldLength)
      Case "L"c ' Booleano (1 byte)
        FieldType = newFieldType
        FieldLength = 1
      Case "D"c ' Fecha (8 bytes)
        FieldType = newFieldType
        FieldLength = 8
      Case "F"c
        FieldType = newFieldType
        FieldLength = 20
      Case "I"c
        FieldType = newFieldType
        FieldLength = 4
      Case "O"c
        FieldType = newFieldType
        FieldLength = 8
      Case Else
        ' Para nuestro desarrollo defaultearemos
        ' a tipo Caracter
        FieldType = "C"
        ' Other types become "C" with the given length, at most 255 since it is a Byte.
        FieldLength = newFieldLength
    End Select

    ' Los decimales solo tienen sentido en los numéricos
    FieldDataAddress = 0
    ' Stored for every type, not only numeric ones.
    DecimalCount = newDecimalCount
    ' reserved words
    Reserved_1 = 0
    WorkAreaID = 0
    Reserved_2 = 0
    FlagSet = 0
    ' Reserved_3(0 to 6) -> all zeros
    ReDim Reserved_3(6)
    For i = 0 To 6
      Reserved_3(i) = 0
    Next
    IndexFieldFlag = 0
  End Sub

  Public ReadOnly Property Nombre() As String
    Get
      Dim tmp As String
      Dim i, j As Integer

      tmp = ""
      ' Only the first 10 characters are used. Nulls are skipped wherever they appear rather than
      ' ending the name, and Trim then drops outer spaces.
      For j = 0 To 9
        i = Asc(FieldName(j))
        If i <> 0 Then
          tmp = tmp & FieldName(j)
        End If
      Next

      Return Trim(tmp)
    End Get
  End Property

End Class
