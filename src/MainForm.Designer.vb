Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificato in Progettazione Windows Form.  
    'Non modificarlo nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.panelRight = New System.Windows.Forms.Panel()
        Me.groupBoxCabina = New System.Windows.Forms.GroupBox()
        Me.comboCabinaSelector = New System.Windows.Forms.ComboBox()
        Me.groupBoxData = New System.Windows.Forms.GroupBox()
        Me.comboDateSelector = New System.Windows.Forms.ComboBox()
        Me.groupBoxFileSelector = New System.Windows.Forms.GroupBox()
        Me.comboFileSelector = New System.Windows.Forms.ComboBox()
        Me.groupBoxMouseTime = New System.Windows.Forms.GroupBox()
        Me.lblMouseTime = New System.Windows.Forms.Label()
        Me.groupBoxPeriodInfo = New System.Windows.Forms.GroupBox()
        Me.lblPeriodInfo = New System.Windows.Forms.Label()
        Me.groupBoxLegenda = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelDivisor1 = New System.Windows.Forms.Label()
        Me.chkGuideOre = New System.Windows.Forms.CheckBox()
        Me.chkGuideGiorni = New System.Windows.Forms.CheckBox()
        Me.chkGapTemporali = New System.Windows.Forms.CheckBox()
        Me.spinGapThreshold = New System.Windows.Forms.NumericUpDown()
        Me.lblGapThreshold = New System.Windows.Forms.Label()
        Me.chkGuideFile = New System.Windows.Forms.CheckBox()
        Me.panelGuideFile = New System.Windows.Forms.Panel()
        Me.panelGuideGiorni = New System.Windows.Forms.Panel()
        Me.panelGuideOre = New System.Windows.Forms.Panel()
        Me.chkUmidRil = New System.Windows.Forms.CheckBox()
        Me.panelColorUmidRil = New System.Windows.Forms.Panel()
        Me.lblMarciaValue = New System.Windows.Forms.Label()
        Me.lblUmidRilValue = New System.Windows.Forms.Label()
        Me.lblArrestoValue = New System.Windows.Forms.Label()
        Me.lblUmidSetValue = New System.Windows.Forms.Label()
        Me.lblTempSetValue = New System.Windows.Forms.Label()
        Me.lblTempRilValue = New System.Windows.Forms.Label()
        Me.panelColorMarcia = New System.Windows.Forms.Panel()
        Me.panelColorArresto = New System.Windows.Forms.Panel()
        Me.panelColorUmidSet = New System.Windows.Forms.Panel()
        Me.panelColorTempSet = New System.Windows.Forms.Panel()
        Me.panelColorTempRil = New System.Windows.Forms.Panel()
        Me.chkMarcia = New System.Windows.Forms.CheckBox()
        Me.chkArresto = New System.Windows.Forms.CheckBox()
        Me.chkUmidSet = New System.Windows.Forms.CheckBox()
        Me.chkTempSet = New System.Windows.Forms.CheckBox()
        Me.chkTempRil = New System.Windows.Forms.CheckBox()
        Me.groupBoxTimeWindow = New System.Windows.Forms.GroupBox()
        Me.btnShowAll = New System.Windows.Forms.Button()
        Me.btnTimeNext = New System.Windows.Forms.Button()
        Me.btnTimePrev = New System.Windows.Forms.Button()
        Me.btnTimeApply = New System.Windows.Forms.Button()
        Me.spinTimeValue = New System.Windows.Forms.NumericUpDown()
        Me.comboTimeUnit = New System.Windows.Forms.ComboBox()
        Me.groupBoxGraphControls = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.radioDarkMode = New System.Windows.Forms.RadioButton()
        Me.radioLightMode = New System.Windows.Forms.RadioButton()
        Me.spinXTicks = New System.Windows.Forms.NumericUpDown()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnResetView = New System.Windows.Forms.Button()
        Me.lblLineWidth = New System.Windows.Forms.Label()
        Me.spinLineWidth = New System.Windows.Forms.NumericUpDown()
        Me.btnExtraFunctions = New System.Windows.Forms.Button()
        Me.btnShowData = New System.Windows.Forms.Button()
        Me.panelTop = New System.Windows.Forms.Panel()
        Me.LabelVersioneArchivio = New System.Windows.Forms.Label()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.btnImportFileDb = New System.Windows.Forms.Button()
        Me.btnLiveMode = New System.Windows.Forms.Button()
        Me.btnLivePrev = New System.Windows.Forms.Button()
        Me.btnLiveNext = New System.Windows.Forms.Button()
        Me.btnLiveExit = New System.Windows.Forms.Button()
        Me.comboLiveFileSelector = New System.Windows.Forms.ComboBox()
        Me.statusStrip = New System.Windows.Forms.StatusStrip()
        Me.statusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.statusFileNameLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.statusProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.importWorker = New System.ComponentModel.BackgroundWorker()
        Me.panelRight.SuspendLayout()
        Me.groupBoxCabina.SuspendLayout()
        Me.groupBoxData.SuspendLayout()
        Me.groupBoxFileSelector.SuspendLayout()
        Me.groupBoxMouseTime.SuspendLayout()
        Me.groupBoxPeriodInfo.SuspendLayout()
        Me.groupBoxLegenda.SuspendLayout()
        CType(Me.spinGapThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupBoxTimeWindow.SuspendLayout()
        CType(Me.spinTimeValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupBoxGraphControls.SuspendLayout()
        CType(Me.spinXTicks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spinLineWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelTop.SuspendLayout()
        Me.statusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelRight
        '
        Me.panelRight.AutoScroll = True
        Me.panelRight.Controls.Add(Me.groupBoxCabina)
        Me.panelRight.Controls.Add(Me.groupBoxData)
        Me.panelRight.Controls.Add(Me.groupBoxFileSelector)
        Me.panelRight.Controls.Add(Me.groupBoxMouseTime)
        Me.panelRight.Controls.Add(Me.groupBoxPeriodInfo)
        Me.panelRight.Controls.Add(Me.groupBoxLegenda)
        Me.panelRight.Controls.Add(Me.groupBoxTimeWindow)
        Me.panelRight.Controls.Add(Me.groupBoxGraphControls)
        Me.panelRight.Controls.Add(Me.btnExtraFunctions)
        Me.panelRight.Controls.Add(Me.btnShowData)
        Me.panelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.panelRight.Location = New System.Drawing.Point(1383, 50)
        Me.panelRight.MinimumSize = New System.Drawing.Size(250, 0)
        Me.panelRight.Name = "panelRight"
        Me.panelRight.Size = New System.Drawing.Size(250, 914)
        Me.panelRight.TabIndex = 0
        '
        'groupBoxCabina
        '
        Me.groupBoxCabina.Controls.Add(Me.comboCabinaSelector)
        Me.groupBoxCabina.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxCabina.Location = New System.Drawing.Point(12, 0)
        Me.groupBoxCabina.Name = "groupBoxCabina"
        Me.groupBoxCabina.Size = New System.Drawing.Size(226, 50)
        Me.groupBoxCabina.TabIndex = 0
        Me.groupBoxCabina.TabStop = False
        Me.groupBoxCabina.Text = "Selezione Cabina"
        '
        'comboCabinaSelector
        '
        Me.comboCabinaSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCabinaSelector.FormattingEnabled = True
        Me.comboCabinaSelector.Location = New System.Drawing.Point(6, 20)
        Me.comboCabinaSelector.Name = "comboCabinaSelector"
        Me.comboCabinaSelector.Size = New System.Drawing.Size(208, 23)
        Me.comboCabinaSelector.TabIndex = 0
        '
        'groupBoxData
        '
        Me.groupBoxData.Controls.Add(Me.comboDateSelector)
        Me.groupBoxData.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxData.Location = New System.Drawing.Point(12, 56)
        Me.groupBoxData.Name = "groupBoxData"
        Me.groupBoxData.Size = New System.Drawing.Size(226, 53)
        Me.groupBoxData.TabIndex = 1
        Me.groupBoxData.TabStop = False
        Me.groupBoxData.Text = "Selezione Data"
        '
        'comboDateSelector
        '
        Me.comboDateSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboDateSelector.FormattingEnabled = True
        Me.comboDateSelector.Location = New System.Drawing.Point(6, 22)
        Me.comboDateSelector.Name = "comboDateSelector"
        Me.comboDateSelector.Size = New System.Drawing.Size(208, 23)
        Me.comboDateSelector.TabIndex = 0
        '
        'groupBoxFileSelector
        '
        Me.groupBoxFileSelector.Controls.Add(Me.comboFileSelector)
        Me.groupBoxFileSelector.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxFileSelector.Location = New System.Drawing.Point(12, 115)
        Me.groupBoxFileSelector.Name = "groupBoxFileSelector"
        Me.groupBoxFileSelector.Size = New System.Drawing.Size(226, 53)
        Me.groupBoxFileSelector.TabIndex = 2
        Me.groupBoxFileSelector.TabStop = False
        Me.groupBoxFileSelector.Text = "Selezione File"
        '
        'comboFileSelector
        '
        Me.comboFileSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFileSelector.FormattingEnabled = True
        Me.comboFileSelector.Location = New System.Drawing.Point(6, 22)
        Me.comboFileSelector.Name = "comboFileSelector"
        Me.comboFileSelector.Size = New System.Drawing.Size(208, 23)
        Me.comboFileSelector.TabIndex = 0
        '
        'groupBoxMouseTime
        '
        Me.groupBoxMouseTime.Controls.Add(Me.lblMouseTime)
        Me.groupBoxMouseTime.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxMouseTime.Location = New System.Drawing.Point(12, 174)
        Me.groupBoxMouseTime.Name = "groupBoxMouseTime"
        Me.groupBoxMouseTime.Size = New System.Drawing.Size(226, 55)
        Me.groupBoxMouseTime.TabIndex = 2
        Me.groupBoxMouseTime.TabStop = False
        Me.groupBoxMouseTime.Text = "Orario Puntatore"
        '
        'lblMouseTime
        '
        Me.lblMouseTime.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMouseTime.Location = New System.Drawing.Point(6, 16)
        Me.lblMouseTime.Name = "lblMouseTime"
        Me.lblMouseTime.Size = New System.Drawing.Size(214, 21)
        Me.lblMouseTime.TabIndex = 0
        Me.lblMouseTime.Text = "-"
        Me.lblMouseTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'groupBoxPeriodInfo
        '
        Me.groupBoxPeriodInfo.Controls.Add(Me.lblPeriodInfo)
        Me.groupBoxPeriodInfo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxPeriodInfo.Location = New System.Drawing.Point(12, 235)
        Me.groupBoxPeriodInfo.Name = "groupBoxPeriodInfo"
        Me.groupBoxPeriodInfo.Size = New System.Drawing.Size(226, 88)
        Me.groupBoxPeriodInfo.TabIndex = 2
        Me.groupBoxPeriodInfo.TabStop = False
        Me.groupBoxPeriodInfo.Text = "Informazioni Periodo"
        '
        'lblPeriodInfo
        '
        Me.lblPeriodInfo.Location = New System.Drawing.Point(6, 22)
        Me.lblPeriodInfo.Name = "lblPeriodInfo"
        Me.lblPeriodInfo.Size = New System.Drawing.Size(214, 53)
        Me.lblPeriodInfo.TabIndex = 0
        Me.lblPeriodInfo.Text = "-"
        Me.lblPeriodInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'groupBoxLegenda
        '
        Me.groupBoxLegenda.Controls.Add(Me.Label3)
        Me.groupBoxLegenda.Controls.Add(Me.Label2)
        Me.groupBoxLegenda.Controls.Add(Me.LabelDivisor1)
        Me.groupBoxLegenda.Controls.Add(Me.chkGuideOre)
        Me.groupBoxLegenda.Controls.Add(Me.chkGuideGiorni)
        Me.groupBoxLegenda.Controls.Add(Me.chkGapTemporali)
        Me.groupBoxLegenda.Controls.Add(Me.spinGapThreshold)
        Me.groupBoxLegenda.Controls.Add(Me.lblGapThreshold)
        Me.groupBoxLegenda.Controls.Add(Me.chkGuideFile)
        Me.groupBoxLegenda.Controls.Add(Me.panelGuideFile)
        Me.groupBoxLegenda.Controls.Add(Me.panelGuideGiorni)
        Me.groupBoxLegenda.Controls.Add(Me.panelGuideOre)
        Me.groupBoxLegenda.Controls.Add(Me.chkUmidRil)
        Me.groupBoxLegenda.Controls.Add(Me.panelColorUmidRil)
        Me.groupBoxLegenda.Controls.Add(Me.lblMarciaValue)
        Me.groupBoxLegenda.Controls.Add(Me.lblUmidRilValue)
        Me.groupBoxLegenda.Controls.Add(Me.lblArrestoValue)
        Me.groupBoxLegenda.Controls.Add(Me.lblUmidSetValue)
        Me.groupBoxLegenda.Controls.Add(Me.lblTempSetValue)
        Me.groupBoxLegenda.Controls.Add(Me.lblTempRilValue)
        Me.groupBoxLegenda.Controls.Add(Me.panelColorMarcia)
        Me.groupBoxLegenda.Controls.Add(Me.panelColorArresto)
        Me.groupBoxLegenda.Controls.Add(Me.panelColorUmidSet)
        Me.groupBoxLegenda.Controls.Add(Me.panelColorTempSet)
        Me.groupBoxLegenda.Controls.Add(Me.panelColorTempRil)
        Me.groupBoxLegenda.Controls.Add(Me.chkMarcia)
        Me.groupBoxLegenda.Controls.Add(Me.chkArresto)
        Me.groupBoxLegenda.Controls.Add(Me.chkUmidSet)
        Me.groupBoxLegenda.Controls.Add(Me.chkTempSet)
        Me.groupBoxLegenda.Controls.Add(Me.chkTempRil)
        Me.groupBoxLegenda.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxLegenda.Location = New System.Drawing.Point(12, 329)
        Me.groupBoxLegenda.Name = "groupBoxLegenda"
        Me.groupBoxLegenda.Size = New System.Drawing.Size(226, 287)
        Me.groupBoxLegenda.TabIndex = 3
        Me.groupBoxLegenda.TabStop = False
        Me.groupBoxLegenda.Text = "Informazioni Punto e Legenda"
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Location = New System.Drawing.Point(0, 67)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(226, 2)
        Me.Label3.TabIndex = 22
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Location = New System.Drawing.Point(0, 117)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(226, 2)
        Me.Label2.TabIndex = 21
        '
        'LabelDivisor1
        '
        Me.LabelDivisor1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelDivisor1.Location = New System.Drawing.Point(0, 169)
        Me.LabelDivisor1.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelDivisor1.Name = "LabelDivisor1"
        Me.LabelDivisor1.Size = New System.Drawing.Size(226, 2)
        Me.LabelDivisor1.TabIndex = 20
        '
        'chkGuideOre
        '
        Me.chkGuideOre.AutoSize = True
        Me.chkGuideOre.Checked = True
        Me.chkGuideOre.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGuideOre.Location = New System.Drawing.Point(5, 208)
        Me.chkGuideOre.Name = "chkGuideOre"
        Me.chkGuideOre.Size = New System.Drawing.Size(83, 19)
        Me.chkGuideOre.TabIndex = 13
        Me.chkGuideOre.Text = "Guide Ore"
        Me.chkGuideOre.UseVisualStyleBackColor = True
        '
        'chkGuideGiorni
        '
        Me.chkGuideGiorni.AutoSize = True
        Me.chkGuideGiorni.Checked = True
        Me.chkGuideGiorni.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGuideGiorni.Location = New System.Drawing.Point(5, 183)
        Me.chkGuideGiorni.Name = "chkGuideGiorni"
        Me.chkGuideGiorni.Size = New System.Drawing.Size(96, 19)
        Me.chkGuideGiorni.TabIndex = 12
        Me.chkGuideGiorni.Text = "Guide Giorni"
        Me.chkGuideGiorni.UseVisualStyleBackColor = True
        '
        'chkGapTemporali
        '
        Me.chkGapTemporali.AutoSize = True
        Me.chkGapTemporali.Checked = True
        Me.chkGapTemporali.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGapTemporali.Location = New System.Drawing.Point(5, 233)
        Me.chkGapTemporali.Name = "chkGapTemporali"
        Me.chkGapTemporali.Size = New System.Drawing.Size(106, 19)
        Me.chkGapTemporali.TabIndex = 14
        Me.chkGapTemporali.Text = "Gap Temporali"
        Me.chkGapTemporali.UseVisualStyleBackColor = True
        '
        'spinGapThreshold
        '
        Me.spinGapThreshold.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.spinGapThreshold.Location = New System.Drawing.Point(142, 229)
        Me.spinGapThreshold.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.spinGapThreshold.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spinGapThreshold.Name = "spinGapThreshold"
        Me.spinGapThreshold.Size = New System.Drawing.Size(50, 23)
        Me.spinGapThreshold.TabIndex = 15
        Me.spinGapThreshold.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'lblGapThreshold
        '
        Me.lblGapThreshold.AutoSize = True
        Me.lblGapThreshold.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblGapThreshold.Location = New System.Drawing.Point(193, 233)
        Me.lblGapThreshold.Name = "lblGapThreshold"
        Me.lblGapThreshold.Size = New System.Drawing.Size(28, 15)
        Me.lblGapThreshold.TabIndex = 16
        Me.lblGapThreshold.Text = "min"
        '
        'chkGuideFile
        '
        Me.chkGuideFile.AutoSize = True
        Me.chkGuideFile.Checked = True
        Me.chkGuideFile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGuideFile.Location = New System.Drawing.Point(5, 258)
        Me.chkGuideFile.Name = "chkGuideFile"
        Me.chkGuideFile.Size = New System.Drawing.Size(81, 19)
        Me.chkGuideFile.TabIndex = 17
        Me.chkGuideFile.Text = "Guide File"
        Me.chkGuideFile.UseVisualStyleBackColor = True
        '
        'panelGuideFile
        '
        Me.panelGuideFile.BackColor = System.Drawing.SystemColors.Control
        Me.panelGuideFile.Location = New System.Drawing.Point(142, 258)
        Me.panelGuideFile.Name = "panelGuideFile"
        Me.panelGuideFile.Size = New System.Drawing.Size(50, 19)
        Me.panelGuideFile.TabIndex = 18
        '
        'panelGuideGiorni
        '
        Me.panelGuideGiorni.BackColor = System.Drawing.SystemColors.Control
        Me.panelGuideGiorni.Location = New System.Drawing.Point(142, 183)
        Me.panelGuideGiorni.Name = "panelGuideGiorni"
        Me.panelGuideGiorni.Size = New System.Drawing.Size(50, 19)
        Me.panelGuideGiorni.TabIndex = 19
        '
        'panelGuideOre
        '
        Me.panelGuideOre.BackColor = System.Drawing.SystemColors.Control
        Me.panelGuideOre.Location = New System.Drawing.Point(142, 208)
        Me.panelGuideOre.Name = "panelGuideOre"
        Me.panelGuideOre.Size = New System.Drawing.Size(50, 19)
        Me.panelGuideOre.TabIndex = 20
        '
        'chkUmidRil
        '
        Me.chkUmidRil.AutoSize = True
        Me.chkUmidRil.Checked = True
        Me.chkUmidRil.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUmidRil.Location = New System.Drawing.Point(6, 72)
        Me.chkUmidRil.Name = "chkUmidRil"
        Me.chkUmidRil.Size = New System.Drawing.Size(92, 19)
        Me.chkUmidRil.TabIndex = 1
        Me.chkUmidRil.Text = "Umid. Ril. %"
        Me.chkUmidRil.UseVisualStyleBackColor = True
        '
        'panelColorUmidRil
        '
        Me.panelColorUmidRil.BackColor = System.Drawing.Color.DarkGoldenrod
        Me.panelColorUmidRil.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelColorUmidRil.Location = New System.Drawing.Point(105, 74)
        Me.panelColorUmidRil.Name = "panelColorUmidRil"
        Me.panelColorUmidRil.Size = New System.Drawing.Size(14, 14)
        Me.panelColorUmidRil.TabIndex = 15
        '
        'lblMarciaValue
        '
        Me.lblMarciaValue.AutoSize = True
        Me.lblMarciaValue.Location = New System.Drawing.Point(120, 147)
        Me.lblMarciaValue.Name = "lblMarciaValue"
        Me.lblMarciaValue.Size = New System.Drawing.Size(12, 15)
        Me.lblMarciaValue.TabIndex = 11
        Me.lblMarciaValue.Text = "-"
        '
        'lblUmidRilValue
        '
        Me.lblUmidRilValue.AutoSize = True
        Me.lblUmidRilValue.Location = New System.Drawing.Point(120, 72)
        Me.lblUmidRilValue.Name = "lblUmidRilValue"
        Me.lblUmidRilValue.Size = New System.Drawing.Size(12, 15)
        Me.lblUmidRilValue.TabIndex = 7
        Me.lblUmidRilValue.Text = "-"
        '
        'lblArrestoValue
        '
        Me.lblArrestoValue.AutoSize = True
        Me.lblArrestoValue.Location = New System.Drawing.Point(120, 122)
        Me.lblArrestoValue.Name = "lblArrestoValue"
        Me.lblArrestoValue.Size = New System.Drawing.Size(12, 15)
        Me.lblArrestoValue.TabIndex = 10
        Me.lblArrestoValue.Text = "-"
        '
        'lblUmidSetValue
        '
        Me.lblUmidSetValue.AutoSize = True
        Me.lblUmidSetValue.Location = New System.Drawing.Point(120, 97)
        Me.lblUmidSetValue.Name = "lblUmidSetValue"
        Me.lblUmidSetValue.Size = New System.Drawing.Size(12, 15)
        Me.lblUmidSetValue.TabIndex = 9
        Me.lblUmidSetValue.Text = "-"
        '
        'lblTempSetValue
        '
        Me.lblTempSetValue.AutoSize = True
        Me.lblTempSetValue.Location = New System.Drawing.Point(120, 47)
        Me.lblTempSetValue.Name = "lblTempSetValue"
        Me.lblTempSetValue.Size = New System.Drawing.Size(12, 15)
        Me.lblTempSetValue.TabIndex = 8
        Me.lblTempSetValue.Text = "-"
        '
        'lblTempRilValue
        '
        Me.lblTempRilValue.AutoSize = True
        Me.lblTempRilValue.Location = New System.Drawing.Point(120, 22)
        Me.lblTempRilValue.Name = "lblTempRilValue"
        Me.lblTempRilValue.Size = New System.Drawing.Size(12, 15)
        Me.lblTempRilValue.TabIndex = 6
        Me.lblTempRilValue.Text = "-"
        '
        'panelColorMarcia
        '
        Me.panelColorMarcia.BackColor = System.Drawing.Color.Magenta
        Me.panelColorMarcia.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelColorMarcia.Location = New System.Drawing.Point(105, 149)
        Me.panelColorMarcia.Name = "panelColorMarcia"
        Me.panelColorMarcia.Size = New System.Drawing.Size(14, 14)
        Me.panelColorMarcia.TabIndex = 19
        '
        'panelColorArresto
        '
        Me.panelColorArresto.BackColor = System.Drawing.Color.Black
        Me.panelColorArresto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelColorArresto.Location = New System.Drawing.Point(105, 124)
        Me.panelColorArresto.Name = "panelColorArresto"
        Me.panelColorArresto.Size = New System.Drawing.Size(14, 14)
        Me.panelColorArresto.TabIndex = 18
        '
        'panelColorUmidSet
        '
        Me.panelColorUmidSet.BackColor = System.Drawing.Color.Cyan
        Me.panelColorUmidSet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelColorUmidSet.Location = New System.Drawing.Point(105, 99)
        Me.panelColorUmidSet.Name = "panelColorUmidSet"
        Me.panelColorUmidSet.Size = New System.Drawing.Size(14, 14)
        Me.panelColorUmidSet.TabIndex = 17
        '
        'panelColorTempSet
        '
        Me.panelColorTempSet.BackColor = System.Drawing.Color.Blue
        Me.panelColorTempSet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelColorTempSet.Location = New System.Drawing.Point(105, 49)
        Me.panelColorTempSet.Name = "panelColorTempSet"
        Me.panelColorTempSet.Size = New System.Drawing.Size(14, 14)
        Me.panelColorTempSet.TabIndex = 16
        '
        'panelColorTempRil
        '
        Me.panelColorTempRil.BackColor = System.Drawing.Color.Red
        Me.panelColorTempRil.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelColorTempRil.Location = New System.Drawing.Point(105, 24)
        Me.panelColorTempRil.Name = "panelColorTempRil"
        Me.panelColorTempRil.Size = New System.Drawing.Size(14, 14)
        Me.panelColorTempRil.TabIndex = 14
        '
        'chkMarcia
        '
        Me.chkMarcia.AutoSize = True
        Me.chkMarcia.Checked = True
        Me.chkMarcia.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMarcia.Location = New System.Drawing.Point(6, 147)
        Me.chkMarcia.Name = "chkMarcia"
        Me.chkMarcia.Size = New System.Drawing.Size(63, 19)
        Me.chkMarcia.TabIndex = 5
        Me.chkMarcia.Text = "Marcia"
        Me.chkMarcia.UseVisualStyleBackColor = True
        '
        'chkArresto
        '
        Me.chkArresto.AutoSize = True
        Me.chkArresto.Checked = True
        Me.chkArresto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkArresto.Location = New System.Drawing.Point(6, 122)
        Me.chkArresto.Name = "chkArresto"
        Me.chkArresto.Size = New System.Drawing.Size(68, 19)
        Me.chkArresto.TabIndex = 4
        Me.chkArresto.Text = "Arresto"
        Me.chkArresto.UseVisualStyleBackColor = True
        '
        'chkUmidSet
        '
        Me.chkUmidSet.AutoSize = True
        Me.chkUmidSet.Checked = True
        Me.chkUmidSet.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUmidSet.Location = New System.Drawing.Point(6, 97)
        Me.chkUmidSet.Name = "chkUmidSet"
        Me.chkUmidSet.Size = New System.Drawing.Size(94, 19)
        Me.chkUmidSet.TabIndex = 3
        Me.chkUmidSet.Text = "Umid. Set %"
        Me.chkUmidSet.UseVisualStyleBackColor = True
        '
        'chkTempSet
        '
        Me.chkTempSet.AutoSize = True
        Me.chkTempSet.Checked = True
        Me.chkTempSet.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTempSet.Location = New System.Drawing.Point(6, 47)
        Me.chkTempSet.Name = "chkTempSet"
        Me.chkTempSet.Size = New System.Drawing.Size(97, 19)
        Me.chkTempSet.TabIndex = 2
        Me.chkTempSet.Text = "Temp. Set °C"
        Me.chkTempSet.UseVisualStyleBackColor = True
        '
        'chkTempRil
        '
        Me.chkTempRil.AutoSize = True
        Me.chkTempRil.Checked = True
        Me.chkTempRil.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTempRil.Location = New System.Drawing.Point(6, 22)
        Me.chkTempRil.Name = "chkTempRil"
        Me.chkTempRil.Size = New System.Drawing.Size(95, 19)
        Me.chkTempRil.TabIndex = 0
        Me.chkTempRil.Text = "Temp. Ril. °C"
        Me.chkTempRil.UseVisualStyleBackColor = True
        '
        'groupBoxTimeWindow
        '
        Me.groupBoxTimeWindow.Controls.Add(Me.btnShowAll)
        Me.groupBoxTimeWindow.Controls.Add(Me.btnTimeNext)
        Me.groupBoxTimeWindow.Controls.Add(Me.btnTimePrev)
        Me.groupBoxTimeWindow.Controls.Add(Me.btnTimeApply)
        Me.groupBoxTimeWindow.Controls.Add(Me.spinTimeValue)
        Me.groupBoxTimeWindow.Controls.Add(Me.comboTimeUnit)
        Me.groupBoxTimeWindow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxTimeWindow.Location = New System.Drawing.Point(12, 622)
        Me.groupBoxTimeWindow.Name = "groupBoxTimeWindow"
        Me.groupBoxTimeWindow.Size = New System.Drawing.Size(226, 140)
        Me.groupBoxTimeWindow.TabIndex = 4
        Me.groupBoxTimeWindow.TabStop = False
        Me.groupBoxTimeWindow.Text = "Finestra Temporale"
        '
        'btnShowAll
        '
        Me.btnShowAll.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShowAll.Location = New System.Drawing.Point(6, 105)
        Me.btnShowAll.Name = "btnShowAll"
        Me.btnShowAll.Size = New System.Drawing.Size(208, 23)
        Me.btnShowAll.TabIndex = 5
        Me.btnShowAll.Text = "Visualizza Tutti i Dati"
        Me.btnShowAll.UseVisualStyleBackColor = True
        '
        'btnTimeNext
        '
        Me.btnTimeNext.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnTimeNext.Location = New System.Drawing.Point(110, 76)
        Me.btnTimeNext.Name = "btnTimeNext"
        Me.btnTimeNext.Size = New System.Drawing.Size(104, 23)
        Me.btnTimeNext.TabIndex = 4
        Me.btnTimeNext.Text = "Avanti →"
        Me.btnTimeNext.UseVisualStyleBackColor = True
        '
        'btnTimePrev
        '
        Me.btnTimePrev.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnTimePrev.Location = New System.Drawing.Point(6, 76)
        Me.btnTimePrev.Name = "btnTimePrev"
        Me.btnTimePrev.Size = New System.Drawing.Size(104, 23)
        Me.btnTimePrev.TabIndex = 3
        Me.btnTimePrev.Text = "← Indietro"
        Me.btnTimePrev.UseVisualStyleBackColor = True
        '
        'btnTimeApply
        '
        Me.btnTimeApply.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnTimeApply.Location = New System.Drawing.Point(6, 47)
        Me.btnTimeApply.Name = "btnTimeApply"
        Me.btnTimeApply.Size = New System.Drawing.Size(208, 23)
        Me.btnTimeApply.TabIndex = 2
        Me.btnTimeApply.Text = "Visualizza"
        Me.btnTimeApply.UseVisualStyleBackColor = True
        '
        'spinTimeValue
        '
        Me.spinTimeValue.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.spinTimeValue.Location = New System.Drawing.Point(110, 18)
        Me.spinTimeValue.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.spinTimeValue.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spinTimeValue.Name = "spinTimeValue"
        Me.spinTimeValue.Size = New System.Drawing.Size(104, 23)
        Me.spinTimeValue.TabIndex = 1
        Me.spinTimeValue.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'comboTimeUnit
        '
        Me.comboTimeUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTimeUnit.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.comboTimeUnit.FormattingEnabled = True
        Me.comboTimeUnit.Items.AddRange(New Object() {"Ore", "Giorni"})
        Me.comboTimeUnit.Location = New System.Drawing.Point(6, 18)
        Me.comboTimeUnit.Name = "comboTimeUnit"
        Me.comboTimeUnit.Size = New System.Drawing.Size(98, 23)
        Me.comboTimeUnit.TabIndex = 0
        '
        'groupBoxGraphControls
        '
        Me.groupBoxGraphControls.Controls.Add(Me.Label1)
        Me.groupBoxGraphControls.Controls.Add(Me.radioDarkMode)
        Me.groupBoxGraphControls.Controls.Add(Me.radioLightMode)
        Me.groupBoxGraphControls.Controls.Add(Me.spinXTicks)
        Me.groupBoxGraphControls.Controls.Add(Me.btnPrint)
        Me.groupBoxGraphControls.Controls.Add(Me.btnResetView)
        Me.groupBoxGraphControls.Controls.Add(Me.lblLineWidth)
        Me.groupBoxGraphControls.Controls.Add(Me.spinLineWidth)
        Me.groupBoxGraphControls.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxGraphControls.Location = New System.Drawing.Point(12, 750)
        Me.groupBoxGraphControls.Name = "groupBoxGraphControls"
        Me.groupBoxGraphControls.Size = New System.Drawing.Size(226, 132)
        Me.groupBoxGraphControls.TabIndex = 5
        Me.groupBoxGraphControls.TabStop = False
        Me.groupBoxGraphControls.Text = "Controlli Grafico"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label1.Location = New System.Drawing.Point(87, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 15)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Tick asse X:"
        '
        'radioDarkMode
        '
        Me.radioDarkMode.AutoSize = True
        Me.radioDarkMode.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.radioDarkMode.Location = New System.Drawing.Point(6, 104)
        Me.radioDarkMode.Name = "radioDarkMode"
        Me.radioDarkMode.Size = New System.Drawing.Size(49, 19)
        Me.radioDarkMode.TabIndex = 3
        Me.radioDarkMode.TabStop = True
        Me.radioDarkMode.Text = "Dark"
        Me.radioDarkMode.UseVisualStyleBackColor = True
        '
        'radioLightMode
        '
        Me.radioLightMode.AutoSize = True
        Me.radioLightMode.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.radioLightMode.Location = New System.Drawing.Point(162, 104)
        Me.radioLightMode.Name = "radioLightMode"
        Me.radioLightMode.Size = New System.Drawing.Size(52, 19)
        Me.radioLightMode.TabIndex = 4
        Me.radioLightMode.TabStop = True
        Me.radioLightMode.Text = "Light"
        Me.radioLightMode.UseVisualStyleBackColor = True
        '
        'spinXTicks
        '
        Me.spinXTicks.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.spinXTicks.Location = New System.Drawing.Point(160, 46)
        Me.spinXTicks.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.spinXTicks.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.spinXTicks.Name = "spinXTicks"
        Me.spinXTicks.Size = New System.Drawing.Size(54, 23)
        Me.spinXTicks.TabIndex = 2
        Me.spinXTicks.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'btnPrint
        '
        Me.btnPrint.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnPrint.Location = New System.Drawing.Point(116, 75)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(98, 23)
        Me.btnPrint.TabIndex = 1
        Me.btnPrint.Text = "Stampa"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnResetView
        '
        Me.btnResetView.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnResetView.Location = New System.Drawing.Point(6, 75)
        Me.btnResetView.Name = "btnResetView"
        Me.btnResetView.Size = New System.Drawing.Size(98, 23)
        Me.btnResetView.TabIndex = 0
        Me.btnResetView.Text = "Reimposta Vista"
        Me.btnResetView.UseVisualStyleBackColor = True
        '
        'lblLineWidth
        '
        Me.lblLineWidth.AutoSize = True
        Me.lblLineWidth.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblLineWidth.Location = New System.Drawing.Point(67, 19)
        Me.lblLineWidth.Name = "lblLineWidth"
        Me.lblLineWidth.Size = New System.Drawing.Size(87, 15)
        Me.lblLineWidth.TabIndex = 4
        Me.lblLineWidth.Text = "Spessore Linee:"
        '
        'spinLineWidth
        '
        Me.spinLineWidth.DecimalPlaces = 1
        Me.spinLineWidth.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.spinLineWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.spinLineWidth.Location = New System.Drawing.Point(160, 17)
        Me.spinLineWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.spinLineWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spinLineWidth.Name = "spinLineWidth"
        Me.spinLineWidth.Size = New System.Drawing.Size(54, 23)
        Me.spinLineWidth.TabIndex = 3
        Me.spinLineWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnExtraFunctions
        '
        Me.btnExtraFunctions.Location = New System.Drawing.Point(12, 888)
        Me.btnExtraFunctions.Name = "btnExtraFunctions"
        Me.btnExtraFunctions.Size = New System.Drawing.Size(110, 23)
        Me.btnExtraFunctions.TabIndex = 6
        Me.btnExtraFunctions.Text = "Impostazioni"
        Me.btnExtraFunctions.UseVisualStyleBackColor = True
        '
        'btnShowData
        '
        Me.btnShowData.Location = New System.Drawing.Point(132, 888)
        Me.btnShowData.Name = "btnShowData"
        Me.btnShowData.Size = New System.Drawing.Size(106, 23)
        Me.btnShowData.TabIndex = 7
        Me.btnShowData.Text = "Visualizza Dati"
        Me.btnShowData.UseVisualStyleBackColor = True
        '
        'panelTop
        '
        Me.panelTop.Controls.Add(Me.LabelVersioneArchivio)
        Me.panelTop.Controls.Add(Me.btnInfo)
        Me.panelTop.Controls.Add(Me.btnImportFileDb)
        Me.panelTop.Controls.Add(Me.btnLiveMode)
        Me.panelTop.Controls.Add(Me.btnLivePrev)
        Me.panelTop.Controls.Add(Me.btnLiveNext)
        Me.panelTop.Controls.Add(Me.btnLiveExit)
        Me.panelTop.Controls.Add(Me.comboLiveFileSelector)
        Me.panelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelTop.Location = New System.Drawing.Point(0, 0)
        Me.panelTop.Name = "panelTop"
        Me.panelTop.Size = New System.Drawing.Size(1633, 50)
        Me.panelTop.TabIndex = 1
        '
        'LabelVersioneArchivio
        '
        Me.LabelVersioneArchivio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelVersioneArchivio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelVersioneArchivio.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVersioneArchivio.Location = New System.Drawing.Point(1395, 13)
        Me.LabelVersioneArchivio.Name = "LabelVersioneArchivio"
        Me.LabelVersioneArchivio.Size = New System.Drawing.Size(226, 25)
        Me.LabelVersioneArchivio.TabIndex = 8
        Me.LabelVersioneArchivio.Text = "Archivio Prima Versione"
        Me.LabelVersioneArchivio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnInfo
        '
        Me.btnInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnInfo.Location = New System.Drawing.Point(288, 12)
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(66, 26)
        Me.btnInfo.TabIndex = 2
        Me.btnInfo.Text = "Info"
        Me.btnInfo.UseVisualStyleBackColor = True
        '
        'btnImportFileDb
        '
        Me.btnImportFileDb.Location = New System.Drawing.Point(12, 12)
        Me.btnImportFileDb.Name = "btnImportFileDb"
        Me.btnImportFileDb.Size = New System.Drawing.Size(132, 26)
        Me.btnImportFileDb.TabIndex = 0
        Me.btnImportFileDb.Text = "Importa in DB"
        Me.btnImportFileDb.UseVisualStyleBackColor = True
        '
        'btnLiveMode
        '
        Me.btnLiveMode.Location = New System.Drawing.Point(150, 12)
        Me.btnLiveMode.Name = "btnLiveMode"
        Me.btnLiveMode.Size = New System.Drawing.Size(132, 26)
        Me.btnLiveMode.TabIndex = 3
        Me.btnLiveMode.Text = "Modalità Live"
        Me.btnLiveMode.UseVisualStyleBackColor = True
        '
        'btnLivePrev
        '
        Me.btnLivePrev.Location = New System.Drawing.Point(594, 15)
        Me.btnLivePrev.Name = "btnLivePrev"
        Me.btnLivePrev.Size = New System.Drawing.Size(66, 23)
        Me.btnLivePrev.TabIndex = 4
        Me.btnLivePrev.Text = "← Prev"
        Me.btnLivePrev.UseVisualStyleBackColor = True
        Me.btnLivePrev.Visible = False
        '
        'btnLiveNext
        '
        Me.btnLiveNext.Location = New System.Drawing.Point(666, 15)
        Me.btnLiveNext.Name = "btnLiveNext"
        Me.btnLiveNext.Size = New System.Drawing.Size(66, 23)
        Me.btnLiveNext.TabIndex = 5
        Me.btnLiveNext.Text = "Next →"
        Me.btnLiveNext.UseVisualStyleBackColor = True
        Me.btnLiveNext.Visible = False
        '
        'btnLiveExit
        '
        Me.btnLiveExit.Location = New System.Drawing.Point(1044, 15)
        Me.btnLiveExit.Name = "btnLiveExit"
        Me.btnLiveExit.Size = New System.Drawing.Size(100, 23)
        Me.btnLiveExit.TabIndex = 6
        Me.btnLiveExit.Text = "Esci da Live"
        Me.btnLiveExit.UseVisualStyleBackColor = True
        Me.btnLiveExit.Visible = False
        '
        'comboLiveFileSelector
        '
        Me.comboLiveFileSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboLiveFileSelector.FormattingEnabled = True
        Me.comboLiveFileSelector.Location = New System.Drawing.Point(738, 15)
        Me.comboLiveFileSelector.Name = "comboLiveFileSelector"
        Me.comboLiveFileSelector.Size = New System.Drawing.Size(300, 23)
        Me.comboLiveFileSelector.TabIndex = 7
        Me.comboLiveFileSelector.Visible = False
        '
        'statusStrip
        '
        Me.statusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel, Me.statusFileNameLabel, Me.statusProgressBar})
        Me.statusStrip.Location = New System.Drawing.Point(0, 964)
        Me.statusStrip.Name = "statusStrip"
        Me.statusStrip.Size = New System.Drawing.Size(1633, 22)
        Me.statusStrip.TabIndex = 2
        Me.statusStrip.Text = "statusStrip1"
        '
        'statusLabel
        '
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(43, 17)
        Me.statusLabel.Text = "Pronto"
        '
        'statusFileNameLabel
        '
        Me.statusFileNameLabel.Name = "statusFileNameLabel"
        Me.statusFileNameLabel.Size = New System.Drawing.Size(1575, 17)
        Me.statusFileNameLabel.Spring = True
        Me.statusFileNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'statusProgressBar
        '
        Me.statusProgressBar.Name = "statusProgressBar"
        Me.statusProgressBar.Size = New System.Drawing.Size(200, 16)
        Me.statusProgressBar.Visible = False
        '
        'importWorker
        '
        Me.importWorker.WorkerReportsProgress = True
        Me.importWorker.WorkerSupportsCancellation = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1633, 986)
        Me.Controls.Add(Me.panelRight)
        Me.Controls.Add(Me.panelTop)
        Me.Controls.Add(Me.statusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "ScadaViewer"
        Me.panelRight.ResumeLayout(False)
        Me.groupBoxCabina.ResumeLayout(False)
        Me.groupBoxData.ResumeLayout(False)
        Me.groupBoxFileSelector.ResumeLayout(False)
        Me.groupBoxMouseTime.ResumeLayout(False)
        Me.groupBoxPeriodInfo.ResumeLayout(False)
        Me.groupBoxLegenda.ResumeLayout(False)
        Me.groupBoxLegenda.PerformLayout()
        CType(Me.spinGapThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupBoxTimeWindow.ResumeLayout(False)
        CType(Me.spinTimeValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupBoxGraphControls.ResumeLayout(False)
        Me.groupBoxGraphControls.PerformLayout()
        CType(Me.spinXTicks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spinLineWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelTop.ResumeLayout(False)
        Me.statusStrip.ResumeLayout(False)
        Me.statusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
