<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form release its window handle even if disposing the
        ' components throws.
        Try
            ' When disposing is False the call comes from the finalizer, so only the base class
            ' cleans up. The components container can be Nothing when the designer added no
            ' component that needs it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cbUniInten As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents dgvPuntosMan As System.Windows.Forms.DataGridView
    Friend WithEvents btAplicarFun As System.Windows.Forms.Button
    Friend WithEvents btGuardarFun As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tbMaxInten As System.Windows.Forms.TextBox
    Friend WithEvents lbMaxInt As System.Windows.Forms.Label
    Friend WithEvents btPunEditMDR As System.Windows.Forms.Button
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Inten As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MDR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents STD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btAjustaBezier As System.Windows.Forms.Button
    Friend WithEvents btPunEditSTD As System.Windows.Forms.Button
    Friend WithEvents btPegarPorPuntos As System.Windows.Forms.Button
    Friend WithEvents btCopiarPorPuntos As System.Windows.Forms.Button
    Friend WithEvents cmsUndosRedos As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents hpAyuda As System.Windows.Forms.HelpProvider
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents pBotones As System.Windows.Forms.Panel
    Friend WithEvents pSepHerra As System.Windows.Forms.Panel
    ''' <summary>
    ''' This is also a Windows Forms timer, so its Tick event runs on the UI thread like tmRedCon.
    ''' </summary>
    Friend WithEvents tHelp As System.Windows.Forms.Timer
    Friend WithEvents btVerLeyenda As System.Windows.Forms.Button
    Friend WithEvents pbLeyenda As System.Windows.Forms.PictureBox
    Friend WithEvents btCopiarGrafica As System.Windows.Forms.Button
    Friend WithEvents btAjusCur0 As System.Windows.Forms.Button
    Friend WithEvents cmsGrafica As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiVerUndos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiComparar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiVerLeyenda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiCopiarGraf As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRedibujar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pbCubreProg As System.Windows.Forms.PictureBox
    Friend WithEvents tssSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiMovWin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiZoomWin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnFondoGraf As System.Windows.Forms.PictureBox

    'Declaraciones de importación para la lectura de teclas presionadas------------
    Public Declare Function GetAsyncKeyState Lib "user32" ( _
        ByVal vKey As Integer) As Short
    '-----------------------------------------------------------------------------

#Region "INICIALIZA ESTE FORMULARIO"

    'Declaraciones iniciales-------------------------------------------------------
    Dim winNUEVO As frmNuevo                'Declara la ventana de nuevo biblioteca
    ''' <summary>
    ''' At class level Dim declares a Private field, so these windows are reachable only from this
    ''' form. Each one stays Nothing until it is assigned.
    ''' </summary>
    Dim winABRIR As frmAbrir                'Declara la ventana del abrir biblioteca
    Dim winAYUDA As frmAyuda                'Declara la ventana de ayuda del programa
    Dim winUSERID As frmUserID              'Declara la ventana para ingresar el userID
    Dim winGUARDAR As frmGuardar            'Declara la ventana de guardar
    ''' <summary>
    ''' An array declared without bounds is Nothing until ReDim runs, so reading its Length or an
    ''' element before that throws.
    ''' </summary>
    Dim PicExp(-1) As PictureBox            'Guarda las imagenes de los botones
    ''' <summary>
    ''' ArrUndos also starts as Nothing, and PosUndos starts at 0 while the array is still
    ''' unallocated. Any code that indexes with PosUndos must allow for both.
    ''' </summary>
    Dim ArrUndos(-1) As TipUndo               'Tiene la informacion categorizada para realizar los Redos y los Undos
    Dim PosUndos As Integer = -1               'Tiene la posicion de lo último guardando en los Redos y los Undos
    ''' <summary>
    ''' Both flags start as False until code sets them.
    ''' </summary>
    Dim SisLOAD As Boolean                  'Muestra si el sistema fue o no cargado a un archivo
    Dim TomeFoco As Boolean                 'Indica si se tomo el foco en el formulario
    '------------------------------------------------------------------------------

    'Sección de variables del formulario------------------------------------------
    Private ArrConts(-1) As ContVar       'Almacena los contadores para cada curva
    Private TotParControl As Integer    'Indica el total de parametros en el control
    Private ActualControles As Boolean  'Indica que está actualizando el valor de los controles
    Private NuevoValor As Boolean       'Indica que se esta asignando un nuevo valor al control
    Private FilaSEL As Integer          'Indica la fila seleccionada segun los botones de movimiento
    Private CancelPunto As Integer      'Cancela el pegar los puntos en la grilla
    ''' <summary>
    ''' A Point field starts at (0, 0), so before the first assignment LastPunto and LastPunto2 both
    ''' hold the origin.
    ''' </summary>
    Private LastPunto As Point          'Toma la última coordenada de los puntos de la curva
    Private LastPunto2 As Point         'Toma la última coordenada de los puntos de la curva
    Private PunDow As Boolean           'Indica si el punto está presionado
    Private VetanaActivada As Boolean   'Indica si la ventana esta activada
    ''' <summary>
    ''' PosINILey and PosINIMouse also start at (0, 0) until they are first set.
    ''' </summary>
    Private PosINILey As Point          'Guarda la posición inicial de la leyenda
    Private PosINIMouse As Point        'Guarda la posición inicial del mouse
    '-----------------------------------------------------------------------------

#End Region
End Class
