Partial Class Options
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabCtrl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents AudioFormatSetting1 As AudioFormatSetting
    Friend WithEvents txtAppPath As System.Windows.Forms.TextBox
    Friend WithEvents picListBG As System.Windows.Forms.PictureBox
    Friend WithEvents picListFore As System.Windows.Forms.PictureBox
    Friend WithEvents picSideBG As System.Windows.Forms.PictureBox
    Friend WithEvents picSideFore As System.Windows.Forms.PictureBox
    Friend WithEvents txtDefOutFolder As System.Windows.Forms.TextBox
    Friend WithEvents chkFocusSelect As System.Windows.Forms.CheckBox
    Friend WithEvents chkDelFile As System.Windows.Forms.CheckBox
    Friend WithEvents chkDelItem As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cbMidiSamplingRate As System.Windows.Forms.ComboBox
    Friend WithEvents cbMidiBitDepth As System.Windows.Forms.ComboBox
    Friend WithEvents cbMidiChannels As System.Windows.Forms.ComboBox
    Friend WithEvents nupAlignment As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWriteMode As System.Windows.Forms.ComboBox
    Friend WithEvents cbNCan As System.Windows.Forms.ComboBox
    Friend WithEvents chkSkipEncodedItem As System.Windows.Forms.CheckBox
    Friend WithEvents nupFrames As System.Windows.Forms.NumericUpDown
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents chkLameCopyright As System.Windows.Forms.CheckBox
    Friend WithEvents chkLameCRC As System.Windows.Forms.CheckBox
    Friend WithEvents chkLameOriginal As System.Windows.Forms.CheckBox
    Friend WithEvents chkLamePrivate As System.Windows.Forms.CheckBox
    Friend WithEvents chkLameISO As System.Windows.Forms.CheckBox
    Friend WithEvents cbLameStereo As System.Windows.Forms.ComboBox
    Friend WithEvents cbLameQuality As System.Windows.Forms.ComboBox
    Friend WithEvents cbLameVbrQuality As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesc1 As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc2 As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc3 As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc4 As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc5 As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc8 As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents lblOutFolder As System.Windows.Forms.Label
    Friend WithEvents lblAct As System.Windows.Forms.Label
    Friend WithEvents chkDelForce As System.Windows.Forms.CheckBox
    Friend WithEvents nupMidiStartWait As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMidiStartWait As System.Windows.Forms.Label
    Friend WithEvents btnBrowse2 As System.Windows.Forms.Button
    Friend WithEvents lblAppPath As System.Windows.Forms.Label
    Friend WithEvents chkJitter As System.Windows.Forms.CheckBox
    Friend WithEvents nupMidiEndWait As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMidiEndWait As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblAct2 As System.Windows.Forms.Label
    Friend WithEvents lblSideFore As System.Windows.Forms.Label
    Friend WithEvents lblSideBg As System.Windows.Forms.Label
    Friend WithEvents lblListFore As System.Windows.Forms.Label
    Friend WithEvents lblListBg As System.Windows.Forms.Label
    Friend WithEvents lblMidiChannels As System.Windows.Forms.Label
    Friend WithEvents lblMidiBitDepth As System.Windows.Forms.Label
    Friend WithEvents lblMidiRate As System.Windows.Forms.Label
    Friend WithEvents lblMidiAlign As System.Windows.Forms.Label
    Friend WithEvents lblLAMEQuality As System.Windows.Forms.Label
    Friend WithEvents lblLAMEMode As System.Windows.Forms.Label
    Friend WithEvents lblLAMEVBRQuality As System.Windows.Forms.Label
    Friend WithEvents chkNormalize As System.Windows.Forms.CheckBox
    Friend WithEvents nupNormalize As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbCompAct As System.Windows.Forms.ComboBox
    Friend WithEvents lblCDReadFrameCount As System.Windows.Forms.Label
    Friend WithEvents lblTvqQuality As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabCtrl = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.txtDesc1 = New System.Windows.Forms.TextBox
        Me.AudioFormatSetting1 = New AudioFormatSetting
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.nupNormalize = New System.Windows.Forms.NumericUpDown
        Me.chkNormalize = New System.Windows.Forms.CheckBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.txtDefOutFolder = New System.Windows.Forms.TextBox
        Me.txtDesc2 = New System.Windows.Forms.TextBox
        Me.lblOutFolder = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.cbCompAct = New System.Windows.Forms.ComboBox
        Me.lblAct = New System.Windows.Forms.Label
        Me.chkDelForce = New System.Windows.Forms.CheckBox
        Me.chkDelFile = New System.Windows.Forms.CheckBox
        Me.chkDelItem = New System.Windows.Forms.CheckBox
        Me.btnBrowse2 = New System.Windows.Forms.Button
        Me.txtAppPath = New System.Windows.Forms.TextBox
        Me.lblAppPath = New System.Windows.Forms.Label
        Me.txtDesc3 = New System.Windows.Forms.TextBox
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.chkSkipEncodedItem = New System.Windows.Forms.CheckBox
        Me.cbWriteMode = New System.Windows.Forms.ComboBox
        Me.lblAct2 = New System.Windows.Forms.Label
        Me.txtDesc4 = New System.Windows.Forms.TextBox
        Me.chkFocusSelect = New System.Windows.Forms.CheckBox
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.picSideFore = New System.Windows.Forms.PictureBox
        Me.picSideBG = New System.Windows.Forms.PictureBox
        Me.picListFore = New System.Windows.Forms.PictureBox
        Me.picListBG = New System.Windows.Forms.PictureBox
        Me.lblSideFore = New System.Windows.Forms.Label
        Me.lblSideBg = New System.Windows.Forms.Label
        Me.lblListFore = New System.Windows.Forms.Label
        Me.lblListBg = New System.Windows.Forms.Label
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.txtDesc5 = New System.Windows.Forms.TextBox
        Me.nupAlignment = New System.Windows.Forms.NumericUpDown
        Me.cbMidiChannels = New System.Windows.Forms.ComboBox
        Me.cbMidiBitDepth = New System.Windows.Forms.ComboBox
        Me.cbMidiSamplingRate = New System.Windows.Forms.ComboBox
        Me.lblMidiChannels = New System.Windows.Forms.Label
        Me.lblMidiBitDepth = New System.Windows.Forms.Label
        Me.lblMidiRate = New System.Windows.Forms.Label
        Me.lblMidiAlign = New System.Windows.Forms.Label
        Me.nupMidiStartWait = New System.Windows.Forms.NumericUpDown
        Me.nupMidiEndWait = New System.Windows.Forms.NumericUpDown
        Me.lblMidiStartWait = New System.Windows.Forms.Label
        Me.lblMidiEndWait = New System.Windows.Forms.Label
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.cbLameStereo = New System.Windows.Forms.ComboBox
        Me.cbLameQuality = New System.Windows.Forms.ComboBox
        Me.cbLameVbrQuality = New System.Windows.Forms.ComboBox
        Me.lblLAMEQuality = New System.Windows.Forms.Label
        Me.lblLAMEMode = New System.Windows.Forms.Label
        Me.chkLameCopyright = New System.Windows.Forms.CheckBox
        Me.chkLameCRC = New System.Windows.Forms.CheckBox
        Me.chkLameOriginal = New System.Windows.Forms.CheckBox
        Me.chkLamePrivate = New System.Windows.Forms.CheckBox
        Me.chkLameISO = New System.Windows.Forms.CheckBox
        Me.lblLAMEVBRQuality = New System.Windows.Forms.Label
        Me.TabPage9 = New System.Windows.Forms.TabPage
        Me.chkJitter = New System.Windows.Forms.CheckBox
        Me.nupFrames = New System.Windows.Forms.NumericUpDown
        Me.cbNCan = New System.Windows.Forms.ComboBox
        Me.lblCDReadFrameCount = New System.Windows.Forms.Label
        Me.lblTvqQuality = New System.Windows.Forms.Label
        Me.txtDesc8 = New System.Windows.Forms.TextBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.Label11 = New System.Windows.Forms.Label
        Me.TabCtrl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.nupNormalize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        CType(Me.nupAlignment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupMidiStartWait, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupMidiEndWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage8.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        CType(Me.nupFrames, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabCtrl
        '
        Me.TabCtrl.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabPage1, Me.TabPage2, Me.TabPage3, Me.TabPage4, Me.TabPage5, Me.TabPage6, Me.TabPage8, Me.TabPage9})
        Me.TabCtrl.Location = New System.Drawing.Point(-2, 0)
        Me.TabCtrl.Multiline = True
        Me.TabCtrl.Name = "TabCtrl"
        Me.TabCtrl.SelectedIndex = 0
        Me.TabCtrl.Size = New System.Drawing.Size(520, 296)
        Me.TabCtrl.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.TabCtrl.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtDesc1, Me.AudioFormatSetting1})
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(512, 271)
        Me.TabPage1.TabIndex = 0
        '
        'txtDesc1
        '
        Me.txtDesc1.BackColor = System.Drawing.SystemColors.Control
        Me.txtDesc1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDesc1.Location = New System.Drawing.Point(224, 14)
        Me.txtDesc1.Multiline = True
        Me.txtDesc1.Name = "txtDesc1"
        Me.txtDesc1.ReadOnly = True
        Me.txtDesc1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDesc1.Size = New System.Drawing.Size(274, 212)
        Me.txtDesc1.TabIndex = 1
        Me.txtDesc1.Text = ""
        '
        'AudioFormatSetting1
        '
        Me.AudioFormatSetting1.AutoScroll = True
        Me.AudioFormatSetting1.Location = New System.Drawing.Point(25, 12)
        Me.AudioFormatSetting1.Name = "AudioFormatSetting1"
        Me.AudioFormatSetting1.Size = New System.Drawing.Size(190, 150)
        Me.AudioFormatSetting1.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.AddRange(New System.Windows.Forms.Control() {Me.nupNormalize, Me.chkNormalize, Me.btnBrowse, Me.txtDefOutFolder, Me.txtDesc2, Me.lblOutFolder})
        Me.TabPage2.Location = New System.Drawing.Point(4, 21)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(512, 271)
        Me.TabPage2.TabIndex = 3
        '
        'nupNormalize
        '
        Me.nupNormalize.Location = New System.Drawing.Point(39, 110)
        Me.nupNormalize.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nupNormalize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupNormalize.Name = "nupNormalize"
        Me.nupNormalize.Size = New System.Drawing.Size(69, 19)
        Me.nupNormalize.TabIndex = 11
        Me.nupNormalize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nupNormalize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkNormalize
        '
        Me.chkNormalize.Location = New System.Drawing.Point(14, 90)
        Me.chkNormalize.Name = "chkNormalize"
        Me.chkNormalize.Size = New System.Drawing.Size(199, 17)
        Me.chkNormalize.TabIndex = 10
        '
        'btnBrowse
        '
        Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowse.Location = New System.Drawing.Point(141, 53)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(64, 24)
        Me.btnBrowse.TabIndex = 8
        '
        'txtDefOutFolder
        '
        Me.txtDefOutFolder.Location = New System.Drawing.Point(37, 32)
        Me.txtDefOutFolder.Name = "txtDefOutFolder"
        Me.txtDefOutFolder.Size = New System.Drawing.Size(168, 19)
        Me.txtDefOutFolder.TabIndex = 7
        Me.txtDefOutFolder.Text = ""
        '
        'txtDesc2
        '
        Me.txtDesc2.BackColor = System.Drawing.SystemColors.Control
        Me.txtDesc2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDesc2.Location = New System.Drawing.Point(224, 14)
        Me.txtDesc2.Multiline = True
        Me.txtDesc2.Name = "txtDesc2"
        Me.txtDesc2.ReadOnly = True
        Me.txtDesc2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDesc2.Size = New System.Drawing.Size(274, 212)
        Me.txtDesc2.TabIndex = 6
        Me.txtDesc2.Text = ""
        '
        'lblOutFolder
        '
        Me.lblOutFolder.AutoSize = True
        Me.lblOutFolder.Location = New System.Drawing.Point(14, 15)
        Me.lblOutFolder.Name = "lblOutFolder"
        Me.lblOutFolder.Size = New System.Drawing.Size(0, 12)
        Me.lblOutFolder.TabIndex = 4
        '
        'TabPage3
        '
        Me.TabPage3.Controls.AddRange(New System.Windows.Forms.Control() {Me.cbCompAct, Me.lblAct, Me.chkDelForce, Me.chkDelFile, Me.chkDelItem, Me.btnBrowse2, Me.txtAppPath, Me.lblAppPath, Me.txtDesc3})
        Me.TabPage3.Location = New System.Drawing.Point(4, 21)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(512, 271)
        Me.TabPage3.TabIndex = 1
        '
        'cbCompAct
        '
        Me.cbCompAct.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCompAct.Location = New System.Drawing.Point(71, 14)
        Me.cbCompAct.Name = "cbCompAct"
        Me.cbCompAct.Size = New System.Drawing.Size(141, 20)
        Me.cbCompAct.TabIndex = 0
        '
        'lblAct
        '
        Me.lblAct.AutoSize = True
        Me.lblAct.Location = New System.Drawing.Point(16, 18)
        Me.lblAct.Name = "lblAct"
        Me.lblAct.Size = New System.Drawing.Size(0, 12)
        Me.lblAct.TabIndex = 11
        '
        'chkDelForce
        '
        Me.chkDelForce.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDelForce.Location = New System.Drawing.Point(32, 194)
        Me.chkDelForce.Name = "chkDelForce"
        Me.chkDelForce.Size = New System.Drawing.Size(176, 16)
        Me.chkDelForce.TabIndex = 10
        '
        'chkDelFile
        '
        Me.chkDelFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDelFile.Location = New System.Drawing.Point(16, 163)
        Me.chkDelFile.Name = "chkDelFile"
        Me.chkDelFile.Size = New System.Drawing.Size(184, 28)
        Me.chkDelFile.TabIndex = 9
        '
        'chkDelItem
        '
        Me.chkDelItem.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDelItem.Location = New System.Drawing.Point(16, 130)
        Me.chkDelItem.Name = "chkDelItem"
        Me.chkDelItem.Size = New System.Drawing.Size(184, 30)
        Me.chkDelItem.TabIndex = 8
        '
        'btnBrowse2
        '
        Me.btnBrowse2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowse2.Location = New System.Drawing.Point(144, 97)
        Me.btnBrowse2.Name = "btnBrowse2"
        Me.btnBrowse2.Size = New System.Drawing.Size(68, 24)
        Me.btnBrowse2.TabIndex = 7
        '
        'txtAppPath
        '
        Me.txtAppPath.Location = New System.Drawing.Point(34, 76)
        Me.txtAppPath.Name = "txtAppPath"
        Me.txtAppPath.Size = New System.Drawing.Size(178, 19)
        Me.txtAppPath.TabIndex = 6
        Me.txtAppPath.Text = ""
        '
        'lblAppPath
        '
        Me.lblAppPath.AutoSize = True
        Me.lblAppPath.Location = New System.Drawing.Point(16, 60)
        Me.lblAppPath.Name = "lblAppPath"
        Me.lblAppPath.Size = New System.Drawing.Size(0, 12)
        Me.lblAppPath.TabIndex = 5
        '
        'txtDesc3
        '
        Me.txtDesc3.BackColor = System.Drawing.SystemColors.Control
        Me.txtDesc3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDesc3.Location = New System.Drawing.Point(224, 14)
        Me.txtDesc3.Multiline = True
        Me.txtDesc3.Name = "txtDesc3"
        Me.txtDesc3.ReadOnly = True
        Me.txtDesc3.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDesc3.Size = New System.Drawing.Size(274, 212)
        Me.txtDesc3.TabIndex = 2
        Me.txtDesc3.Text = ""
        '
        'TabPage4
        '
        Me.TabPage4.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkSkipEncodedItem, Me.cbWriteMode, Me.lblAct2, Me.txtDesc4, Me.chkFocusSelect})
        Me.TabPage4.Location = New System.Drawing.Point(4, 21)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(512, 271)
        Me.TabPage4.TabIndex = 4
        '
        'chkSkipEncodedItem
        '
        Me.chkSkipEncodedItem.Location = New System.Drawing.Point(16, 112)
        Me.chkSkipEncodedItem.Name = "chkSkipEncodedItem"
        Me.chkSkipEncodedItem.Size = New System.Drawing.Size(190, 28)
        Me.chkSkipEncodedItem.TabIndex = 10
        '
        'cbWriteMode
        '
        Me.cbWriteMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWriteMode.Location = New System.Drawing.Point(30, 78)
        Me.cbWriteMode.Name = "cbWriteMode"
        Me.cbWriteMode.Size = New System.Drawing.Size(190, 20)
        Me.cbWriteMode.TabIndex = 9
        '
        'lblAct2
        '
        Me.lblAct2.AutoSize = True
        Me.lblAct2.Location = New System.Drawing.Point(12, 59)
        Me.lblAct2.Name = "lblAct2"
        Me.lblAct2.Size = New System.Drawing.Size(0, 12)
        Me.lblAct2.TabIndex = 8
        '
        'txtDesc4
        '
        Me.txtDesc4.BackColor = System.Drawing.SystemColors.Control
        Me.txtDesc4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDesc4.Location = New System.Drawing.Point(224, 14)
        Me.txtDesc4.Multiline = True
        Me.txtDesc4.Name = "txtDesc4"
        Me.txtDesc4.ReadOnly = True
        Me.txtDesc4.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDesc4.Size = New System.Drawing.Size(274, 212)
        Me.txtDesc4.TabIndex = 7
        Me.txtDesc4.Text = ""
        '
        'chkFocusSelect
        '
        Me.chkFocusSelect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkFocusSelect.Location = New System.Drawing.Point(12, 12)
        Me.chkFocusSelect.Name = "chkFocusSelect"
        Me.chkFocusSelect.Size = New System.Drawing.Size(208, 28)
        Me.chkFocusSelect.TabIndex = 6
        '
        'TabPage5
        '
        Me.TabPage5.Controls.AddRange(New System.Windows.Forms.Control() {Me.picSideFore, Me.picSideBG, Me.picListFore, Me.picListBG, Me.lblSideFore, Me.lblSideBg, Me.lblListFore, Me.lblListBg})
        Me.TabPage5.Location = New System.Drawing.Point(4, 21)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(512, 271)
        Me.TabPage5.TabIndex = 2
        '
        'picSideFore
        '
        Me.picSideFore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picSideFore.Location = New System.Drawing.Point(182, 121)
        Me.picSideFore.Name = "picSideFore"
        Me.picSideFore.Size = New System.Drawing.Size(68, 26)
        Me.picSideFore.TabIndex = 7
        Me.picSideFore.TabStop = False
        '
        'picSideBG
        '
        Me.picSideBG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picSideBG.Location = New System.Drawing.Point(182, 85)
        Me.picSideBG.Name = "picSideBG"
        Me.picSideBG.Size = New System.Drawing.Size(68, 26)
        Me.picSideBG.TabIndex = 6
        Me.picSideBG.TabStop = False
        '
        'picListFore
        '
        Me.picListFore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picListFore.Location = New System.Drawing.Point(182, 49)
        Me.picListFore.Name = "picListFore"
        Me.picListFore.Size = New System.Drawing.Size(68, 26)
        Me.picListFore.TabIndex = 5
        Me.picListFore.TabStop = False
        '
        'picListBG
        '
        Me.picListBG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picListBG.Location = New System.Drawing.Point(182, 13)
        Me.picListBG.Name = "picListBG"
        Me.picListBG.Size = New System.Drawing.Size(68, 26)
        Me.picListBG.TabIndex = 4
        Me.picListBG.TabStop = False
        '
        'lblSideFore
        '
        Me.lblSideFore.AutoSize = True
        Me.lblSideFore.Location = New System.Drawing.Point(16, 128)
        Me.lblSideFore.Name = "lblSideFore"
        Me.lblSideFore.Size = New System.Drawing.Size(0, 12)
        Me.lblSideFore.TabIndex = 3
        '
        'lblSideBg
        '
        Me.lblSideBg.AutoSize = True
        Me.lblSideBg.Location = New System.Drawing.Point(16, 92)
        Me.lblSideBg.Name = "lblSideBg"
        Me.lblSideBg.Size = New System.Drawing.Size(0, 12)
        Me.lblSideBg.TabIndex = 2
        '
        'lblListFore
        '
        Me.lblListFore.AutoSize = True
        Me.lblListFore.Location = New System.Drawing.Point(16, 56)
        Me.lblListFore.Name = "lblListFore"
        Me.lblListFore.Size = New System.Drawing.Size(0, 12)
        Me.lblListFore.TabIndex = 1
        '
        'lblListBg
        '
        Me.lblListBg.AutoSize = True
        Me.lblListBg.Location = New System.Drawing.Point(16, 20)
        Me.lblListBg.Name = "lblListBg"
        Me.lblListBg.Size = New System.Drawing.Size(0, 12)
        Me.lblListBg.TabIndex = 0
        '
        'TabPage6
        '
        Me.TabPage6.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtDesc5, Me.nupAlignment, Me.cbMidiChannels, Me.cbMidiBitDepth, Me.cbMidiSamplingRate, Me.lblMidiChannels, Me.lblMidiBitDepth, Me.lblMidiRate, Me.lblMidiAlign, Me.nupMidiStartWait, Me.nupMidiEndWait, Me.lblMidiStartWait, Me.lblMidiEndWait})
        Me.TabPage6.Location = New System.Drawing.Point(4, 21)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(512, 271)
        Me.TabPage6.TabIndex = 6
        '
        'txtDesc5
        '
        Me.txtDesc5.BackColor = System.Drawing.SystemColors.Control
        Me.txtDesc5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDesc5.Location = New System.Drawing.Point(224, 14)
        Me.txtDesc5.Multiline = True
        Me.txtDesc5.Name = "txtDesc5"
        Me.txtDesc5.ReadOnly = True
        Me.txtDesc5.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDesc5.Size = New System.Drawing.Size(274, 212)
        Me.txtDesc5.TabIndex = 9
        Me.txtDesc5.Text = ""
        '
        'nupAlignment
        '
        Me.nupAlignment.Location = New System.Drawing.Point(131, 101)
        Me.nupAlignment.Name = "nupAlignment"
        Me.nupAlignment.Size = New System.Drawing.Size(78, 19)
        Me.nupAlignment.TabIndex = 6
        '
        'cbMidiChannels
        '
        Me.cbMidiChannels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMidiChannels.Items.AddRange(New Object() {"Mono", "Stereo"})
        Me.cbMidiChannels.Location = New System.Drawing.Point(131, 73)
        Me.cbMidiChannels.Name = "cbMidiChannels"
        Me.cbMidiChannels.Size = New System.Drawing.Size(78, 20)
        Me.cbMidiChannels.TabIndex = 5
        '
        'cbMidiBitDepth
        '
        Me.cbMidiBitDepth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMidiBitDepth.Items.AddRange(New Object() {"32", "16", "8"})
        Me.cbMidiBitDepth.Location = New System.Drawing.Point(131, 45)
        Me.cbMidiBitDepth.Name = "cbMidiBitDepth"
        Me.cbMidiBitDepth.Size = New System.Drawing.Size(78, 20)
        Me.cbMidiBitDepth.TabIndex = 3
        '
        'cbMidiSamplingRate
        '
        Me.cbMidiSamplingRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMidiSamplingRate.Items.AddRange(New Object() {"96000", "88200", "64000", "48000", "44100", "32000", "22050", "16000", "11025", "8000", "6000"})
        Me.cbMidiSamplingRate.Location = New System.Drawing.Point(131, 17)
        Me.cbMidiSamplingRate.Name = "cbMidiSamplingRate"
        Me.cbMidiSamplingRate.Size = New System.Drawing.Size(78, 20)
        Me.cbMidiSamplingRate.TabIndex = 1
        '
        'lblMidiChannels
        '
        Me.lblMidiChannels.AutoSize = True
        Me.lblMidiChannels.Location = New System.Drawing.Point(21, 77)
        Me.lblMidiChannels.Name = "lblMidiChannels"
        Me.lblMidiChannels.Size = New System.Drawing.Size(0, 12)
        Me.lblMidiChannels.TabIndex = 4
        '
        'lblMidiBitDepth
        '
        Me.lblMidiBitDepth.AutoSize = True
        Me.lblMidiBitDepth.Location = New System.Drawing.Point(21, 49)
        Me.lblMidiBitDepth.Name = "lblMidiBitDepth"
        Me.lblMidiBitDepth.Size = New System.Drawing.Size(0, 12)
        Me.lblMidiBitDepth.TabIndex = 2
        '
        'lblMidiRate
        '
        Me.lblMidiRate.AutoSize = True
        Me.lblMidiRate.Location = New System.Drawing.Point(21, 21)
        Me.lblMidiRate.Name = "lblMidiRate"
        Me.lblMidiRate.Size = New System.Drawing.Size(0, 12)
        Me.lblMidiRate.TabIndex = 0
        '
        'lblMidiAlign
        '
        Me.lblMidiAlign.AutoSize = True
        Me.lblMidiAlign.Location = New System.Drawing.Point(21, 105)
        Me.lblMidiAlign.Name = "lblMidiAlign"
        Me.lblMidiAlign.Size = New System.Drawing.Size(0, 12)
        Me.lblMidiAlign.TabIndex = 4
        '
        'nupMidiStartWait
        '
        Me.nupMidiStartWait.Location = New System.Drawing.Point(131, 162)
        Me.nupMidiStartWait.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupMidiStartWait.Name = "nupMidiStartWait"
        Me.nupMidiStartWait.Size = New System.Drawing.Size(78, 19)
        Me.nupMidiStartWait.TabIndex = 6
        '
        'nupMidiEndWait
        '
        Me.nupMidiEndWait.Location = New System.Drawing.Point(131, 210)
        Me.nupMidiEndWait.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupMidiEndWait.Name = "nupMidiEndWait"
        Me.nupMidiEndWait.Size = New System.Drawing.Size(78, 19)
        Me.nupMidiEndWait.TabIndex = 6
        '
        'lblMidiStartWait
        '
        Me.lblMidiStartWait.Location = New System.Drawing.Point(21, 144)
        Me.lblMidiStartWait.Name = "lblMidiStartWait"
        Me.lblMidiStartWait.Size = New System.Drawing.Size(183, 12)
        Me.lblMidiStartWait.TabIndex = 10
        '
        'lblMidiEndWait
        '
        Me.lblMidiEndWait.Location = New System.Drawing.Point(21, 192)
        Me.lblMidiEndWait.Name = "lblMidiEndWait"
        Me.lblMidiEndWait.Size = New System.Drawing.Size(187, 12)
        Me.lblMidiEndWait.TabIndex = 10
        '
        'TabPage8
        '
        Me.TabPage8.Controls.AddRange(New System.Windows.Forms.Control() {Me.cbLameStereo, Me.cbLameQuality, Me.cbLameVbrQuality, Me.lblLAMEQuality, Me.lblLAMEMode, Me.chkLameCopyright, Me.chkLameCRC, Me.chkLameOriginal, Me.chkLamePrivate, Me.chkLameISO, Me.lblLAMEVBRQuality})
        Me.TabPage8.Location = New System.Drawing.Point(4, 21)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(512, 271)
        Me.TabPage8.TabIndex = 8
        '
        'cbLameStereo
        '
        Me.cbLameStereo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLameStereo.Items.AddRange(New Object() {"Stereo", "Joint Stereo", "Dual Channel"})
        Me.cbLameStereo.Location = New System.Drawing.Point(114, 14)
        Me.cbLameStereo.Name = "cbLameStereo"
        Me.cbLameStereo.Size = New System.Drawing.Size(124, 20)
        Me.cbLameStereo.TabIndex = 6
        '
        'cbLameQuality
        '
        Me.cbLameQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLameQuality.Items.AddRange(New Object() {"0（HQ）", "1", "2", "3", "4", "5(Default)", "6", "7", "8", "9(Fast)"})
        Me.cbLameQuality.Location = New System.Drawing.Point(114, 38)
        Me.cbLameQuality.Name = "cbLameQuality"
        Me.cbLameQuality.Size = New System.Drawing.Size(124, 20)
        Me.cbLameQuality.TabIndex = 7
        '
        'cbLameVbrQuality
        '
        Me.cbLameVbrQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLameVbrQuality.Items.AddRange(New Object() {"0(High Bitrate)", "1", "2", "3", "4(Default)", "5", "6", "7", "8", "9(Low Bitrate)"})
        Me.cbLameVbrQuality.Location = New System.Drawing.Point(114, 62)
        Me.cbLameVbrQuality.Name = "cbLameVbrQuality"
        Me.cbLameVbrQuality.Size = New System.Drawing.Size(124, 20)
        Me.cbLameVbrQuality.TabIndex = 7
        '
        'lblLAMEQuality
        '
        Me.lblLAMEQuality.AutoSize = True
        Me.lblLAMEQuality.Location = New System.Drawing.Point(15, 43)
        Me.lblLAMEQuality.Name = "lblLAMEQuality"
        Me.lblLAMEQuality.Size = New System.Drawing.Size(0, 12)
        Me.lblLAMEQuality.TabIndex = 9
        '
        'lblLAMEMode
        '
        Me.lblLAMEMode.AutoSize = True
        Me.lblLAMEMode.Location = New System.Drawing.Point(15, 19)
        Me.lblLAMEMode.Name = "lblLAMEMode"
        Me.lblLAMEMode.Size = New System.Drawing.Size(0, 12)
        Me.lblLAMEMode.TabIndex = 8
        '
        'chkLameCopyright
        '
        Me.chkLameCopyright.Location = New System.Drawing.Point(16, 89)
        Me.chkLameCopyright.Name = "chkLameCopyright"
        Me.chkLameCopyright.Size = New System.Drawing.Size(215, 16)
        Me.chkLameCopyright.TabIndex = 0
        '
        'chkLameCRC
        '
        Me.chkLameCRC.Location = New System.Drawing.Point(16, 110)
        Me.chkLameCRC.Name = "chkLameCRC"
        Me.chkLameCRC.Size = New System.Drawing.Size(215, 16)
        Me.chkLameCRC.TabIndex = 0
        '
        'chkLameOriginal
        '
        Me.chkLameOriginal.Location = New System.Drawing.Point(16, 131)
        Me.chkLameOriginal.Name = "chkLameOriginal"
        Me.chkLameOriginal.Size = New System.Drawing.Size(215, 16)
        Me.chkLameOriginal.TabIndex = 0
        '
        'chkLamePrivate
        '
        Me.chkLamePrivate.Location = New System.Drawing.Point(16, 152)
        Me.chkLamePrivate.Name = "chkLamePrivate"
        Me.chkLamePrivate.Size = New System.Drawing.Size(215, 16)
        Me.chkLamePrivate.TabIndex = 0
        '
        'chkLameISO
        '
        Me.chkLameISO.Location = New System.Drawing.Point(16, 173)
        Me.chkLameISO.Name = "chkLameISO"
        Me.chkLameISO.Size = New System.Drawing.Size(215, 16)
        Me.chkLameISO.TabIndex = 0
        '
        'lblLAMEVBRQuality
        '
        Me.lblLAMEVBRQuality.AutoSize = True
        Me.lblLAMEVBRQuality.Location = New System.Drawing.Point(14, 67)
        Me.lblLAMEVBRQuality.Name = "lblLAMEVBRQuality"
        Me.lblLAMEVBRQuality.Size = New System.Drawing.Size(0, 12)
        Me.lblLAMEVBRQuality.TabIndex = 9
        '
        'TabPage9
        '
        Me.TabPage9.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkJitter, Me.nupFrames, Me.cbNCan, Me.lblCDReadFrameCount, Me.lblTvqQuality, Me.txtDesc8})
        Me.TabPage9.Location = New System.Drawing.Point(4, 21)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New System.Drawing.Size(512, 271)
        Me.TabPage9.TabIndex = 5
        '
        'chkJitter
        '
        Me.chkJitter.Location = New System.Drawing.Point(17, 106)
        Me.chkJitter.Name = "chkJitter"
        Me.chkJitter.Size = New System.Drawing.Size(191, 29)
        Me.chkJitter.TabIndex = 14
        '
        'nupFrames
        '
        Me.nupFrames.Location = New System.Drawing.Point(149, 81)
        Me.nupFrames.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nupFrames.Minimum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.nupFrames.Name = "nupFrames"
        Me.nupFrames.Size = New System.Drawing.Size(59, 19)
        Me.nupFrames.TabIndex = 12
        Me.nupFrames.Value = New Decimal(New Integer() {26, 0, 0, 0})
        '
        'cbNCan
        '
        Me.cbNCan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbNCan.Items.AddRange(New Object() {"32", "16", "8", "4", "2", "1"})
        Me.cbNCan.Location = New System.Drawing.Point(148, 31)
        Me.cbNCan.Name = "cbNCan"
        Me.cbNCan.Size = New System.Drawing.Size(60, 20)
        Me.cbNCan.TabIndex = 11
        '
        'lblCDReadFrameCount
        '
        Me.lblCDReadFrameCount.AutoSize = True
        Me.lblCDReadFrameCount.Location = New System.Drawing.Point(12, 66)
        Me.lblCDReadFrameCount.Name = "lblCDReadFrameCount"
        Me.lblCDReadFrameCount.Size = New System.Drawing.Size(0, 12)
        Me.lblCDReadFrameCount.TabIndex = 13
        '
        'lblTvqQuality
        '
        Me.lblTvqQuality.AutoSize = True
        Me.lblTvqQuality.Location = New System.Drawing.Point(12, 15)
        Me.lblTvqQuality.Name = "lblTvqQuality"
        Me.lblTvqQuality.Size = New System.Drawing.Size(0, 12)
        Me.lblTvqQuality.TabIndex = 10
        '
        'txtDesc8
        '
        Me.txtDesc8.BackColor = System.Drawing.SystemColors.Control
        Me.txtDesc8.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDesc8.Location = New System.Drawing.Point(224, 14)
        Me.txtDesc8.Multiline = True
        Me.txtDesc8.Name = "txtDesc8"
        Me.txtDesc8.ReadOnly = True
        Me.txtDesc8.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDesc8.Size = New System.Drawing.Size(274, 212)
        Me.txtDesc8.TabIndex = 8
        Me.txtDesc8.Text = ""
        '
        'btnClose
        '
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClose.Location = New System.Drawing.Point(416, 278)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(84, 28)
        Me.btnClose.TabIndex = 2
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(0, 282)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(618, 20)
        Me.Label11.TabIndex = 3
        '
        'Options
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(514, 317)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnClose, Me.Label11, Me.TabCtrl})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Options"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TabCtrl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        CType(Me.nupNormalize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        CType(Me.nupAlignment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupMidiStartWait, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupMidiEndWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage9.ResumeLayout(False)
        CType(Me.nupFrames, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
