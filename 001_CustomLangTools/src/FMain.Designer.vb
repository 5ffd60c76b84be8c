Partial Class FMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FMain))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.pctSerialPortState = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusBar1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.StatusBar2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnExit = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnNew = New System.Windows.Forms.ToolStripButton()
        Me.btnOpen = New System.Windows.Forms.ToolStripButton()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.btnSaveAs = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnFind = New System.Windows.Forms.ToolStripButton()
        Me.btnLanguage = New System.Windows.Forms.ToolStripButton()
        Me.btnSerialPortConfiguration = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAbout = New System.Windows.Forms.ToolStripButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmbSections = New System.Windows.Forms.ComboBox()
        Me.lblSearchSrcLang = New System.Windows.Forms.Label()
        Me.btnCpyAllSrcLang = New System.Windows.Forms.Button()
        Me.ListBox1 = New CustomLangTools.UScrollList()
        Me.txtSearchSrcLang = New System.Windows.Forms.TextBox()
        Me.btnCpySrcLang = New System.Windows.Forms.Button()
        Me.btnSearchSrcLang = New System.Windows.Forms.Button()
        Me.txtSrcLangText = New System.Windows.Forms.TextBox()
        Me.cmbLanguages = New System.Windows.Forms.ComboBox()
        Me.btnReadTexts = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbtnBoth = New System.Windows.Forms.RadioButton()
        Me.rbtnWarnings = New System.Windows.Forms.RadioButton()
        Me.rbtnErrors = New System.Windows.Forms.RadioButton()
        Me.btnDownCustomLang = New System.Windows.Forms.Button()
        Me.btnUpCustomLang = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnGoTo = New System.Windows.Forms.Button()
        Me.btnReplace = New System.Windows.Forms.Button()
        Me.lblSearchCustomLang = New System.Windows.Forms.Label()
        Me.lblMaxLenght = New System.Windows.Forms.Label()
        Me.lblWarningText = New System.Windows.Forms.Label()
        Me.lblWarningImg = New System.Windows.Forms.Label()
        Me.ListBox2 = New CustomLangTools.UScrollList()
        Me.btnSearchCustomLang = New System.Windows.Forms.Button()
        Me.txtSearchCustomLang = New System.Windows.Forms.TextBox()
        Me.lblCodePage = New System.Windows.Forms.Label()
        Me.txtCustomLangText = New System.Windows.Forms.TextBox()
        Me.lblCustomLangDescr = New System.Windows.Forms.Label()
        Me.lblCustomLangLabel = New System.Windows.Forms.Label()
        Me.btnSendCustomTexts = New System.Windows.Forms.Button()
        Me.btnGetCustomTexts = New System.Windows.Forms.Button()
        Me.cmbCodepages = New System.Windows.Forms.ComboBox()
        Me.txtCustomLangDescr = New System.Windows.Forms.TextBox()
        Me.txtCustomLangLbl = New System.Windows.Forms.TextBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnVerify = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.tmrSerial = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListFlags = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSaveRes = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "green_scale.ICO")
        Me.ImageList1.Images.SetKeyName(1, "red_scale.ICO")
        Me.ImageList1.Images.SetKeyName(2, "yellow_SCALE.ICO")
        Me.ImageList1.Images.SetKeyName(3, "comdisabled.ico")
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "com.ico")
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pctSerialPortState, Me.StatusBar1, Me.ToolStripProgressBar1, Me.StatusBar2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 616)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(778, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'pctSerialPortState
        '
        Me.pctSerialPortState.Name = "pctSerialPortState"
        Me.pctSerialPortState.Size = New System.Drawing.Size(13, 17)
        Me.pctSerialPortState.Text = ".."
        '
        'StatusBar1
        '
        Me.StatusBar1.AutoSize = False
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(150, 17)
        Me.StatusBar1.Text = ".."
        Me.StatusBar1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(330, 16)
        '
        'StatusBar2
        '
        Me.StatusBar2.AutoSize = False
        Me.StatusBar2.Name = "StatusBar2"
        Me.StatusBar2.Size = New System.Drawing.Size(215, 17)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnExit, Me.ToolStripSeparator1, Me.btnNew, Me.btnOpen, Me.btnSave, Me.btnSaveAs, Me.ToolStripSeparator2, Me.btnFind, Me.btnLanguage, Me.btnSerialPortConfiguration, Me.ToolStripSeparator3, Me.btnAbout})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(778, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnExit
        '
        Me.btnExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExit.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.btnExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(23, 22)
        Me.btnExit.Text = "ToolStripButton1"
        Me.btnExit.ToolTipText = DTXT_TOOLTIP_EXIT
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnNew
        '
        Me.btnNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNew.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.btnNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(23, 22)
        Me.btnNew.Text = "ToolStripButton2"
        Me.btnNew.ToolTipText = DTXT_TOOLTIP_NEW
        '
        'btnOpen
        '
        Me.btnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOpen.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.btnOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(23, 22)
        Me.btnOpen.Text = "ToolStripButton4"
        Me.btnOpen.ToolTipText = "Open"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSave.Image = CType(resources.GetObject("ToolStripButton6.Image"), System.Drawing.Image)
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(23, 22)
        Me.btnSave.Text = "ToolStripButton6"
        Me.btnSave.ToolTipText = "Save"
        '
        'btnSaveAs
        '
        Me.btnSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSaveAs.Image = CType(resources.GetObject("ToolStripButton7.Image"), System.Drawing.Image)
        Me.btnSaveAs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.Size = New System.Drawing.Size(23, 22)
        Me.btnSaveAs.Text = "ToolStripButton7"
        Me.btnSaveAs.ToolTipText = "Save As..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnFind
        '
        Me.btnFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFind.Image = CType(resources.GetObject("ToolStripButton8.Image"), System.Drawing.Image)
        Me.btnFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(23, 22)
        Me.btnFind.Text = "ToolStripButton8"
        Me.btnFind.ToolTipText = "Find"
        '
        'btnLanguage
        '
        Me.btnLanguage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLanguage.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.btnLanguage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLanguage.Name = "btnLanguage"
        Me.btnLanguage.Size = New System.Drawing.Size(23, 22)
        Me.btnLanguage.Text = "ToolStripButton3"
        Me.btnLanguage.ToolTipText = DTXT_TOOLTIP_LANGUAGE
        '
        'btnSerialPortConfiguration
        '
        Me.btnSerialPortConfiguration.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSerialPortConfiguration.Image = CType(resources.GetObject("btnSerialPortConfiguration.Image"), System.Drawing.Image)
        Me.btnSerialPortConfiguration.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSerialPortConfiguration.Name = "btnSerialPortConfiguration"
        Me.btnSerialPortConfiguration.Size = New System.Drawing.Size(23, 22)
        Me.btnSerialPortConfiguration.Text = DTXT_TOOLTIP_COMMUNICATION
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'btnAbout
        '
        Me.btnAbout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAbout.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        Me.btnAbout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(23, 22)
        Me.btnAbout.Text = "ToolStripButton5"
        Me.btnAbout.ToolTipText = DTXT_TOOLTIP_ABOUT
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbSections)
        Me.GroupBox1.Controls.Add(Me.lblSearchSrcLang)
        Me.GroupBox1.Controls.Add(Me.btnCpyAllSrcLang)
        Me.GroupBox1.Controls.Add(Me.ListBox1)
        Me.GroupBox1.Controls.Add(Me.txtSearchSrcLang)
        Me.GroupBox1.Controls.Add(Me.btnCpySrcLang)
        Me.GroupBox1.Controls.Add(Me.btnSearchSrcLang)
        Me.GroupBox1.Controls.Add(Me.txtSrcLangText)
        Me.GroupBox1.Controls.Add(Me.cmbLanguages)
        Me.GroupBox1.Controls.Add(Me.btnReadTexts)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(12, 44)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(375, 523)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = DTXT_GROUPBOX1
        '
        'cmbSections
        '
        Me.cmbSections.DropDownHeight = 300
        Me.cmbSections.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSections.DropDownWidth = 300
        Me.cmbSections.FormattingEnabled = True
        Me.cmbSections.IntegralHeight = False
        Me.cmbSections.Location = New System.Drawing.Point(6, 34)
        Me.cmbSections.Name = "cmbSections"
        Me.cmbSections.Size = New System.Drawing.Size(103, 21)
        Me.cmbSections.TabIndex = 10
        '
        'lblSearchSrcLang
        '
        Me.lblSearchSrcLang.Location = New System.Drawing.Point(115, 420)
        Me.lblSearchSrcLang.Name = "lblSearchSrcLang"
        Me.lblSearchSrcLang.Size = New System.Drawing.Size(251, 13)
        Me.lblSearchSrcLang.TabIndex = 9
        Me.lblSearchSrcLang.Text = "Found: 0 times"
        '
        'btnCpyAllSrcLang
        '
        Me.btnCpyAllSrcLang.Location = New System.Drawing.Point(6, 103)
        Me.btnCpyAllSrcLang.Name = "btnCpyAllSrcLang"
        Me.btnCpyAllSrcLang.Size = New System.Drawing.Size(103, 35)
        Me.btnCpyAllSrcLang.TabIndex = 8
        Me.btnCpyAllSrcLang.Text = DTXT_COPY_ALL_BUTTON
        Me.btnCpyAllSrcLang.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListBox1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 14
        Me.ListBox1.Location = New System.Drawing.Point(115, 62)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(254, 354)
        Me.ListBox1.TabIndex = 7
        '
        'txtSearchSrcLang
        '
        Me.txtSearchSrcLang.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearchSrcLang.Location = New System.Drawing.Point(115, 435)
        Me.txtSearchSrcLang.Name = "txtSearchSrcLang"
        Me.txtSearchSrcLang.Size = New System.Drawing.Size(254, 20)
        Me.txtSearchSrcLang.TabIndex = 6
        '
        'btnCpySrcLang
        '
        Me.btnCpySrcLang.Location = New System.Drawing.Point(6, 62)
        Me.btnCpySrcLang.Name = "btnCpySrcLang"
        Me.btnCpySrcLang.Size = New System.Drawing.Size(103, 35)
        Me.btnCpySrcLang.TabIndex = 5
        Me.btnCpySrcLang.Text = DTXT_MNULIST_COPY_TORIGHT
        Me.btnCpySrcLang.UseVisualStyleBackColor = True
        '
        'btnSearchSrcLang
        '
        Me.btnSearchSrcLang.Location = New System.Drawing.Point(6, 433)
        Me.btnSearchSrcLang.Name = "btnSearchSrcLang"
        Me.btnSearchSrcLang.Size = New System.Drawing.Size(103, 23)
        Me.btnSearchSrcLang.TabIndex = 4
        Me.btnSearchSrcLang.Text = "Find"
        Me.btnSearchSrcLang.UseVisualStyleBackColor = True
        '
        'txtSrcLangText
        '
        Me.txtSrcLangText.Enabled = False
        Me.txtSrcLangText.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSrcLangText.Location = New System.Drawing.Point(6, 488)
        Me.txtSrcLangText.Name = "txtSrcLangText"
        Me.txtSrcLangText.Size = New System.Drawing.Size(363, 26)
        Me.txtSrcLangText.TabIndex = 3
        '
        'cmbLanguages
        '
        Me.cmbLanguages.AutoCompleteCustomSource.AddRange(New String() {"1234567890123456"})
        Me.cmbLanguages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguages.FormattingEnabled = True
        Me.cmbLanguages.Location = New System.Drawing.Point(115, 34)
        Me.cmbLanguages.Name = "cmbLanguages"
        Me.cmbLanguages.Size = New System.Drawing.Size(173, 21)
        Me.cmbLanguages.TabIndex = 2
        '
        'btnReadTexts
        '
        Me.btnReadTexts.Location = New System.Drawing.Point(294, 32)
        Me.btnReadTexts.Name = "btnReadTexts"
        Me.btnReadTexts.Size = New System.Drawing.Size(75, 23)
        Me.btnReadTexts.TabIndex = 1
        Me.btnReadTexts.Text = "Get Texts"
        Me.btnReadTexts.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbtnBoth)
        Me.GroupBox3.Controls.Add(Me.rbtnWarnings)
        Me.GroupBox3.Controls.Add(Me.rbtnErrors)
        Me.GroupBox3.Controls.Add(Me.btnDownCustomLang)
        Me.GroupBox3.Controls.Add(Me.btnUpCustomLang)
        Me.GroupBox3.Enabled = False
        Me.GroupBox3.Location = New System.Drawing.Point(269, 228)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(100, 188)
        Me.GroupBox3.TabIndex = 24
        Me.GroupBox3.TabStop = False
        '
        'rbtnBoth
        '
        Me.rbtnBoth.Checked = True
        Me.rbtnBoth.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnBoth.Location = New System.Drawing.Point(6, 119)
        Me.rbtnBoth.Name = "rbtnBoth"
        Me.rbtnBoth.Size = New System.Drawing.Size(90, 17)
        Me.rbtnBoth.TabIndex = 33
        Me.rbtnBoth.TabStop = True
        Me.rbtnBoth.Text = DTXT_BOTH_RADIOBUTTON
        Me.rbtnBoth.UseVisualStyleBackColor = True
        '
        'rbtnWarnings
        '
        Me.rbtnWarnings.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnWarnings.Location = New System.Drawing.Point(6, 165)
        Me.rbtnWarnings.Name = "rbtnWarnings"
        Me.rbtnWarnings.Size = New System.Drawing.Size(90, 17)
        Me.rbtnWarnings.TabIndex = 32
        Me.rbtnWarnings.Text = "Warnings (0)"
        Me.rbtnWarnings.UseVisualStyleBackColor = True
        '
        'rbtnErrors
        '
        Me.rbtnErrors.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnErrors.Location = New System.Drawing.Point(6, 142)
        Me.rbtnErrors.Name = "rbtnErrors"
        Me.rbtnErrors.Size = New System.Drawing.Size(90, 17)
        Me.rbtnErrors.TabIndex = 31
        Me.rbtnErrors.Text = "Errors (0)"
        Me.rbtnErrors.UseVisualStyleBackColor = True
        '
        'btnDownCustomLang
        '
        Me.btnDownCustomLang.Image = CType(resources.GetObject("btnDownCustomLang.Image"), System.Drawing.Image)
        Me.btnDownCustomLang.Location = New System.Drawing.Point(32, 74)
        Me.btnDownCustomLang.Name = "btnDownCustomLang"
        Me.btnDownCustomLang.Size = New System.Drawing.Size(35, 35)
        Me.btnDownCustomLang.TabIndex = 30
        Me.btnDownCustomLang.UseVisualStyleBackColor = True
        '
        'btnUpCustomLang
        '
        Me.btnUpCustomLang.Image = CType(resources.GetObject("btnUpCustomLang.Image"), System.Drawing.Image)
        Me.btnUpCustomLang.Location = New System.Drawing.Point(32, 19)
        Me.btnUpCustomLang.Name = "btnUpCustomLang"
        Me.btnUpCustomLang.Size = New System.Drawing.Size(35, 35)
        Me.btnUpCustomLang.TabIndex = 29
        Me.btnUpCustomLang.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnRemove)
        Me.GroupBox2.Controls.Add(Me.btnGoTo)
        Me.GroupBox2.Controls.Add(Me.btnReplace)
        Me.GroupBox2.Controls.Add(Me.lblSearchCustomLang)
        Me.GroupBox2.Controls.Add(Me.lblMaxLenght)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.lblWarningText)
        Me.GroupBox2.Controls.Add(Me.lblWarningImg)
        Me.GroupBox2.Controls.Add(Me.ListBox2)
        Me.GroupBox2.Controls.Add(Me.btnSearchCustomLang)
        Me.GroupBox2.Controls.Add(Me.txtSearchCustomLang)
        Me.GroupBox2.Controls.Add(Me.lblCodePage)
        Me.GroupBox2.Controls.Add(Me.txtCustomLangText)
        Me.GroupBox2.Controls.Add(Me.lblCustomLangDescr)
        Me.GroupBox2.Controls.Add(Me.lblCustomLangLabel)
        Me.GroupBox2.Controls.Add(Me.btnSendCustomTexts)
        Me.GroupBox2.Controls.Add(Me.btnGetCustomTexts)
        Me.GroupBox2.Controls.Add(Me.cmbCodepages)
        Me.GroupBox2.Controls.Add(Me.txtCustomLangDescr)
        Me.GroupBox2.Controls.Add(Me.txtCustomLangLbl)
        Me.GroupBox2.Enabled = False
        Me.GroupBox2.Location = New System.Drawing.Point(393, 44)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(375, 523)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = DTXT_GROUPBOX2
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(266, 176)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(103, 23)
        Me.btnRemove.TabIndex = 29
        Me.btnRemove.Text = DTXT_REMOVE_BUTTON
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnGoTo
        '
        Me.btnGoTo.Location = New System.Drawing.Point(266, 201)
        Me.btnGoTo.Name = "btnGoTo"
        Me.btnGoTo.Size = New System.Drawing.Size(103, 23)
        Me.btnGoTo.TabIndex = 28
        Me.btnGoTo.Text = DTXT_GOTO_BUTTON
        Me.btnGoTo.UseVisualStyleBackColor = True
        '
        'btnReplace
        '
        Me.btnReplace.Location = New System.Drawing.Point(266, 151)
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.Size = New System.Drawing.Size(103, 23)
        Me.btnReplace.TabIndex = 27
        Me.btnReplace.Text = DTXT_REPLACE_BUTTON
        Me.btnReplace.UseVisualStyleBackColor = True
        '
        'lblSearchCustomLang
        '
        Me.lblSearchCustomLang.Location = New System.Drawing.Point(6, 420)
        Me.lblSearchCustomLang.Name = "lblSearchCustomLang"
        Me.lblSearchCustomLang.Size = New System.Drawing.Size(251, 13)
        Me.lblSearchCustomLang.TabIndex = 26
        Me.lblSearchCustomLang.Text = "Found: 0 times"
        '
        'lblMaxLenght
        '
        Me.lblMaxLenght.Location = New System.Drawing.Point(267, 472)
        Me.lblMaxLenght.Name = "lblMaxLenght"
        Me.lblMaxLenght.Size = New System.Drawing.Size(100, 13)
        Me.lblMaxLenght.TabIndex = 25
        Me.lblMaxLenght.Text = "Max Lenght"
        Me.lblMaxLenght.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblWarningText
        '
        Me.lblWarningText.Location = New System.Drawing.Point(41, 472)
        Me.lblWarningText.Name = "lblWarningText"
        Me.lblWarningText.Size = New System.Drawing.Size(220, 13)
        Me.lblWarningText.TabIndex = 20
        Me.lblWarningText.Text = "Error"
        Me.lblWarningText.Visible = False
        '
        'lblWarningImg
        '
        Me.lblWarningImg.Image = CType(resources.GetObject("lblWarningImg.Image"), System.Drawing.Image)
        Me.lblWarningImg.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblWarningImg.Location = New System.Drawing.Point(7, 462)
        Me.lblWarningImg.Name = "lblWarningImg"
        Me.lblWarningImg.Size = New System.Drawing.Size(28, 26)
        Me.lblWarningImg.TabIndex = 19
        Me.lblWarningImg.Visible = False
        '
        'ListBox2
        '
        Me.ListBox2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListBox2.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.ItemHeight = 14
        Me.ListBox2.Location = New System.Drawing.Point(6, 62)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(254, 354)
        Me.ListBox2.TabIndex = 16
        '
        'btnSearchCustomLang
        '
        Me.btnSearchCustomLang.Location = New System.Drawing.Point(266, 433)
        Me.btnSearchCustomLang.Name = "btnSearchCustomLang"
        Me.btnSearchCustomLang.Size = New System.Drawing.Size(103, 23)
        Me.btnSearchCustomLang.TabIndex = 15
        Me.btnSearchCustomLang.Text = "Find"
        Me.btnSearchCustomLang.UseVisualStyleBackColor = True
        '
        'txtSearchCustomLang
        '
        Me.txtSearchCustomLang.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearchCustomLang.Location = New System.Drawing.Point(6, 436)
        Me.txtSearchCustomLang.Name = "txtSearchCustomLang"
        Me.txtSearchCustomLang.Size = New System.Drawing.Size(254, 20)
        Me.txtSearchCustomLang.TabIndex = 14
        '
        'lblCodePage
        '
        Me.lblCodePage.Location = New System.Drawing.Point(205, 19)
        Me.lblCodePage.Name = "lblCodePage"
        Me.lblCodePage.Size = New System.Drawing.Size(81, 13)
        Me.lblCodePage.TabIndex = 12
        Me.lblCodePage.Text = "Codepage"
        '
        'txtCustomLangText
        '
        Me.txtCustomLangText.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomLangText.Location = New System.Drawing.Point(6, 488)
        Me.txtCustomLangText.MaxLength = 0
        Me.txtCustomLangText.Name = "txtCustomLangText"
        Me.txtCustomLangText.Size = New System.Drawing.Size(363, 26)
        Me.txtCustomLangText.TabIndex = 6
        '
        'lblCustomLangDescr
        '
        Me.lblCustomLangDescr.Location = New System.Drawing.Point(55, 20)
        Me.lblCustomLangDescr.Name = "lblCustomLangDescr"
        Me.lblCustomLangDescr.Size = New System.Drawing.Size(147, 13)
        Me.lblCustomLangDescr.TabIndex = 11
        Me.lblCustomLangDescr.Text = DTXT_DESCRIPTION_LBL
        '
        'lblCustomLangLabel
        '
        Me.lblCustomLangLabel.Location = New System.Drawing.Point(6, 19)
        Me.lblCustomLangLabel.Name = "lblCustomLangLabel"
        Me.lblCustomLangLabel.Size = New System.Drawing.Size(43, 13)
        Me.lblCustomLangLabel.TabIndex = 10
        Me.lblCustomLangLabel.Text = DTXT_LABEL_LBL
        '
        'btnSendCustomTexts
        '
        Me.btnSendCustomTexts.Location = New System.Drawing.Point(266, 103)
        Me.btnSendCustomTexts.Name = "btnSendCustomTexts"
        Me.btnSendCustomTexts.Size = New System.Drawing.Size(103, 35)
        Me.btnSendCustomTexts.TabIndex = 8
        Me.btnSendCustomTexts.Text = "Send Texts"
        Me.btnSendCustomTexts.UseVisualStyleBackColor = True
        '
        'btnGetCustomTexts
        '
        Me.btnGetCustomTexts.Location = New System.Drawing.Point(266, 62)
        Me.btnGetCustomTexts.Name = "btnGetCustomTexts"
        Me.btnGetCustomTexts.Size = New System.Drawing.Size(103, 35)
        Me.btnGetCustomTexts.TabIndex = 7
        Me.btnGetCustomTexts.Text = "Get Texts"
        Me.btnGetCustomTexts.UseVisualStyleBackColor = True
        '
        'cmbCodepages
        '
        Me.cmbCodepages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCodepages.DropDownWidth = 120
        Me.cmbCodepages.FormattingEnabled = True
        Me.cmbCodepages.Location = New System.Drawing.Point(208, 35)
        Me.cmbCodepages.Name = "cmbCodepages"
        Me.cmbCodepages.Size = New System.Drawing.Size(161, 21)
        Me.cmbCodepages.TabIndex = 3
        '
        'txtCustomLangDescr
        '
        Me.txtCustomLangDescr.Location = New System.Drawing.Point(55, 36)
        Me.txtCustomLangDescr.MaxLength = 16
        Me.txtCustomLangDescr.Name = "txtCustomLangDescr"
        Me.txtCustomLangDescr.Size = New System.Drawing.Size(147, 20)
        Me.txtCustomLangDescr.TabIndex = 2
        '
        'txtCustomLangLbl
        '
        Me.txtCustomLangLbl.Location = New System.Drawing.Point(6, 36)
        Me.txtCustomLangLbl.MaxLength = 2
        Me.txtCustomLangLbl.Name = "txtCustomLangLbl"
        Me.txtCustomLangLbl.Size = New System.Drawing.Size(43, 20)
        Me.txtCustomLangLbl.TabIndex = 1
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = DTXT_FILTER_CSV
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = DTXT_FILTER_CSV
        '
        'btnVerify
        '
        Me.btnVerify.Enabled = False
        Me.btnVerify.Location = New System.Drawing.Point(12, 573)
        Me.btnVerify.Name = "btnVerify"
        Me.btnVerify.Size = New System.Drawing.Size(75, 35)
        Me.btnVerify.TabIndex = 4
        Me.btnVerify.Text = DTXT_VERIFY_BUTTON
        Me.btnVerify.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        Me.btnImport.Enabled = False
        Me.btnImport.Location = New System.Drawing.Point(601, 573)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(75, 35)
        Me.btnImport.TabIndex = 5
        Me.btnImport.Text = DTXT_IMPORT_BUTTON
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        Me.btnExport.Enabled = False
        Me.btnExport.Location = New System.Drawing.Point(693, 573)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(75, 35)
        Me.btnExport.TabIndex = 6
        Me.btnExport.Text = DTXT_EXPORT_BUTTON
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'tmrSerial
        '
        Me.tmrSerial.Enabled = True
        Me.tmrSerial.Interval = 1000
        '
        'ImageList3
        '
        Me.ImageList3.ImageStream = CType(resources.GetObject("ImageList3.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList3.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList3.Images.SetKeyName(0, "problem.ico")
        Me.ImageList3.Images.SetKeyName(1, "warning.ico")
        '
        'ImageListFlags
        '
        Me.ImageListFlags.ImageStream = CType(resources.GetObject("ImageListFlags.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListFlags.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListFlags.Images.SetKeyName(0, "Italy.png")
        Me.ImageListFlags.Images.SetKeyName(1, "United Kingdom(Great Britain).png")
        Me.ImageListFlags.Images.SetKeyName(2, "France.png")
        Me.ImageListFlags.Images.SetKeyName(3, "Germany.png")
        Me.ImageListFlags.Images.SetKeyName(4, "Spain.png")
        '
        'btnSaveRes
        '
        Me.btnSaveRes.Enabled = False
        Me.btnSaveRes.Location = New System.Drawing.Point(471, 573)
        Me.btnSaveRes.Name = "btnSaveRes"
        Me.btnSaveRes.Size = New System.Drawing.Size(75, 35)
        Me.btnSaveRes.TabIndex = 7
        Me.btnSaveRes.Text = "Save Res"
        Me.btnSaveRes.UseVisualStyleBackColor = True
        Me.btnSaveRes.Visible = False
        '
        'FMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 638)
        Me.Controls.Add(Me.btnSaveRes)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.btnVerify)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CustomLangTools"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
