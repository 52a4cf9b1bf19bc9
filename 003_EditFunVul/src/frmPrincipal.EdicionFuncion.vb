' Applies the edits made in the vulnerability-function editor to an undo history and redraws the
' result. GuardaUndo validates the form, compares it with the current ArrUndos(PosUndos) entry to
' flag what changed, and pushes a new entry when the current one has no error. It then rebuilds a
' VulnerabilityItem with Undo2VulnerabilityItem, recomputes the physical or human curve, and
' stores it back with VulnerabilityItem2Undo. ReajustaCurva interpolates manually entered points
' onto a new, evenly spaced intensity grid. Form state (ArrUndos, PosUndos, ArrConts, CalcVul and
' the input controls) is shared by every step, so the comparisons assume the current undo entry
' and the controls describe the same function.
Imports TutorCLASS
Imports CAPRAVul

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Edición funcion"
    '******************************************************************************************* '

    Public Sub GuardaUndo()

        ' Change flags by index: 0 name, 1 intensity type, 2 intensity unit, 3 calculation method,
        ' 4 number of points, 5 parameter or point values, 6 intensity spacing (max divided by
        ' points).
        Dim Cambios(6) As Boolean
        Dim TmpCambio As Boolean
        Dim StrCambios As String
        Dim TmpVul As WELTEZO.Capra.VulnerabilityItem
        Dim TmpFun As FunVulner
        Dim FV As WELTEZO.Capra.FuncionDeVulnerabilidad
        Dim TmpPg As WELTEZO.Capra.ParameterGroup
        Dim i As Integer
        Dim ptmpar(,) As Double
        Dim Consulta As String
        ' StrCambios first collects validation messages; once the form is valid it collects the
        ' change labels, and later becomes the ResCambio summary of the new undo entry.
        StrCambios = ""

        'CONTROL DE ERRORES
        '************************************************************
        StrCambios = ""
        'Método de cálculo
        If cbTipoCalc.SelectedIndex = WELTEZO.Capra.TipoMetodoVul.Empty Then
            ' Each failed check appends one message on its own line, so every problem is reported
            ' in a single dialog instead of stopping at the first.
            StrCambios = StrCambios & vbNewLine & My.Resources.MultIdioma.String65

        End If

        'Número de puntos de cálculo
        If nudPuntosCal.Value = 0 Then
            ' Zero points is rejected here because the point count is later used as a divisor for
            ' the intensity spacing and as the upper bound of the intensity grid.
            StrCambios = StrCambios & vbNewLine & My.Resources.MultIdioma.String66

        End If

        'Máxima intensidad
        If Val(tbMaxInten.Text) <= 0 Then
            ' Val returns 0 for non-numeric text, so text that cannot be read as a number also
            ' fails this check.
            StrCambios = StrCambios & vbNewLine & My.Resources.MultIdioma.String67

        End If

        'Unidades de intensidad
        If cbUniInten.SelectedIndex = WELTEZO.Capra.TipoUnidad.Empty Then
            StrCambios = StrCambios & vbNewLine & My.Resources.MultIdioma.String68

        End If

        ' Any accumulated message blocks the save entirely; only the dialog is shown and the form
        ' is left as typed.
        If StrCambios <> "" Then 'Existen errores

            MsgBox(FormatStr(My.Resources.MultIdioma.String69 & StrCambios & _
                vbNewLine & My.Resources.MultIdioma.String70, 50), MsgBoxStyle.Critical, Me.Text)

        Else

            'SE TRATA O BIEN DE UNA FUNCIÓN FÍSICA O UNA FUNCIÓN HUMANA
            If rbVulnerFis.Checked Then
                ' Only the curve selected by the radio button is compared and edited; the other
                ' curve passes through the undo round trip unchanged.
                TmpFun = ArrUndos(PosUndos).Fisica
            Else
                TmpFun = ArrUndos(PosUndos).Humana
            End If

            'LA MÁXIMA INTENSIDAD DEBE CONTENER
            'COMO MUCHO 3 CIFRAS DECIMALES
            tbMaxInten.Text = Math.Round(ValNum(tbMaxInten.Text), 3)

            'CONTROL DE CAMBIOS
            '******************************************************************************************* '
            'Comparación del Nombre
            If (Trim(UCase(NombreFILE(ArrUndos(PosUndos).Nombre))) <> Trim(UCase(tbNomFunc.Text))) Then

                ' The stored name is reduced by NombreFILE, and both sides are trimmed and
                ' upper-cased, so case or surrounding spaces alone do not count as a rename.
                Cambios(0) = True
                StrCambios = StrCambios & ".Nombre "

            End If


            'Comparación del Tipo de intensidad
            If ArrUndos(PosUndos).TipoInt <> cbTipoInten.SelectedIndex Then

                ' Intensity type and unit are compared as combo indexes, so the combo item order
                ' must match the numeric enum values.
                Cambios(1) = True
                StrCambios = StrCambios & ".Tipo Intensidad "

            End If

            'Comparación del Tipo de unidad
            If CInt(ArrUndos(PosUndos).TipoUnd) <> cbUniInten.SelectedIndex Then

                Cambios(2) = True
                StrCambios = StrCambios & ".Tipo unidades "

            End If

            'Comparación de la separación entre intensidades
            If ArrUndos(PosUndos).TipoDelta <> CSng(Val(tbMaxInten.Text) / nudPuntosCal.Value) Then

                ' Spacing is compared as Single; for example, max 1.5 with 3 points gives 0.5, and
                ' a stored TipoDelta of 0.5 means no change.
                Cambios(6) = True
                StrCambios = StrCambios & ".Max o número intensidades "

            End If

            'Comparación del Método de calculo
            If CInt(TmpFun.Metodo) <> cbTipoCalc.SelectedIndex Then

                ' The method combo index is compared directly with the stored enum value, so the
                ' combo order must follow TipoMetodoVul.
                Cambios(3) = True
                StrCambios = StrCambios & ".Metodo de calculo "
            End If

            'Comparación del Numero de Puntos de Calculo
            If nudPuntosCal.Value <> TmpFun.TotPun Then

                Cambios(4) = True
                StrCambios = StrCambios & ".Numero de intesidades "

            End If

            'Comparación los parametros de calculo
            If TmpFun.Metodo <> WELTEZO.Capra.TipoMetodoVul.By_points Then

                ' Analytical methods compare each stored parameter with the control at the same
                ' index in ArrConts, so ArrConts needs at least as many entries as ParmCalVal.
                For i = 0 To TmpFun.ParmCalVal.Length - 1

                    ' The flag is overwritten on each pass, but the loop exits on the first
                    ' difference, so it ends True only if some parameter differs.
                    Cambios(5) = Convert.ToDouble(ArrConts(i).TextVal.Value) <> TmpFun.ParmCalVal(i)

                    If Cambios(5) Then

                        StrCambios = StrCambios & ".Cambio parametros "
                        Exit For
                    End If

                Next

            Else
                ' By-points curves have TotPun + 1 points (0 to TotPun inclusive), so the grid
                ' must have at least that many rows; columns 1, 2 and 3 hold intensity, MDR and
                ' standard deviation.
                For i = 0 To TmpFun.TotPun

                    ' Both sides are compared as Single after Val, so differences smaller than
                    ' Single precision, or text that Val reads as the same number, are not treated
                    ' as edits.
                    Cambios(5) = CSng(TmpFun.PuntInt(i)) <> CSng(Val(Me.dgvPuntosMan.Rows(i).Cells(1).Value))

                    If Cambios(5) Then

                        StrCambios = StrCambios & ".Cambio puntos "
                        Exit For
                    End If
                    Cambios(5) = CSng(TmpFun.PuntMDR(i)) <> CSng(Val(Me.dgvPuntosMan.Rows(i).Cells(2).Value))

                    If Cambios(5) Then

                        StrCambios = StrCambios & ".Cambio puntos "
                        Exit For
                    End If
                    Cambios(5) = CSng(TmpFun.PuntSTD(i)) <> CSng(Val(Me.dgvPuntosMan.Rows(i).Cells(3).Value))

                    If Cambios(5) Then

                        StrCambios = StrCambios & ".Cambio puntos "
                        Exit For
                    End If
                Next

            End If

            'Evalua presencia de cambios
            TmpCambio = False
            ' A single OR over all flags decides whether anything changed.
            For i = 0 To Cambios.Length - 1

                TmpCambio = TmpCambio Or Cambios(i)

            Next

            If Not TmpCambio Then

                ' With nothing changed, no undo entry is created and the apply button is disabled;
                ' the cleanup at the end of the method is also skipped by this exit.
                tsslMensaje.Text = My.Resources.MultIdioma.String71
                btAplicarFun.Enabled = False
                Exit Sub

            End If

            '******************************************************************************************** '
            If ArrUndos(PosUndos).ConError = "" Then

                ' A new entry is appended only when the current one is valid; an entry that holds
                ' an error is overwritten in place, so failed attempts do not pile up in the
                ' history.
                PosUndos = PosUndos + 1

                ReDim Preserve ArrUndos(PosUndos)

                ' The new slot starts as a copy of the previous entry and is replaced at the end
                ' by the rebuilt item.
                ArrUndos(PosUndos) = ArrUndos(PosUndos - 1)

            End If

            'se recupera y se crea una función de vulnerabilidad (desenribado el el último undo)
            TmpVul = Undo2VulnerabilityItem(ArrUndos(PosUndos))

            'se llena la variable FV (puede ser funcion física o humana)
            If rbVulnerFis.Checked Then
                FV = TmpVul.FVFisica
                TmpPg = TmpVul.MetaData.PhysicalParameters
                ' Mid from position 2 drops the leading period of the first label, e.g. ".Nombre
                ' .Tipo unidades " becomes "Fisica: Nombre .Tipo unidades ".
                StrCambios = "Fisica: " & Mid(StrCambios, 2)
            Else
                FV = TmpVul.FVHumana
                TmpPg = TmpVul.MetaData.HumanParameters
                StrCambios = "Humana: " & Mid(StrCambios, 2)
            End If

            ' msjerr collects failures of the intensity type and unit conversions so they can be
            ' shown together near the end.
            Dim msjerr As String = ""
            ' The curve is rebuilt only when the method, point count, parameters/points or spacing
            ' changed; name, type and unit changes skip this block.
            If Cambios(3) Or Cambios(4) Or Cambios(5) Or Cambios(6) Then

                'Recupera los límites
                ptmpar = GetParamLimits("Calc_method_" & CStr(cbTipoCalc.SelectedIndex))
                ' Declared with upper bound n, so the grid has n + 1 values; for example, max 1.5
                ' and 3 points give 0, 0.5, 1.0, 1.5.
                Dim ptmpINT(CInt(nudPuntosCal.Value)) As Double
                For i = 0 To ptmpINT.Length - 1

                    ptmpINT(i) = i * Val(tbMaxInten.Text) / nudPuntosCal.Value

                Next

                If cbTipoCalc.SelectedIndex = WELTEZO.Capra.TipoMetodoVul.By_points Then
                    TmpPg.Method = WELTEZO.Capra.TipoMetodoVul.By_points

                    ' If the grid does not have one row per curve point (NumPuntos + 1 rows), it
                    ' is refilled from the stored curve so the read-back below cannot index past
                    ' the grid.
                    If dgvPuntosMan.Rows.Count - 1 <> FV.NumPuntos Then
                        dgvPuntosMan.RowCount = FV.NumPuntos + 1
                        dgvPuntosMan.ColumnCount = 4
                        For i = 0 To FV.NumPuntos
                            dgvPuntosMan.Rows(i).Cells(0).Value = i
                            dgvPuntosMan.Rows(i).Cells(1).Value = FV.Intensity(i)
                            dgvPuntosMan.Rows(i).Cells(2).Value = FV.MDR(i)
                            dgvPuntosMan.Rows(i).Cells(3).Value = FV.StdDev(i)
                        Next
                    End If

                    ' The stored curve is overwritten with the grid values so that the user's
                    ' manual edits become the source for resampling.
                    For i = 0 To FV.NumPuntos
                        FV.Intensity(i) = Val(Me.dgvPuntosMan.Rows(i).Cells(1).Value)
                        FV.MDR(i) = Val(Me.dgvPuntosMan.Rows(i).Cells(2).Value)
                        FV.StdDev(i) = Val(Me.dgvPuntosMan.Rows(i).Cells(3).Value)

                    Next

                    ' The point arrays are resized to the new count before the loop writes n + 1
                    ' resampled values into them.
                    ReDim TmpFun.PuntInt(0 To nudPuntosCal.Value), _
                          TmpFun.PuntMDR(0 To nudPuntosCal.Value), _
                          TmpFun.PuntSTD(0 To nudPuntosCal.Value)

                    For i = 0 To ptmpINT.Length - 1

                        TmpFun.PuntInt(i) = ptmpINT(i)
                        ' MDR and standard deviation are interpolated independently on the old
                        ' curve's intensities at each new grid intensity.
                        TmpFun.PuntMDR(i) = ReajustaCurva(FV.Intensity, FV.MDR, ptmpINT(i))
                        TmpFun.PuntSTD(i) = ReajustaCurva(FV.Intensity, FV.StdDev, ptmpINT(i))

                    Next


                    ' Llena receives the resampled arrays, so the new point count and grid replace
                    ' the manual points in the function.
                    FV.Llena(CInt(nudPuntosCal.Value), TmpFun.PuntInt, TmpFun.PuntMDR, TmpFun.PuntSTD)

                    'Se consulta el tipo de intensidad y el tipo de unidad en el momento que se cambia a
                    ' método CAPRA (el usuario acaba de elegir el tipo de intensidad y el tipo de unidad)
                    ' en la creación del  metodo CAPRA no es necesario consultar estos parametros ya que los adquiere
                    ' el objeto: "Vulnerabilidad a funciones"
                    'End of - tipo de intensidad y tipo de unidad en el momento que se cambia a método CAPRA

                    'Tipo de intensidad
                    If TmpVul.MetaData.IntensityType = WELTEZO.Capra.TipoIntensidad.Empty Then
                        ' The type and unit from the combos are used only when the item has none,
                        ' so an existing setting is not overwritten here.
                        TmpVul.MetaData.IntensityType = cbTipoInten.SelectedIndex
                    End If
                    'Tipo de unidad
                    If TmpVul.MetaData.IntensityUnits = WELTEZO.Capra.TipoUnidad.Empty Then
                        TmpVul.MetaData.IntensityUnits = cbUniInten.SelectedIndex
                    End If

                Else

                    'Se llena la curva con la función original
                    If cbTipoCalc.SelectedIndex <> WELTEZO.Capra.TipoMetodoVul.Datos_empiricos Then FV.Llena(CInt(nudPuntosCal.Value), ptmpINT, ptmpINT, ptmpINT)

                    'Se genera el nuevo método
                    TmpPg = Change_method(cbTipoCalc.SelectedIndex)

                    Dim vtmp As Double
                    ' When switching away from the empirical method, starting values are taken
                    ' from a stored function in the database instead of the on-screen controls.
                    If Cambios(3) And TmpFun.Metodo = WELTEZO.Capra.TipoMetodoVul.Datos_empiricos Then

                        Dim ttmp As DataTable = Nothing

                        If rbVulnerFis.Checked Then
                            ' The query selects functions of the current hazard whose stored
                            ' physical (or, below, human) method equals the previous method; only
                            ' the first returned row is used.
                            Consulta = "SELECT * FROM FUNCTIONS WHERE ID_Ame = " & CStr(TimoAmenaza) & " AND MetPhy = " & CStr(TmpFun.Metodo)
                        Else
                            Consulta = "SELECT * FROM FUNCTIONS WHERE ID_Ame = " & CStr(TimoAmenaza) & " AND MetHum = " & CStr(TmpFun.Metodo)
                        End If

                        Try
                            If TipoConex Then
                                ttmp = Read_from_MySqlDB(Consulta, UserUser, PassUser)
                            Else
                                ttmp = Read_from_AccessDB(Consulta)
                            End If

                        Catch
                            ' Any read failure falls back to the manual branch, which fills the
                            ' parameters from the controls.
                            GoTo GoManual
                        End Try

                        ' An empty result also falls back to the manual branch.
                        If ttmp.Rows.Count = 0 Then GoTo GoManual

                        Dim tmpind As Integer = 0

                        ' ID_fvu of the first row identifies the function that ReadFromDatabase
                        ' loads over the active connection type.
                        Dim TmpVul2 As WELTEZO.Capra.VulnerabilityItem = ReadFromDatabase(CInt(ttmp.Rows(tmpind)("ID_fvu").ToString()), TipoConex)

                        For i = 0 To TmpPg.Parameters.Count - 1
                            ' Parameters are copied by index while the stored group has them;
                            ' beyond its count the control value at the same index is used, or 0
                            ' when there is none.
                            If i <= If(rbVulnerFis.Checked, TmpVul2.MetaData.PhysicalParameters, TmpVul2.MetaData.HumanParameters).Parameters.Count - 1 Then
                                If rbVulnerFis.Checked = True Then
                                    vtmp = TmpVul2.MetaData.PhysicalParameters.Parameters(i).Value
                                Else
                                    vtmp = TmpVul2.MetaData.HumanParameters.Parameters(i).Value
                                End If
                            Else
                                If i < ArrConts.Length Then
                                    vtmp = Convert.ToDouble(ArrConts(i).TextVal.Value)
                                Else
                                    vtmp = 0
                                End If

                            End If
                            ' Each value is clamped to the [min, max] pair in ptmpar row i; for
                            ' example, limits 0 and 1 turn 1.3 into 1 and -0.2 into 0.
                            If vtmp < ptmpar(i, 0) Then vtmp = ptmpar(i, 0)
                            If vtmp > ptmpar(i, 1) Then vtmp = ptmpar(i, 1)
                            TmpPg.Parameters(i).Value = vtmp
                        Next

                        ' The table and loaded item are released once their values have been
                        ' copied into TmpPg.
                        ttmp.Dispose() : ttmp = Nothing : TmpVul2 = Nothing
                    Else
' Reached either by the normal Else path or by the jumps above when the database read fails or
' returns no rows.
GoManual:               For i = 0 To TmpPg.Parameters.Count - 1
                            If i < ArrConts.Length Then
                                vtmp = Convert.ToDouble(ArrConts(i).TextVal.Value)
                            Else
                                vtmp = 0
                            End If
                            If vtmp < ptmpar(i, 0) Then vtmp = ptmpar(i, 0)
                            If vtmp > ptmpar(i, 1) Then vtmp = ptmpar(i, 1)
                            TmpPg.Parameters(i).Value = vtmp
                        Next

                    End If

                    'Señala que le valor de ArrUndos(PosUndos).delta
                    'cambio de valor en caso necesario
                    ArrUndos(PosUndos).TipoDelta = CSng(Val(tbMaxInten.Text) / nudPuntosCal.Value)

                    'guarda los parametros de calculo
                    CalcVul.NoPoints = CInt(nudPuntosCal.Value)
                    ' CalcVul gets the same point count and spacing used for the grid, so the
                    ' curve computed by Change_parameters matches it.
                    CalcVul.DeltaInt = Val(tbMaxInten.Text) / nudPuntosCal.Value
                    Try
                        ' The error fields are cleared first so that a successful recalculation
                        ' leaves no message from an earlier failure.
                        ArrUndos(PosUndos).ConError = ""
                        CalcVul.LastError = ""
                        FV = Change_parameters(TmpPg, FV)

                    Catch ex As Exception
                        ' A failure with no message from CalcVul gets a generic message, and the
                        ' text is prefixed with the curve kind before it is stored in the undo
                        ' entry.
                        If CalcVul.LastError = "" Then CalcVul.LastError = My.Resources.MultIdioma.String72
                        ArrUndos(PosUndos).ConError = CalcVul.LastError
                        If rbVulnerFis.Checked Then
                            ArrUndos(PosUndos).ConError = "Error[Vul Fisica] " & ArrUndos(PosUndos).ConError
                        Else
                            ArrUndos(PosUndos).ConError = "Error[Vul Humana] " & ArrUndos(PosUndos).ConError
                        End If
                    End Try

                    'Se consulta el tipo de intensidad y el tipo de unidad en el momento que se cambia a
                    ' método CAPRA (el usuario acaba de elegir el tipo de intensidad y el tipo de unidad)
                    ' en la creación del  metodo CAPRA no es necesario consultar estos parametros ya que los adquiere
                    ' el objeto: "Vulnerabilidad a funciones"
                    'tipoIntensidad
                    If TmpVul.MetaData.IntensityType = WELTEZO.Capra.TipoIntensidad.Empty Then
                        TmpVul.MetaData.IntensityType = cbTipoInten.SelectedIndex
                    End If
                    'Tipo de unidad
                    If TmpVul.MetaData.IntensityUnits = WELTEZO.Capra.TipoUnidad.Empty Then
                        TmpVul.MetaData.IntensityUnits = cbUniInten.SelectedIndex
                    End If
                    'End of-Tipo de unidad
                End If

                'Fin cambio de método

                If rbVulnerFis.Checked Then

                    ' The edited curve and parameter group are written back to the item before
                    ' RecalcularFuncion uses it.
                    TmpVul.FVFisica = FV
                    TmpVul.MetaData.PhysicalParameters = TmpPg

                Else

                    TmpVul.FVHumana = FV
                    TmpVul.MetaData.HumanParameters = TmpPg

                End If

                ' The flag tells RecalcularFuncion which of the two curves was edited.
                RecalcularFuncion(TmpVul, rbVulnerFis.Checked)

            End If
            '**Cambio tipo de intensidad
            If Cambios(1) Then

                Dim wb As Boolean
                Try
                    ' An exception during the type conversion counts the same as a False result:
                    ' the type is not updated and a message is queued.
                    wb = Change_intensity(cbTipoInten.SelectedIndex, TmpVul)
                Catch ex As Exception
                    wb = False
                End Try
                If wb Then
                    TmpVul.MetaData.IntensityType = cbTipoInten.SelectedIndex
                Else
                    msjerr = msjerr & vbNewLine & My.Resources.MultIdioma.String73
                End If

            End If
            '*** cambio unidad de la intensidad
            If Cambios(2) Then
                Dim wb As Boolean
                Try
                    ' Unit conversion follows the same pattern: the new unit is recorded only if
                    ' Change_intensity_unit reports success.
                    wb = Change_intensity_unit(cbUniInten.SelectedIndex, TmpVul)
                Catch ex As Exception
                    wb = False
                End Try
                If wb Then
                    TmpVul.MetaData.IntensityUnits = cbUniInten.SelectedIndex
                Else
                    msjerr = msjerr & vbNewLine & My.Resources.MultIdioma.String74
                End If
            End If

            '*** Cambio de nombre del archivo
            If Cambios(0) Then
                ' The folder part up to the last backslash is kept and the typed name replaces the
                ' rest, e.g. folder\old becomes folder\new; with no backslash only the new name
                ' remains.
                TmpVul.FileName = Mid(TmpVul.FileName, 1, InStrRev(TmpVul.FileName, "\")) & tbNomFunc.Text
            End If

            'Visualiza mensajes de error
            If msjerr <> "" And Not (Cambios(3) And (TmpFun.Metodo = WELTEZO.Capra.TipoMetodoVul.Datos_empiricos)) Then

                msjerr = My.Resources.MultIdioma.String75 & msjerr
                MsgBox(FormatStr(msjerr, 50), MsgBoxStyle.Exclamation, Me.Text)

            End If


            'INTEGRA CAMBIOS A LA UNNDO
            '******************************************************************************************* '

            ArrUndos(PosUndos) = VulnerabilityItem2Undo(TmpVul, ArrUndos(PosUndos).ConError, StrCambios)

            btAplicarFun.Enabled = False

            'DIBUJA
            '******************************************************************************************* '

            If ArrUndos(PosUndos).ConError = "" Then
                DibujarFuncion()
                ' The position is shown 1-based next to the total number of undo entries.
                tsslMensaje.Text = My.Resources.MultIdioma.String76 & CStr(PosUndos + 1) & My.Resources.MultIdioma.String44 & ArrUndos.Length & "]"
            Else
                ' On error the curve is not redrawn; the status bar shows the stored error
                ' instead.
                tsslMensaje.Text = ArrUndos(PosUndos).ConError
                Beep()
            End If

            'PRESENTA EN PANTALLA CAMBIOS
            '******************************************************************************************* '

            If Cambios(3) Or cbTipoCalc.SelectedIndex = WELTEZO.Capra.TipoMetodoVul.By_points Then

                ' The edit controls are rebuilt because the parameter set changes with the method,
                ' and by-points editing needs the grid refreshed with the resampled points.
                CrearControlesEdicion()

            End If

        End If

        ' These closing steps run after a validation failure and after a saved change, but not
        ' after the no-change exit above.
        TmpVul = Nothing

        btPunEditMDR.Enabled = False
        btPunEditSTD.Enabled = btPunEditMDR.Enabled
        VerfEstado()

    End Sub
    '******************************************************************************************* '
    'Permite re-ajustar la curva tomando como base los puntos de la Organiz procurando
    'se escoge como resultado que se encuentre sobre la recta o sobre el último punto
    Private Function ReajustaCurva(ByVal OrgX() As Double, ByVal OrgY() As Double, ByVal BuscaX As Double) As Double

        Dim b, tm As Double

        ' Result when no segment matches; it is replaced by the last Y below if the loop finishes
        ' without returning.
        ReajustaCurva = 0

        ' Walks consecutive pairs of OrgX; the bracketing test assumes OrgX is ascending. A
        ' single-point curve skips the loop and returns its only Y.
        For ip As Integer = 1 To OrgX.Length - 1

            ' Exact matches are tested as Single, so a grid value that differs only by Double
            ' rounding still returns the stored Y.
            If CSng(BuscaX) = CSng(OrgX(ip - 1)) Then Return OrgY(ip - 1)

            If CSng(BuscaX) = CSng(OrgX(ip)) Then Return OrgY(ip)

            If OrgX(ip - 1) < BuscaX And _
               OrgX(ip) > BuscaX Then

                If OrgX(ip - 1) <> OrgX(ip) Then

                    ' Straight line through the two bracketing points; for example, X 1 and 2 with
                    ' Y 0.4 and 0.8 give slope 0.4 and intercept 0, so BuscaX 1.5 yields 0.6.
                    tm = (OrgY(ip - 1) - OrgY(ip)) / (OrgX(ip - 1) - OrgX(ip))
                    b = OrgY(ip) - tm * OrgX(ip)
                    ReajustaCurva = tm * BuscaX + b

                Else
                    ReajustaCurva = OrgY(ip)

                End If

                Exit Function

            End If

        Next

        ' Any BuscaX not matched or bracketed, including values beyond the last point or below the
        ' first, gets the last Y.
        ReajustaCurva = OrgY(OrgY.Length - 1)

    End Function


    ''' <summary>
    ''' Builds a fresh VulnerabilityItem from an undo entry: both curves, intensity type and unit,
    ''' and for each analytical method a new parameter group holding the stored values.
    ''' </summary>
    Private Function Undo2VulnerabilityItem(ByVal FunUnd As TipUndo) As WELTEZO.Capra.VulnerabilityItem
        Undo2VulnerabilityItem = New WELTEZO.Capra.VulnerabilityItem

        'Archivo
        Undo2VulnerabilityItem.FileName = FunUnd.Nombre
        ' The hazard comes from the form's current setting, not from the undo entry.
        Undo2VulnerabilityItem.HazardType = TimoAmenaza

        'Funcion física
        Undo2VulnerabilityItem.FVFisica.Llena(FunUnd.Fisica.TotPun, FunUnd.Fisica.PuntInt, FunUnd.Fisica.PuntMDR, FunUnd.Fisica.PuntSTD)

        'Funcion humana
        Undo2VulnerabilityItem.FVHumana.Llena(FunUnd.Humana.TotPun, FunUnd.Humana.PuntInt, FunUnd.Humana.PuntMDR, FunUnd.Humana.PuntSTD)

        'Se añaden los parámetros calculados
        Undo2VulnerabilityItem.MetaData.IntensityUnits = FunUnd.TipoUnd
        ' TipoUnd and TipoInt are assigned directly to the metadata enums, so the stored values
        ' must be valid enum values.
        Undo2VulnerabilityItem.MetaData.IntensityType = FunUnd.TipoInt


        'Parámetros de cálculo matemáticos 
        Undo2VulnerabilityItem.MetaData.HumanParameters.Method = FunUnd.Humana.Metodo

        ' Only analytical methods get a new group from Change_method; by-points curves keep the
        ' existing group with only its Method set.
        If FunUnd.Humana.Metodo <> WELTEZO.Capra.TipoMetodoVul.By_points Then

            Undo2VulnerabilityItem.MetaData.HumanParameters = Change_method(FunUnd.Humana.Metodo)

            ' A Nothing result is replaced by an empty group, so the copy loop simply does
            ' nothing.
            If Undo2VulnerabilityItem.MetaData.HumanParameters Is Nothing Then Undo2VulnerabilityItem.MetaData.HumanParameters = New WELTEZO.Capra.ParameterGroup()

            Dim i As Integer
            For i = 0 To Undo2VulnerabilityItem.MetaData.HumanParameters.Parameters.Count - 1

                ' Values are copied by index, so ParmCalVal must have at least as many entries as
                ' the group that Change_method creates.
                Undo2VulnerabilityItem.MetaData.HumanParameters.Parameters(i).Value = FunUnd.Humana.ParmCalVal(i)

            Next

        End If

        Undo2VulnerabilityItem.MetaData.PhysicalParameters.Method = FunUnd.Fisica.Metodo

        If FunUnd.Fisica.Metodo <> WELTEZO.Capra.TipoMetodoVul.By_points Then

            Undo2VulnerabilityItem.MetaData.PhysicalParameters = Change_method(FunUnd.Fisica.Metodo)

            If Undo2VulnerabilityItem.MetaData.PhysicalParameters Is Nothing Then Undo2VulnerabilityItem.MetaData.PhysicalParameters = New WELTEZO.Capra.ParameterGroup()
            Dim i As Integer
            For i = 0 To Undo2VulnerabilityItem.MetaData.PhysicalParameters.Parameters.Count - 1
                Undo2VulnerabilityItem.MetaData.PhysicalParameters.Parameters(i).Value = FunUnd.Fisica.ParmCalVal(i)

            Next
        End If


    End Function

    ''' <summary>
    ''' Converts an item back into an undo entry that stores the given error and change summary,
    ''' copying both curves' points and parameter names, descriptions and values.
    ''' </summary>
    Private Function VulnerabilityItem2Undo(ByVal FunVul As WELTEZO.Capra.VulnerabilityItem, ByVal ConError As String, ByVal StrCambios As String) As TipUndo

        VulnerabilityItem2Undo = New TipUndo

        VulnerabilityItem2Undo.ResCambio = StrCambios
        VulnerabilityItem2Undo.ConError = ConError

        '**************************************************************************************

        VulnerabilityItem2Undo.Nombre = FunVul.FileName
        VulnerabilityItem2Undo.TipoInt = FunVul.MetaData.IntensityType
        VulnerabilityItem2Undo.TipoUnd = FunVul.MetaData.IntensityUnits
        ' Missing groups and curves are replaced with empty ones, which makes the counts and loops
        ' below work on empty data.
        If FunVul.MetaData.PhysicalParameters Is Nothing Then FunVul.MetaData.PhysicalParameters = New WELTEZO.Capra.ParameterGroup
        If FunVul.MetaData.HumanParameters Is Nothing Then FunVul.MetaData.HumanParameters = New WELTEZO.Capra.ParameterGroup

        If FunVul.FVFisica Is Nothing Then FunVul.FVFisica = New WELTEZO.Capra.FuncionDeVulnerabilidad
        If FunVul.FVHumana Is Nothing Then FunVul.FVHumana = New WELTEZO.Capra.FuncionDeVulnerabilidad
        If FunVul.FVFisica.NumPuntos > 0 And FunVul.FVHumana.NumPuntos > 0 Then

            ' With both curves present the spacing is the sum of both last intensities divided by
            ' the sum of both point counts; two 10-point curves ending at 2.0 give 4/20 = 0.2.
            VulnerabilityItem2Undo.TipoDelta = CSng((FunVul.FVFisica.Intensity(FunVul.FVFisica.NumPuntos) + FunVul.FVHumana.Intensity(FunVul.FVHumana.NumPuntos)) / _
                                               (FunVul.FVHumana.NumPuntos + FunVul.FVFisica.NumPuntos))

        ElseIf FunVul.FVFisica.NumPuntos = 0 Then  'Se dividen las coordenadas de los puntos de intensidad por el número de intervalos
            ' With no physical points, the spacing is the human curve's last intensity divided by
            ' its point count.
            VulnerabilityItem2Undo.TipoDelta = CSng(FunVul.FVHumana.Intensity(FunVul.FVHumana.NumPuntos) / FunVul.FVHumana.NumPuntos)

        ElseIf FunVul.FVHumana.NumPuntos = 0 Then  'Se dividen las coordenadas de los puntos de intensidad por el número de intervalos
            VulnerabilityItem2Undo.TipoDelta = CSng(FunVul.FVFisica.Intensity(FunVul.FVFisica.NumPuntos) / FunVul.FVFisica.NumPuntos)

        End If

        'Función física
        VulnerabilityItem2Undo.Fisica.TotPun = FunVul.FVFisica.NumPuntos
        ' The method is taken from the parameter group, so it must have been set on the group
        ' before this call.
        VulnerabilityItem2Undo.Fisica.Metodo = FunVul.MetaData.PhysicalParameters.Method


        'Parámetros de cálculo matemáticos 
        ReDim VulnerabilityItem2Undo.Fisica.ParmCalNom(1, FunVul.MetaData.PhysicalParameters.Parameters.Count - 1), _
              VulnerabilityItem2Undo.Fisica.ParmCalVal(FunVul.MetaData.PhysicalParameters.Parameters.Count - 1)
        ' ParmCalNom row 0 holds the parameter names and row 1 their descriptions, one column per
        ' parameter, in the same order as ParmCalVal.
        Dim i As Integer
        For i = 0 To FunVul.MetaData.PhysicalParameters.Parameters.Count - 1
            VulnerabilityItem2Undo.Fisica.ParmCalNom(0, i) = FunVul.MetaData.PhysicalParameters.Parameters(i).Name
            VulnerabilityItem2Undo.Fisica.ParmCalNom(1, i) = FunVul.MetaData.PhysicalParameters.Parameters(i).Description
            VulnerabilityItem2Undo.Fisica.ParmCalVal(i) = FunVul.MetaData.PhysicalParameters.Parameters(i).Value
        Next

        'Puntos de la curva
        ReDim VulnerabilityItem2Undo.Fisica.PuntInt(0 To FunVul.FVFisica.NumPuntos), _
              VulnerabilityItem2Undo.Fisica.PuntMDR(0 To FunVul.FVFisica.NumPuntos), _
              VulnerabilityItem2Undo.Fisica.PuntSTD(0 To FunVul.FVFisica.NumPuntos)
        ' Curves hold NumPuntos + 1 points, indexes 0 to NumPuntos, matching the ReDim bounds
        ' above.
        For i = 0 To FunVul.FVFisica.NumPuntos
            VulnerabilityItem2Undo.Fisica.PuntInt(i) = FunVul.FVFisica.Intensity(i)
            VulnerabilityItem2Undo.Fisica.PuntMDR(i) = FunVul.FVFisica.MDR(i)
            VulnerabilityItem2Undo.Fisica.PuntSTD(i) = FunVul.FVFisica.StdDev(i)
        Next

        '**************************************************************************************

        'Función humana
        VulnerabilityItem2Undo.Humana.TotPun = FunVul.FVHumana.NumPuntos
        ' The human curve is stored with the same layout as the physical one.
        VulnerabilityItem2Undo.Humana.Metodo = FunVul.MetaData.HumanParameters.Method

        'Parámetros de cálculo matemáticos 
        ReDim VulnerabilityItem2Undo.Humana.ParmCalNom(1, FunVul.MetaData.HumanParameters.Parameters.Count - 1), _
              VulnerabilityItem2Undo.Humana.ParmCalVal(FunVul.MetaData.HumanParameters.Parameters.Count - 1)
        For i = 0 To FunVul.MetaData.HumanParameters.Parameters.Count - 1
            VulnerabilityItem2Undo.Humana.ParmCalNom(0, i) = FunVul.MetaData.HumanParameters.Parameters(i).Name
            VulnerabilityItem2Undo.Humana.ParmCalNom(1, i) = FunVul.MetaData.HumanParameters.Parameters(i).Description
            VulnerabilityItem2Undo.Humana.ParmCalVal(i) = FunVul.MetaData.HumanParameters.Parameters(i).Value
        Next

        'Puntos de la curva
        ReDim VulnerabilityItem2Undo.Humana.PuntInt(0 To FunVul.FVHumana.NumPuntos), _
              VulnerabilityItem2Undo.Humana.PuntMDR(0 To FunVul.FVHumana.NumPuntos), _
              VulnerabilityItem2Undo.Humana.PuntSTD(0 To FunVul.FVHumana.NumPuntos)
        ' The same inclusive bound applies, so the human arrays also hold NumPuntos + 1 points.
        For i = 0 To FunVul.FVHumana.NumPuntos
            VulnerabilityItem2Undo.Humana.PuntInt(i) = FunVul.FVHumana.Intensity(i)
            VulnerabilityItem2Undo.Humana.PuntMDR(i) = FunVul.FVHumana.MDR(i)
            VulnerabilityItem2Undo.Humana.PuntSTD(i) = FunVul.FVHumana.StdDev(i)
        Next

        Return VulnerabilityItem2Undo


    End Function
#End Region
End Class
