' OpenRead of HazardGridAntiguo: reads the layout that WriteBase and the Add* methods write.
Imports WELTEZO.FileTypes
Imports WELTEZO.FileTypes.Enumeraciones

Partial Public Class HazardGridAntiguo

    ''' <summary>
    ''' Head (types, mode, counts, frequencies and 40-byte names), models and periods when
    ''' parametric, then one pointer per scenario. False if the file is missing or the mode does
    ''' not fit the hazard.
    ''' </summary>
    Public Function OpenRead(ByVal Archivo As String) As Boolean
        If Not IO.File.Exists(Archivo) Then Return False
        mvarFile = Archivo
        mvarFs = New IO.FileStream(Archivo, IO.FileMode.Open, IO.FileAccess.Read)
        mvarCurrentScenario = 0
        Dim br As New IO.BinaryReader(mvarFs)
        Dim i As Integer, k As Integer
        mvarVariableType = CType(br.ReadInt32, TipoVariable)
        mvarHazardType = CType(br.ReadInt16, TipoAmenaza)
        mvarModo = CType(br.ReadInt16, TipoAME)
        mvarRandomType = CType(br.ReadInt32, WELTEZO.RandomFunctions.TipoDistribucion)
        mvarNumIntensities = br.ReadInt32
        mvarNumScenarios = br.ReadInt32
        mvarNumMoments = br.ReadInt32
        ReDim mvarFrequency(mvarNumScenarios)
        ReDim mvarScenarioName(mvarNumScenarios)
        ReDim mvarPointers(mvarNumScenarios + 1)
        For i = 1 To mvarNumScenarios
            mvarFrequency(i) = br.ReadDouble
            mvarScenarioName(i) = ""
            For Each b As Byte In br.ReadBytes(NumBytesNombre)
                If b = 0 Then Exit For
                mvarScenarioName(i) &= Chr(b)
            Next
        Next i

        If mvarModo = TipoAME.Parametrico Then
            LeeModelos()
            ReDim mvarPeriodo(mvarNumIntensities)
            For i = 1 To mvarNumIntensities
                mvarPeriodo(i) = br.ReadDouble
            Next i
        End If

        mvarPointers(1) = mvarFs.Position + 1
        For i = 1 To mvarNumScenarios
            mvarFs.Position = mvarPointers(i) - 1
            If mvarModo = TipoAME.Parametrico Then
                ' The record's length field follows its grid header and counts from the record start.
                GridHeader.Read(mvarFs)
                mvarPointers(i + 1) = mvarPointers(i) + br.ReadInt32
            Else
                For k = 1 To mvarNumIntensities * mvarNumMoments
                    Call New ModGRN(mvarVariableType).ReadNextBinaryGRN(mvarFs)
                Next k
                mvarPointers(i + 1) = mvarFs.Position + 1
            End If
        Next i
        Return AMECoherente()
    End Function

End Class
