' Loads the current undo entry (ArrUndos at PosUndos) into the editing controls and plots its MDR
' and StdDev curves in the ZedGraph control, and resamples a vulnerability item's human and
' physical curves onto a shared intensity grid. DibujarFuncion sets ActualControles while it fills
' the controls, and the change handlers return early while it is set, so only user edits enable
' btAplicarFun. The physical/human radio buttons decide which half of each entry is shown and
' edited. RecalcularFuncion records failures in the current entry's ConError, which DibujarFuncion
' then shows in the status bar.
Imports System.Drawing.Drawing2D
Imports System.Math
Imports CAPRAVul
Imports WELTEZO.Capra
Imports TutorCLASS
Imports ZedGraph

Imports VB = Microsoft.VisualBasic

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "PROPIEDADES"
#End Region

    Public Sub DibujarFuncion()
        Dim FI As FunVulner
        Dim CurLin As ZedGraph.LineItem
        Dim TSim As ZedGraph.SymbolType
        Dim Cont As Integer
        Dim n As String

        ' The wait cursor and DoEvents let the status message paint before the slow redraw starts.
        Me.Cursor = Cursors.WaitCursor
        tsslMensaje.Text = My.Resources.MultIdioma.String59
        Application.DoEvents()

        zgcGrafica.SuspendLayout()
        ' Every curve is removed so the pane starts empty; each call rebuilds the full plot.
        While zgcGrafica.GraphPane.CurveList.Count > 0
            zgcGrafica.GraphPane.CurveList.RemoveAt(0)
        End While

        ' A negative PosUndos means there is no current entry, so the empty background panel
        ' replaces the graph.
        If PosUndos < 0 Or ArrUndos.Length < 0 Then
            zgcGrafica.Visible = False
            pnFondoGraf.Visible = Not zgcGrafica.Visible
            Me.Cursor = Cursors.Default : Exit Sub
        End If
        ' While ActualControles is True, CambioPARAMETROS and dgvPuntosMan_CellValueChanged return
        ' early, so these assignments do not enable the apply button.
        ActualControles = True
        tbNomFunc.Text = NombreFILE(ArrUndos(PosUndos).Nombre)
        cbTipoInten.SelectedIndex = CInt(ArrUndos(PosUndos).TipoInt)
        cbUniInten.SelectedIndex = CInt(ArrUndos(PosUndos).TipoUnd)
        ' FI holds the physical or human half of the entry and supplies the parameter names and
        ' values in the loop below.
        If (rbVulnerFis.Checked = True) Then
            cbTipoCalc.SelectedIndex = CInt(ArrUndos(PosUndos).Fisica.Metodo)
            FI = ArrUndos(PosUndos).Fisica
            nudPuntosCal.Value = CDec(ArrUndos(PosUndos).Fisica.TotPun)
        Else
            cbTipoCalc.SelectedIndex = CInt(ArrUndos(PosUndos).Humana.Metodo)
            FI = ArrUndos(PosUndos).Humana
            nudPuntosCal.Value = CDec(ArrUndos(PosUndos).Humana.TotPun)
        End If
        ' Maximum intensity is the point count times TipoDelta, rounded to 5 decimals, e.g. 20
        ' points × 0.5 = 10; a NaN or infinite delta shows 0.
        If Single.IsInfinity(ArrUndos(PosUndos).TipoDelta) Or Single.IsNaN(ArrUndos(PosUndos).TipoDelta) Then
            tbMaxInten.Text = "0"
        Else
            tbMaxInten.Text = CStr(Round(CSng(nudPuntosCal.Value) * ArrUndos(PosUndos).TipoDelta, 5))
        End If

        pnConModi.SuspendLayout()
        ' The loop runs through TotParControl inclusive; an exception on any control is swallowed
        ' so the remaining controls are still filled.
        For Cont = 0 To TotParControl
            Try
                ' A tag is assigned only the first time, as NumVAL_ plus the control index.
                If (ArrConts(Cont).TextVal.Tag = "") Then
                    ArrConts(Cont).TextVal.Tag = "NumVAL_" & CStr(Cont)
                End If

                ' Row 0 of ParmCalNom is the label text and row 1 the tooltip; both are written
                ' only when the label differs.
                If (ArrConts(Cont).Etiqueta.Text <> FI.ParmCalNom(0, Cont)) Then
                    ArrConts(Cont).Etiqueta.Text = FI.ParmCalNom(0, Cont)
                    ttToolTIP.SetToolTip(ArrConts(Cont).Etiqueta, FI.ParmCalNom(1, Cont))
                End If

                If (ArrConts(Cont).TextVal.Value <> FI.ParmCalVal(Cont)) Then
                    ArrConts(Cont).TextVal.Value = CDec(FI.ParmCalVal(Cont))
                End If

            Catch ex As Exception
            End Try
        Next
        pnConModi.ResumeLayout()
        ActualControles = False

        ' The title is NomDirCorto of the entry name with 25 as its second argument, followed by
        ' the human or physical suffix resource.
        zgcGrafica.GraphPane.Title.Text = NomDirCorto(ArrUndos(PosUndos).Nombre, 25)
        If rbVulnerHum.Checked Then
            zgcGrafica.GraphPane.Title.Text = zgcGrafica.GraphPane.Title.Text + My.Resources.MultIdioma.String60
        Else
            zgcGrafica.GraphPane.Title.Text = zgcGrafica.GraphPane.Title.Text + My.Resources.MultIdioma.String61
        End If


        ' The X-axis unit text is built from the enum names as "Intensity(Unit)".
        n = System.Enum.GetName(GetType(TipoIntensidad), ArrUndos(PosUndos).TipoInt)

        n &= "(" & System.Enum.GetName(GetType(TipoUnidad), ArrUndos(PosUndos).TipoUnd) & ")"

        zgcGrafica.GraphPane.XAxis.Title.Text = My.Resources.MultIdioma.String62 & " [" & n & "]"
        If (rbVulnerFis.Checked = True) Then
            FI = ArrUndos(PosUndos).Fisica
        Else
            FI = ArrUndos(PosUndos).Humana
        End If
        ' Markers are drawn only for the Interval method; other methods show a plain line.
        If FI.Metodo = TipoMetodoVul.Interval Then
            TSim = ZedGraph.SymbolType.Circle
        Else
            TSim = ZedGraph.SymbolType.None
        End If

        ' The current entry's curves are added first: MDR in blue, StdDev in red, both 3 wide.
        CurLin = zgcGrafica.GraphPane.AddCurve("MDR", FI.PuntInt, FI.PuntMDR, Color.Blue, TSim)
        CurLin.Line.Width = 3.0F
        CurLin = zgcGrafica.GraphPane.AddCurve("StdDev", FI.PuntInt, FI.PuntSTD, Color.Red, TSim)
        CurLin.Line.Width = 3.0F

        ' Ghost curves show every other undo entry in dark grey, numbered from 1, so entry index 2
        ' becomes "MDR-3" and "StdDev-3"; StdDev is dotted.
        If cbFantasma.Checked Then
            For Cont = ArrUndos.Length - 1 To 0 Step -1
                If rbVulnerFis.Checked Then
                    FI = ArrUndos(Cont).Fisica
                Else
                    FI = ArrUndos(Cont).Humana
                End If
                If Not (Cont = PosUndos) Then
                    CurLin = zgcGrafica.GraphPane.AddCurve("MDR-" & CStr(Cont + 1), FI.PuntInt, FI.PuntMDR, Color.DarkGray, ZedGraph.SymbolType.None)
                    CurLin.Line.Width = 2.0F

                    CurLin = zgcGrafica.GraphPane.AddCurve("StdDev-" & CStr(Cont + 1), FI.PuntInt, FI.PuntSTD, Color.DarkGray, ZedGraph.SymbolType.None)
                    CurLin.Line.Width = 2.0F
                    CurLin.Line.Style = DashStyle.Dot
                End If
            Next
        End If

        ' Each other function with SelVisual set is overlaid in dark green; CurvaEdit is skipped
        ' because its curve is the one already drawn.
        For Cont = 0 To FunVuls.Length - 1
            If FunVuls(Cont).SelVisual And Cont <> CurvaEdit Then
                If rbVulnerFis.Checked Then
                    CurLin = zgcGrafica.GraphPane.AddCurve("MDR-Fun" & CStr(Cont + 1), FunVuls(Cont).Funcion.FVFisica.Intensity, FunVuls(Cont).Funcion.FVFisica.MDR, Color.DarkGreen, ZedGraph.SymbolType.None)
                    CurLin.Line.Width = 2.0F
                    CurLin = zgcGrafica.GraphPane.AddCurve("StdDev-Fun" & CStr(Cont + 1), FunVuls(Cont).Funcion.FVFisica.Intensity, FunVuls(Cont).Funcion.FVFisica.StdDev, Color.DarkGreen, ZedGraph.SymbolType.None)
                    CurLin.Line.Width = 2.0F
                    CurLin.Line.Style = DashStyle.Dot
                Else
                    CurLin = zgcGrafica.GraphPane.AddCurve("MDR-Fun" & CStr(Cont + 1), FunVuls(Cont).Funcion.FVHumana.Intensity, FunVuls(Cont).Funcion.FVHumana.MDR, Color.DarkGreen, ZedGraph.SymbolType.None)
                    CurLin.Line.Width = 2.0F
                    CurLin = zgcGrafica.GraphPane.AddCurve("StdDev-Fun" & CStr(Cont + 1), FunVuls(Cont).Funcion.FVHumana.Intensity, FunVuls(Cont).Funcion.FVHumana.StdDev, Color.DarkGreen, ZedGraph.SymbolType.None)
                    CurLin.Line.Width = 2.0F
                    CurLin.Line.Style = DashStyle.Dot
                End If
            End If
        Next
        zgcGrafica.ResumeLayout()
        ' RestoreScale re-fits the axes to all curves just added.
        zgcGrafica.RestoreScale(zgcGrafica.GraphPane)
        zgcGrafica.Refresh()
        zgcGrafica.Visible = True
        pnFondoGraf.Visible = Not zgcGrafica.Visible
        ' Without an error the status shows the entry's 1-based position and the total number of
        ' entries; otherwise it shows the ConError text.
        If ArrUndos(PosUndos).ConError = "" Then
            tsslMensaje.Text = My.Resources.MultIdioma.String63 & " [" & CStr(PosUndos + 1) & My.Resources.MultIdioma.String44 & CStr(ArrUndos.Length) & "]"
        Else
            tsslMensaje.Text = ArrUndos(PosUndos).ConError
        End If
        Me.Cursor = Cursors.Default
        pbCurva.Cursor = Cursors.Hand
        zgcGrafica.Cursor = Cursors.Cross
    End Sub


    ''' <summary>
    ''' Both radio buttons share this handler; CheckedChanged fires on the button being cleared as
    ''' well, so only the newly checked sender rebuilds the controls, once per switch, and only
    ''' after SisLOAD is set.
    ''' </summary>
    Private Sub rbVulnerFis_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbVulnerFis.CheckedChanged, rbVulnerHum.CheckedChanged
        If SisLOAD = False Then Exit Sub

        If CBool(sender.Checked) Then
            CrearControlesEdicion()
        End If
    End Sub


    ''' <summary>
    ''' Any parameter change enables btAplicarFun unless DibujarFuncion is filling the controls.
    ''' </summary>
    Private Sub CambioPARAMETROS(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMaxInten.TextChanged, cbUniInten.SelectedIndexChanged, cbTipoInten.SelectedIndexChanged, nudPuntosCal.KeyUp, nudPuntosCal.ValueChanged, cbTipoCalc.SelectedIndexChanged, tbNomFunc.TextChanged
        If ActualControles Then Exit Sub

        btAplicarFun.Enabled = True

    End Sub

    ''' <summary>
    ''' Index 0 is human and 1 physical in all three local arrays; CurCH picks the base curve whose
    ''' intensity grid both groups end up sharing. Parameters and curves are written back through
    ''' ByRef, and the result is True even when a recalculation fails, the failure going only into
    ''' ConError.
    ''' </summary>
    Private Function RecalcularFuncion(ByRef Funcion As VulnerabilityItem, ByVal BaseFisica As Boolean) As Boolean
        Dim FI As FunVulner
        Dim Cont, CurCH, PosChan As Integer
        Dim ParmsMET As ParameterGroup() = New ParameterGroup(1) {}
        Dim FuncV As FuncionDeVulnerabilidad() = New FuncionDeVulnerabilidad(1) {}
        Dim NomGru As String() = New String(1) {}

        If BaseFisica Then
            CurCH = 1
        Else
            CurCH = 0
        End If

        ParmsMET(0) = Funcion.MetaData.HumanParameters
        ParmsMET(1) = Funcion.MetaData.PhysicalParameters

        FuncV(0) = Funcion.FVHumana
        FuncV(1) = Funcion.FVFisica

        NomGru(0) = My.Resources.MultIdioma.String60
        NomGru(1) = My.Resources.MultIdioma.String61

        For Cont = 0 To 1
            ' An interval, manual-points or empirical curve is resampled at each intensity of the base curve
            ' through ReajustaCurva. When Cont equals CurCH, the base curve is resampled onto its own
            ' grid.
            If ParmsMET(Cont).Method = TipoMetodoVul.Interval Or ParmsMET(Cont).Method = TipoMetodoVul.By_points Or ParmsMET(Cont).Method = TipoMetodoVul.Datos_empiricos Then
                ' ReDim takes an upper bound, so each array holds NumPuntos + 1 points, indices 0
                ' to NumPuntos.
                ReDim FI.PuntInt(FuncV(CurCH).NumPuntos)
                ReDim FI.PuntMDR(FuncV(CurCH).NumPuntos)
                ReDim FI.PuntSTD(FuncV(CurCH).NumPuntos)

                For PosChan = 0 To FuncV(CurCH).NumPuntos
                    FI.PuntInt(PosChan) = FuncV(CurCH).Intensity(PosChan)
                    FI.PuntMDR(PosChan) = ReajustaCurva(FuncV(Cont).Intensity, FuncV(Cont).MDR, FuncV(CurCH).Intensity(PosChan))
                    FI.PuntSTD(PosChan) = ReajustaCurva(FuncV(Cont).Intensity, FuncV(Cont).StdDev, FuncV(CurCH).Intensity(PosChan))
                Next

                ' Llena refills the group with the base grid and the resampled values.
                FuncV(Cont).Llena(FuncV(CurCH).NumPuntos, FI.PuntInt, FI.PuntMDR, FI.PuntSTD)
            Else
                ' Formula methods are recomputed from parameters: with Xmax 10 and NumPuntos 20,
                ' DeltaInt is 0.5.
                CalcVul.DeltaInt = FuncV(CurCH).Xmax / FuncV(CurCH).NumPuntos
                CalcVul.NoPoints = FuncV(CurCH).NumPuntos
                ' The base intensities are passed for all three series so FuncV(Cont) takes the
                ' base grid before Change_parameters fills it from the parameters.
                FuncV(Cont).Llena(FuncV(CurCH).NumPuntos, FuncV(CurCH).Intensity, FuncV(CurCH).Intensity, FuncV(CurCH).Intensity)
                Try
                    ' LastError is cleared so the generic String64 message is used only when the
                    ' library sets none.
                    CalcVul.LastError = ""
                    FuncV(Cont) = CalcVul.Change_parameters(ParmsMET(Cont), FuncV(Cont))
                Catch ex As Exception
                    If CalcVul.LastError = "" Then CalcVul.LastError = My.Resources.MultIdioma.String64
                    ' Each failure appends "; Error", the group name and the message, so human and
                    ' physical errors can both appear.
                    ArrUndos(PosUndos).ConError &= "; Error" & NomGru(Cont) & " " & CalcVul.LastError
                End Try
            End If
        Next
        Funcion.MetaData.HumanParameters = ParmsMET(0)
        Funcion.MetaData.PhysicalParameters = ParmsMET(1)

        Funcion.FVHumana = FuncV(0)
        Funcion.FVFisica = FuncV(1)

        Return True
    End Function

    Private Sub dgvPuntosMan_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPuntosMan.CellClick
        ' Column index -1 is the row header and 0 the read-only ID beside it (Mono raises no CellClick
        ' for the header). Clicking either selects that row for point editing.
        If (e.ColumnIndex <= 0 And e.RowIndex >= 0) Then
            btPunEditMDR.Enabled = True
            btPunEditSTD.Enabled = btPunEditMDR.Enabled
            ' FilaSEL keeps the clicked row for the MDR and StdDev point-edit buttons.
            FilaSEL = e.RowIndex
        End If
    End Sub

    Private Sub dgvPuntosMan_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPuntosMan.CellValueChanged
        ' Writing the cell Value raises CellValueChanged again; the static flag stops that nested
        ' call from reprocessing.
        Static bProcesando As Boolean = False

        If ActualControles = True Then Exit Sub
        If SisLOAD = False Then Exit Sub
        If bProcesando Then Exit Sub

        bProcesando = True
        ' The edited cell is rewritten with the ValNum result of its text, then the apply button
        ' is enabled.
        dgvPuntosMan.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ValNum(CStr(dgvPuntosMan.Rows(e.RowIndex).Cells(e.ColumnIndex).Value))
        btAplicarFun.Enabled = True

        bProcesando = False
    End Sub

End Class
