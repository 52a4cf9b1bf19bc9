Partial Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrincipal))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.scSeparador = New System.Windows.Forms.SplitContainer()
        Me.xplHerr = New XPanderControl.XPanderList()
        Me.xpNavegar = New XPanderControl.XPander()
        Me.pVisualGraf = New System.Windows.Forms.Panel()
        Me.btSelFun = New System.Windows.Forms.Button()
        Me.imIconosx16 = New System.Windows.Forms.ImageList(Me.components)
        Me.btEliminar = New System.Windows.Forms.Button()
        Me.btOkCurva = New System.Windows.Forms.Button()
        Me.lbMensCurva = New System.Windows.Forms.Label()
        Me.btAntCurva = New System.Windows.Forms.Button()
        Me.btSigCurva = New System.Windows.Forms.Button()
        Me.pbCurva = New System.Windows.Forms.PictureBox()
        Me.rbVerFisica = New System.Windows.Forms.RadioButton()
        Me.rbVerHumana = New System.Windows.Forms.RadioButton()
        Me.xpMetaDat = New XPanderControl.XPander()
        Me.pgMetadatos = New System.Windows.Forms.PropertyGrid()
        Me.xpParametros = New XPanderControl.XPander()
        Me.btAjusCur0 = New System.Windows.Forms.Button()
        Me.btPegarPorPuntos = New System.Windows.Forms.Button()
        Me.btCopiarPorPuntos = New System.Windows.Forms.Button()
        Me.btPunEditSTD = New System.Windows.Forms.Button()
        Me.btAjustaBezier = New System.Windows.Forms.Button()
        Me.btPunEditMDR = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbTipoInten = New System.Windows.Forms.ComboBox()
        Me.tbMaxInten = New System.Windows.Forms.TextBox()
        Me.lbMaxInt = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbUniInten = New System.Windows.Forms.ComboBox()
        Me.btGuardarFun = New System.Windows.Forms.Button()
        Me.btAplicarFun = New System.Windows.Forms.Button()
        Me.pnConModi = New System.Windows.Forms.Panel()
        Me.tbNomFunc = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btRedo = New System.Windows.Forms.Button()
        Me.btUndo = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nudPuntosCal = New System.Windows.Forms.NumericUpDown()
        Me.lbTipCalculo = New System.Windows.Forms.Label()
        Me.cbTipoCalc = New System.Windows.Forms.ComboBox()
        Me.rbVulnerHum = New System.Windows.Forms.RadioButton()
        Me.rbVulnerFis = New System.Windows.Forms.RadioButton()
        Me.dgvPuntosMan = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Inten = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MDR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.STD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnFondoGraf = New System.Windows.Forms.PictureBox()
        Me.btCopiarGrafica = New System.Windows.Forms.Button()
        Me.imIconosx32 = New System.Windows.Forms.ImageList(Me.components)
        Me.pbLeyenda = New System.Windows.Forms.PictureBox()
        Me.btVerLeyenda = New System.Windows.Forms.Button()
        Me.cbFantasma = New System.Windows.Forms.CheckBox()
        Me.btComparar = New System.Windows.Forms.Button()
        Me.zgcGrafica = New ZedGraph.ZedGraphControl()
        Me.ttToolTIP = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbUserID = New System.Windows.Forms.CheckBox()
        Me.btOpen = New System.Windows.Forms.Button()
        Me.btAyuda = New System.Windows.Forms.Button()
        Me.btGuardar = New System.Windows.Forms.Button()
        Me.btNuevo = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ssBarraEstado = New System.Windows.Forms.StatusStrip()
        Me.tsslMensaje = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tspbProgreso = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsslTipoBiblio = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslPosX = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslPosY = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmsMenuEmerg = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsUndosRedos = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.pBotones = New System.Windows.Forms.Panel()
        Me.pSepHerra = New System.Windows.Forms.Panel()
        Me.cmsGrafica = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiVerUndos = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiComparar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiVerLeyenda = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCopiarGraf = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiRedibujar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiMovWin = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiZoomWin = New System.Windows.Forms.ToolStripMenuItem()
        Me.pbCubreProg = New System.Windows.Forms.PictureBox()
        Me.ilXpander = New System.Windows.Forms.ImageList(Me.components)
        Me.tmRedCon = New System.Windows.Forms.Timer(Me.components)
        Me.hpAyuda = New System.Windows.Forms.HelpProvider()
        Me.tHelp = New System.Windows.Forms.Timer(Me.components)
        CType(Me.scSeparador, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scSeparador.Panel1.SuspendLayout()
        Me.scSeparador.Panel2.SuspendLayout()
        Me.scSeparador.SuspendLayout()
        Me.xplHerr.SuspendLayout()
        Me.xpNavegar.SuspendLayout()
        Me.pVisualGraf.SuspendLayout()
        CType(Me.pbCurva, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.xpMetaDat.SuspendLayout()
        Me.xpParametros.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nudPuntosCal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvPuntosMan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnFondoGraf, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbLeyenda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ssBarraEstado.SuspendLayout()
        Me.pBotones.SuspendLayout()
        Me.cmsGrafica.SuspendLayout()
        CType(Me.pbCubreProg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'scSeparador
        '
        Me.scSeparador.BackColor = System.Drawing.Color.DimGray
        resources.ApplyResources(Me.scSeparador, "scSeparador")
        Me.scSeparador.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scSeparador.Name = "scSeparador"
        '
        'scSeparador.Panel1
        '
        Me.scSeparador.Panel1.Controls.Add(Me.xplHerr)
        Me.hpAyuda.SetShowHelp(Me.scSeparador.Panel1, CType(resources.GetObject("scSeparador.Panel1.ShowHelp"), Boolean))
        Me.scSeparador.Panel1.Tag = "Panel1"
        '
        'scSeparador.Panel2
        '
        Me.scSeparador.Panel2.BackColor = System.Drawing.Color.Gray
        Me.scSeparador.Panel2.Controls.Add(Me.pnFondoGraf)
        Me.scSeparador.Panel2.Controls.Add(Me.btCopiarGrafica)
        Me.scSeparador.Panel2.Controls.Add(Me.pbLeyenda)
        Me.scSeparador.Panel2.Controls.Add(Me.btVerLeyenda)
        Me.scSeparador.Panel2.Controls.Add(Me.cbFantasma)
        Me.scSeparador.Panel2.Controls.Add(Me.btComparar)
        Me.scSeparador.Panel2.Controls.Add(Me.zgcGrafica)
        Me.hpAyuda.SetShowHelp(Me.scSeparador.Panel2, CType(resources.GetObject("scSeparador.Panel2.ShowHelp"), Boolean))
        Me.scSeparador.Panel2.Tag = "Panel2"
        Me.hpAyuda.SetShowHelp(Me.scSeparador, CType(resources.GetObject("scSeparador.ShowHelp"), Boolean))
        '
        'xplHerr
        '
        Me.xplHerr.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.xplHerr.BackColorDark = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.xplHerr.BackColorLight = System.Drawing.Color.Gray
        Me.xplHerr.Controls.Add(Me.xpNavegar)
        Me.xplHerr.Controls.Add(Me.xpMetaDat)
        Me.xplHerr.Controls.Add(Me.xpParametros)
        resources.ApplyResources(Me.xplHerr, "xplHerr")
        Me.xplHerr.Name = "xplHerr"
        Me.hpAyuda.SetShowHelp(Me.xplHerr, CType(resources.GetObject("xplHerr.ShowHelp"), Boolean))
        '
        'xpNavegar
        '
        resources.ApplyResources(Me.xpNavegar, "xpNavegar")
        Me.xpNavegar.BackColor = System.Drawing.Color.White
        Me.xpNavegar.CaptionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.xpNavegar.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xpNavegar.CaptionTextColor = System.Drawing.Color.Black
        Me.xpNavegar.CaptionTextHighlightColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.xpNavegar.Controls.Add(Me.pVisualGraf)
        Me.xpNavegar.Controls.Add(Me.rbVerFisica)
        Me.xpNavegar.Controls.Add(Me.rbVerHumana)
        Me.xpNavegar.Name = "xpNavegar"
        Me.hpAyuda.SetShowHelp(Me.xpNavegar, CType(resources.GetObject("xpNavegar.ShowHelp"), Boolean))
        Me.xpNavegar.Tag = 0
        '
        'pVisualGraf
        '
        resources.ApplyResources(Me.pVisualGraf, "pVisualGraf")
        Me.pVisualGraf.BackColor = System.Drawing.Color.Gray
        Me.pVisualGraf.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pVisualGraf.Controls.Add(Me.btSelFun)
        Me.pVisualGraf.Controls.Add(Me.btEliminar)
        Me.pVisualGraf.Controls.Add(Me.btOkCurva)
        Me.pVisualGraf.Controls.Add(Me.lbMensCurva)
        Me.pVisualGraf.Controls.Add(Me.btAntCurva)
        Me.pVisualGraf.Controls.Add(Me.btSigCurva)
        Me.pVisualGraf.Controls.Add(Me.pbCurva)
        Me.pVisualGraf.Name = "pVisualGraf"
        Me.hpAyuda.SetShowHelp(Me.pVisualGraf, CType(resources.GetObject("pVisualGraf.ShowHelp"), Boolean))
        '
        'btSelFun
        '
        resources.ApplyResources(Me.btSelFun, "btSelFun")
        Me.btSelFun.ImageList = Me.imIconosx16
        Me.btSelFun.Name = "btSelFun"
        Me.hpAyuda.SetShowHelp(Me.btSelFun, CType(resources.GetObject("btSelFun.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btSelFun, resources.GetString("btSelFun.ToolTip"))
        Me.btSelFun.UseVisualStyleBackColor = True
        '
        'imIconosx16
        '
        Me.imIconosx16.ImageStream = CType(resources.GetObject("imIconosx16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imIconosx16.TransparentColor = System.Drawing.Color.Transparent
        Me.imIconosx16.Images.SetKeyName(0, "Aer4.ico")
        Me.imIconosx16.Images.SetKeyName(1, "Aer5.ico")
        Me.imIconosx16.Images.SetKeyName(2, "Cap37.ico")
        Me.imIconosx16.Images.SetKeyName(3, "Cap9.ico")
        Me.imIconosx16.Images.SetKeyName(4, "Her8.ico")
        Me.imIconosx16.Images.SetKeyName(5, "Her7.ico")
        Me.imIconosx16.Images.SetKeyName(6, "Aer8.ico")
        Me.imIconosx16.Images.SetKeyName(7, "Her2.ico")
        Me.imIconosx16.Images.SetKeyName(8, "Cap20.ico")
        Me.imIconosx16.Images.SetKeyName(9, "Cap20b.ico")
        Me.imIconosx16.Images.SetKeyName(10, "009.ico")
        Me.imIconosx16.Images.SetKeyName(11, "Her5.ico")
        Me.imIconosx16.Images.SetKeyName(12, "PML.ico")
        Me.imIconosx16.Images.SetKeyName(13, "002.ico")
        Me.imIconosx16.Images.SetKeyName(14, "grafica0.ico")
        '
        'btEliminar
        '
        resources.ApplyResources(Me.btEliminar, "btEliminar")
        Me.btEliminar.ImageList = Me.imIconosx16
        Me.btEliminar.Name = "btEliminar"
        Me.hpAyuda.SetShowHelp(Me.btEliminar, CType(resources.GetObject("btEliminar.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btEliminar, resources.GetString("btEliminar.ToolTip"))
        Me.btEliminar.UseVisualStyleBackColor = True
        '
        'btOkCurva
        '
        resources.ApplyResources(Me.btOkCurva, "btOkCurva")
        Me.btOkCurva.ForeColor = System.Drawing.Color.Green
        Me.btOkCurva.Name = "btOkCurva"
        Me.hpAyuda.SetShowHelp(Me.btOkCurva, CType(resources.GetObject("btOkCurva.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btOkCurva, resources.GetString("btOkCurva.ToolTip"))
        Me.btOkCurva.UseVisualStyleBackColor = True
        '
        'lbMensCurva
        '
        resources.ApplyResources(Me.lbMensCurva, "lbMensCurva")
        Me.lbMensCurva.BackColor = System.Drawing.Color.Transparent
        Me.lbMensCurva.ForeColor = System.Drawing.Color.White
        Me.lbMensCurva.Name = "lbMensCurva"
        Me.hpAyuda.SetShowHelp(Me.lbMensCurva, CType(resources.GetObject("lbMensCurva.ShowHelp"), Boolean))
        '
        'btAntCurva
        '
        resources.ApplyResources(Me.btAntCurva, "btAntCurva")
        Me.btAntCurva.ImageList = Me.imIconosx16
        Me.btAntCurva.Name = "btAntCurva"
        Me.hpAyuda.SetShowHelp(Me.btAntCurva, CType(resources.GetObject("btAntCurva.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btAntCurva, resources.GetString("btAntCurva.ToolTip"))
        Me.btAntCurva.UseVisualStyleBackColor = True
        '
        'btSigCurva
        '
        resources.ApplyResources(Me.btSigCurva, "btSigCurva")
        Me.btSigCurva.ImageList = Me.imIconosx16
        Me.btSigCurva.Name = "btSigCurva"
        Me.hpAyuda.SetShowHelp(Me.btSigCurva, CType(resources.GetObject("btSigCurva.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btSigCurva, resources.GetString("btSigCurva.ToolTip"))
        Me.btSigCurva.UseVisualStyleBackColor = True
        '
        'pbCurva
        '
        resources.ApplyResources(Me.pbCurva, "pbCurva")
        Me.pbCurva.BackColor = System.Drawing.Color.White
        Me.pbCurva.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbCurva.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbCurva.Name = "pbCurva"
        Me.hpAyuda.SetShowHelp(Me.pbCurva, CType(resources.GetObject("pbCurva.ShowHelp"), Boolean))
        Me.pbCurva.TabStop = False
        '
        'rbVerFisica
        '
        resources.ApplyResources(Me.rbVerFisica, "rbVerFisica")
        Me.rbVerFisica.Name = "rbVerFisica"
        Me.hpAyuda.SetShowHelp(Me.rbVerFisica, CType(resources.GetObject("rbVerFisica.ShowHelp"), Boolean))
        Me.rbVerFisica.UseVisualStyleBackColor = True
        '
        'rbVerHumana
        '
        resources.ApplyResources(Me.rbVerHumana, "rbVerHumana")
        Me.rbVerHumana.Checked = True
        Me.rbVerHumana.Name = "rbVerHumana"
        Me.hpAyuda.SetShowHelp(Me.rbVerHumana, CType(resources.GetObject("rbVerHumana.ShowHelp"), Boolean))
        Me.rbVerHumana.TabStop = True
        Me.rbVerHumana.UseVisualStyleBackColor = True
        '
        'xpMetaDat
        '
        resources.ApplyResources(Me.xpMetaDat, "xpMetaDat")
        Me.xpMetaDat.BackColor = System.Drawing.Color.White
        Me.xpMetaDat.CaptionColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.xpMetaDat.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xpMetaDat.CaptionTextColor = System.Drawing.Color.Black
        Me.xpMetaDat.CaptionTextHighlightColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.xpMetaDat.Controls.Add(Me.pgMetadatos)
        Me.xpMetaDat.Name = "xpMetaDat"
        Me.hpAyuda.SetShowHelp(Me.xpMetaDat, CType(resources.GetObject("xpMetaDat.ShowHelp"), Boolean))
        Me.xpMetaDat.Tag = 1
        '
        'pgMetadatos
        '
        resources.ApplyResources(Me.pgMetadatos, "pgMetadatos")
        Me.pgMetadatos.Name = "pgMetadatos"
        Me.hpAyuda.SetShowHelp(Me.pgMetadatos, CType(resources.GetObject("pgMetadatos.ShowHelp"), Boolean))
        '
        'xpParametros
        '
        resources.ApplyResources(Me.xpParametros, "xpParametros")
        Me.xpParametros.BackColor = System.Drawing.Color.White
        Me.xpParametros.CaptionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.xpParametros.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xpParametros.CaptionTextColor = System.Drawing.Color.DarkGray
        Me.xpParametros.CaptionTextHighlightColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.xpParametros.Controls.Add(Me.btAjusCur0)
        Me.xpParametros.Controls.Add(Me.btPegarPorPuntos)
        Me.xpParametros.Controls.Add(Me.btCopiarPorPuntos)
        Me.xpParametros.Controls.Add(Me.btPunEditSTD)
        Me.xpParametros.Controls.Add(Me.btAjustaBezier)
        Me.xpParametros.Controls.Add(Me.btPunEditMDR)
        Me.xpParametros.Controls.Add(Me.GroupBox1)
        Me.xpParametros.Controls.Add(Me.btGuardarFun)
        Me.xpParametros.Controls.Add(Me.btAplicarFun)
        Me.xpParametros.Controls.Add(Me.pnConModi)
        Me.xpParametros.Controls.Add(Me.tbNomFunc)
        Me.xpParametros.Controls.Add(Me.Label2)
        Me.xpParametros.Controls.Add(Me.btRedo)
        Me.xpParametros.Controls.Add(Me.btUndo)
        Me.xpParametros.Controls.Add(Me.Label1)
        Me.xpParametros.Controls.Add(Me.nudPuntosCal)
        Me.xpParametros.Controls.Add(Me.lbTipCalculo)
        Me.xpParametros.Controls.Add(Me.cbTipoCalc)
        Me.xpParametros.Controls.Add(Me.rbVulnerHum)
        Me.xpParametros.Controls.Add(Me.rbVulnerFis)
        Me.xpParametros.Controls.Add(Me.dgvPuntosMan)
        Me.xpParametros.Name = "xpParametros"
        Me.hpAyuda.SetShowHelp(Me.xpParametros, CType(resources.GetObject("xpParametros.ShowHelp"), Boolean))
        Me.xpParametros.Tag = 2
        '
        'btAjusCur0
        '
        resources.ApplyResources(Me.btAjusCur0, "btAjusCur0")
        Me.btAjusCur0.ImageList = Me.imIconosx16
        Me.btAjusCur0.Name = "btAjusCur0"
        Me.hpAyuda.SetShowHelp(Me.btAjusCur0, CType(resources.GetObject("btAjusCur0.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btAjusCur0, resources.GetString("btAjusCur0.ToolTip"))
        Me.btAjusCur0.UseVisualStyleBackColor = True
        '
        'btPegarPorPuntos
        '
        resources.ApplyResources(Me.btPegarPorPuntos, "btPegarPorPuntos")
        Me.btPegarPorPuntos.ImageList = Me.imIconosx16
        Me.btPegarPorPuntos.Name = "btPegarPorPuntos"
        Me.hpAyuda.SetShowHelp(Me.btPegarPorPuntos, CType(resources.GetObject("btPegarPorPuntos.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btPegarPorPuntos, resources.GetString("btPegarPorPuntos.ToolTip"))
        Me.btPegarPorPuntos.UseVisualStyleBackColor = True
        '
        'btCopiarPorPuntos
        '
        resources.ApplyResources(Me.btCopiarPorPuntos, "btCopiarPorPuntos")
        Me.btCopiarPorPuntos.ImageList = Me.imIconosx16
        Me.btCopiarPorPuntos.Name = "btCopiarPorPuntos"
        Me.hpAyuda.SetShowHelp(Me.btCopiarPorPuntos, CType(resources.GetObject("btCopiarPorPuntos.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btCopiarPorPuntos, resources.GetString("btCopiarPorPuntos.ToolTip"))
        Me.btCopiarPorPuntos.UseVisualStyleBackColor = True
        '
        'btPunEditSTD
        '
        resources.ApplyResources(Me.btPunEditSTD, "btPunEditSTD")
        Me.btPunEditSTD.ImageList = Me.imIconosx16
        Me.btPunEditSTD.Name = "btPunEditSTD"
        Me.hpAyuda.SetShowHelp(Me.btPunEditSTD, CType(resources.GetObject("btPunEditSTD.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btPunEditSTD, resources.GetString("btPunEditSTD.ToolTip"))
        Me.btPunEditSTD.UseVisualStyleBackColor = True
        '
        'btAjustaBezier
        '
        resources.ApplyResources(Me.btAjustaBezier, "btAjustaBezier")
        Me.btAjustaBezier.ImageList = Me.imIconosx16
        Me.btAjustaBezier.Name = "btAjustaBezier"
        Me.hpAyuda.SetShowHelp(Me.btAjustaBezier, CType(resources.GetObject("btAjustaBezier.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btAjustaBezier, resources.GetString("btAjustaBezier.ToolTip"))
        Me.btAjustaBezier.UseVisualStyleBackColor = True
        '
        'btPunEditMDR
        '
        resources.ApplyResources(Me.btPunEditMDR, "btPunEditMDR")
        Me.btPunEditMDR.ImageList = Me.imIconosx16
        Me.btPunEditMDR.Name = "btPunEditMDR"
        Me.hpAyuda.SetShowHelp(Me.btPunEditMDR, CType(resources.GetObject("btPunEditMDR.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btPunEditMDR, resources.GetString("btPunEditMDR.ToolTip"))
        Me.btPunEditMDR.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.cbTipoInten)
        Me.GroupBox1.Controls.Add(Me.tbMaxInten)
        Me.GroupBox1.Controls.Add(Me.lbMaxInt)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.cbUniInten)
        Me.GroupBox1.Name = "GroupBox1"
        Me.hpAyuda.SetShowHelp(Me.GroupBox1, CType(resources.GetObject("GroupBox1.ShowHelp"), Boolean))
        Me.GroupBox1.TabStop = False
        '
        'cbTipoInten
        '
        resources.ApplyResources(Me.cbTipoInten, "cbTipoInten")
        Me.cbTipoInten.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTipoInten.FormattingEnabled = True
        Me.cbTipoInten.Name = "cbTipoInten"
        Me.hpAyuda.SetShowHelp(Me.cbTipoInten, CType(resources.GetObject("cbTipoInten.ShowHelp"), Boolean))
        '
        'tbMaxInten
        '
        resources.ApplyResources(Me.tbMaxInten, "tbMaxInten")
        Me.tbMaxInten.Name = "tbMaxInten"
        Me.hpAyuda.SetShowHelp(Me.tbMaxInten, CType(resources.GetObject("tbMaxInten.ShowHelp"), Boolean))
        '
        'lbMaxInt
        '
        resources.ApplyResources(Me.lbMaxInt, "lbMaxInt")
        Me.lbMaxInt.Name = "lbMaxInt"
        Me.hpAyuda.SetShowHelp(Me.lbMaxInt, CType(resources.GetObject("lbMaxInt.ShowHelp"), Boolean))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.hpAyuda.SetShowHelp(Me.Label3, CType(resources.GetObject("Label3.ShowHelp"), Boolean))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.hpAyuda.SetShowHelp(Me.Label4, CType(resources.GetObject("Label4.ShowHelp"), Boolean))
        '
        'cbUniInten
        '
        resources.ApplyResources(Me.cbUniInten, "cbUniInten")
        Me.cbUniInten.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUniInten.FormattingEnabled = True
        Me.cbUniInten.Name = "cbUniInten"
        Me.hpAyuda.SetShowHelp(Me.cbUniInten, CType(resources.GetObject("cbUniInten.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.cbUniInten, resources.GetString("cbUniInten.ToolTip"))
        '
        'btGuardarFun
        '
        resources.ApplyResources(Me.btGuardarFun, "btGuardarFun")
        Me.btGuardarFun.ImageList = Me.imIconosx16
        Me.btGuardarFun.Name = "btGuardarFun"
        Me.hpAyuda.SetShowHelp(Me.btGuardarFun, CType(resources.GetObject("btGuardarFun.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btGuardarFun, resources.GetString("btGuardarFun.ToolTip"))
        Me.btGuardarFun.UseVisualStyleBackColor = True
        '
        'btAplicarFun
        '
        resources.ApplyResources(Me.btAplicarFun, "btAplicarFun")
        Me.btAplicarFun.ImageList = Me.imIconosx16
        Me.btAplicarFun.Name = "btAplicarFun"
        Me.hpAyuda.SetShowHelp(Me.btAplicarFun, CType(resources.GetObject("btAplicarFun.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btAplicarFun, resources.GetString("btAplicarFun.ToolTip"))
        Me.btAplicarFun.UseVisualStyleBackColor = True
        '
        'pnConModi
        '
        resources.ApplyResources(Me.pnConModi, "pnConModi")
        Me.pnConModi.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnConModi.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnConModi.Name = "pnConModi"
        Me.hpAyuda.SetShowHelp(Me.pnConModi, CType(resources.GetObject("pnConModi.ShowHelp"), Boolean))
        '
        'tbNomFunc
        '
        resources.ApplyResources(Me.tbNomFunc, "tbNomFunc")
        Me.tbNomFunc.Name = "tbNomFunc"
        Me.hpAyuda.SetShowHelp(Me.tbNomFunc, CType(resources.GetObject("tbNomFunc.ShowHelp"), Boolean))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.hpAyuda.SetShowHelp(Me.Label2, CType(resources.GetObject("Label2.ShowHelp"), Boolean))
        '
        'btRedo
        '
        resources.ApplyResources(Me.btRedo, "btRedo")
        Me.btRedo.ImageList = Me.imIconosx16
        Me.btRedo.Name = "btRedo"
        Me.hpAyuda.SetShowHelp(Me.btRedo, CType(resources.GetObject("btRedo.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btRedo, resources.GetString("btRedo.ToolTip"))
        Me.btRedo.UseVisualStyleBackColor = True
        '
        'btUndo
        '
        resources.ApplyResources(Me.btUndo, "btUndo")
        Me.btUndo.ImageList = Me.imIconosx16
        Me.btUndo.Name = "btUndo"
        Me.hpAyuda.SetShowHelp(Me.btUndo, CType(resources.GetObject("btUndo.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btUndo, resources.GetString("btUndo.ToolTip"))
        Me.btUndo.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.hpAyuda.SetShowHelp(Me.Label1, CType(resources.GetObject("Label1.ShowHelp"), Boolean))
        '
        'nudPuntosCal
        '
        resources.ApplyResources(Me.nudPuntosCal, "nudPuntosCal")
        Me.nudPuntosCal.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudPuntosCal.Name = "nudPuntosCal"
        Me.hpAyuda.SetShowHelp(Me.nudPuntosCal, CType(resources.GetObject("nudPuntosCal.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.nudPuntosCal, resources.GetString("nudPuntosCal.ToolTip"))
        Me.nudPuntosCal.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'lbTipCalculo
        '
        resources.ApplyResources(Me.lbTipCalculo, "lbTipCalculo")
        Me.lbTipCalculo.Name = "lbTipCalculo"
        Me.hpAyuda.SetShowHelp(Me.lbTipCalculo, CType(resources.GetObject("lbTipCalculo.ShowHelp"), Boolean))
        '
        'cbTipoCalc
        '
        resources.ApplyResources(Me.cbTipoCalc, "cbTipoCalc")
        Me.cbTipoCalc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTipoCalc.FormattingEnabled = True
        Me.cbTipoCalc.Name = "cbTipoCalc"
        Me.hpAyuda.SetShowHelp(Me.cbTipoCalc, CType(resources.GetObject("cbTipoCalc.ShowHelp"), Boolean))
        '
        'rbVulnerHum
        '
        resources.ApplyResources(Me.rbVulnerHum, "rbVulnerHum")
        Me.rbVulnerHum.Name = "rbVulnerHum"
        Me.hpAyuda.SetShowHelp(Me.rbVulnerHum, CType(resources.GetObject("rbVulnerHum.ShowHelp"), Boolean))
        Me.rbVulnerHum.UseVisualStyleBackColor = True
        '
        'rbVulnerFis
        '
        resources.ApplyResources(Me.rbVulnerFis, "rbVulnerFis")
        Me.rbVulnerFis.Checked = True
        Me.rbVulnerFis.Name = "rbVulnerFis"
        Me.hpAyuda.SetShowHelp(Me.rbVulnerFis, CType(resources.GetObject("rbVulnerFis.ShowHelp"), Boolean))
        Me.rbVulnerFis.TabStop = True
        Me.rbVulnerFis.UseVisualStyleBackColor = True
        '
        'dgvPuntosMan
        '
        resources.ApplyResources(Me.dgvPuntosMan, "dgvPuntosMan")
        Me.dgvPuntosMan.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.[Raised]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPuntosMan.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvPuntosMan.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPuntosMan.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.Inten, Me.MDR, Me.STD})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPuntosMan.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvPuntosMan.MultiSelect = False
        Me.dgvPuntosMan.Name = "dgvPuntosMan"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPuntosMan.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvPuntosMan.RowTemplate.Height = 28
        Me.dgvPuntosMan.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.hpAyuda.SetShowHelp(Me.dgvPuntosMan, CType(resources.GetObject("dgvPuntosMan.ShowHelp"), Boolean))
        '
        'ID
        '
        Me.ID.FillWeight = 50.0!
        Me.ID.Frozen = True
        resources.ApplyResources(Me.ID, "ID")
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        Me.ID.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Inten
        '
        resources.ApplyResources(Me.Inten, "Inten")
        Me.Inten.Name = "Inten"
        '
        'MDR
        '
        resources.ApplyResources(Me.MDR, "MDR")
        Me.MDR.Name = "MDR"
        '
        'STD
        '
        resources.ApplyResources(Me.STD, "STD")
        Me.STD.Name = "STD"
        '
        'pnFondoGraf
        '
        resources.ApplyResources(Me.pnFondoGraf, "pnFondoGraf")
        Me.pnFondoGraf.BackColor = System.Drawing.Color.LightGray
        Me.pnFondoGraf.Name = "pnFondoGraf"
        Me.hpAyuda.SetShowHelp(Me.pnFondoGraf, CType(resources.GetObject("pnFondoGraf.ShowHelp"), Boolean))
        Me.pnFondoGraf.TabStop = False
        '
        'btCopiarGrafica
        '
        resources.ApplyResources(Me.btCopiarGrafica, "btCopiarGrafica")
        Me.btCopiarGrafica.ImageList = Me.imIconosx32
        Me.btCopiarGrafica.Name = "btCopiarGrafica"
        Me.hpAyuda.SetShowHelp(Me.btCopiarGrafica, CType(resources.GetObject("btCopiarGrafica.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btCopiarGrafica, resources.GetString("btCopiarGrafica.ToolTip"))
        Me.btCopiarGrafica.UseVisualStyleBackColor = True
        '
        'imIconosx32
        '
        Me.imIconosx32.ImageStream = CType(resources.GetObject("imIconosx32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imIconosx32.TransparentColor = System.Drawing.Color.Transparent
        Me.imIconosx32.Images.SetKeyName(0, "Usuario2.ico")
        Me.imIconosx32.Images.SetKeyName(1, "BeOS Open Folder.ico")
        Me.imIconosx32.Images.SetKeyName(2, "Disk.ico")
        Me.imIconosx32.Images.SetKeyName(3, "ARTTL06E.ICO")
        Me.imIconosx32.Images.SetKeyName(4, "CAPRAIcon.ico")
        Me.imIconosx32.Images.SetKeyName(5, "VerMultiple.ico")
        Me.imIconosx32.Images.SetKeyName(6, "CombCurvas.ico")
        Me.imIconosx32.Images.SetKeyName(7, "Leyenda.ico")
        Me.imIconosx32.Images.SetKeyName(8, "CopGraf.ico")
        '
        'pbLeyenda
        '
        Me.pbLeyenda.BackColor = System.Drawing.Color.White
        Me.pbLeyenda.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbLeyenda.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbLeyenda, "pbLeyenda")
        Me.pbLeyenda.Name = "pbLeyenda"
        Me.hpAyuda.SetShowHelp(Me.pbLeyenda, CType(resources.GetObject("pbLeyenda.ShowHelp"), Boolean))
        Me.pbLeyenda.TabStop = False
        '
        'btVerLeyenda
        '
        resources.ApplyResources(Me.btVerLeyenda, "btVerLeyenda")
        Me.btVerLeyenda.ImageList = Me.imIconosx32
        Me.btVerLeyenda.Name = "btVerLeyenda"
        Me.hpAyuda.SetShowHelp(Me.btVerLeyenda, CType(resources.GetObject("btVerLeyenda.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btVerLeyenda, resources.GetString("btVerLeyenda.ToolTip"))
        Me.btVerLeyenda.UseVisualStyleBackColor = True
        '
        'cbFantasma
        '
        resources.ApplyResources(Me.cbFantasma, "cbFantasma")
        Me.cbFantasma.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cbFantasma.ImageList = Me.imIconosx32
        Me.cbFantasma.Name = "cbFantasma"
        Me.hpAyuda.SetShowHelp(Me.cbFantasma, CType(resources.GetObject("cbFantasma.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.cbFantasma, resources.GetString("cbFantasma.ToolTip"))
        Me.cbFantasma.UseVisualStyleBackColor = False
        '
        'btComparar
        '
        resources.ApplyResources(Me.btComparar, "btComparar")
        Me.btComparar.ImageList = Me.imIconosx32
        Me.btComparar.Name = "btComparar"
        Me.hpAyuda.SetShowHelp(Me.btComparar, CType(resources.GetObject("btComparar.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btComparar, resources.GetString("btComparar.ToolTip"))
        Me.btComparar.UseVisualStyleBackColor = True
        '
        'zgcGrafica
        '
        resources.ApplyResources(Me.zgcGrafica, "zgcGrafica")
        Me.zgcGrafica.Name = "zgcGrafica"
        Me.zgcGrafica.ScrollGrace = 0R
        Me.zgcGrafica.ScrollMaxX = 0R
        Me.zgcGrafica.ScrollMaxY = 0R
        Me.zgcGrafica.ScrollMaxY2 = 0R
        Me.zgcGrafica.ScrollMinX = 0R
        Me.zgcGrafica.ScrollMinY = 0R
        Me.zgcGrafica.ScrollMinY2 = 0R
        Me.hpAyuda.SetShowHelp(Me.zgcGrafica, CType(resources.GetObject("zgcGrafica.ShowHelp"), Boolean))
        '
        'ttToolTIP
        '
        Me.ttToolTIP.IsBalloon = True
        '
        'cbUserID
        '
        resources.ApplyResources(Me.cbUserID, "cbUserID")
        Me.cbUserID.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cbUserID.Checked = True
        Me.cbUserID.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbUserID.ImageList = Me.imIconosx32
        Me.cbUserID.Name = "cbUserID"
        Me.hpAyuda.SetShowHelp(Me.cbUserID, CType(resources.GetObject("cbUserID.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.cbUserID, resources.GetString("cbUserID.ToolTip"))
        Me.cbUserID.UseVisualStyleBackColor = False
        '
        'btOpen
        '
        resources.ApplyResources(Me.btOpen, "btOpen")
        Me.btOpen.ImageList = Me.imIconosx32
        Me.btOpen.Name = "btOpen"
        Me.hpAyuda.SetShowHelp(Me.btOpen, CType(resources.GetObject("btOpen.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btOpen, resources.GetString("btOpen.ToolTip"))
        Me.btOpen.UseVisualStyleBackColor = True
        '
        'btAyuda
        '
        resources.ApplyResources(Me.btAyuda, "btAyuda")
        Me.btAyuda.ImageList = Me.imIconosx32
        Me.btAyuda.Name = "btAyuda"
        Me.hpAyuda.SetShowHelp(Me.btAyuda, CType(resources.GetObject("btAyuda.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btAyuda, resources.GetString("btAyuda.ToolTip"))
        Me.btAyuda.UseVisualStyleBackColor = True
        '
        'btGuardar
        '
        resources.ApplyResources(Me.btGuardar, "btGuardar")
        Me.btGuardar.ImageList = Me.imIconosx32
        Me.btGuardar.Name = "btGuardar"
        Me.hpAyuda.SetShowHelp(Me.btGuardar, CType(resources.GetObject("btGuardar.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btGuardar, resources.GetString("btGuardar.ToolTip"))
        Me.btGuardar.UseVisualStyleBackColor = True
        '
        'btNuevo
        '
        resources.ApplyResources(Me.btNuevo, "btNuevo")
        Me.btNuevo.ImageList = Me.imIconosx32
        Me.btNuevo.Name = "btNuevo"
        Me.hpAyuda.SetShowHelp(Me.btNuevo, CType(resources.GetObject("btNuevo.ShowHelp"), Boolean))
        Me.ttToolTIP.SetToolTip(Me.btNuevo, resources.GetString("btNuevo.ToolTip"))
        Me.btNuevo.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.hpAyuda.SetShowHelp(Me.Button2, CType(resources.GetObject("Button2.ShowHelp"), Boolean))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.hpAyuda.SetShowHelp(Me.Button1, CType(resources.GetObject("Button1.ShowHelp"), Boolean))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ssBarraEstado
        '
        resources.ApplyResources(Me.ssBarraEstado, "ssBarraEstado")
        Me.ssBarraEstado.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ssBarraEstado.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslMensaje, Me.tspbProgreso, Me.tsslTipoBiblio, Me.tsslPosX, Me.tsslPosY})
        Me.ssBarraEstado.Name = "ssBarraEstado"
        Me.hpAyuda.SetShowHelp(Me.ssBarraEstado, CType(resources.GetObject("ssBarraEstado.ShowHelp"), Boolean))
        '
        'tsslMensaje
        '
        resources.ApplyResources(Me.tsslMensaje, "tsslMensaje")
        Me.tsslMensaje.ForeColor = System.Drawing.Color.White
        Me.tsslMensaje.Name = "tsslMensaje"
        '
        'tspbProgreso
        '
        Me.tspbProgreso.Margin = New System.Windows.Forms.Padding(4)
        Me.tspbProgreso.Name = "tspbProgreso"
        resources.ApplyResources(Me.tspbProgreso, "tspbProgreso")
        Me.tspbProgreso.Step = 50
        '
        'tsslTipoBiblio
        '
        resources.ApplyResources(Me.tsslTipoBiblio, "tsslTipoBiblio")
        Me.tsslTipoBiblio.ForeColor = System.Drawing.Color.White
        Me.tsslTipoBiblio.Name = "tsslTipoBiblio"
        '
        'tsslPosX
        '
        resources.ApplyResources(Me.tsslPosX, "tsslPosX")
        Me.tsslPosX.ForeColor = System.Drawing.Color.White
        Me.tsslPosX.Name = "tsslPosX"
        '
        'tsslPosY
        '
        resources.ApplyResources(Me.tsslPosY, "tsslPosY")
        Me.tsslPosY.ForeColor = System.Drawing.Color.White
        Me.tsslPosY.Name = "tsslPosY"
        '
        'cmsMenuEmerg
        '
        Me.cmsMenuEmerg.Name = "cmsMenuEmerg"
        Me.cmsMenuEmerg.ShowCheckMargin = True
        Me.hpAyuda.SetShowHelp(Me.cmsMenuEmerg, CType(resources.GetObject("cmsMenuEmerg.ShowHelp"), Boolean))
        Me.cmsMenuEmerg.ShowImageMargin = False
        Me.cmsMenuEmerg.ShowItemToolTips = False
        resources.ApplyResources(Me.cmsMenuEmerg, "cmsMenuEmerg")
        '
        'cmsUndosRedos
        '
        Me.cmsUndosRedos.Name = "cmsMenuEmerg"
        Me.cmsUndosRedos.ShowCheckMargin = True
        Me.hpAyuda.SetShowHelp(Me.cmsUndosRedos, CType(resources.GetObject("cmsUndosRedos.ShowHelp"), Boolean))
        Me.cmsUndosRedos.ShowImageMargin = False
        Me.cmsUndosRedos.ShowItemToolTips = False
        resources.ApplyResources(Me.cmsUndosRedos, "cmsUndosRedos")
        '
        'pBotones
        '
        Me.pBotones.BackColor = System.Drawing.Color.Gray
        Me.pBotones.Controls.Add(Me.pSepHerra)
        Me.pBotones.Controls.Add(Me.Button2)
        Me.pBotones.Controls.Add(Me.cbUserID)
        Me.pBotones.Controls.Add(Me.Button1)
        Me.pBotones.Controls.Add(Me.btOpen)
        Me.pBotones.Controls.Add(Me.btAyuda)
        Me.pBotones.Controls.Add(Me.btGuardar)
        Me.pBotones.Controls.Add(Me.btNuevo)
        resources.ApplyResources(Me.pBotones, "pBotones")
        Me.pBotones.Name = "pBotones"
        Me.hpAyuda.SetShowHelp(Me.pBotones, CType(resources.GetObject("pBotones.ShowHelp"), Boolean))
        '
        'pSepHerra
        '
        Me.pSepHerra.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.pSepHerra, "pSepHerra")
        Me.pSepHerra.Name = "pSepHerra"
        Me.hpAyuda.SetShowHelp(Me.pSepHerra, CType(resources.GetObject("pSepHerra.ShowHelp"), Boolean))
        '
        'cmsGrafica
        '
        Me.cmsGrafica.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsGrafica.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiVerUndos, Me.tsmiComparar, Me.tssSep1, Me.tsmiVerLeyenda, Me.tsmiCopiarGraf, Me.tssSep2, Me.tsmiRedibujar, Me.tsmiMovWin, Me.tsmiZoomWin})
        Me.cmsGrafica.Name = "cmsGrafica"
        Me.hpAyuda.SetShowHelp(Me.cmsGrafica, CType(resources.GetObject("cmsGrafica.ShowHelp"), Boolean))
        resources.ApplyResources(Me.cmsGrafica, "cmsGrafica")
        '
        'tsmiVerUndos
        '
        Me.tsmiVerUndos.Image = My.Resources.Resources.VerMultiple
        Me.tsmiVerUndos.Name = "tsmiVerUndos"
        resources.ApplyResources(Me.tsmiVerUndos, "tsmiVerUndos")
        '
        'tsmiComparar
        '
        Me.tsmiComparar.Image = My.Resources.Resources.CombCurvas
        Me.tsmiComparar.Name = "tsmiComparar"
        resources.ApplyResources(Me.tsmiComparar, "tsmiComparar")
        '
        'tssSep1
        '
        Me.tssSep1.Name = "tssSep1"
        resources.ApplyResources(Me.tssSep1, "tssSep1")
        '
        'tsmiVerLeyenda
        '
        Me.tsmiVerLeyenda.Image = My.Resources.Resources.Leyenda
        Me.tsmiVerLeyenda.Name = "tsmiVerLeyenda"
        resources.ApplyResources(Me.tsmiVerLeyenda, "tsmiVerLeyenda")
        '
        'tsmiCopiarGraf
        '
        Me.tsmiCopiarGraf.Image = My.Resources.Resources.CopGraf
        Me.tsmiCopiarGraf.Name = "tsmiCopiarGraf"
        resources.ApplyResources(Me.tsmiCopiarGraf, "tsmiCopiarGraf")
        '
        'tssSep2
        '
        Me.tssSep2.Name = "tssSep2"
        resources.ApplyResources(Me.tssSep2, "tssSep2")
        '
        'tsmiRedibujar
        '
        Me.tsmiRedibujar.Image = My.Resources.Resources.Be_Edit
        Me.tsmiRedibujar.Name = "tsmiRedibujar"
        resources.ApplyResources(Me.tsmiRedibujar, "tsmiRedibujar")
        '
        'tsmiMovWin
        '
        Me.tsmiMovWin.Image = My.Resources.Resources.Her17
        Me.tsmiMovWin.Name = "tsmiMovWin"
        resources.ApplyResources(Me.tsmiMovWin, "tsmiMovWin")
        '
        'tsmiZoomWin
        '
        Me.tsmiZoomWin.Image = My.Resources.Resources.Her19
        Me.tsmiZoomWin.Name = "tsmiZoomWin"
        resources.ApplyResources(Me.tsmiZoomWin, "tsmiZoomWin")
        '
        'pbCubreProg
        '
        resources.ApplyResources(Me.pbCubreProg, "pbCubreProg")
        Me.pbCubreProg.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.pbCubreProg.Name = "pbCubreProg"
        Me.hpAyuda.SetShowHelp(Me.pbCubreProg, CType(resources.GetObject("pbCubreProg.ShowHelp"), Boolean))
        Me.pbCubreProg.TabStop = False
        '
        'ilXpander
        '
        Me.ilXpander.ImageStream = CType(resources.GetObject("ilXpander.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilXpander.TransparentColor = System.Drawing.Color.Transparent
        Me.ilXpander.Images.SetKeyName(0, "Up")
        Me.ilXpander.Images.SetKeyName(1, "Down")
        '
        'tmRedCon
        '
        Me.tmRedCon.Interval = 10
        '
        'tHelp
        '
        Me.tHelp.Enabled = True
        Me.tHelp.Interval = 500
        '
        'frmPrincipal
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pbCubreProg)
        Me.Controls.Add(Me.scSeparador)
        Me.Controls.Add(Me.ssBarraEstado)
        Me.Controls.Add(Me.pBotones)
        Me.Name = "frmPrincipal"
        Me.hpAyuda.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.scSeparador.Panel1.ResumeLayout(False)
        Me.scSeparador.Panel2.ResumeLayout(False)
        CType(Me.scSeparador, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scSeparador.ResumeLayout(False)
        Me.xplHerr.ResumeLayout(False)
        Me.xpNavegar.ResumeLayout(False)
        Me.xpNavegar.PerformLayout()
        Me.pVisualGraf.ResumeLayout(False)
        Me.pVisualGraf.PerformLayout()
        CType(Me.pbCurva, System.ComponentModel.ISupportInitialize).EndInit()
        Me.xpMetaDat.ResumeLayout(False)
        Me.xpParametros.ResumeLayout(False)
        Me.xpParametros.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.nudPuntosCal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvPuntosMan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnFondoGraf, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbLeyenda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ssBarraEstado.ResumeLayout(False)
        Me.ssBarraEstado.PerformLayout()
        Me.pBotones.ResumeLayout(False)
        Me.cmsGrafica.ResumeLayout(False)
        CType(Me.pbCubreProg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


End Class
