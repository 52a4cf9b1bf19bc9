' Holds a scenario already stored as regular grids, one ModGRN per intensity and moment, with its
' name and frequency. Write stores name, frequency and then each grid in Surfer 6 format with
' moment varying fastest, and Read expects that order, with counts and variable type supplied by
' the caller.
Imports WELTEZO.FileTypes
Imports System.Math
Imports System.IO
Imports System.Data.OleDb
Imports WELTEZO.FileTypes.Enumeraciones

Public Class EscenarioNormal
	Public mvarFrequency As Double = 0.0#
	Public mvarName As String = ""
	Public mvarGrids(,) As ModGRN


	Sub New()
		' Upper bounds of -1 make NumIntensities and NumMoments return -1, so the 1-based loops do
		' nothing.
		mvarGrids = New ModGRN(-1, -1) {}
	End Sub

	Public Sub New(ByVal numInt As Integer, ByVal numMom As Integer, ByVal frequency As Double, ByVal name As String)
		mvarFrequency = frequency
		mvarName = name
		mvarGrids = New ModGRN(numInt, numMom) {}
	End Sub
	''' <summary>
	''' Every grid is created from one clone of gh whose Zhi is set below Zlo.
	''' </summary>
	Public Sub New(ByVal numInt As Integer, ByVal numMom As Integer, ByVal frequency As Double, ByVal name As String, ByVal gh As GridHeader, ByVal tv As Enumeraciones.TipoVariable)
		mvarFrequency = frequency
		mvarName = name
		Dim GridHeader As New GridHeader
		GridHeader = gh.SuperClon()
		'inicializa para camnbiar
		GridHeader.SetZhi(-1.0E+20)
		GridHeader.SetZlo(1.0E+20)
		'
		mvarGrids = New ModGRN(numInt, numMom) {}
		' Index 0 in either dimension stays Nothing; only 1..numInt by 1..numMom are filled.
		For i As Integer = 1 To NumIntensities
			For j As Integer = 1 To NumMoments
				mvarGrids(i, j) = New ModGRN(tv, GridHeader)
			Next
		Next
	End Sub

	Public ReadOnly Property NumIntensities() As Integer
		Get
			If mvarGrids Is Nothing Then
				Return 0
			Else
				Return mvarGrids.GetUpperBound(0)
			End If
		End Get
	End Property

	Public ReadOnly Property NumMoments() As Integer
		Get
			If mvarGrids Is Nothing Then
				Return 0
			Else
				Return mvarGrids.GetUpperBound(1)
			End If
		End Get
	End Property

	Public Sub Close()
		mvarGrids = New ModGRN(-1, -1) {}
	End Sub

	Public Sub Write(ByVal fs As FileStream)
		Dim bw As New BinaryWriter(fs)

		bw.Write(mvarName)
		bw.Write(mvarFrequency)
		For intens As Integer = 1 To NumIntensities
			For momen As Integer = 1 To NumMoments
				mvarGrids(intens, momen).WriteNextGRN(fs, VersionesGRNSoportadas.Surfer_6)
			Next
		Next
	End Sub

	Public Sub Read(ByVal fs As FileStream, ByVal VariableType As TipoVariable, ByVal NumInt As Integer, ByVal NumMom As Integer)
		Dim br As New BinaryReader(fs)

		mvarName = br.ReadString()
		mvarFrequency = br.ReadDouble()
		mvarGrids = New ModGRN(NumInt, NumMom) {}
		For intens As Integer = 1 To NumInt
			For momen As Integer = 1 To NumMom
				mvarGrids(intens, momen) = New ModGRN(VariableType)
				mvarGrids(intens, momen).ReadNextBinaryGRN(fs)
			Next
		Next
	End Sub

End Class
