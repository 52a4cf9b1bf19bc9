<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbrir
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbrir))
        Me.lbBuscaLocal = New System.Windows.Forms.Label()
        Me.lbBuscaRed = New System.Windows.Forms.Label()
        Me.gbItems = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbFunLinea = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.imIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.gbFunRED = New System.Windows.Forms.GroupBox()
        Me.pnFunRED = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbTipoAmen = New System.Windows.Forms.ComboBox()
        Me.lbMensaje = New System.Windows.Forms.Label()
        Me.btAceptar = New System.Windows.Forms.Button()
        Me.btInvSel = New System.Windows.Forms.Button()
        Me.btBuscar = New System.Windows.Forms.Button()
        Me.lbDispon = New System.Windows.Forms.ListBox()
        Me.opfdBuscar = New System.Windows.Forms.OpenFileDialog()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.gbItems.SuspendLayout()
        Me.gbFunRED.SuspendLayout()
        Me.pnFunRED.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbBuscaLocal
        '
        resources.ApplyResources(Me.lbBuscaLocal, "lbBuscaLocal")
        Me.lbBuscaLocal.BackColor = System.Drawing.SystemColors.Control
        Me.lbBuscaLocal.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbBuscaLocal.Name = "lbBuscaLocal"
        '
        'lbBuscaRed
        '
        resources.ApplyResources(Me.lbBuscaRed, "lbBuscaRed")
        Me.lbBuscaRed.BackColor = System.Drawing.SystemColors.Control
        Me.lbBuscaRed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbBuscaRed.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbBuscaRed.Name = "lbBuscaRed"
        '
        'gbItems
        '
        resources.ApplyResources(Me.gbItems, "gbItems")
        Me.gbItems.BackColor = System.Drawing.SystemColors.Control
        Me.gbItems.Controls.Add(Me.Label3)
        Me.gbItems.Controls.Add(Me.lbFunLinea)
        Me.gbItems.Controls.Add(Me.Button1)
        Me.gbItems.Controls.Add(Me.lbBuscaLocal)
        Me.gbItems.Controls.Add(Me.lbBuscaRed)
        Me.gbItems.Name = "gbItems"
        Me.gbItems.TabStop = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label3.Name = "Label3"
        '
        'lbFunLinea
        '
        resources.ApplyResources(Me.lbFunLinea, "lbFunLinea")
        Me.lbFunLinea.BackColor = System.Drawing.SystemColors.Control
        Me.lbFunLinea.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbFunLinea.Name = "lbFunLinea"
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
        'gbFunRED
        '
        resources.ApplyResources(Me.gbFunRED, "gbFunRED")
        Me.gbFunRED.BackColor = System.Drawing.SystemColors.Control
        Me.gbFunRED.Controls.Add(Me.pnFunRED)
        Me.gbFunRED.Name = "gbFunRED"
        Me.gbFunRED.TabStop = False
        '
        'pnFunRED
        '
        resources.ApplyResources(Me.pnFunRED, "pnFunRED")
        Me.pnFunRED.BackColor = System.Drawing.SystemColors.Control
        Me.pnFunRED.Controls.Add(Me.Label1)
        Me.pnFunRED.Controls.Add(Me.cbTipoAmen)
        Me.pnFunRED.Controls.Add(Me.lbMensaje)
        Me.pnFunRED.Controls.Add(Me.btAceptar)
        Me.pnFunRED.Controls.Add(Me.btInvSel)
        Me.pnFunRED.Controls.Add(Me.btBuscar)
        Me.pnFunRED.Controls.Add(Me.lbDispon)
        Me.pnFunRED.Name = "pnFunRED"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cbTipoAmen
        '
        resources.ApplyResources(Me.cbTipoAmen, "cbTipoAmen")
        Me.cbTipoAmen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTipoAmen.FormattingEnabled = True
        Me.cbTipoAmen.Name = "cbTipoAmen"
        '
        'lbMensaje
        '
        resources.ApplyResources(Me.lbMensaje, "lbMensaje")
        Me.lbMensaje.Name = "lbMensaje"
        '
        'btAceptar
        '
        resources.ApplyResources(Me.btAceptar, "btAceptar")
        Me.btAceptar.Name = "btAceptar"
        Me.btAceptar.UseVisualStyleBackColor = True
        '
        'btInvSel
        '
        resources.ApplyResources(Me.btInvSel, "btInvSel")
        Me.btInvSel.Name = "btInvSel"
        Me.btInvSel.UseVisualStyleBackColor = True
        '
        'btBuscar
        '
        resources.ApplyResources(Me.btBuscar, "btBuscar")
        Me.btBuscar.Name = "btBuscar"
        Me.btBuscar.UseVisualStyleBackColor = True
        '
        'lbDispon
        '
        resources.ApplyResources(Me.lbDispon, "lbDispon")
        Me.lbDispon.FormattingEnabled = True
        Me.lbDispon.Items.AddRange(New Object() {resources.GetString("lbDispon.Items")})
        Me.lbDispon.Name = "lbDispon"
        Me.lbDispon.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        '
        'opfdBuscar
        '
        resources.ApplyResources(Me.opfdBuscar, "opfdBuscar")
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'frmAbrir
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.gbFunRED)
        Me.Controls.Add(Me.gbItems)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmAbrir"
        Me.Opacity = 0.9R
        Me.ShowInTaskbar = False
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.gbItems.ResumeLayout(False)
        Me.gbFunRED.ResumeLayout(False)
        Me.pnFunRED.ResumeLayout(False)
        Me.pnFunRED.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbBuscaLocal As System.Windows.Forms.Label
    Friend WithEvents lbBuscaRed As System.Windows.Forms.Label
    Friend WithEvents gbItems As System.Windows.Forms.GroupBox
    Friend WithEvents gbFunRED As System.Windows.Forms.GroupBox
    Friend WithEvents pnFunRED As System.Windows.Forms.Panel
    Friend WithEvents opfdBuscar As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btAceptar As System.Windows.Forms.Button
    Friend WithEvents btInvSel As System.Windows.Forms.Button
    Friend WithEvents btBuscar As System.Windows.Forms.Button
    Friend WithEvents lbDispon As System.Windows.Forms.ListBox
    Friend WithEvents lbMensaje As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents imIconos As System.Windows.Forms.ImageList
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbTipoAmen As System.Windows.Forms.ComboBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbFunLinea As System.Windows.Forms.Label
End Class
