Imports System.Reflection
Imports System.Windows.Forms
Imports EditFunVul
Imports WELTEZO.Capra
Imports CAPRAVul

' Editing jobs of the running program: apply, parameters, manual points, undo/redo, keep, delete, ghost, compare, legend, chart copy.
<Collection("Programa")>
Public Class EdicionTests
    ''' <summary>
    ''' Read once for the whole class; every test drives this same main form.
    ''' </summary>
    Private Shared ReadOnly P As frmPrincipal = Programa.Principal

    ' A function as an opened file holds it: both curves computed by CalcVul, 10 points up to 1 g of PGA.
    Private Shared Function Funcion(Nombre As String, Optional Metodo As TipoMetodoVul = TipoMetodoVul.Vulnerability_1) As VulnerabilityItem
        Dim F As New VulnerabilityItem With {.FileName = Nombre, .Description = "Prueba " & Nombre}
        F.HazardType = WELTEZO.HazardGrid.TipoAmenaza.Sismo
        F.MetaData.IntensityType = TipoIntensidad.Peak_ground_acceleration_PGA
        F.MetaData.IntensityUnits = TipoUnidad.Acceleration_of_Gravity
        F.MetaData.Creator = "Autor"
        ' NoPoints and DeltaInt are shared CalcVul settings that MDRSegunCajas also changes, so
        ' they are set again before every Change_parameters call here.
        CalcVul.NoPoints = 10 : CalcVul.DeltaInt = 0.1
        ' Only the physical parameters follow Metodo; the human ones are those of Vulnerability_1
        ' in every case.
        F.MetaData.PhysicalParameters = CalcVul.Change_method(Metodo)
        F.MetaData.HumanParameters = CalcVul.Change_method(TipoMetodoVul.Vulnerability_1)
        ' Change_parameters computes each curve from its parameters, and the result replaces
        ' FVFisica and FVHumana.
        F.FVFisica = CalcVul.Change_parameters(F.MetaData.PhysicalParameters, F.FVFisica)
        F.FVHumana = CalcVul.Change_parameters(F.MetaData.HumanParameters, F.FVHumana)
        Return F
    End Function

    ' A library of these functions, appended as frmNuevo/frmAbrir do, with the first one opened for editing through btOkCurva.
    Private Shared Sub Editar(ParamArray Funciones() As VulnerabilityItem)
        Programa.Ui(Sub()
                        ' CurvaEdit is reset first so btOkCurva starts an edit from no curve in
                        ' edit.
                        modPrinc.CurvaEdit = -1
                        modPrinc.TimoAmenaza = WELTEZO.HazardGrid.TipoAmenaza.Sismo
                        ' Each function becomes a FunVUL with Origen Virgen and two previews sized
                        ' to pbCurva.
                        modPrinc.FunVuls = Funciones.Select(Function(F) New modPrinc.FunVUL With {.Funcion = F, .Origen = ORIGEN.Virgen,
                            .VistaPrevia = {VistaPreviaVuls(F, True, P.pbCurva.Width, P.pbCurva.Height), VistaPreviaVuls(F, False, P.pbCurva.Width, P.pbCurva.Height)}}).ToArray()
                        modPrinc.IndCurva = 0
                        P.xpParametros.Expand()
                        ' btOkCurva opens the function at IndCurva 0; afterwards the chart is
                        ' shown and the history holds one step.
                        Programa.Clic(P.btOkCurva)
                        ' Physical view and ghost off give every test the same start.
                        P.rbVulnerFis.Checked = True
                        P.cbFantasma.Checked = False
                    End Sub)
    End Sub

    ' Runs Accion on the UI thread answering each message box with Respuesta; gives back the texts shown.
    Private Shared Function ConMensajes(Accion As Action, Optional Respuesta As DialogResult = DialogResult.Yes) As List(Of String)
        Dim Textos As New List(Of String)
        ' Responder reads the text of each visible Mono MessageBoxForm from its private
        ' msgbox_text field and sets DialogResult, which closes the modal box.
        Dim Responder As EventHandler = Sub(o, e)
                                            For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToList()
                                                Textos.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                                f.DialogResult = Respuesta
                                            Next
                                        End Sub
        Programa.Ui(Sub()
                        ' The timer is made on the UI thread so its ticks run inside the modal
                        ' loop of a box Accion has opened, while Accion itself is blocked.
                        Dim t As New Timer() With {.Interval = 100}
                        AddHandler t.Tick, Responder
                        t.Start()
                        Accion()
                        t.Stop()
                    End Sub)
        ' An empty list means Accion showed no message box.
        Return Textos
    End Function

    ' Raises a protected On<Event> of a control, as the user's mouse or keyboard does.
    Private Shared Sub Evento(c As Object, Nombre As String, Args As EventArgs)
        ' GetMethod matches the exact type of Args, so OnKeyUp needs a KeyEventArgs and the mouse
        ' methods a MouseEventArgs; NonPublic reaches the protected On methods.
        c.GetType().GetMethod(Nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, {Args.GetType()}, Nothing).Invoke(c, {Args})
    End Sub

    Private Shared Function Raton(Boton As MouseButtons, Optional X As Integer = 1, Optional Y As Integer = 1) As MouseEventArgs
        ' One click with no wheel delta; the default point 1,1 lies inside the control.
        Return New MouseEventArgs(Boton, 1, X, Y, 0)
    End Function

    Private Shared Function Campo(Of T)(Nombre As String) As T
        Return CType(GetType(frmPrincipal).GetField(Nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(P), T)
    End Function

    Private Shared Function Historia() As Integer
        ' ArrUndos is the history array: one entry after Editar, and one more for each applied
        ' step.
        Return Programa.Ui(Function() Campo(Of Array)("ArrUndos").Length)
    End Function

    ' The Y values (or X with Xs) of a curve on the chart.
    Private Shared Function Curva(Nombre As String, Optional Xs As Boolean = False) As Double()
        Return Programa.Ui(Function()
                               ' CurveList is looked up by curve label, such as MDR, StdDev or the
                               ' ghost and compare names.
                               Dim c = P.zgcGrafica.GraphPane.CurveList(Nombre)
                               Return Enumerable.Range(0, c.Points.Count).Select(Function(i) If(Xs, c.Points(i).X, c.Points(i).Y)).ToArray()
                           End Function)
    End Function

    Private Shared Function Caja(i As Integer) As NumericUpDown
        Return CType(P.pnConModi.Controls("NumVAL_" & i), NumericUpDown)
    End Function

    ' The MDR that CalcVul gives on the chart's grid for the method and parameter values the boxes show.
    Private Shared Function MDRSegunCajas() As Double()
        Return Programa.Ui(Function()
                               ' The combo index is taken as the TipoMetodoVul value, as the tests
                               ' set it.
                               Dim pg = CalcVul.Change_method(CType(P.cbTipoCalc.SelectedIndex, TipoMetodoVul))
                               For i = 0 To pg.Parameters.Count - 1
                                   ' The box values replace the method's defaults, so the expected
                                   ' curve follows what the user entered.
                                   pg.Parameters(i).Value = CDbl(Caja(i).Value)
                               Next
                               ' The step is the maximum over the point count: with a maximum of 2
                               ' and 20 points, DeltaInt is 0.1.
                               CalcVul.NoPoints = CInt(P.nudPuntosCal.Value) : CalcVul.DeltaInt = Val(P.tbMaxInten.Text) / P.nudPuntosCal.Value
                               ' Nothing as the old curve gives a fresh curve, independent of the
                               ' chart, to compare with it.
                               Return CalcVul.Change_parameters(pg, Nothing).MDR
                           End Function)
    End Function

    Private Shared Sub Iguales(Esperado() As Double, Real() As Double, Optional Digitos As Integer = 4)
        Assert.Equal(Esperado.Length, Real.Length)
        For i = 0 To Esperado.Length - 1
            ' Each value is compared to Digitos decimal places, 4 by default.
            Assert.Equal(Esperado(i), Real(i), Digitos)
        Next
    End Sub

    <Fact>
    Public Sub Apply_Recomputes_Method_Points_Maximum_And_Name_Through_CalcVul()
        Editar(Funcion("Original"))
        Programa.Ui(Sub()
                        Assert.True(P.zgcGrafica.Visible)
                        P.cbTipoCalc.SelectedIndex = TipoMetodoVul.Vulnerability_2
                        P.nudPuntosCal.Value = 20
                        P.tbMaxInten.Text = "2"
                        P.tbNomFunc.Text = "Renombrada"
                        Assert.True(P.btAplicarFun.Enabled)
                        Programa.Clic(P.btAplicarFun)
                    End Sub)
        ' Two steps: the opened function plus this Apply.
        Assert.Equal(2, Historia())
        ' The last intensity equals the new maximum, 2.
        Assert.Equal(2.0, Curva("MDR", True).Last(), 6)
        Iguales(MDRSegunCajas(), Curva("MDR"))
        Programa.Ui(Sub()
                        ' The boxes are rebuilt for the new method; four are visible here.
                        Assert.Equal(4, P.pnConModi.Controls.OfType(Of NumericUpDown)().Count(Function(c) c.Visible))
                        Assert.StartsWith("Renombrada", P.zgcGrafica.GraphPane.Title.Text)
                        ' Apply is disabled again once its changes are applied, while Undo and
                        ' Keep become available.
                        Assert.False(P.btAplicarFun.Enabled)
                        Assert.True(P.btUndo.Enabled And P.btGuardarFun.Enabled)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Parameter_Box_With_Enter_And_Bar_With_Mouse_Each_Add_A_Step()
        Editar(Funcion("Cajas"))
        Programa.Ui(Sub()
                        Caja(0).Value = 0.8D
                        ' The box change alone adds no step; the Enter key-up applies it.
                        Evento(Caja(0), "OnKeyUp", New KeyEventArgs(Keys.Enter))
                    End Sub)
        Assert.Equal(2, Historia())
        Iguales(MDRSegunCajas(), Curva("MDR"))
        Programa.Ui(Sub()
                        Dim Barra = CType(P.pnConModi.Controls("TraVAL_1"), TrackBar)
                        Barra.Value = 50
                        ' The expected 5.05 is the middle of 0.1 to 10, so the bar at 50 moves box
                        ' 1 halfway across its range.
                        Assert.Equal(0.1 + (10 - 0.1) / 2, CDbl(Caja(1).Value), 3)
                        ' Moving the bar updates the box; the step is added on mouse-up.
                        Evento(Barra, "OnMouseUp", Raton(MouseButtons.Left))
                    End Sub)
        Assert.Equal(3, Historia())
        Iguales(MDRSegunCajas(), Curva("MDR"))
    End Sub

    <Fact>
    Public Sub Unit_Change_Converts_Intensities_And_Type_Change_Is_Refused_With_A_Warning()
        Editar(Funcion("Unidades"))
        Dim Antes = Curva("MDR")
        Programa.Ui(Sub() P.cbUniInten.SelectedIndex = TipoUnidad.Gal)
        Assert.Empty(ConMensajes(Sub() Programa.Clic(P.btAplicarFun)))
        ' At the last point, 1 g of the original scale becomes 981 gal, while the MDR values stay
        ' as they were.
        Assert.Equal(981.0, Curva("MDR", True).Last(), 3)
        Iguales(Antes, Curva("MDR"))
        Assert.Equal(TipoUnidad.Gal, Programa.Ui(Function() CType(P.cbUniInten.SelectedIndex, TipoUnidad)))
        ' A change of intensity type is refused: one message with String73 appears, is answered
        ' OK, and the combo goes back to PGA.
        Programa.Ui(Sub() P.cbTipoInten.SelectedIndex = TipoIntensidad.Peak_ground_velocity_PGV)
        Dim Mensajes = ConMensajes(Sub() Programa.Clic(P.btAplicarFun), DialogResult.OK)
        Assert.Equal(1, Mensajes.Count)
        Assert.Contains(EditFunVul.My.Resources.MultIdioma.String73.Trim(), Mensajes(0))
        Assert.Equal(TipoIntensidad.Peak_ground_acceleration_PGA, Programa.Ui(Function() CType(P.cbTipoInten.SelectedIndex, TipoIntensidad)))
    End Sub

    <Fact>
    Public Sub Apply_With_Bad_Fields_Lists_Every_Error_And_Adds_No_Step()
        Editar(Funcion("Errores"))
        Programa.Ui(Sub()
                        ' Index 0 of the method and a maximum of 0 give two invalid fields at
                        ' once.
                        P.cbTipoCalc.SelectedIndex = 0
                        P.tbMaxInten.Text = "0"
                    End Sub)
        Dim Mensajes = ConMensajes(Sub() Programa.Clic(P.btAplicarFun), DialogResult.OK)
        Assert.Equal(1, Mensajes.Count)
        ' The first words of String65 and String67 both appear in the one message, so the errors
        ' are listed together.
        Assert.Contains(EditFunVul.My.Resources.MultIdioma.String65.Trim().Split(" "c)(0), Mensajes(0))
        Assert.Contains(EditFunVul.My.Resources.MultIdioma.String67.Trim().Split(" "c)(0), Mensajes(0))
        ' A refused Apply leaves the history at the opened function's step.
        Assert.Equal(1, Historia())
    End Sub
    ' Switches the edited physical curve to manual points (By_points) and applies.
    Private Shared Sub PorPuntos(Nombre As String)
        Editar(Funcion(Nombre))
        Programa.Ui(Sub()
                        P.cbTipoCalc.SelectedIndex = TipoMetodoVul.By_points
                        Programa.Clic(P.btAplicarFun)
                        Assert.True(P.dgvPuntosMan.Visible And P.btPegarPorPuntos.Visible And P.btAjustaBezier.Visible)
                        ' The grid has 11 rows, the same count the clipboard copy gives as lines.
                        Assert.Equal(11, P.dgvPuntosMan.RowCount)
                    End Sub)
    End Sub

    Private Shared Sub Enter(i As Integer, Valor As Decimal)
        Programa.Ui(Sub()
                        Caja(i).Value = Valor
                        ' The Enter key-up commits the box value as a step, as in the parameter
                        ' test.
                        Evento(Caja(i), "OnKeyUp", New KeyEventArgs(Keys.Enter))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Points_Grid_Edit_Is_Applied_To_The_Curve()
        PorPuntos("Rejilla")
        Dim Antes = Curva("MDR")
        Programa.Ui(Sub()
                        ' Column 2 of the grid holds the MDR, set here as text.
                        P.dgvPuntosMan.Rows(5).Cells(2).Value = "0.9"
                        Programa.Clic(P.btAplicarFun)
                    End Sub)
        ' The expected curve is the old one with only point 5 changed to 0.9.
        Antes(5) = 0.9
        Iguales(Antes, Curva("MDR"))
        ' Three steps: opened, switched to By_points, grid edit.
        Assert.Equal(3, Historia())
    End Sub

    <Fact>
    Public Sub Points_Copy_And_Paste_Through_The_Clipboard()
        PorPuntos("Portapapeles")
        Programa.Ui(Sub() Programa.Clic(P.btCopiarPorPuntos))
        Dim Lineas = Programa.Ui(Function() Clipboard.GetText()).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(11, Lineas.Length)
        ' Column 1 of the copied text is the MDR and column 2 the StdDev, as the paste below
        ' shows.
        Assert.Equal(Curva("MDR")(4), ValNum(Lineas(4).Split(CChar(vbTab))(1)), 6)
        Lineas(4) = Lineas(4).Split(CChar(vbTab))(0) & vbTab & "0.5" & vbTab & "0.1"
        Programa.Ui(Sub() Clipboard.SetText(String.Join(vbCrLf, Lineas)))
        ' Pasting asks once, and ConMensajes answers Yes by default.
        Assert.Single(ConMensajes(Sub() Programa.Clic(P.btPegarPorPuntos)))
        Assert.Equal(0.5, Curva("MDR")(4), 6)
        Assert.Equal(0.1, Curva("StdDev")(4), 6)
    End Sub

    <Fact>
    Public Sub Point_Picked_On_The_Chart_Goes_To_The_Selected_Row_Until_Cancelled()
        PorPuntos("Raton")
        Programa.Ui(Sub()
                        ' Down, up and click on the first cell of row 4 select that row as the
                        ' mouse does, which enables btPunEditMDR.
                        Dim Celda = P.dgvPuntosMan.GetCellDisplayRectangle(0, 4, False)
                        For Each Metodo In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
                            Evento(P.dgvPuntosMan, Metodo, Raton(MouseButtons.Left, Celda.X + 5, Celda.Y + 5))
                        Next
                        Assert.True(P.btPunEditMDR.Enabled)
                    End Sub)
        Dim Paso = 0
        ' The first callback clicks the chart; the second cancels with a right click and ends the
        ' wait.
        Programa.ConVentana(Of frmPrincipal)(Sub() Programa.Clic(P.btPunEditMDR),
            Function(f)
                Paso += 1
                Dim R = P.zgcGrafica.GraphPane.Chart.Rect
                Dim Eje = P.zgcGrafica.GraphPane.YAxis.Scale
                ' The Y pixel of MDR 0.25 rises from the chart's bottom in proportion to the axis:
                ' with an axis from 0 to 1 and a 200-pixel chart it is 50 pixels above the bottom.
                ' X is the chart's middle.
                If Paso = 1 Then Evento(P.zgcGrafica, "OnMouseUp", Raton(MouseButtons.Left, CInt(R.Left + R.Width / 2), CInt(R.Bottom - (0.25 - Eje.Min) / (Eje.Max - Eje.Min) * R.Height)))
                If Paso = 2 Then Evento(P.zgcGrafica, "OnMouseUp", Raton(MouseButtons.Right))
                Return Paso = 2
            End Function)
        ' A range rather than 0.25 absorbs rounding to whole pixels.
        Assert.InRange(Curva("MDR")(4), 0.23, 0.27)
        Assert.Equal(3, Historia())
        ' String57 is the status after the pick is cancelled.
        Assert.Equal(EditFunVul.My.Resources.MultIdioma.String57, Programa.Ui(Function() P.tsslMensaje.Text))
    End Sub

    <Fact>
    Public Sub Bezier_Smooths_A_Spike()
        PorPuntos("Bezier")
        Programa.Ui(Sub()
                        ' A single point raised to 1 gives Bezier a spike to smooth.
                        P.dgvPuntosMan.Rows(5).Cells(2).Value = "1"
                        Programa.Clic(P.btAplicarFun)
                    End Sub)
        Assert.Equal(1.0, Curva("MDR")(5))
        Programa.Ui(Sub() Programa.Clic(P.btAjustaBezier))
        Assert.InRange(Curva("MDR")(5), 0.0, 0.9)
        ' Four steps: opened, By_points, spike, Bezier.
        Assert.Equal(4, Historia())
    End Sub

    <Fact>
    Public Sub Adjust_Sigma_Sets_StdDev_From_The_MDR()
        PorPuntos("Sigma")
        Assert.Single(ConMensajes(Sub() Programa.Clic(P.btAjusCur0)))
        ' Each StdDev is sqrt(0.2·m·(1−m)) of its MDR m; for m = 0.5 that is sqrt(0.05), about
        ' 0.224.
        Iguales(Curva("MDR").Select(Function(m) Math.Sqrt(0.2 * m * (1 - m))).ToArray(), Curva("StdDev"))
        Assert.Equal(3, Historia())
    End Sub

    <Fact>
    Public Sub A_Failed_Step_Keeps_Its_Error_Through_Sigma_And_Is_Not_Kept()
        Editar(Funcion("Fallo"))
        Programa.Ui(Sub()
                        P.cbTipoCalc.SelectedIndex = TipoMetodoVul.Vulnerability_2
                        Programa.Clic(P.btAplicarFun)
                    End Sub)
        ' Gamma0 set to 5 makes the step fail, and the status names the parameter.
        Enter(0, 5D)
        Assert.Contains("Gamma0", Programa.Ui(Function() P.tsslMensaje.Text))
        ' The status still shows the error after Sigma.
        ConMensajes(Sub() Programa.Clic(P.btAjusCur0))
        ' Keep does not store the failed edit: the library keeps its original method,
        ' Vulnerability_1.
        Programa.Ui(Sub() Programa.Clic(P.btGuardarFun))
        Assert.Contains("Gamma0", Programa.Ui(Function() P.tsslMensaje.Text))
        Assert.Equal(TipoMetodoVul.Vulnerability_1, modPrinc.FunVuls(0).Funcion.MetaData.PhysicalParameters.Method)
    End Sub

    <Fact>
    Public Sub Undo_And_Redo_Step_Once_And_Through_The_History_Menu()
        Editar(Funcion("Deshacer"))
        Dim Original = Curva("MDR")
        Enter(0, 0.8D)
        Dim Segundo = Curva("MDR")
        Enter(0, 0.2D)
        Dim Tercero = Curva("MDR")
        ' A left mouse-up on Undo goes back one step, and the box shows that step's value again.
        Programa.Ui(Sub() Evento(P.btUndo, "OnMouseUp", Raton(MouseButtons.Left)))
        Iguales(Segundo, Curva("MDR"))
        Assert.Equal(0.8D, Programa.Ui(Function() Caja(0).Value))
        Programa.Ui(Sub() Evento(P.btRedo, "OnMouseUp", Raton(MouseButtons.Left)))
        Iguales(Tercero, Curva("MDR"))
        Programa.Ui(Sub()
                        ' A right mouse-up opens the history menu, here with two entries, the
                        ' first ending in |Original.
                        Evento(P.btUndo, "OnMouseUp", Raton(MouseButtons.Right))
                        Assert.Equal(2, P.cmsUndosRedos.Items.Count)
                        Assert.EndsWith("|Original", P.cmsUndosRedos.Items(0).Text)
                        ' Choosing the first entry jumps straight to the opened state: Undo turns
                        ' off and Redo stays on.
                        P.cmsUndosRedos.Items(0).PerformClick()
                        P.cmsUndosRedos.Close()
                        Assert.False(P.btUndo.Enabled)
                        Assert.True(P.btRedo.Enabled)
                    End Sub)
        Iguales(Original, Curva("MDR"))
    End Sub

    <Fact>
    Public Sub Keep_Puts_The_Edited_Function_In_The_Library_Under_Its_New_Name()
        Editar(Funcion("Viejo"))
        Programa.Ui(Sub()
                        P.tbNomFunc.Text = "Nuevo"
                        Caja(0).Value = 0.8D
                        Programa.Clic(P.btAplicarFun)
                    End Sub)
        Dim Editada = Curva("MDR")
        ' Keep writes the edit into the library entry under the name from tbNomFunc, keeping its
        ' description and creator.
        Programa.Ui(Sub() Programa.Clic(P.btGuardarFun))
        Programa.Ui(Sub()
                        Dim F = modPrinc.FunVuls(0)
                        Assert.Equal("Nuevo", F.Funcion.FileName)
                        Assert.Equal("Prueba Viejo", F.Funcion.Description)
                        Assert.Equal("Autor", F.Funcion.MetaData.Creator)
                        Iguales(Editada, F.Funcion.FVFisica.MDR)
                        Assert.Equal(0.8, F.Funcion.MetaData.PhysicalParameters.Parameters(0).Value, 6)
                        ' The entry itself is marked unchanged while the library as a whole is
                        ' marked changed.
                        Assert.False(F.Cambios)
                        Assert.True(modPrinc.Cambios)
                        Assert.False(P.btUndo.Enabled Or P.btGuardarFun.Enabled)
                    End Sub)
        Assert.Equal(1, Historia())
    End Sub

    <Fact>
    Public Sub Delete_Removes_The_Shown_Curve_And_Ends_Its_Editing()
        Editar(Funcion("Primera"), Funcion("Segunda"))
        ' The confirmation names the function shown and is answered Yes; Segunda then remains
        ' alone.
        Assert.Contains("Primera", ConMensajes(Sub() Programa.Clic(P.btEliminar)).Single())
        Programa.Ui(Sub()
                        Assert.Equal({"Segunda"}, modPrinc.FunVuls.Select(Function(f) f.Funcion.FileName).ToArray())
                        Assert.Equal(-1, modPrinc.CurvaEdit)
                        Assert.False(P.zgcGrafica.Visible)
                    End Sub)
    End Sub

    <Fact>
    Public Sub With_No_Curve_In_Edit_Compare_And_Ghost_Do_Nothing()
        Editar(Funcion("Borrada"), Funcion("Restante"))
        ConMensajes(Sub() Programa.Clic(P.btEliminar))
        Programa.Ui(Sub()
                        ' The menu is emptied first so any item Compare added would be counted.
                        P.cmsMenuEmerg.Items.Clear()
                        Programa.Clic(P.btComparar)
                        P.tsmiComparar.PerformClick()
                        Assert.Equal(0, P.cmsMenuEmerg.Items.Count)
                        Programa.Clic(P.cbFantasma)
                        Assert.False(P.zgcGrafica.Visible)
                        Assert.Equal(Cursors.Default, P.Cursor)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Ghost_Draws_The_Other_History_States_In_Grey()
        Editar(Funcion("Fantasma"))
        Dim Original = Curva("MDR")
        Enter(0, 0.8D)
        Programa.Ui(Sub()
                        Programa.Clic(P.cbFantasma)
                        ' Turning the ghost on adds the other history state, here the opened one,
                        ' as DarkGray curves labelled MDR-1 and StdDev-1.
                        Assert.Equal({"MDR-1", "StdDev-1"}, P.zgcGrafica.GraphPane.CurveList.Where(Function(c) c.Color = Drawing.Color.DarkGray).Select(Function(c) c.Label.Text).ToArray())
                    End Sub)
        Iguales(Original, Curva("MDR-1"))
        Programa.Ui(Sub()
                        Programa.Clic(P.cbFantasma)
                        ' Turning it off leaves only MDR and StdDev.
                        Assert.Equal(2, P.zgcGrafica.GraphPane.CurveList.Count)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Compare_Offers_The_Curves_Of_The_Same_Unit_And_Draws_The_Chosen_One_In_Green()
        ' Otra uses another method with the same unit; Ajena is given gal so its unit differs.
        Dim Otra = Funcion("Otra", TipoMetodoVul.Generic)
        Dim Ajena = Funcion("Ajena")
        Ajena.MetaData.IntensityUnits = TipoUnidad.Gal
        Editar(Funcion("Base"), Otra, Ajena)
        Programa.Ui(Sub()
                        Programa.Clic(P.btComparar)
                        ' Curve entries carry a non-negative Tag; the menu's other items are left
                        ' out.
                        Dim Curvas = P.cmsMenuEmerg.Items.OfType(Of ToolStripMenuItem)().Where(Function(i) i.Tag IsNot Nothing AndAlso CInt(i.Tag) >= 0).ToList()
                        ' Only tags 0 and 1, Base and Otra, are offered; Ajena in gal is not.
                        Assert.Equal({0, 1}, Curvas.Select(Function(i) CInt(i.Tag)).ToArray())
                        ' Choosing Otra draws its curve as MDR-Fun2 in DarkGreen, equal to Otra's
                        ' physical MDR.
                        Curvas(1).PerformClick()
                        P.cmsMenuEmerg.Close()
                        Assert.Equal(Drawing.Color.DarkGreen, P.zgcGrafica.GraphPane.CurveList("MDR-Fun2").Color)
                    End Sub)
        Iguales(Otra.FVFisica.MDR, Curva("MDR-Fun2"))
    End Sub

    <Fact>
    Public Sub Legend_Grows_With_The_Ghost_And_Hides_Again()
        Editar(Funcion("Leyenda"))
        Programa.Ui(Sub()
                        Programa.Clic(P.btVerLeyenda)
                        Assert.True(P.pbLeyenda.Visible)
                        ' The height is read before the ghost so its growth from the added curves
                        ' can be checked.
                        Dim Alto = P.pbLeyenda.Height
                        Programa.Clic(P.cbFantasma)
                        Assert.True(P.pbLeyenda.Height > Alto)
                        Programa.Clic(P.btVerLeyenda)
                        Assert.False(P.pbLeyenda.Visible)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Copy_Chart_Puts_Its_Image_On_The_Clipboard()
        Editar(Funcion("Imagen"))
        Programa.Ui(Sub()
                        ' Text goes on the clipboard first, so an image can only come from
                        ' btCopiarGrafica.
                        Clipboard.SetText("texto")
                        Assert.False(Clipboard.ContainsImage())
                        Programa.Clic(P.btCopiarGrafica)
                        Assert.True(Clipboard.ContainsImage())
                        Assert.Equal(EditFunVul.My.Resources.MultIdioma.String93, P.tsslMensaje.Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Human_Curve_Shows_Its_Parameters_With_Their_Descriptions()
        Editar(Funcion("Humana", TipoMetodoVul.Generic))
        Programa.Ui(Sub()
                        P.rbVulnerHum.Checked = True
                        ' EtDAT_0 is the label of the first human parameter; its tooltip is the
                        ' parameter's description.
                        Dim Etiqueta = P.pnConModi.Controls("EtDAT_0")
                        Assert.Equal("Gamma0", Etiqueta.Text)
                        Assert.Equal("Intensity of 50 % damage", P.ttToolTIP.GetToolTip(Etiqueta))
                        P.rbVulnerFis.Checked = True
                    End Sub)
    End Sub

    <Fact>
    Public Sub Every_Fragility_Parameter_Can_Be_Scrolled_To()
        Editar(Funcion("Fragil", TipoMetodoVul.Fragility))
        Programa.Ui(Sub()
                        ' Box 5 must end up within the panel's visible height once scrolled to;
                        ' the scroll is reset afterwards.
                        P.pnConModi.ScrollControlIntoView(Caja(5))
                        Assert.InRange(Caja(5).Bottom, 0, P.pnConModi.ClientSize.Height)
                        P.pnConModi.AutoScrollPosition = New Drawing.Point(0, 0)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Datos_Empiricos_Keeps_The_Curve_And_Leaving_It_Logged_Out_Takes_The_Boxes()
        Editar(Funcion("Empirica2"))
        Dim Antes = Curva("MDR")
        Programa.Ui(Sub()
                        P.cbTipoCalc.SelectedIndex = TipoMetodoVul.Datos_empiricos
                        Programa.Clic(P.btAplicarFun)
                    End Sub)
        ' Datos_empiricos keeps the curve the function already had.
        Iguales(Antes, Curva("MDR"))
        Programa.Ui(Sub()
                        P.cbTipoCalc.SelectedIndex = TipoMetodoVul.Vulnerability_1
                        Programa.Clic(P.btAplicarFun)
                    End Sub)
        GC.Collect() : GC.WaitForPendingFinalizers()
        ' Back on Vulnerability_1 while logged out, the curve follows the boxes again.
        Iguales(MDRSegunCajas(), Curva("MDR"))
    End Sub

    <Fact>
    Public Sub Leaving_Datos_Empiricos_Logged_In_Takes_The_Boxes_Past_The_Stored_Physical_Parameters()
        ' The server's function of the same hazard and method has human parameters only.
        ConexionTests.Filas()
        ' Row 9102 and any other row of hazard 1 with method 12 are removed first, so the server
        ' holds this single match.
        CalcVulTests.Ejecuta("DELETE FROM FUNCTIONS WHERE ID_fvu = 9102 OR (ID_Ame = 1 AND MetPhy = 12); DELETE FROM FUNCTION_PARAMETERS WHERE ID_fvu = 9102;" &
                "INSERT INTO FUNCTIONS VALUES (9102, 1, 'Empirica', 12, 4, 'S_Empirica(g).fvu', 1, 1, 1, 'ana', NULL);" &
                "INSERT INTO FUNCTION_PARAMETERS VALUES (9102, 'H', 0, 'Gamma0', 0.5, ''), (9102, 'H', 1, 'Rho', 2, '');")
        Dim Restaura = ConexionTests.BibliotecaVacia()
        Try
            ConexionTests.Entrar("capravul", "capravul")
            ' Editar replaces the emptied library with this one function.
            Editar(Funcion("Empirica4"))
            Programa.Ui(Sub()
                            P.cbTipoCalc.SelectedIndex = TipoMetodoVul.Datos_empiricos
                            Programa.Clic(P.btAplicarFun)
                            P.cbTipoCalc.SelectedIndex = TipoMetodoVul.Vulnerability_1
                            Programa.Clic(P.btAplicarFun)
                        End Sub)
            ' Even with a server match lacking physical parameters, the curve follows the boxes.
            Iguales(MDRSegunCajas(), Curva("MDR"))
        Finally
            Restaura()
            ' Only row 9102 is deleted after Restaura, so the rows of Filas stay in place.
            CalcVulTests.Ejecuta("DELETE FROM FUNCTIONS WHERE ID_fvu = 9102; DELETE FROM FUNCTION_PARAMETERS WHERE ID_fvu = 9102;")
        End Try
    End Sub

    <Fact>
    Public Sub Zoom_And_Move_Take_The_Drag_And_Redraw_Shows_The_Whole_Curve()
        Editar(Funcion("Zoom"))
        ' Escala gives X min, X max, Y min and Y max, in that order.
        Dim Escala = Function() Programa.Ui(Function() {P.zgcGrafica.GraphPane.XAxis.Scale.Min, P.zgcGrafica.GraphPane.XAxis.Scale.Max, P.zgcGrafica.GraphPane.YAxis.Scale.Min, P.zgcGrafica.GraphPane.YAxis.Scale.Max})
        Dim Todo = Escala()
        Dim Arrastra = Sub(Menu As ToolStripMenuItem, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single)
                           Programa.Ui(Sub()
                                           ' The mode item is clicked only when unchecked, so a
                                           ' repeated call keeps the mode on.
                                           If Not Menu.Checked Then Menu.PerformClick()
                                           Dim R = P.zgcGrafica.GraphPane.Chart.Rect
                                           ' Drag points are fractions of the chart rectangle,
                                           ' measured from its top-left.
                                           Evento(P.zgcGrafica, "OnMouseDown", Raton(MouseButtons.Left, CInt(R.Left + X1 * R.Width), CInt(R.Top + Y1 * R.Height)))
                                           Evento(P.zgcGrafica, "OnMouseUp", Raton(MouseButtons.Left, CInt(R.Left + X2 * R.Width), CInt(R.Top + Y2 * R.Height)))
                                       End Sub)
                       End Sub
        Arrastra(P.tsmiZoomWin, 0.25, 0.25, 0.75, 0.75)
        Dim Zoom = Escala()
        ' For an X axis from 0 to 1, the zoomed minimum is 0.25 and the maximum 0.75; the
        ' tolerance is 1% of the range.
        Assert.Equal(Todo(0) + (Todo(1) - Todo(0)) / 4, Zoom(0), (Todo(1) - Todo(0)) / 100)
        Assert.Equal(Todo(0) + (Todo(1) - Todo(0)) * 3 / 4, Zoom(1), (Todo(1) - Todo(0)) / 100)
        Assert.Equal(Todo(2) + (Todo(3) - Todo(2)) / 4, Zoom(2), (Todo(3) - Todo(2)) / 100)
        ' Dragging left by a quarter of the width moves the view right by a quarter of the zoomed
        ' range.
        Arrastra(P.tsmiMovWin, 0.5, 0.5, 0.25, 0.5)
        Assert.Equal(Zoom(0) + (Zoom(1) - Zoom(0)) / 4, Escala()(0), (Zoom(1) - Zoom(0)) / 100)
        Programa.Ui(Sub()
                        ' Move mode is clicked off, then Redraw puts back the full scale, compared
                        ' exactly.
                        P.tsmiMovWin.PerformClick()
                        P.tsmiRedibujar.PerformClick()
                    End Sub)
        Assert.Equal(Todo, Escala())
    End Sub

    <Fact>
    Public Sub A_Stored_Parameter_Without_Limits_Gets_A_0_To_100_Box()
        Dim F = Funcion("Empirica", TipoMetodoVul.Datos_empiricos)
        F.MetaData.PhysicalParameters.Parameters.Add(New Parameter("Muestras", 12, "Number of samples"))
        Editar(F)
        Programa.Ui(Sub()
                        ' Without stored limits the box gets a maximum of 100 and still shows the
                        ' parameter's 12.
                        Assert.Equal(100D, Caja(0).Maximum)
                        Assert.Equal(12D, Caja(0).Value)
                    End Sub)
    End Sub
End Class
