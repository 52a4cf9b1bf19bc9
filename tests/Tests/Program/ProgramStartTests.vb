Imports System.Windows.Forms
Imports EditFunVul

<Collection("Programa")>
Public Class ProgramStartTests
    <Fact>
    Public Sub MainForm_Loads_And_Outlives_The_F1_Timer()
        ' Reading Principal starts the shared program on first use and waits until its main window
        ' shows.
        Dim P = Programa.Principal
        Assert.NotNull(P)
        ' Pumps the UI loop for 1.5 seconds so the main window has to survive its timers' ticks
        ' before the checks run.
        Programa.Espera(1500)
        Programa.Ui(Sub()
                        Assert.True(P.Visible)
                        ' One calculation type entry is expected for each TipoMetodoVul member.
                        Assert.Equal([Enum].GetValues(GetType(WELTEZO.Capra.TipoMetodoVul)).Length, P.cbTipoCalc.Items.Count)
                        Assert.True(P.cbTipoInten.Items.Count > 0 And P.cbUniInten.Items.Count > 0)
                        Assert.True(P.tHelp.Enabled)
                        ' The panels must be stacked from the top as xpNavegar, xpMetaDat, then
                        ' xpParametros.
                        Assert.True(P.xpNavegar.Top < P.xpMetaDat.Top And P.xpMetaDat.Top < P.xpParametros.Top)
                        Assert.False(P.zgcGrafica.GraphPane.Legend.IsVisible)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Each_PopUp_Opens_From_Its_Button_And_Closes()
        Dim P = Programa.Principal
        ' Hiding a pop-up counts as its answer and ends ConVentana's wait.
        Dim Ocultar = Function(f As Form)
                          f.Hide()
                          Return True
                      End Function
        Assert.True(Programa.ConVentana(Of frmNuevo)(Sub() Programa.Clic(P.btNuevo), Ocultar))
        Assert.True(Programa.ConVentana(Of frmAbrir)(Sub() Programa.Clic(P.btOpen), Ocultar))
        Assert.True(Programa.ConVentana(Of frmAyuda)(Sub() Programa.Clic(P.btAyuda), Ocultar))
        ' The box is cleared first so that setting it to True is a real change that raises
        ' CheckedChanged.
        Programa.Ui(Sub() P.cbUserID.Checked = False)
        Assert.True(Programa.ConVentana(Of frmUserID)(Sub() P.cbUserID.Checked = True, Ocultar))
        ' After frmUserID is hidden, the box is expected to be unchecked again.
        Assert.False(Programa.Ui(Function() P.cbUserID.Checked))
        ' Enabled first so that clicking it can open the save window.
        Programa.Ui(Sub() P.btGuardar.Enabled = True)
        Assert.True(Programa.ConVentana(Of frmGuardar)(Sub() Programa.Clic(P.btGuardar), Ocultar))
        ' Or evaluates both calls, so both forms must still be in OpenForms: hidden, not disposed.
        Assert.False(Programa.Ui(Function() Programa.Ventana(Of frmNuevo)().Visible Or Programa.Ventana(Of frmAbrir)().Visible))
    End Sub

    <Fact>
    Public Sub About_Opens_From_Help()
        Dim P = Programa.Principal
        Dim Visto As Boolean
        Assert.True(Programa.ConVentana(Of frmAyuda)(Sub() Programa.Clic(P.btAyuda),
            Function(Ayuda As frmAyuda)
                ' This separate timer is started before the click because the About box is
                ' expected to block inside that click. It finds the box and answers it there.
                Dim t As New Timer() With {.Interval = 200}
                AddHandler t.Tick, Sub()
                                       Dim Acerca = Programa.Ventana(Of vbAcercade)()
                                       If Acerca IsNot Nothing AndAlso Acerca.Visible Then
                                           t.Stop()
                                           ' Visto only records that the box showed with a
                                           ' non-empty title.
                                           Visto = Acerca.Text <> ""
                                           Acerca.DialogResult = DialogResult.OK
                                       End If
                                   End Sub
                t.Start()
                Programa.Clic(Ayuda.lbAcercade)
                Return True
            End Function))
        Assert.True(Visto)
    End Sub

    <Fact>
    Public Sub XPander_Collapses_And_Expands_Through_Its_Arrow_Box()
        Dim P = Programa.Principal
        Programa.Ui(Sub()
                        ' The arrow box for a panel lives in scSeparador's first panel and is
                        ' named pbExpCon_ followed by the panel's index in xplHerr.
                        Dim Panel = P.xplHerr.Controls.OfType(Of XPanderControl.XPander)().First(Function(x) x.Enabled)
                        Dim Caja = P.scSeparador.Panel1.Controls.OfType(Of PictureBox)().First(Function(b) b.Name = "pbExpCon_" & P.xplHerr.Controls.IndexOf(Panel))
                        Dim Antes = Panel.IsExpanded
                        ' Two clicks toggle the state and then restore it, so the panel is left as
                        ' it was found.
                        Programa.Clic(Caja)
                        Assert.NotEqual(Antes, Panel.IsExpanded)
                        Programa.Clic(Caja)
                        Assert.Equal(Antes, Panel.IsExpanded)
                    End Sub)
    End Sub
End Class
