' Rest of ClaseProyectoCapra: loads the open exposure layer into RAM with the calculation points of each object.
Imports WELTEZO.FileTypes
Imports WELTEZO.LossFunctions
Imports Crisis.Geometry

Partial Public Class ClaseProyectoCapra

    ''' <summary>
    ''' Fills mvarExpoRAM (laid out as GeneraTablaDBFCompacto, Valor(0) = record number or 0 when the
    ''' object is not evaluated) and mvarMultiPunto (points whose z is the object's share of value)
    ''' for every record of mvarExpo.
    ''' </summary>
    Private Function CargaUnArchivoExpo(ByVal TamMin As Double, ByRef prf As PrimaMultiple) As ArrayList
        Dim errores As New ArrayList
        Dim NumRecords As Integer = mvarExpo.NumRecords
        Dim HtOriginal As Hashtable = GeneraTablaDBFORiginal()
        Dim HtCompacto As Hashtable = GeneraTablaDBFCompacto()
        ReDim mvarExpoRAM(NumRecords)
        ReDim mvarMultiPunto(NumRecords)
        prf = New PrimaMultiple()

        Dim conReductor As Boolean = False
        If mvarNombrePolReductor <> "" Then
            conReductor = mvarPolReductor.OpenRead(mvarNombrePolReductor)
            If Not conReductor Then errores.Add("No pudo abrirse el polígono reductor " & mvarNombrePolReductor)
        End If

        Dim Division As New ObjectSubdivision
        Division.Initialize(If(TamMin > 0, TamMin, Double.MaxValue))
        For i As Integer = 1 To NumRecords
            mvarExpoRAM(i) = New DBFRecord(True, HtCompacto.Count)
            mvarExpoRAM(i).Valor(0) = 0
            mvarMultiPunto(i) = New ShapeRecord(TiposShape.MultiPoint)
            Try
                mvarExpo.LeeRecord(i)
                For Each campo As DictionaryEntry In HtCompacto
                    Dim original As Integer = CInt(HtOriginal(campo.Key))
                    If original > 0 Then mvarExpoRAM(i).Valor(CInt(campo.Value)) = mvarExpo.GetCurrentValueOfField(original)
                Next
                Division.Subdivide(mvarExpo.RecordSHP)
                Dim dentro As Boolean = Not conReductor
                For k As Integer = 1 To Division.NumPoints
                    Dim p As New PointType
                    p.x = Division.Point(k).Posicion.x
                    p.y = Division.Point(k).Posicion.y
                    p.z = Division.Point(k).Peso
                    mvarMultiPunto(i).AddPoint(p)
                    If conReductor AndAlso Not dentro Then dentro = mvarPolReductor.InsideShape(p)
                Next
                If dentro And Division.NumPoints > 0 Then mvarExpoRAM(i).Valor(0) = i
            Catch ex As Exception
                errores.Add("Registro " & i & " de " & mvarExpo.FileName & ": " & ex.Message)
            End Try
        Next
        If conReductor Then mvarPolReductor.Close()
        Return errores
    End Function

End Class
