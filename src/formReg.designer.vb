Partial Class formReg
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formReg))
        Dim SaaToggleColors3 As SaaUI.Properties.SaaToggleColors = New SaaUI.Properties.SaaToggleColors()
        Dim Flat3 As SaaUI.Properties.Flat = New SaaUI.Properties.Flat()
        Dim Radius5 As SaaUI.Properties.Radius = New SaaUI.Properties.Radius()
        Dim Radius6 As SaaUI.Properties.Radius = New SaaUI.Properties.Radius()
        Dim iOS1 As SaaUI.Properties.iOS = New SaaUI.Properties.iOS()
        Dim Radius7 As SaaUI.Properties.Radius = New SaaUI.Properties.Radius()
        Dim Radius8 As SaaUI.Properties.Radius = New SaaUI.Properties.Radius()
        Dim Skewed1 As SaaUI.Properties.Skewed = New SaaUI.Properties.Skewed()
        Dim ToggleSkewedCoordinates1 As SaaUI.Properties.ToggleSkewedCoordinates = New SaaUI.Properties.ToggleSkewedCoordinates()
        Dim SaaToggleColors1 As SaaUI.Properties.SaaToggleColors = New SaaUI.Properties.SaaToggleColors()
        Dim Flat1 As SaaUI.Properties.Flat = New SaaUI.Properties.Flat()
        Dim Radius1 As SaaUI.Properties.Radius = New SaaUI.Properties.Radius()
        Dim Radius2 As SaaUI.Properties.Radius = New SaaUI.Properties.Radius()
        Dim iOS2 As SaaUI.Properties.iOS = New SaaUI.Properties.iOS()
        Dim Radius3 As SaaUI.Properties.Radius = New SaaUI.Properties.Radius()
        Dim Radius4 As SaaUI.Properties.Radius = New SaaUI.Properties.Radius()
        Dim Skewed2 As SaaUI.Properties.Skewed = New SaaUI.Properties.Skewed()
        Dim ToggleSkewedCoordinates2 As SaaUI.Properties.ToggleSkewedCoordinates = New SaaUI.Properties.ToggleSkewedCoordinates()
        Me.labelQ = New System.Windows.Forms.Label()
        Me.glow1 = New SaaUI.SaaGlowing()
        Me.labelError1 = New DrakeUI.Framework.DrakeUILabel()
        Me.labelError0 = New DrakeUI.Framework.DrakeUILabel()
        Me.glow2 = New SaaUI.SaaGlowing()
        Me.glow0 = New SaaUI.SaaGlowing()
        Me.labelError2 = New DrakeUI.Framework.DrakeUILabel()
        Me.labelGestErrori = New DrakeUI.Framework.DrakeUILabel()
        Me.glow3 = New SaaUI.SaaGlowing()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.labelError3 = New DrakeUI.Framework.DrakeUILabel()
        Me.radioBtn0 = New MagicUI.MagicControl.MagicRadioButton()
        Me.radioBtn1 = New MagicUI.MagicControl.MagicRadioButton()
        Me.RadioBtn2 = New MagicUI.MagicControl.MagicRadioButton()
        Me.radioBtn3 = New MagicUI.MagicControl.MagicRadioButton()
        Me.radioBtn4 = New MagicUI.MagicControl.MagicRadioButton()
        Me.radioBtn5 = New MagicUI.MagicControl.MagicRadioButton()
        Me.radioBtn6 = New MagicUI.MagicControl.MagicRadioButton()
        Me.treeV = New System.Windows.Forms.TreeView()
        Me.backPanel = New System.Windows.Forms.Panel()
        Me.lblElementiInCampo = New DrakeUI.Framework.DrakeUILabel()
        Me.iSwitchEsclEleInCampo = New SaaUI.SaaToggle()
        Me.btnPID = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnResize1 = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.lineQuestion = New DrakeUI.Framework.DrakeWidth_W()
        Me.btnExit = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnSave = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnPreviousConfig = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnRecover = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnReset = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnDownloadConfig = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnUploadConfig = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnQeStamp = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnCompare = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.arrowL = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.arrowR = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.languageIcon = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnSauter = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnCarel = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.lineVertical = New DrakeUI.Framework.DrakeWidth_W()
        Me.radioBtn7 = New MagicUI.MagicControl.MagicRadioButton()
        Me.labelDetailsQE = New DrakeUI.Framework.DrakeUISymbolLabel()
        Me.lblStateConfig = New DrakeUI.Framework.DrakeUISymbolLabel()
        Me.lblQePrice = New DrakeUI.Framework.DrakeUISymbolLabel()
        Me.glow5 = New SaaUI.SaaGlowing()
        Me.glow4 = New SaaUI.SaaGlowing()
        Me.lineHorizantal = New DrakeUI.Framework.DrakeWidth_W()
        Me.loadingBar = New DrakeUI.Framework.DrakeUILoadingBar()
        Me.btnPrevious = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.btnForward = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.lblEuroTxtBox = New System.Windows.Forms.Label()
        Me.txtBoxManPrice = New DrakeUI.Framework.DrakeUITextBox()
        Me.lblManPrice = New DrakeUI.Framework.DrakeUILabel()
        Me.iSwitchManPrice = New SaaUI.SaaToggle()
        Me.labelElementsQE = New DrakeUI.Framework.DrakeUILabel()
        Me.checkBoxSauter = New DrakeUI.Framework.DrakeUIAvatar()
        Me.checkBoxCarel = New DrakeUI.Framework.DrakeUIAvatar()
        Me.labelError5 = New DrakeUI.Framework.DrakeUILabel()
        Me.labelError4 = New DrakeUI.Framework.DrakeUILabel()
        Me.btnQePrice = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.arrowD = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.arrowU = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.ctrlQ = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.ctrlS = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.keyE = New DrakeUI.Framework.DrakeUIButtonIcon()
        Me.labelWarning = New DrakeUI.Framework.DrakeUISymbolLabel()
        Me.languageComboBox = New MagicUI.MagicControl.MagicComboBox()
        Me.labelBrand = New DrakeUI.Framework.DrakeUILabel()
        Me.btnMove = New DrakeUI.Framework.DrakeUIButtonIcon()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.backPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelQ
        '
        Me.labelQ.AutoSize = True
        Me.labelQ.BackColor = System.Drawing.Color.Transparent
        Me.labelQ.Font = New System.Drawing.Font("Georgia", 15.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelQ.ForeColor = System.Drawing.Color.White
        Me.labelQ.Location = New System.Drawing.Point(18, 37)
        Me.labelQ.Name = "labelQ"
        Me.labelQ.Size = New System.Drawing.Size(427, 25)
        Me.labelQ.TabIndex = 8
        Me.labelQ.Text = "ID0000: Specifica di Base Quadro Elettrico "
        '
        'glow1
        '
        Me.glow1.BackColor = System.Drawing.Color.Transparent
        Me.glow1.Color = System.Drawing.Color.Red
        Me.glow1.ForceTransparence = False
        Me.glow1.ForeColor = System.Drawing.Color.White
        Me.glow1.GrowingSpeed = 1
        Me.glow1.Location = New System.Drawing.Point(29, 565)
        Me.glow1.Name = "glow1"
        Me.glow1.Size = New System.Drawing.Size(35, 35)
        Me.glow1.Stop = False
        Me.glow1.TabIndex = 34
        Me.glow1.Text = "SaaGlowing2"
        '
        'labelError1
        '
        Me.labelError1.BackColor = System.Drawing.Color.Transparent
        Me.labelError1.Font = New System.Drawing.Font("Georgia", 10.0!)
        Me.labelError1.ForeColor = System.Drawing.Color.LightGray
        Me.labelError1.Location = New System.Drawing.Point(70, 560)
        Me.labelError1.Name = "labelError1"
        Me.labelError1.Size = New System.Drawing.Size(694, 47)
        Me.labelError1.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelError1.StyleCustomMode = True
        Me.labelError1.TabIndex = 35
        Me.labelError1.Text = "Error 2"
        Me.labelError1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labelError0
        '
        Me.labelError0.BackColor = System.Drawing.Color.Transparent
        Me.labelError0.Font = New System.Drawing.Font("Georgia", 10.0!)
        Me.labelError0.ForeColor = System.Drawing.Color.LightGray
        Me.labelError0.Location = New System.Drawing.Point(70, 520)
        Me.labelError0.Name = "labelError0"
        Me.labelError0.Size = New System.Drawing.Size(694, 47)
        Me.labelError0.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelError0.StyleCustomMode = True
        Me.labelError0.TabIndex = 33
        Me.labelError0.Text = "Error 1"
        Me.labelError0.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'glow2
        '
        Me.glow2.BackColor = System.Drawing.Color.Transparent
        Me.glow2.Color = System.Drawing.Color.Red
        Me.glow2.ForceTransparence = False
        Me.glow2.ForeColor = System.Drawing.Color.White
        Me.glow2.GrowingSpeed = 1
        Me.glow2.Location = New System.Drawing.Point(29, 605)
        Me.glow2.Name = "glow2"
        Me.glow2.Size = New System.Drawing.Size(35, 35)
        Me.glow2.Stop = False
        Me.glow2.TabIndex = 36
        Me.glow2.Text = "SaaGlowing3"
        '
        'glow0
        '
        Me.glow0.BackColor = System.Drawing.Color.Transparent
        Me.glow0.Color = System.Drawing.Color.Red
        Me.glow0.ForceTransparence = False
        Me.glow0.ForeColor = System.Drawing.Color.White
        Me.glow0.GrowingSpeed = 1
        Me.glow0.Location = New System.Drawing.Point(29, 525)
        Me.glow0.Name = "glow0"
        Me.glow0.Size = New System.Drawing.Size(35, 35)
        Me.glow0.Stop = False
        Me.glow0.TabIndex = 32
        Me.glow0.Text = "SaaGlowing1"
        '
        'labelError2
        '
        Me.labelError2.BackColor = System.Drawing.Color.Transparent
        Me.labelError2.Font = New System.Drawing.Font("Georgia", 10.0!)
        Me.labelError2.ForeColor = System.Drawing.Color.LightGray
        Me.labelError2.Location = New System.Drawing.Point(70, 600)
        Me.labelError2.Name = "labelError2"
        Me.labelError2.Size = New System.Drawing.Size(694, 47)
        Me.labelError2.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelError2.StyleCustomMode = True
        Me.labelError2.TabIndex = 37
        Me.labelError2.Text = "Error 3"
        Me.labelError2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labelGestErrori
        '
        Me.labelGestErrori.BackColor = System.Drawing.Color.Transparent
        Me.labelGestErrori.Font = New System.Drawing.Font("Georgia", 16.0!)
        Me.labelGestErrori.ForeColor = System.Drawing.Color.Silver
        Me.labelGestErrori.Location = New System.Drawing.Point(84, 472)
        Me.labelGestErrori.Name = "labelGestErrori"
        Me.labelGestErrori.Size = New System.Drawing.Size(296, 47)
        Me.labelGestErrori.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelGestErrori.StyleCustomMode = True
        Me.labelGestErrori.TabIndex = 31
        Me.labelGestErrori.Text = "Error Handling"
        Me.labelGestErrori.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labelGestErrori.Visible = False
        '
        'glow3
        '
        Me.glow3.BackColor = System.Drawing.Color.Transparent
        Me.glow3.Color = System.Drawing.Color.Red
        Me.glow3.ForceTransparence = False
        Me.glow3.ForeColor = System.Drawing.Color.White
        Me.glow3.GrowingSpeed = 1
        Me.glow3.Location = New System.Drawing.Point(29, 645)
        Me.glow3.Name = "glow3"
        Me.glow3.Size = New System.Drawing.Size(35, 35)
        Me.glow3.Stop = False
        Me.glow3.TabIndex = 38
        Me.glow3.Text = "SaaGlowing3"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 472)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(66, 44)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 30
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'labelError3
        '
        Me.labelError3.BackColor = System.Drawing.Color.Transparent
        Me.labelError3.Font = New System.Drawing.Font("Georgia", 10.0!)
        Me.labelError3.ForeColor = System.Drawing.Color.LightGray
        Me.labelError3.Location = New System.Drawing.Point(70, 640)
        Me.labelError3.Name = "labelError3"
        Me.labelError3.Size = New System.Drawing.Size(694, 47)
        Me.labelError3.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelError3.StyleCustomMode = True
        Me.labelError3.TabIndex = 39
        Me.labelError3.Text = "Error 4"
        Me.labelError3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'radioBtn0
        '
        Me.radioBtn0.AutoSize = True
        Me.radioBtn0.CheckedColor = System.Drawing.Color.DarkSalmon
        Me.radioBtn0.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtn0.ForeColor = System.Drawing.Color.Silver
        Me.radioBtn0.Location = New System.Drawing.Point(15, 86)
        Me.radioBtn0.MinimumSize = New System.Drawing.Size(0, 21)
        Me.radioBtn0.Name = "radioBtn0"
        Me.radioBtn0.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.radioBtn0.Size = New System.Drawing.Size(171, 22)
        Me.radioBtn0.TabIndex = 40
        Me.radioBtn0.Text = "Potenza + controllo"
        Me.radioBtn0.UnCheckedColor = System.Drawing.Color.Salmon
        Me.radioBtn0.UseVisualStyleBackColor = True
        '
        'radioBtn1
        '
        Me.radioBtn1.AutoSize = True
        Me.radioBtn1.CheckedColor = System.Drawing.Color.DarkSalmon
        Me.radioBtn1.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtn1.ForeColor = System.Drawing.Color.Silver
        Me.radioBtn1.Location = New System.Drawing.Point(15, 116)
        Me.radioBtn1.MinimumSize = New System.Drawing.Size(0, 21)
        Me.radioBtn1.Name = "radioBtn1"
        Me.radioBtn1.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.radioBtn1.Size = New System.Drawing.Size(125, 22)
        Me.radioBtn1.TabIndex = 41
        Me.radioBtn1.Text = "Solo Potenza"
        Me.radioBtn1.UnCheckedColor = System.Drawing.Color.Salmon
        Me.radioBtn1.UseVisualStyleBackColor = True
        '
        'RadioBtn2
        '
        Me.RadioBtn2.AutoSize = True
        Me.RadioBtn2.CheckedColor = System.Drawing.Color.DarkSalmon
        Me.RadioBtn2.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioBtn2.ForeColor = System.Drawing.Color.Silver
        Me.RadioBtn2.Location = New System.Drawing.Point(15, 146)
        Me.RadioBtn2.MinimumSize = New System.Drawing.Size(0, 21)
        Me.RadioBtn2.Name = "RadioBtn2"
        Me.RadioBtn2.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.RadioBtn2.Size = New System.Drawing.Size(89, 22)
        Me.RadioBtn2.TabIndex = 42
        Me.RadioBtn2.Text = "option2"
        Me.RadioBtn2.UnCheckedColor = System.Drawing.Color.Salmon
        Me.RadioBtn2.UseVisualStyleBackColor = True
        Me.RadioBtn2.Visible = False
        '
        'radioBtn3
        '
        Me.radioBtn3.AutoSize = True
        Me.radioBtn3.CheckedColor = System.Drawing.Color.DarkSalmon
        Me.radioBtn3.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtn3.ForeColor = System.Drawing.Color.Silver
        Me.radioBtn3.Location = New System.Drawing.Point(15, 176)
        Me.radioBtn3.MinimumSize = New System.Drawing.Size(0, 21)
        Me.radioBtn3.Name = "radioBtn3"
        Me.radioBtn3.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.radioBtn3.Size = New System.Drawing.Size(89, 22)
        Me.radioBtn3.TabIndex = 43
        Me.radioBtn3.Text = "option3"
        Me.radioBtn3.UnCheckedColor = System.Drawing.Color.Salmon
        Me.radioBtn3.UseVisualStyleBackColor = True
        Me.radioBtn3.Visible = False
        '
        'radioBtn4
        '
        Me.radioBtn4.AutoSize = True
        Me.radioBtn4.CheckedColor = System.Drawing.Color.DarkSalmon
        Me.radioBtn4.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtn4.ForeColor = System.Drawing.Color.Silver
        Me.radioBtn4.Location = New System.Drawing.Point(15, 206)
        Me.radioBtn4.MinimumSize = New System.Drawing.Size(0, 21)
        Me.radioBtn4.Name = "radioBtn4"
        Me.radioBtn4.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.radioBtn4.Size = New System.Drawing.Size(89, 22)
        Me.radioBtn4.TabIndex = 44
        Me.radioBtn4.Text = "option4"
        Me.radioBtn4.UnCheckedColor = System.Drawing.Color.Salmon
        Me.radioBtn4.UseVisualStyleBackColor = True
        Me.radioBtn4.Visible = False
        '
        'radioBtn5
        '
        Me.radioBtn5.AutoSize = True
        Me.radioBtn5.CheckedColor = System.Drawing.Color.DarkSalmon
        Me.radioBtn5.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtn5.ForeColor = System.Drawing.Color.Silver
        Me.radioBtn5.Location = New System.Drawing.Point(15, 236)
        Me.radioBtn5.MinimumSize = New System.Drawing.Size(0, 21)
        Me.radioBtn5.Name = "radioBtn5"
        Me.radioBtn5.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.radioBtn5.Size = New System.Drawing.Size(89, 22)
        Me.radioBtn5.TabIndex = 45
        Me.radioBtn5.Text = "option5"
        Me.radioBtn5.UnCheckedColor = System.Drawing.Color.Salmon
        Me.radioBtn5.UseVisualStyleBackColor = True
        Me.radioBtn5.Visible = False
        '
        'radioBtn6
        '
        Me.radioBtn6.AutoSize = True
        Me.radioBtn6.CheckedColor = System.Drawing.Color.LightSalmon
        Me.radioBtn6.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtn6.ForeColor = System.Drawing.Color.Silver
        Me.radioBtn6.Location = New System.Drawing.Point(15, 266)
        Me.radioBtn6.MinimumSize = New System.Drawing.Size(0, 21)
        Me.radioBtn6.Name = "radioBtn6"
        Me.radioBtn6.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.radioBtn6.Size = New System.Drawing.Size(89, 22)
        Me.radioBtn6.TabIndex = 46
        Me.radioBtn6.Text = "option6"
        Me.radioBtn6.UnCheckedColor = System.Drawing.Color.Salmon
        Me.radioBtn6.UseVisualStyleBackColor = True
        Me.radioBtn6.Visible = False
        '
        'treeV
        '
        Me.treeV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeV.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.treeV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.treeV.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeV.ForeColor = System.Drawing.Color.DarkSalmon
        Me.treeV.HideSelection = False
        Me.treeV.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.treeV.Indent = 25
        Me.treeV.ItemHeight = 18
        Me.treeV.LineColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(20, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.treeV.Location = New System.Drawing.Point(993, 0)
        Me.treeV.Name = "treeV"
        Me.treeV.ShowPlusMinus = False
        Me.treeV.ShowRootLines = False
        Me.treeV.Size = New System.Drawing.Size(458, 821)
        Me.treeV.TabIndex = 1
        '
        'backPanel
        '
        Me.backPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.backPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.backPanel.Controls.Add(Me.lblElementiInCampo)
        Me.backPanel.Controls.Add(Me.iSwitchEsclEleInCampo)
        Me.backPanel.Controls.Add(Me.btnPID)
        Me.backPanel.Controls.Add(Me.btnResize1)
        Me.backPanel.Controls.Add(Me.treeV)
        Me.backPanel.Controls.Add(Me.lineQuestion)
        Me.backPanel.Controls.Add(Me.labelQ)
        Me.backPanel.Controls.Add(Me.btnExit)
        Me.backPanel.Controls.Add(Me.btnSave)
        Me.backPanel.Controls.Add(Me.btnPreviousConfig)
        Me.backPanel.Controls.Add(Me.btnRecover)
        Me.backPanel.Controls.Add(Me.btnReset)
        Me.backPanel.Controls.Add(Me.btnDownloadConfig)
        Me.backPanel.Controls.Add(Me.btnUploadConfig)
        Me.backPanel.Controls.Add(Me.btnQeStamp)
        Me.backPanel.Controls.Add(Me.btnCompare)
        Me.backPanel.Controls.Add(Me.arrowL)
        Me.backPanel.Controls.Add(Me.arrowR)
        Me.backPanel.Controls.Add(Me.languageIcon)
        Me.backPanel.Controls.Add(Me.radioBtn1)
        Me.backPanel.Controls.Add(Me.radioBtn0)
        Me.backPanel.Controls.Add(Me.RadioBtn2)
        Me.backPanel.Controls.Add(Me.btnSauter)
        Me.backPanel.Controls.Add(Me.radioBtn3)
        Me.backPanel.Controls.Add(Me.btnCarel)
        Me.backPanel.Controls.Add(Me.radioBtn4)
        Me.backPanel.Controls.Add(Me.radioBtn5)
        Me.backPanel.Controls.Add(Me.lineVertical)
        Me.backPanel.Controls.Add(Me.radioBtn6)
        Me.backPanel.Controls.Add(Me.radioBtn7)
        Me.backPanel.Controls.Add(Me.labelDetailsQE)
        Me.backPanel.Controls.Add(Me.lblStateConfig)
        Me.backPanel.Controls.Add(Me.lblQePrice)
        Me.backPanel.Controls.Add(Me.glow5)
        Me.backPanel.Controls.Add(Me.glow4)
        Me.backPanel.Controls.Add(Me.lineHorizantal)
        Me.backPanel.Controls.Add(Me.loadingBar)
        Me.backPanel.Controls.Add(Me.glow3)
        Me.backPanel.Controls.Add(Me.glow0)
        Me.backPanel.Controls.Add(Me.glow2)
        Me.backPanel.Controls.Add(Me.glow1)
        Me.backPanel.Controls.Add(Me.btnPrevious)
        Me.backPanel.Controls.Add(Me.btnForward)
        Me.backPanel.Controls.Add(Me.PictureBox1)
        Me.backPanel.Controls.Add(Me.labelGestErrori)
        Me.backPanel.Controls.Add(Me.lblEuroTxtBox)
        Me.backPanel.Controls.Add(Me.txtBoxManPrice)
        Me.backPanel.Controls.Add(Me.lblManPrice)
        Me.backPanel.Controls.Add(Me.iSwitchManPrice)
        Me.backPanel.Controls.Add(Me.labelElementsQE)
        Me.backPanel.Controls.Add(Me.checkBoxSauter)
        Me.backPanel.Controls.Add(Me.checkBoxCarel)
        Me.backPanel.Controls.Add(Me.labelError5)
        Me.backPanel.Controls.Add(Me.labelError4)
        Me.backPanel.Controls.Add(Me.labelError3)
        Me.backPanel.Controls.Add(Me.labelError2)
        Me.backPanel.Controls.Add(Me.labelError1)
        Me.backPanel.Controls.Add(Me.btnQePrice)
        Me.backPanel.Controls.Add(Me.arrowD)
        Me.backPanel.Controls.Add(Me.arrowU)
        Me.backPanel.Controls.Add(Me.ctrlQ)
        Me.backPanel.Controls.Add(Me.ctrlS)
        Me.backPanel.Controls.Add(Me.keyE)
        Me.backPanel.Controls.Add(Me.labelError0)
        Me.backPanel.Controls.Add(Me.labelWarning)
        Me.backPanel.Controls.Add(Me.languageComboBox)
        Me.backPanel.Controls.Add(Me.labelBrand)
        Me.backPanel.Controls.Add(Me.btnMove)
        Me.backPanel.Cursor = System.Windows.Forms.Cursors.Default
        Me.backPanel.Location = New System.Drawing.Point(3, 3)
        Me.backPanel.Name = "backPanel"
        Me.backPanel.Size = New System.Drawing.Size(1449, 819)
        Me.backPanel.TabIndex = 30
        '
        'lblElementiInCampo
        '
        Me.lblElementiInCampo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblElementiInCampo.BackColor = System.Drawing.Color.Transparent
        Me.lblElementiInCampo.Font = New System.Drawing.Font("Georgia", 11.0!)
        Me.lblElementiInCampo.ForeColor = System.Drawing.Color.White
        Me.lblElementiInCampo.Location = New System.Drawing.Point(749, 369)
        Me.lblElementiInCampo.Name = "lblElementiInCampo"
        Me.lblElementiInCampo.Size = New System.Drawing.Size(189, 23)
        Me.lblElementiInCampo.Style = DrakeUI.Framework.UIStyle.Custom
        Me.lblElementiInCampo.TabIndex = 114
        Me.lblElementiInCampo.Text = "Escludi elementi in campo:"
        Me.lblElementiInCampo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblElementiInCampo.Visible = False
        '
        'iSwitchEsclEleInCampo
        '
        Me.iSwitchEsclEleInCampo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iSwitchEsclEleInCampo.Checked = False
        SaaToggleColors3.OffBackColor = System.Drawing.Color.LightGray
        SaaToggleColors3.OffForeColor = System.Drawing.Color.White
        SaaToggleColors3.OffHeadColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        SaaToggleColors3.OnBackColor = System.Drawing.Color.LightSalmon
        SaaToggleColors3.OnForeColor = System.Drawing.Color.White
        SaaToggleColors3.OnHeadColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.iSwitchEsclEleInCampo.Colors = SaaToggleColors3
        Flat3.Border = 5
        Flat3.HeadColorType = SaaUI.ToggleFlatHeadColorType.[Default]
        Flat3.HeadOffSize = New System.Drawing.Size(0, 0)
        Flat3.HeadRadius = Radius5
        Flat3.OffHeadOffset = New System.Drawing.Point(0, 0)
        Flat3.Offset = New System.Drawing.Point(0, 0)
        Flat3.OffSize = New System.Drawing.Size(0, 0)
        Flat3.OnHeadOffset = New System.Drawing.Point(0, 0)
        Flat3.Radius = Radius6
        Flat3.RadiusStyle = SaaUI.ToggleRadius.Radius
        Flat3.Speed = 5
        Me.iSwitchEsclEleInCampo.FlatStyle = Flat3
        iOS1.HeadOffSize = New System.Drawing.Size(0, 0)
        iOS1.HeadRadius = Radius7
        iOS1.OffHeadOffset = New System.Drawing.Point(1, 0)
        iOS1.Offset = New System.Drawing.Point(0, 0)
        iOS1.OffSize = New System.Drawing.Size(0, 1)
        iOS1.OnHeadOffset = New System.Drawing.Point(0, 0)
        iOS1.Radius = Radius8
        iOS1.RadiusStyle = SaaUI.ToggleRadius.Radius
        iOS1.Speed = 5
        Me.iSwitchEsclEleInCampo.iOSStyle = iOS1
        Me.iSwitchEsclEleInCampo.Location = New System.Drawing.Point(944, 371)
        Me.iSwitchEsclEleInCampo.MouseClicks = SaaUI.CheckBoxMouseClick.MouseUp
        Me.iSwitchEsclEleInCampo.Name = "iSwitchEsclEleInCampo"
        Me.iSwitchEsclEleInCampo.Size = New System.Drawing.Size(41, 21)
        ToggleSkewedCoordinates1.BottomLeft = New System.Drawing.Point(0, 0)
        ToggleSkewedCoordinates1.BottomRight = New System.Drawing.Point(0, 0)
        ToggleSkewedCoordinates1.TopLeft = New System.Drawing.Point(0, 0)
        ToggleSkewedCoordinates1.TopRight = New System.Drawing.Point(0, 0)
        Skewed1.Coordinates = ToggleSkewedCoordinates1
        Skewed1.OffFont = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Skewed1.OffSet = New System.Drawing.Point(0, 0)
        Skewed1.OffText = "OFF"
        Skewed1.OnFont = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Skewed1.OnText = "ON"
        Skewed1.SizeOffSet = New System.Drawing.Size(0, 0)
        Skewed1.Speed = 5
        Me.iSwitchEsclEleInCampo.SkewedStyle = Skewed1
        Me.iSwitchEsclEleInCampo.TabIndex = 113
        Me.iSwitchEsclEleInCampo.Text = "SaaToggle1"
        Me.iSwitchEsclEleInCampo.ToggleStyle = SaaUI.ToggleStyle.Flat
        Me.iSwitchEsclEleInCampo.Visible = False
        '
        'btnPID
        '
        Me.btnPID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPID.BackColor = System.Drawing.Color.Transparent
        Me.btnPID.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPID.FillColor = System.Drawing.Color.Transparent
        Me.btnPID.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnPID.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnPID.FillPressColor = System.Drawing.Color.Transparent
        Me.btnPID.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnPID.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPID.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnPID.ForePressColor = System.Drawing.Color.LightPink
        Me.btnPID.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPID.Location = New System.Drawing.Point(831, 680)
        Me.btnPID.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnPID.Name = "btnPID"
        Me.btnPID.Radius = 10
        Me.btnPID.RectColor = System.Drawing.Color.Transparent
        Me.btnPID.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnPID.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnPID.RectPressColor = System.Drawing.Color.Transparent
        Me.btnPID.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnPID.Size = New System.Drawing.Size(154, 30)
        Me.btnPID.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnPID.Symbol = 61712
        Me.btnPID.TabIndex = 112
        Me.btnPID.Text = "PID"
        Me.btnPID.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPID.Visible = False
        '
        'btnResize1
        '
        Me.btnResize1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnResize1.BackColor = System.Drawing.Color.Transparent
        Me.btnResize1.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.btnResize1.FillColor = System.Drawing.Color.Transparent
        Me.btnResize1.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnResize1.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnResize1.FillPressColor = System.Drawing.Color.Transparent
        Me.btnResize1.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnResize1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnResize1.ForeHoverColor = System.Drawing.Color.Salmon
        Me.btnResize1.ForePressColor = System.Drawing.Color.Brown
        Me.btnResize1.Location = New System.Drawing.Point(1431, 801)
        Me.btnResize1.Name = "btnResize1"
        Me.btnResize1.Radius = 0
        Me.btnResize1.RectColor = System.Drawing.Color.Transparent
        Me.btnResize1.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnResize1.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnResize1.RectPressColor = System.Drawing.Color.Transparent
        Me.btnResize1.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnResize1.Size = New System.Drawing.Size(20, 20)
        Me.btnResize1.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnResize1.Symbol = 61541
        Me.btnResize1.SymbolSize = 20
        Me.btnResize1.TabIndex = 54
        '
        'lineQuestion
        '
        Me.lineQuestion.BackColor = System.Drawing.Color.Transparent
        Me.lineQuestion.BackgroundImage = CType(resources.GetObject("lineQuestion.BackgroundImage"), System.Drawing.Image)
        Me.lineQuestion.Location = New System.Drawing.Point(3, 66)
        Me.lineQuestion.Name = "lineQuestion"
        Me.lineQuestion.Size = New System.Drawing.Size(520, 1)
        Me.lineQuestion.TabIndex = 102
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.BackColor = System.Drawing.Color.Transparent
        Me.btnExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExit.FillColor = System.Drawing.Color.Transparent
        Me.btnExit.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnExit.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnExit.FillPressColor = System.Drawing.Color.Black
        Me.btnExit.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnExit.Font = New System.Drawing.Font("Georgia", 18.0!)
        Me.btnExit.ForeColor = System.Drawing.Color.Red
        Me.btnExit.ForeHoverColor = System.Drawing.Color.Maroon
        Me.btnExit.ForePressColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExit.Location = New System.Drawing.Point(919, 775)
        Me.btnExit.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Radius = 10
        Me.btnExit.RectColor = System.Drawing.Color.Transparent
        Me.btnExit.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnExit.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnExit.RectPressColor = System.Drawing.Color.Transparent
        Me.btnExit.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnExit.Size = New System.Drawing.Size(71, 30)
        Me.btnExit.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnExit.Symbol = 61453
        Me.btnExit.TabIndex = 85
        Me.btnExit.Text = "Esci"
        Me.btnExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExit.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.BackColor = System.Drawing.Color.Transparent
        Me.btnSave.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSave.FillColor = System.Drawing.Color.Transparent
        Me.btnSave.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnSave.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnSave.FillPressColor = System.Drawing.Color.Transparent
        Me.btnSave.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnSave.Font = New System.Drawing.Font("Georgia", 18.0!)
        Me.btnSave.ForeColor = System.Drawing.Color.Lime
        Me.btnSave.ForeHoverColor = System.Drawing.Color.DarkGreen
        Me.btnSave.ForePressColor = System.Drawing.Color.PaleGreen
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSave.Location = New System.Drawing.Point(837, 775)
        Me.btnSave.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Radius = 10
        Me.btnSave.RectColor = System.Drawing.Color.Transparent
        Me.btnSave.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnSave.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnSave.RectPressColor = System.Drawing.Color.Transparent
        Me.btnSave.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnSave.Size = New System.Drawing.Size(80, 30)
        Me.btnSave.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnSave.TabIndex = 84
        Me.btnSave.Text = "Salva"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnPreviousConfig
        '
        Me.btnPreviousConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPreviousConfig.BackColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPreviousConfig.FillColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.FillPressColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPreviousConfig.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnPreviousConfig.ForePressColor = System.Drawing.Color.LightPink
        Me.btnPreviousConfig.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPreviousConfig.Location = New System.Drawing.Point(827, 500)
        Me.btnPreviousConfig.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnPreviousConfig.Name = "btnPreviousConfig"
        Me.btnPreviousConfig.Radius = 10
        Me.btnPreviousConfig.RectColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.RectPressColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnPreviousConfig.Size = New System.Drawing.Size(158, 30)
        Me.btnPreviousConfig.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnPreviousConfig.Symbol = 62104
        Me.btnPreviousConfig.TabIndex = 80
        Me.btnPreviousConfig.Text = "Vedi ultima config"
        Me.btnPreviousConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPreviousConfig.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnRecover
        '
        Me.btnRecover.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRecover.BackColor = System.Drawing.Color.Transparent
        Me.btnRecover.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRecover.FillColor = System.Drawing.Color.Transparent
        Me.btnRecover.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnRecover.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnRecover.FillPressColor = System.Drawing.Color.Transparent
        Me.btnRecover.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnRecover.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRecover.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnRecover.ForePressColor = System.Drawing.Color.LightPink
        Me.btnRecover.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRecover.Location = New System.Drawing.Point(770, 530)
        Me.btnRecover.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnRecover.Name = "btnRecover"
        Me.btnRecover.Radius = 10
        Me.btnRecover.RectColor = System.Drawing.Color.Transparent
        Me.btnRecover.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnRecover.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnRecover.RectPressColor = System.Drawing.Color.Transparent
        Me.btnRecover.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnRecover.Size = New System.Drawing.Size(215, 30)
        Me.btnRecover.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnRecover.Symbol = 102
        Me.btnRecover.TabIndex = 79
        Me.btnRecover.Text = "Recupera config RG2/RG4"
        Me.btnRecover.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRecover.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.BackColor = System.Drawing.Color.Transparent
        Me.btnReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnReset.FillColor = System.Drawing.Color.Transparent
        Me.btnReset.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnReset.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnReset.FillPressColor = System.Drawing.Color.Transparent
        Me.btnReset.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnReset.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnReset.ForePressColor = System.Drawing.Color.LightPink
        Me.btnReset.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnReset.Location = New System.Drawing.Point(854, 470)
        Me.btnReset.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Radius = 10
        Me.btnReset.RectColor = System.Drawing.Color.Transparent
        Me.btnReset.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnReset.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnReset.RectPressColor = System.Drawing.Color.Transparent
        Me.btnReset.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnReset.Size = New System.Drawing.Size(131, 30)
        Me.btnReset.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnReset.Symbol = 61473
        Me.btnReset.TabIndex = 81
        Me.btnReset.Text = "Resetta config"
        Me.btnReset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReset.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnDownloadConfig
        '
        Me.btnDownloadConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDownloadConfig.BackColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDownloadConfig.FillColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.FillPressColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownloadConfig.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnDownloadConfig.ForePressColor = System.Drawing.Color.LightPink
        Me.btnDownloadConfig.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDownloadConfig.Location = New System.Drawing.Point(854, 560)
        Me.btnDownloadConfig.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnDownloadConfig.Name = "btnDownloadConfig"
        Me.btnDownloadConfig.Radius = 15
        Me.btnDownloadConfig.RectColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.RectPressColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnDownloadConfig.Size = New System.Drawing.Size(131, 30)
        Me.btnDownloadConfig.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnDownloadConfig.Symbol = 61465
        Me.btnDownloadConfig.TabIndex = 91
        Me.btnDownloadConfig.Text = "Esporta config"
        Me.btnDownloadConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDownloadConfig.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnUploadConfig
        '
        Me.btnUploadConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUploadConfig.BackColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnUploadConfig.FillColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.FillPressColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUploadConfig.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnUploadConfig.ForePressColor = System.Drawing.Color.LightPink
        Me.btnUploadConfig.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUploadConfig.Location = New System.Drawing.Point(851, 590)
        Me.btnUploadConfig.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnUploadConfig.Name = "btnUploadConfig"
        Me.btnUploadConfig.Radius = 10
        Me.btnUploadConfig.RectColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.RectPressColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnUploadConfig.Size = New System.Drawing.Size(134, 30)
        Me.btnUploadConfig.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnUploadConfig.Symbol = 57347
        Me.btnUploadConfig.TabIndex = 90
        Me.btnUploadConfig.Text = "Importa config"
        Me.btnUploadConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnUploadConfig.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnQeStamp
        '
        Me.btnQeStamp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnQeStamp.BackColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnQeStamp.FillColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.FillPressColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQeStamp.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnQeStamp.ForePressColor = System.Drawing.Color.LightPink
        Me.btnQeStamp.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnQeStamp.Location = New System.Drawing.Point(863, 620)
        Me.btnQeStamp.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnQeStamp.Name = "btnQeStamp"
        Me.btnQeStamp.Radius = 10
        Me.btnQeStamp.RectColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.RectPressColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnQeStamp.Size = New System.Drawing.Size(122, 30)
        Me.btnQeStamp.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnQeStamp.Symbol = 61530
        Me.btnQeStamp.TabIndex = 82
        Me.btnQeStamp.Text = "Stampa AQE"
        Me.btnQeStamp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnQeStamp.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnCompare
        '
        Me.btnCompare.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCompare.BackColor = System.Drawing.Color.Transparent
        Me.btnCompare.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCompare.FillColor = System.Drawing.Color.Transparent
        Me.btnCompare.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnCompare.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnCompare.FillPressColor = System.Drawing.Color.Transparent
        Me.btnCompare.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnCompare.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCompare.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnCompare.ForePressColor = System.Drawing.Color.LightPink
        Me.btnCompare.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCompare.Location = New System.Drawing.Point(831, 650)
        Me.btnCompare.MaximumSize = New System.Drawing.Size(1000, 1000)
        Me.btnCompare.Name = "btnCompare"
        Me.btnCompare.Radius = 10
        Me.btnCompare.RectColor = System.Drawing.Color.Transparent
        Me.btnCompare.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnCompare.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnCompare.RectPressColor = System.Drawing.Color.Transparent
        Me.btnCompare.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnCompare.Size = New System.Drawing.Size(154, 30)
        Me.btnCompare.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnCompare.Symbol = 57599
        Me.btnCompare.TabIndex = 83
        Me.btnCompare.Text = "Compara versioni"
        Me.btnCompare.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCompare.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'arrowL
        '
        Me.arrowL.BackColor = System.Drawing.Color.Transparent
        Me.arrowL.CircleRectWidth = 5
        Me.arrowL.Cursor = System.Windows.Forms.Cursors.Hand
        Me.arrowL.Enabled = False
        Me.arrowL.FillColor = System.Drawing.Color.Transparent
        Me.arrowL.FillDisableColor = System.Drawing.Color.Transparent
        Me.arrowL.FillHoverColor = System.Drawing.Color.Transparent
        Me.arrowL.FillPressColor = System.Drawing.Color.Transparent
        Me.arrowL.FillSelectedColor = System.Drawing.Color.Transparent
        Me.arrowL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.arrowL.ForeColor = System.Drawing.Color.Transparent
        Me.arrowL.ForeDisableColor = System.Drawing.Color.Transparent
        Me.arrowL.ForeHoverColor = System.Drawing.Color.Transparent
        Me.arrowL.ForePressColor = System.Drawing.Color.Transparent
        Me.arrowL.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.arrowL.Image = CType(resources.GetObject("arrowL.Image"), System.Drawing.Image)
        Me.arrowL.ImageInterval = 1
        Me.arrowL.IsCircle = True
        Me.arrowL.Location = New System.Drawing.Point(118, 455)
        Me.arrowL.Name = "arrowL"
        Me.arrowL.Radius = 50
        Me.arrowL.RectColor = System.Drawing.Color.Transparent
        Me.arrowL.RectDisableColor = System.Drawing.Color.Transparent
        Me.arrowL.RectHoverColor = System.Drawing.Color.Transparent
        Me.arrowL.RectPressColor = System.Drawing.Color.Transparent
        Me.arrowL.RectSelectedColor = System.Drawing.Color.Transparent
        Me.arrowL.Size = New System.Drawing.Size(37, 10)
        Me.arrowL.Style = DrakeUI.Framework.UIStyle.Custom
        Me.arrowL.TabIndex = 109
        Me.arrowL.Tag = "ON"
        '
        'arrowR
        '
        Me.arrowR.BackColor = System.Drawing.Color.Transparent
        Me.arrowR.CircleRectWidth = 5
        Me.arrowR.Cursor = System.Windows.Forms.Cursors.Hand
        Me.arrowR.Enabled = False
        Me.arrowR.FillColor = System.Drawing.Color.Transparent
        Me.arrowR.FillDisableColor = System.Drawing.Color.Transparent
        Me.arrowR.FillHoverColor = System.Drawing.Color.Transparent
        Me.arrowR.FillPressColor = System.Drawing.Color.Transparent
        Me.arrowR.FillSelectedColor = System.Drawing.Color.Transparent
        Me.arrowR.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.arrowR.ForeColor = System.Drawing.Color.Transparent
        Me.arrowR.ForeDisableColor = System.Drawing.Color.Transparent
        Me.arrowR.ForeHoverColor = System.Drawing.Color.Transparent
        Me.arrowR.ForePressColor = System.Drawing.Color.Transparent
        Me.arrowR.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.arrowR.Image = CType(resources.GetObject("arrowR.Image"), System.Drawing.Image)
        Me.arrowR.ImageInterval = 1
        Me.arrowR.IsCircle = True
        Me.arrowR.Location = New System.Drawing.Point(162, 455)
        Me.arrowR.Name = "arrowR"
        Me.arrowR.Radius = 50
        Me.arrowR.RectColor = System.Drawing.Color.Transparent
        Me.arrowR.RectDisableColor = System.Drawing.Color.Transparent
        Me.arrowR.RectHoverColor = System.Drawing.Color.Transparent
        Me.arrowR.RectPressColor = System.Drawing.Color.Transparent
        Me.arrowR.RectSelectedColor = System.Drawing.Color.Transparent
        Me.arrowR.Size = New System.Drawing.Size(35, 10)
        Me.arrowR.Style = DrakeUI.Framework.UIStyle.Custom
        Me.arrowR.TabIndex = 108
        Me.arrowR.Tag = "ON"
        '
        'languageIcon
        '
        Me.languageIcon.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.languageIcon.Enabled = False
        Me.languageIcon.FillColor = System.Drawing.Color.Transparent
        Me.languageIcon.FillDisableColor = System.Drawing.Color.Transparent
        Me.languageIcon.FillHoverColor = System.Drawing.Color.Transparent
        Me.languageIcon.FillPressColor = System.Drawing.Color.Transparent
        Me.languageIcon.FillSelectedColor = System.Drawing.Color.Transparent
        Me.languageIcon.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.languageIcon.ForeColor = System.Drawing.Color.Transparent
        Me.languageIcon.ForeDisableColor = System.Drawing.Color.Transparent
        Me.languageIcon.ForeHoverColor = System.Drawing.Color.Transparent
        Me.languageIcon.ForePressColor = System.Drawing.Color.Transparent
        Me.languageIcon.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.languageIcon.Image = CType(resources.GetObject("languageIcon.Image"), System.Drawing.Image)
        Me.languageIcon.Location = New System.Drawing.Point(320, 427)
        Me.languageIcon.Name = "languageIcon"
        Me.languageIcon.RectColor = System.Drawing.Color.Transparent
        Me.languageIcon.RectDisableColor = System.Drawing.Color.Transparent
        Me.languageIcon.RectHoverColor = System.Drawing.Color.Transparent
        Me.languageIcon.RectPressColor = System.Drawing.Color.Transparent
        Me.languageIcon.RectSelectedColor = System.Drawing.Color.Transparent
        Me.languageIcon.Size = New System.Drawing.Size(32, 27)
        Me.languageIcon.Style = DrakeUI.Framework.UIStyle.Custom
        Me.languageIcon.SymbolSize = 10
        Me.languageIcon.TabIndex = 104
        '
        'btnSauter
        '
        Me.btnSauter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSauter.BackColor = System.Drawing.Color.Transparent
        Me.btnSauter.CircleRectWidth = 5
        Me.btnSauter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSauter.FillColor = System.Drawing.Color.Transparent
        Me.btnSauter.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnSauter.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnSauter.FillPressColor = System.Drawing.Color.Transparent
        Me.btnSauter.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnSauter.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnSauter.ForeColor = System.Drawing.Color.Transparent
        Me.btnSauter.ForeDisableColor = System.Drawing.Color.Transparent
        Me.btnSauter.ForeHoverColor = System.Drawing.Color.Transparent
        Me.btnSauter.ForePressColor = System.Drawing.Color.Transparent
        Me.btnSauter.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.btnSauter.Image = CType(resources.GetObject("btnSauter.Image"), System.Drawing.Image)
        Me.btnSauter.ImageInterval = 1
        Me.btnSauter.Location = New System.Drawing.Point(752, 3)
        Me.btnSauter.Name = "btnSauter"
        Me.btnSauter.Radius = 90
        Me.btnSauter.RectColor = System.Drawing.Color.Transparent
        Me.btnSauter.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnSauter.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnSauter.RectPressColor = System.Drawing.Color.Transparent
        Me.btnSauter.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnSauter.Size = New System.Drawing.Size(155, 31)
        Me.btnSauter.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnSauter.TabIndex = 96
        Me.btnSauter.Tag = "OFF"
        Me.btnSauter.TagString = ""
        '
        'btnCarel
        '
        Me.btnCarel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCarel.BackColor = System.Drawing.Color.Transparent
        Me.btnCarel.CircleRectWidth = 5
        Me.btnCarel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCarel.FillColor = System.Drawing.Color.Transparent
        Me.btnCarel.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnCarel.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnCarel.FillPressColor = System.Drawing.Color.Transparent
        Me.btnCarel.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnCarel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnCarel.ForeColor = System.Drawing.Color.Transparent
        Me.btnCarel.ForeDisableColor = System.Drawing.Color.Transparent
        Me.btnCarel.ForeHoverColor = System.Drawing.Color.Transparent
        Me.btnCarel.ForePressColor = System.Drawing.Color.Transparent
        Me.btnCarel.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.btnCarel.Image = CType(resources.GetObject("btnCarel.Image"), System.Drawing.Image)
        Me.btnCarel.ImageInterval = 1
        Me.btnCarel.IsCircle = True
        Me.btnCarel.Location = New System.Drawing.Point(901, 3)
        Me.btnCarel.Name = "btnCarel"
        Me.btnCarel.Radius = 50
        Me.btnCarel.RectColor = System.Drawing.Color.Transparent
        Me.btnCarel.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnCarel.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnCarel.RectPressColor = System.Drawing.Color.Transparent
        Me.btnCarel.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnCarel.Size = New System.Drawing.Size(87, 37)
        Me.btnCarel.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnCarel.TabIndex = 95
        Me.btnCarel.Tag = "ON"
        '
        'lineVertical
        '
        Me.lineVertical.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lineVertical.BackColor = System.Drawing.Color.Salmon
        Me.lineVertical.Location = New System.Drawing.Point(993, 0)
        Me.lineVertical.Name = "lineVertical"
        Me.lineVertical.Size = New System.Drawing.Size(1, 821)
        Me.lineVertical.TabIndex = 92
        '
        'radioBtn7
        '
        Me.radioBtn7.AutoSize = True
        Me.radioBtn7.CheckedColor = System.Drawing.Color.DarkSalmon
        Me.radioBtn7.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtn7.ForeColor = System.Drawing.Color.Silver
        Me.radioBtn7.Location = New System.Drawing.Point(15, 296)
        Me.radioBtn7.MinimumSize = New System.Drawing.Size(0, 21)
        Me.radioBtn7.Name = "radioBtn7"
        Me.radioBtn7.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.radioBtn7.Size = New System.Drawing.Size(88, 22)
        Me.radioBtn7.TabIndex = 47
        Me.radioBtn7.Text = "option7"
        Me.radioBtn7.UnCheckedColor = System.Drawing.Color.Salmon
        Me.radioBtn7.UseVisualStyleBackColor = True
        Me.radioBtn7.Visible = False
        '
        'labelDetailsQE
        '
        Me.labelDetailsQE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelDetailsQE.BackColor = System.Drawing.Color.Transparent
        Me.labelDetailsQE.Font = New System.Drawing.Font("Georgia", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelDetailsQE.ForeColor = System.Drawing.Color.RosyBrown
        Me.labelDetailsQE.Location = New System.Drawing.Point(774, 430)
        Me.labelDetailsQE.Name = "labelDetailsQE"
        Me.labelDetailsQE.Padding = New System.Windows.Forms.Padding(22, 0, 0, 0)
        Me.labelDetailsQE.Size = New System.Drawing.Size(98, 30)
        Me.labelDetailsQE.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelDetailsQE.Symbol = 62108
        Me.labelDetailsQE.SymbolColor = System.Drawing.Color.RosyBrown
        Me.labelDetailsQE.SymbolSize = 18
        Me.labelDetailsQE.TabIndex = 88
        Me.labelDetailsQE.Text = "Details QE"
        '
        'lblStateConfig
        '
        Me.lblStateConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStateConfig.BackColor = System.Drawing.Color.Transparent
        Me.lblStateConfig.Font = New System.Drawing.Font("Georgia", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStateConfig.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblStateConfig.Location = New System.Drawing.Point(0, 796)
        Me.lblStateConfig.Name = "lblStateConfig"
        Me.lblStateConfig.Padding = New System.Windows.Forms.Padding(29, 0, 0, 0)
        Me.lblStateConfig.Size = New System.Drawing.Size(260, 20)
        Me.lblStateConfig.Style = DrakeUI.Framework.UIStyle.Custom
        Me.lblStateConfig.Symbol = 61510
        Me.lblStateConfig.SymbolColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblStateConfig.SymbolSize = 25
        Me.lblStateConfig.TabIndex = 86
        Me.lblStateConfig.Text = "Saved Config"
        Me.lblStateConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblQePrice
        '
        Me.lblQePrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblQePrice.BackColor = System.Drawing.Color.Transparent
        Me.lblQePrice.Font = New System.Drawing.Font("Georgia", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQePrice.ForeColor = System.Drawing.Color.PaleGreen
        Me.lblQePrice.Location = New System.Drawing.Point(892, 400)
        Me.lblQePrice.Name = "lblQePrice"
        Me.lblQePrice.Padding = New System.Windows.Forms.Padding(24, 0, 0, 0)
        Me.lblQePrice.Size = New System.Drawing.Size(99, 26)
        Me.lblQePrice.Style = DrakeUI.Framework.UIStyle.Custom
        Me.lblQePrice.Symbol = 61779
        Me.lblQePrice.SymbolColor = System.Drawing.Color.White
        Me.lblQePrice.SymbolSize = 20
        Me.lblQePrice.TabIndex = 71
        Me.lblQePrice.Text = "0"
        Me.lblQePrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'glow5
        '
        Me.glow5.BackColor = System.Drawing.Color.Transparent
        Me.glow5.Color = System.Drawing.Color.Red
        Me.glow5.ForceTransparence = False
        Me.glow5.ForeColor = System.Drawing.Color.White
        Me.glow5.GrowingSpeed = 1
        Me.glow5.Location = New System.Drawing.Point(29, 725)
        Me.glow5.Name = "glow5"
        Me.glow5.Size = New System.Drawing.Size(35, 35)
        Me.glow5.Stop = False
        Me.glow5.TabIndex = 58
        Me.glow5.Text = "SaaGlowing3"
        '
        'glow4
        '
        Me.glow4.BackColor = System.Drawing.Color.Transparent
        Me.glow4.Color = System.Drawing.Color.Red
        Me.glow4.ForceTransparence = False
        Me.glow4.ForeColor = System.Drawing.Color.White
        Me.glow4.GrowingSpeed = 1
        Me.glow4.Location = New System.Drawing.Point(29, 685)
        Me.glow4.Name = "glow4"
        Me.glow4.Size = New System.Drawing.Size(35, 35)
        Me.glow4.Stop = False
        Me.glow4.TabIndex = 57
        Me.glow4.Text = "SaaGlowing3"
        '
        'lineHorizantal
        '
        Me.lineHorizantal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lineHorizantal.BackColor = System.Drawing.Color.Salmon
        Me.lineHorizantal.Location = New System.Drawing.Point(0, 465)
        Me.lineHorizantal.Name = "lineHorizantal"
        Me.lineHorizantal.Size = New System.Drawing.Size(994, 1)
        Me.lineHorizantal.TabIndex = 56
        '
        'loadingBar
        '
        Me.loadingBar.BackColor = System.Drawing.Color.Transparent
        Me.loadingBar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.loadingBar.ForeColor = System.Drawing.Color.LightCoral
        Me.loadingBar.Location = New System.Drawing.Point(486, 231)
        Me.loadingBar.Name = "loadingBar"
        Me.loadingBar.Size = New System.Drawing.Size(102, 88)
        Me.loadingBar.Style = DrakeUI.Framework.UIStyle.Custom
        Me.loadingBar.TabIndex = 55
        Me.loadingBar.Text = "meow"
        '
        'btnPrevious
        '
        Me.btnPrevious.BackColor = System.Drawing.Color.Transparent
        Me.btnPrevious.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPrevious.FillColor = System.Drawing.Color.Transparent
        Me.btnPrevious.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnPrevious.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnPrevious.FillPressColor = System.Drawing.Color.Transparent
        Me.btnPrevious.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnPrevious.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrevious.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.btnPrevious.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnPrevious.ForePressColor = System.Drawing.Color.LightPink
        Me.btnPrevious.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPrevious.Location = New System.Drawing.Point(15, 414)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Radius = 10
        Me.btnPrevious.RectColor = System.Drawing.Color.Salmon
        Me.btnPrevious.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnPrevious.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnPrevious.RectPressColor = System.Drawing.Color.Transparent
        Me.btnPrevious.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnPrevious.Size = New System.Drawing.Size(140, 40)
        Me.btnPrevious.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnPrevious.Symbol = 61714
        Me.btnPrevious.TabIndex = 77
        Me.btnPrevious.Text = "Previous"
        Me.btnPrevious.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'btnForward
        '
        Me.btnForward.BackColor = System.Drawing.Color.Transparent
        Me.btnForward.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnForward.FillColor = System.Drawing.Color.Transparent
        Me.btnForward.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnForward.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnForward.FillPressColor = System.Drawing.Color.Transparent
        Me.btnForward.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnForward.Font = New System.Drawing.Font("Georgia", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnForward.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnForward.ForePressColor = System.Drawing.Color.LightPink
        Me.btnForward.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnForward.Location = New System.Drawing.Point(161, 414)
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Radius = 10
        Me.btnForward.RectColor = System.Drawing.Color.Salmon
        Me.btnForward.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnForward.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnForward.RectPressColor = System.Drawing.Color.Transparent
        Me.btnForward.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnForward.Size = New System.Drawing.Size(140, 40)
        Me.btnForward.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnForward.Symbol = 61540
        Me.btnForward.TabIndex = 78
        Me.btnForward.Text = "Forward"
        Me.btnForward.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblEuroTxtBox
        '
        Me.lblEuroTxtBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEuroTxtBox.AutoSize = True
        Me.lblEuroTxtBox.Font = New System.Drawing.Font("Georgia", 14.0!)
        Me.lblEuroTxtBox.ForeColor = System.Drawing.Color.White
        Me.lblEuroTxtBox.Location = New System.Drawing.Point(676, 433)
        Me.lblEuroTxtBox.Name = "lblEuroTxtBox"
        Me.lblEuroTxtBox.Size = New System.Drawing.Size(22, 23)
        Me.lblEuroTxtBox.TabIndex = 76
        Me.lblEuroTxtBox.Text = "€"
        '
        'txtBoxManPrice
        '
        Me.txtBoxManPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBoxManPrice.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.txtBoxManPrice.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtBoxManPrice.DecLength = 0
        Me.txtBoxManPrice.DoubleValue = CType(500.0R, Double)
        Me.txtBoxManPrice.EnterAsTab = True
        Me.txtBoxManPrice.FillColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.txtBoxManPrice.Font = New System.Drawing.Font("Georgia", 14.0!)
        Me.txtBoxManPrice.ForeColor = System.Drawing.Color.White
        Me.txtBoxManPrice.HasMinimum = True
        Me.txtBoxManPrice.IntValue = 500
        Me.txtBoxManPrice.Location = New System.Drawing.Point(694, 428)
        Me.txtBoxManPrice.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtBoxManPrice.Maximum = CType(50000.0R, Double)
        Me.txtBoxManPrice.MaxLength = 10
        Me.txtBoxManPrice.Minimum = CType(245.0R, Double)
        Me.txtBoxManPrice.Name = "txtBoxManPrice"
        Me.txtBoxManPrice.Padding = New System.Windows.Forms.Padding(5)
        Me.txtBoxManPrice.RectColor = System.Drawing.Color.Transparent
        Me.txtBoxManPrice.RectDisableColor = System.Drawing.Color.Transparent
        Me.txtBoxManPrice.Size = New System.Drawing.Size(85, 29)
        Me.txtBoxManPrice.Style = DrakeUI.Framework.UIStyle.Custom
        Me.txtBoxManPrice.TabIndex = 75
        Me.txtBoxManPrice.Text = "500"
        Me.txtBoxManPrice.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.txtBoxManPrice.Type = DrakeUI.Framework.DrakeUITextBox.UIEditType.Integer
        '
        'lblManPrice
        '
        Me.lblManPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblManPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblManPrice.Font = New System.Drawing.Font("Georgia", 11.0!)
        Me.lblManPrice.ForeColor = System.Drawing.Color.White
        Me.lblManPrice.Location = New System.Drawing.Point(477, 431)
        Me.lblManPrice.Name = "lblManPrice"
        Me.lblManPrice.Size = New System.Drawing.Size(154, 23)
        Me.lblManPrice.Style = DrakeUI.Framework.UIStyle.Custom
        Me.lblManPrice.TabIndex = 73
        Me.lblManPrice.Text = "QE Manual Price:"
        Me.lblManPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'iSwitchManPrice
        '
        Me.iSwitchManPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iSwitchManPrice.Checked = False
        SaaToggleColors1.OffBackColor = System.Drawing.Color.LightGray
        SaaToggleColors1.OffForeColor = System.Drawing.Color.White
        SaaToggleColors1.OffHeadColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        SaaToggleColors1.OnBackColor = System.Drawing.Color.LightSalmon
        SaaToggleColors1.OnForeColor = System.Drawing.Color.White
        SaaToggleColors1.OnHeadColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.iSwitchManPrice.Colors = SaaToggleColors1
        Flat1.Border = 5
        Flat1.HeadColorType = SaaUI.ToggleFlatHeadColorType.[Default]
        Flat1.HeadOffSize = New System.Drawing.Size(0, 0)
        Flat1.HeadRadius = Radius1
        Flat1.OffHeadOffset = New System.Drawing.Point(0, 0)
        Flat1.Offset = New System.Drawing.Point(0, 0)
        Flat1.OffSize = New System.Drawing.Size(0, 0)
        Flat1.OnHeadOffset = New System.Drawing.Point(0, 0)
        Flat1.Radius = Radius2
        Flat1.RadiusStyle = SaaUI.ToggleRadius.Radius
        Flat1.Speed = 5
        Me.iSwitchManPrice.FlatStyle = Flat1
        iOS2.HeadOffSize = New System.Drawing.Size(0, 0)
        iOS2.HeadRadius = Radius3
        iOS2.OffHeadOffset = New System.Drawing.Point(1, 0)
        iOS2.Offset = New System.Drawing.Point(0, 0)
        iOS2.OffSize = New System.Drawing.Size(0, 1)
        iOS2.OnHeadOffset = New System.Drawing.Point(0, 0)
        iOS2.Radius = Radius4
        iOS2.RadiusStyle = SaaUI.ToggleRadius.Radius
        iOS2.Speed = 5
        Me.iSwitchManPrice.iOSStyle = iOS2
        Me.iSwitchManPrice.Location = New System.Drawing.Point(631, 433)
        Me.iSwitchManPrice.MouseClicks = SaaUI.CheckBoxMouseClick.MouseUp
        Me.iSwitchManPrice.Name = "iSwitchManPrice"
        Me.iSwitchManPrice.Size = New System.Drawing.Size(41, 21)
        ToggleSkewedCoordinates2.BottomLeft = New System.Drawing.Point(0, 0)
        ToggleSkewedCoordinates2.BottomRight = New System.Drawing.Point(0, 0)
        ToggleSkewedCoordinates2.TopLeft = New System.Drawing.Point(0, 0)
        ToggleSkewedCoordinates2.TopRight = New System.Drawing.Point(0, 0)
        Skewed2.Coordinates = ToggleSkewedCoordinates2
        Skewed2.OffFont = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Skewed2.OffSet = New System.Drawing.Point(0, 0)
        Skewed2.OffText = "OFF"
        Skewed2.OnFont = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Skewed2.OnText = "ON"
        Skewed2.SizeOffSet = New System.Drawing.Size(0, 0)
        Skewed2.Speed = 5
        Me.iSwitchManPrice.SkewedStyle = Skewed2
        Me.iSwitchManPrice.TabIndex = 72
        Me.iSwitchManPrice.Text = "SaaToggle1"
        Me.iSwitchManPrice.ToggleStyle = SaaUI.ToggleStyle.Flat
        '
        'labelElementsQE
        '
        Me.labelElementsQE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelElementsQE.BackColor = System.Drawing.Color.Transparent
        Me.labelElementsQE.Font = New System.Drawing.Font("Georgia", 10.0!)
        Me.labelElementsQE.ForeColor = System.Drawing.Color.RosyBrown
        Me.labelElementsQE.Location = New System.Drawing.Point(695, 105)
        Me.labelElementsQE.Name = "labelElementsQE"
        Me.labelElementsQE.Size = New System.Drawing.Size(278, 196)
        Me.labelElementsQE.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelElementsQE.TabIndex = 89
        Me.labelElementsQE.Text = "ElementiQE"
        Me.labelElementsQE.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'checkBoxSauter
        '
        Me.checkBoxSauter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxSauter.BackColor = System.Drawing.Color.Transparent
        Me.checkBoxSauter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.checkBoxSauter.FillColor = System.Drawing.Color.Transparent
        Me.checkBoxSauter.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.checkBoxSauter.ForeColor = System.Drawing.Color.Gray
        Me.checkBoxSauter.Location = New System.Drawing.Point(815, 37)
        Me.checkBoxSauter.Name = "checkBoxSauter"
        Me.checkBoxSauter.Size = New System.Drawing.Size(32, 24)
        Me.checkBoxSauter.Style = DrakeUI.Framework.UIStyle.Custom
        Me.checkBoxSauter.Symbol = 86
        Me.checkBoxSauter.SymbolSize = 30
        Me.checkBoxSauter.TabIndex = 98
        '
        'checkBoxCarel
        '
        Me.checkBoxCarel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxCarel.BackColor = System.Drawing.Color.Transparent
        Me.checkBoxCarel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.checkBoxCarel.FillColor = System.Drawing.Color.Transparent
        Me.checkBoxCarel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.checkBoxCarel.ForeColor = System.Drawing.Color.Red
        Me.checkBoxCarel.Location = New System.Drawing.Point(929, 37)
        Me.checkBoxCarel.Name = "checkBoxCarel"
        Me.checkBoxCarel.Size = New System.Drawing.Size(32, 24)
        Me.checkBoxCarel.Style = DrakeUI.Framework.UIStyle.Custom
        Me.checkBoxCarel.Symbol = 90
        Me.checkBoxCarel.SymbolSize = 30
        Me.checkBoxCarel.TabIndex = 97
        Me.checkBoxCarel.Text = "DrakeUIAvatar1"
        '
        'labelError5
        '
        Me.labelError5.BackColor = System.Drawing.Color.Transparent
        Me.labelError5.Font = New System.Drawing.Font("Georgia", 10.0!)
        Me.labelError5.ForeColor = System.Drawing.Color.LightGray
        Me.labelError5.Location = New System.Drawing.Point(70, 720)
        Me.labelError5.Name = "labelError5"
        Me.labelError5.Size = New System.Drawing.Size(694, 47)
        Me.labelError5.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelError5.StyleCustomMode = True
        Me.labelError5.TabIndex = 60
        Me.labelError5.Text = "Error 6"
        Me.labelError5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labelError4
        '
        Me.labelError4.BackColor = System.Drawing.Color.Transparent
        Me.labelError4.Font = New System.Drawing.Font("Georgia", 10.0!)
        Me.labelError4.ForeColor = System.Drawing.Color.LightGray
        Me.labelError4.Location = New System.Drawing.Point(70, 680)
        Me.labelError4.Name = "labelError4"
        Me.labelError4.Size = New System.Drawing.Size(694, 47)
        Me.labelError4.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelError4.StyleCustomMode = True
        Me.labelError4.TabIndex = 59
        Me.labelError4.Text = "Error 5"
        Me.labelError4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnQePrice
        '
        Me.btnQePrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnQePrice.BackColor = System.Drawing.Color.Transparent
        Me.btnQePrice.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnQePrice.FillColor = System.Drawing.Color.Transparent
        Me.btnQePrice.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnQePrice.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnQePrice.FillPressColor = System.Drawing.Color.Transparent
        Me.btnQePrice.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnQePrice.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQePrice.ForeHoverColor = System.Drawing.Color.LightSalmon
        Me.btnQePrice.ForePressColor = System.Drawing.Color.LightPink
        Me.btnQePrice.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnQePrice.Location = New System.Drawing.Point(878, 430)
        Me.btnQePrice.Name = "btnQePrice"
        Me.btnQePrice.RectColor = System.Drawing.Color.Transparent
        Me.btnQePrice.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnQePrice.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnQePrice.RectPressColor = System.Drawing.Color.Transparent
        Me.btnQePrice.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnQePrice.Size = New System.Drawing.Size(106, 29)
        Me.btnQePrice.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnQePrice.Symbol = 61926
        Me.btnQePrice.TabIndex = 70
        Me.btnQePrice.Text = "Price QE"
        Me.btnQePrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnQePrice.TipsFont = New System.Drawing.Font("Solid Edge ANSI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'arrowD
        '
        Me.arrowD.BackColor = System.Drawing.Color.Transparent
        Me.arrowD.CircleRectWidth = 5
        Me.arrowD.Cursor = System.Windows.Forms.Cursors.Hand
        Me.arrowD.Enabled = False
        Me.arrowD.FillColor = System.Drawing.Color.Transparent
        Me.arrowD.FillDisableColor = System.Drawing.Color.Transparent
        Me.arrowD.FillHoverColor = System.Drawing.Color.Transparent
        Me.arrowD.FillPressColor = System.Drawing.Color.Transparent
        Me.arrowD.FillSelectedColor = System.Drawing.Color.Transparent
        Me.arrowD.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.arrowD.ForeColor = System.Drawing.Color.Transparent
        Me.arrowD.ForeDisableColor = System.Drawing.Color.Transparent
        Me.arrowD.ForeHoverColor = System.Drawing.Color.Transparent
        Me.arrowD.ForePressColor = System.Drawing.Color.Transparent
        Me.arrowD.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.arrowD.Image = CType(resources.GetObject("arrowD.Image"), System.Drawing.Image)
        Me.arrowD.ImageInterval = 1
        Me.arrowD.IsCircle = True
        Me.arrowD.Location = New System.Drawing.Point(0, 110)
        Me.arrowD.Name = "arrowD"
        Me.arrowD.Radius = 50
        Me.arrowD.RectColor = System.Drawing.Color.Transparent
        Me.arrowD.RectDisableColor = System.Drawing.Color.Transparent
        Me.arrowD.RectHoverColor = System.Drawing.Color.Transparent
        Me.arrowD.RectPressColor = System.Drawing.Color.Transparent
        Me.arrowD.RectSelectedColor = System.Drawing.Color.Transparent
        Me.arrowD.Size = New System.Drawing.Size(12, 34)
        Me.arrowD.Style = DrakeUI.Framework.UIStyle.Custom
        Me.arrowD.TabIndex = 111
        Me.arrowD.Tag = "ON"
        '
        'arrowU
        '
        Me.arrowU.BackColor = System.Drawing.Color.Transparent
        Me.arrowU.CircleRectWidth = 5
        Me.arrowU.Cursor = System.Windows.Forms.Cursors.Hand
        Me.arrowU.Enabled = False
        Me.arrowU.FillColor = System.Drawing.Color.Transparent
        Me.arrowU.FillDisableColor = System.Drawing.Color.Transparent
        Me.arrowU.FillHoverColor = System.Drawing.Color.Transparent
        Me.arrowU.FillPressColor = System.Drawing.Color.Transparent
        Me.arrowU.FillSelectedColor = System.Drawing.Color.Transparent
        Me.arrowU.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.arrowU.ForeColor = System.Drawing.Color.Transparent
        Me.arrowU.ForeDisableColor = System.Drawing.Color.Transparent
        Me.arrowU.ForeHoverColor = System.Drawing.Color.Transparent
        Me.arrowU.ForePressColor = System.Drawing.Color.Transparent
        Me.arrowU.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.arrowU.Image = CType(resources.GetObject("arrowU.Image"), System.Drawing.Image)
        Me.arrowU.ImageInterval = 1
        Me.arrowU.IsCircle = True
        Me.arrowU.Location = New System.Drawing.Point(0, 78)
        Me.arrowU.Name = "arrowU"
        Me.arrowU.Radius = 50
        Me.arrowU.RectColor = System.Drawing.Color.Transparent
        Me.arrowU.RectDisableColor = System.Drawing.Color.Transparent
        Me.arrowU.RectHoverColor = System.Drawing.Color.Transparent
        Me.arrowU.RectPressColor = System.Drawing.Color.Transparent
        Me.arrowU.RectSelectedColor = System.Drawing.Color.Transparent
        Me.arrowU.Size = New System.Drawing.Size(12, 37)
        Me.arrowU.Style = DrakeUI.Framework.UIStyle.Custom
        Me.arrowU.TabIndex = 110
        Me.arrowU.Tag = "ON"
        '
        'ctrlQ
        '
        Me.ctrlQ.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctrlQ.BackColor = System.Drawing.Color.Transparent
        Me.ctrlQ.CircleRectWidth = 5
        Me.ctrlQ.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ctrlQ.Enabled = False
        Me.ctrlQ.FillColor = System.Drawing.Color.Transparent
        Me.ctrlQ.FillDisableColor = System.Drawing.Color.Transparent
        Me.ctrlQ.FillHoverColor = System.Drawing.Color.Transparent
        Me.ctrlQ.FillPressColor = System.Drawing.Color.Transparent
        Me.ctrlQ.FillSelectedColor = System.Drawing.Color.Transparent
        Me.ctrlQ.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.ctrlQ.ForeColor = System.Drawing.Color.Transparent
        Me.ctrlQ.ForeDisableColor = System.Drawing.Color.Transparent
        Me.ctrlQ.ForeHoverColor = System.Drawing.Color.Transparent
        Me.ctrlQ.ForePressColor = System.Drawing.Color.Transparent
        Me.ctrlQ.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.ctrlQ.Image = CType(resources.GetObject("ctrlQ.Image"), System.Drawing.Image)
        Me.ctrlQ.ImageInterval = 1
        Me.ctrlQ.IsCircle = True
        Me.ctrlQ.Location = New System.Drawing.Point(930, 800)
        Me.ctrlQ.Name = "ctrlQ"
        Me.ctrlQ.Radius = 50
        Me.ctrlQ.RectColor = System.Drawing.Color.Transparent
        Me.ctrlQ.RectDisableColor = System.Drawing.Color.Transparent
        Me.ctrlQ.RectHoverColor = System.Drawing.Color.Transparent
        Me.ctrlQ.RectPressColor = System.Drawing.Color.Transparent
        Me.ctrlQ.RectSelectedColor = System.Drawing.Color.Transparent
        Me.ctrlQ.Size = New System.Drawing.Size(49, 18)
        Me.ctrlQ.Style = DrakeUI.Framework.UIStyle.Custom
        Me.ctrlQ.TabIndex = 106
        Me.ctrlQ.Tag = "ON"
        '
        'ctrlS
        '
        Me.ctrlS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctrlS.BackColor = System.Drawing.Color.Transparent
        Me.ctrlS.CircleRectWidth = 5
        Me.ctrlS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ctrlS.Enabled = False
        Me.ctrlS.FillColor = System.Drawing.Color.Transparent
        Me.ctrlS.FillDisableColor = System.Drawing.Color.Transparent
        Me.ctrlS.FillHoverColor = System.Drawing.Color.Transparent
        Me.ctrlS.FillPressColor = System.Drawing.Color.Transparent
        Me.ctrlS.FillSelectedColor = System.Drawing.Color.Transparent
        Me.ctrlS.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.ctrlS.ForeColor = System.Drawing.Color.Transparent
        Me.ctrlS.ForeDisableColor = System.Drawing.Color.Transparent
        Me.ctrlS.ForeHoverColor = System.Drawing.Color.Transparent
        Me.ctrlS.ForePressColor = System.Drawing.Color.Transparent
        Me.ctrlS.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.ctrlS.Image = CType(resources.GetObject("ctrlS.Image"), System.Drawing.Image)
        Me.ctrlS.ImageInterval = 1
        Me.ctrlS.IsCircle = True
        Me.ctrlS.Location = New System.Drawing.Point(854, 797)
        Me.ctrlS.Name = "ctrlS"
        Me.ctrlS.Radius = 50
        Me.ctrlS.RectColor = System.Drawing.Color.Transparent
        Me.ctrlS.RectDisableColor = System.Drawing.Color.Transparent
        Me.ctrlS.RectHoverColor = System.Drawing.Color.Transparent
        Me.ctrlS.RectPressColor = System.Drawing.Color.Transparent
        Me.ctrlS.RectSelectedColor = System.Drawing.Color.Transparent
        Me.ctrlS.Size = New System.Drawing.Size(44, 22)
        Me.ctrlS.Style = DrakeUI.Framework.UIStyle.Custom
        Me.ctrlS.TabIndex = 105
        Me.ctrlS.Tag = "ON"
        '
        'keyE
        '
        Me.keyE.BackColor = System.Drawing.Color.Transparent
        Me.keyE.CircleRectWidth = 5
        Me.keyE.Cursor = System.Windows.Forms.Cursors.Hand
        Me.keyE.Enabled = False
        Me.keyE.FillColor = System.Drawing.Color.Transparent
        Me.keyE.FillDisableColor = System.Drawing.Color.Transparent
        Me.keyE.FillHoverColor = System.Drawing.Color.Transparent
        Me.keyE.FillPressColor = System.Drawing.Color.Transparent
        Me.keyE.FillSelectedColor = System.Drawing.Color.Transparent
        Me.keyE.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.keyE.ForeColor = System.Drawing.Color.Transparent
        Me.keyE.ForeDisableColor = System.Drawing.Color.Transparent
        Me.keyE.ForeHoverColor = System.Drawing.Color.Transparent
        Me.keyE.ForePressColor = System.Drawing.Color.Transparent
        Me.keyE.ForeSelectedColor = System.Drawing.Color.Transparent
        Me.keyE.Image = CType(resources.GetObject("keyE.Image"), System.Drawing.Image)
        Me.keyE.ImageInterval = 1
        Me.keyE.IsCircle = True
        Me.keyE.Location = New System.Drawing.Point(3, 530)
        Me.keyE.Name = "keyE"
        Me.keyE.Radius = 50
        Me.keyE.RectColor = System.Drawing.Color.Transparent
        Me.keyE.RectDisableColor = System.Drawing.Color.Transparent
        Me.keyE.RectHoverColor = System.Drawing.Color.Transparent
        Me.keyE.RectPressColor = System.Drawing.Color.Transparent
        Me.keyE.RectSelectedColor = System.Drawing.Color.Transparent
        Me.keyE.Size = New System.Drawing.Size(61, 22)
        Me.keyE.Style = DrakeUI.Framework.UIStyle.Custom
        Me.keyE.TabIndex = 107
        Me.keyE.Tag = "ON"
        Me.keyE.Visible = False
        '
        'labelWarning
        '
        Me.labelWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelWarning.BackColor = System.Drawing.Color.Transparent
        Me.labelWarning.Font = New System.Drawing.Font("Georgia", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelWarning.ForeColor = System.Drawing.Color.Yellow
        Me.labelWarning.Location = New System.Drawing.Point(266, 796)
        Me.labelWarning.Name = "labelWarning"
        Me.labelWarning.Padding = New System.Windows.Forms.Padding(26, 0, 0, 0)
        Me.labelWarning.Size = New System.Drawing.Size(79, 22)
        Me.labelWarning.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelWarning.Symbol = 57441
        Me.labelWarning.SymbolColor = System.Drawing.Color.Yellow
        Me.labelWarning.SymbolSize = 22
        Me.labelWarning.TabIndex = 93
        Me.labelWarning.Text = "Warning"
        '
        'languageComboBox
        '
        Me.languageComboBox.BackColor = System.Drawing.Color.Transparent
        Me.languageComboBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.languageComboBox.BorderColor = System.Drawing.Color.Transparent
        Me.languageComboBox.BorderSize = 0
        Me.languageComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.languageComboBox.Font = New System.Drawing.Font("Georgia", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.languageComboBox.ForeColor = System.Drawing.Color.Salmon
        Me.languageComboBox.IconColor = System.Drawing.Color.Salmon
        Me.languageComboBox.Items.AddRange(New Object() {"Italian", "English", "French"})
        Me.languageComboBox.ListBackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.languageComboBox.ListTextColor = System.Drawing.Color.Salmon
        Me.languageComboBox.Location = New System.Drawing.Point(358, 433)
        Me.languageComboBox.MinimumSize = New System.Drawing.Size(100, 5)
        Me.languageComboBox.Name = "languageComboBox"
        Me.languageComboBox.Size = New System.Drawing.Size(100, 18)
        Me.languageComboBox.TabIndex = 103
        Me.languageComboBox.Texts = "Italian"
        '
        'labelBrand
        '
        Me.labelBrand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelBrand.BackColor = System.Drawing.Color.Transparent
        Me.labelBrand.Font = New System.Drawing.Font("Georgia", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelBrand.ForeColor = System.Drawing.Color.DimGray
        Me.labelBrand.Location = New System.Drawing.Point(559, 9)
        Me.labelBrand.Name = "labelBrand"
        Me.labelBrand.Size = New System.Drawing.Size(193, 20)
        Me.labelBrand.Style = DrakeUI.Framework.UIStyle.Custom
        Me.labelBrand.TabIndex = 100
        Me.labelBrand.Text = "Brand Adjustment:"
        Me.labelBrand.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnMove
        '
        Me.btnMove.BackColor = System.Drawing.Color.Transparent
        Me.btnMove.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.btnMove.FillColor = System.Drawing.Color.Transparent
        Me.btnMove.FillDisableColor = System.Drawing.Color.Transparent
        Me.btnMove.FillHoverColor = System.Drawing.Color.Transparent
        Me.btnMove.FillPressColor = System.Drawing.Color.Transparent
        Me.btnMove.FillSelectedColor = System.Drawing.Color.Transparent
        Me.btnMove.Font = New System.Drawing.Font("Solid Edge ISO", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMove.ForeHoverColor = System.Drawing.Color.Salmon
        Me.btnMove.ForePressColor = System.Drawing.Color.Brown
        Me.btnMove.Location = New System.Drawing.Point(0, 0)
        Me.btnMove.Name = "btnMove"
        Me.btnMove.Radius = 1
        Me.btnMove.RectColor = System.Drawing.Color.Transparent
        Me.btnMove.RectDisableColor = System.Drawing.Color.Transparent
        Me.btnMove.RectHoverColor = System.Drawing.Color.Transparent
        Me.btnMove.RectPressColor = System.Drawing.Color.Transparent
        Me.btnMove.RectSelectedColor = System.Drawing.Color.Transparent
        Me.btnMove.Size = New System.Drawing.Size(991, 25)
        Me.btnMove.Style = DrakeUI.Framework.UIStyle.Custom
        Me.btnMove.Symbol = 62037
        Me.btnMove.SymbolSize = 20
        Me.btnMove.TabIndex = 54
        Me.btnMove.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnMove.TipsColor = System.Drawing.Color.LightYellow
        Me.btnMove.TipsFont = New System.Drawing.Font("Solid Edge ISO", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'formReg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Salmon
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(1455, 825)
        Me.Controls.Add(Me.backPanel)
        Me.ForeColor = System.Drawing.Color.Brown
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(100, 120)
        Me.Name = "formReg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MSR"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.backPanel.ResumeLayout(False)
        Me.backPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
