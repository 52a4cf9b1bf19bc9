<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNuevo
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNuevo))
        Me.lbBiblioteca = New System.Windows.Forms.Label()
        Me.lbFuncion = New System.Windows.Forms.Label()
        Me.lbSeparador = New System.Windows.Forms.Label()
        Me.gbItems = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.imIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.gbFunNew = New System.Windows.Forms.GroupBox()
        Me.pnFunRED = New System.Windows.Forms.Panel()
        Me.btAceptar = New System.Windows.Forms.Button()
        Me.tbNombre = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbAutor = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tbDescrip = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbTipoAmen = New System.Windows.Forms.ComboBox()
        Me.lbMensaje = New System.Windows.Forms.Label()
        Me.opfdBuscar = New System.Windows.Forms.OpenFileDialog()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.gbItems.SuspendLayout()
        Me.gbFunNew.SuspendLayout()
        Me.pnFunRED.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbBiblioteca
        '
        Me.lbBiblioteca.BackColor = System.Drawing.SystemColors.Control
        Me.lbBiblioteca.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lbBiblioteca, "lbBiblioteca")
        Me.lbBiblioteca.Name = "lbBiblioteca"
        '
        'lbFuncion
        '
        Me.lbFuncion.BackColor = System.Drawing.SystemColors.Control
        Me.lbFuncion.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lbFuncion, "lbFuncion")
        Me.lbFuncion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbFuncion.Name = "lbFuncion"
        '
        'lbSeparador
        '
        Me.lbSeparador.BackColor = System.Drawing.SystemColors.Control
        Me.lbSeparador.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lbSeparador, "lbSeparador")
        Me.lbSeparador.Name = "lbSeparador"
        '
        'gbItems
        '
        Me.gbItems.BackColor = System.Drawing.SystemColors.Control
        Me.gbItems.Controls.Add(Me.Button1)
        Me.gbItems.Controls.Add(Me.lbBiblioteca)
        Me.gbItems.Controls.Add(Me.lbFuncion)
        Me.gbItems.Controls.Add(Me.lbSeparador)
        resources.ApplyResources(Me.gbItems, "gbItems")
        Me.gbItems.Name = "gbItems"
        Me.gbItems.TabStop = False
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.ImageList = Me.imIconos
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'imIconos
        '
        Me.imIconos.ImageStream = CType(resources.GetObject("imIconos.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imIconos.TransparentColor = System.Drawing.Color.Transparent
        Me.imIconos.Images.SetKeyName(0, "RunCAPRA.ico")
        '
        'gbFunNew
        '
        Me.gbFunNew.BackColor = System.Drawing.SystemColors.Control
        Me.gbFunNew.Controls.Add(Me.pnFunRED)
        resources.ApplyResources(Me.gbFunNew, "gbFunNew")
        Me.gbFunNew.Name = "gbFunNew"
        Me.gbFunNew.TabStop = False
        '
        'pnFunRED
        '
        Me.pnFunRED.BackColor = System.Drawing.SystemColors.Control
        Me.pnFunRED.Controls.Add(Me.btAceptar)
        Me.pnFunRED.Controls.Add(Me.tbNombre)
        Me.pnFunRED.Controls.Add(Me.Label3)
        Me.pnFunRED.Controls.Add(Me.tbAutor)
        Me.pnFunRED.Controls.Add(Me.Label2)
        Me.pnFunRED.Controls.Add(Me.GroupBox1)
        Me.pnFunRED.Controls.Add(Me.Label1)
        Me.pnFunRED.Controls.Add(Me.cbTipoAmen)
        Me.pnFunRED.Controls.Add(Me.lbMensaje)
        resources.ApplyResources(Me.pnFunRED, "pnFunRED")
        Me.pnFunRED.Name = "pnFunRED"
        '
        'btAceptar
        '
        Me.btAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.btAceptar, "btAceptar")
        Me.btAceptar.Name = "btAceptar"
        Me.btAceptar.UseVisualStyleBackColor = True
        '
        'tbNombre
        '
        resources.ApplyResources(Me.tbNombre, "tbNombre")
        Me.tbNombre.Name = "tbNombre"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'tbAutor
        '
        resources.ApplyResources(Me.tbAutor, "tbAutor")
        Me.tbAutor.Name = "tbAutor"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tbDescrip)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'tbDescrip
        '
        resources.ApplyResources(Me.tbDescrip, "tbDescrip")
        Me.tbDescrip.Name = "tbDescrip"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cbTipoAmen
        '
        Me.cbTipoAmen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTipoAmen.FormattingEnabled = True
        resources.ApplyResources(Me.cbTipoAmen, "cbTipoAmen")
        Me.cbTipoAmen.Name = "cbTipoAmen"
        '
        'lbMensaje
        '
        resources.ApplyResources(Me.lbMensaje, "lbMensaje")
        Me.lbMensaje.Name = "lbMensaje"
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'frmNuevo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.gbFunNew)
        Me.Controls.Add(Me.gbItems)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmNuevo"
        Me.Opacity = 0.9R
        Me.ShowInTaskbar = False
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.gbItems.ResumeLayout(False)
        Me.gbFunNew.ResumeLayout(False)
        Me.pnFunRED.ResumeLayout(False)
        Me.pnFunRED.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbBiblioteca As System.Windows.Forms.Label
    Friend WithEvents lbFuncion As System.Windows.Forms.Label
    Friend WithEvents lbSeparador As System.Windows.Forms.Label
    Friend WithEvents gbItems As System.Windows.Forms.GroupBox
    Friend WithEvents gbFunNew As System.Windows.Forms.GroupBox
    Friend WithEvents pnFunRED As System.Windows.Forms.Panel
    Friend WithEvents opfdBuscar As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btAceptar As System.Windows.Forms.Button
    Friend WithEvents lbMensaje As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents imIconos As System.Windows.Forms.ImageList
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbTipoAmen As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tbDescrip As System.Windows.Forms.TextBox
    Friend WithEvents tbAutor As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbNombre As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
