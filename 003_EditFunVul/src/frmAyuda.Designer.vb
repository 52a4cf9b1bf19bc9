<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAyuda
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAyuda))
        Me.lbAyuda = New System.Windows.Forms.Label()
        Me.gbItems = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.imIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lbIdioma = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbRegConex = New System.Windows.Forms.Label()
        Me.lbTutor = New System.Windows.Forms.Label()
        Me.lbAcercade = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.sfdGuardar = New System.Windows.Forms.SaveFileDialog()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.gbIdioma = New System.Windows.Forms.GroupBox()
        Me.lbIngSel = New System.Windows.Forms.Label()
        Me.lbEspSel = New System.Windows.Forms.Label()
        Me.lbEsp = New System.Windows.Forms.Label()
        Me.lbIng = New System.Windows.Forms.Label()
        Me.gbItems.SuspendLayout()
        Me.gbIdioma.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbAyuda
        '
        resources.ApplyResources(Me.lbAyuda, "lbAyuda")
        Me.lbAyuda.BackColor = System.Drawing.SystemColors.Control
        Me.lbAyuda.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbAyuda.Name = "lbAyuda"
        '
        'gbItems
        '
        resources.ApplyResources(Me.gbItems, "gbItems")
        Me.gbItems.BackColor = System.Drawing.SystemColors.Control
        Me.gbItems.Controls.Add(Me.Button1)
        Me.gbItems.Controls.Add(Me.Label4)
        Me.gbItems.Controls.Add(Me.lbIdioma)
        Me.gbItems.Controls.Add(Me.Label1)
        Me.gbItems.Controls.Add(Me.lbRegConex)
        Me.gbItems.Controls.Add(Me.lbTutor)
        Me.gbItems.Controls.Add(Me.lbAcercade)
        Me.gbItems.Controls.Add(Me.Label3)
        Me.gbItems.Controls.Add(Me.lbAyuda)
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
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Name = "Label4"
        '
        'lbIdioma
        '
        resources.ApplyResources(Me.lbIdioma, "lbIdioma")
        Me.lbIdioma.BackColor = System.Drawing.SystemColors.Control
        Me.lbIdioma.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbIdioma.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbIdioma.Name = "lbIdioma"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Name = "Label1"
        '
        'lbRegConex
        '
        resources.ApplyResources(Me.lbRegConex, "lbRegConex")
        Me.lbRegConex.BackColor = System.Drawing.SystemColors.Control
        Me.lbRegConex.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbRegConex.Name = "lbRegConex"
        '
        'lbTutor
        '
        resources.ApplyResources(Me.lbTutor, "lbTutor")
        Me.lbTutor.BackColor = System.Drawing.SystemColors.Control
        Me.lbTutor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbTutor.Name = "lbTutor"
        '
        'lbAcercade
        '
        resources.ApplyResources(Me.lbAcercade, "lbAcercade")
        Me.lbAcercade.BackColor = System.Drawing.SystemColors.Control
        Me.lbAcercade.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbAcercade.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbAcercade.Name = "lbAcercade"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Name = "Label3"
        '
        'sfdGuardar
        '
        resources.ApplyResources(Me.sfdGuardar, "sfdGuardar")
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'gbIdioma
        '
        resources.ApplyResources(Me.gbIdioma, "gbIdioma")
        Me.gbIdioma.BackColor = System.Drawing.SystemColors.Control
        Me.gbIdioma.Controls.Add(Me.lbIngSel)
        Me.gbIdioma.Controls.Add(Me.lbEspSel)
        Me.gbIdioma.Controls.Add(Me.lbEsp)
        Me.gbIdioma.Controls.Add(Me.lbIng)
        Me.gbIdioma.Name = "gbIdioma"
        Me.gbIdioma.TabStop = False
        '
        'lbIngSel
        '
        resources.ApplyResources(Me.lbIngSel, "lbIngSel")
        Me.lbIngSel.BackColor = System.Drawing.SystemColors.Control
        Me.lbIngSel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbIngSel.Name = "lbIngSel"
        '
        'lbEspSel
        '
        resources.ApplyResources(Me.lbEspSel, "lbEspSel")
        Me.lbEspSel.BackColor = System.Drawing.SystemColors.Control
        Me.lbEspSel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbEspSel.Name = "lbEspSel"
        '
        'lbEsp
        '
        resources.ApplyResources(Me.lbEsp, "lbEsp")
        Me.lbEsp.BackColor = System.Drawing.SystemColors.Control
        Me.lbEsp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbEsp.Name = "lbEsp"
        '
        'lbIng
        '
        resources.ApplyResources(Me.lbIng, "lbIng")
        Me.lbIng.BackColor = System.Drawing.SystemColors.Control
        Me.lbIng.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbIng.Name = "lbIng"
        '
        'frmAyuda
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.Controls.Add(Me.gbIdioma)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.gbItems)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmAyuda"
        Me.Opacity = 0.9R
        Me.ShowInTaskbar = False
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.gbItems.ResumeLayout(False)
        Me.gbIdioma.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbAyuda As System.Windows.Forms.Label
    Friend WithEvents gbItems As System.Windows.Forms.GroupBox
    Friend WithEvents imIconos As System.Windows.Forms.ImageList
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbAcercade As System.Windows.Forms.Label
    Friend WithEvents sfdGuardar As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lbTutor As System.Windows.Forms.Label
    Friend WithEvents lbRegConex As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lbIdioma As System.Windows.Forms.Label
    Friend WithEvents gbIdioma As System.Windows.Forms.GroupBox
    Friend WithEvents lbEsp As System.Windows.Forms.Label
    Friend WithEvents lbIng As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lbIngSel As System.Windows.Forms.Label
    Friend WithEvents lbEspSel As System.Windows.Forms.Label

End Class
