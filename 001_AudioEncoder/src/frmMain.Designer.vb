Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.TBar = New System.Windows.Forms.ToolBar()
        Me.btnOpen = New System.Windows.Forms.ToolBarButton()
        Me.chOpenMenu = New System.Windows.Forms.ContextMenu()
        Me.chFileOpen = New System.Windows.Forms.MenuItem()
        Me.chFolderOpen = New System.Windows.Forms.MenuItem()
        Me.chCDOpen = New System.Windows.Forms.MenuItem()
        Me.btnSepa1 = New System.Windows.Forms.ToolBarButton()
        Me.btnStart = New System.Windows.Forms.ToolBarButton()
        Me.btnStop = New System.Windows.Forms.ToolBarButton()
        Me.btnSepa2 = New System.Windows.Forms.ToolBarButton()
        Me.btnSideWindow = New System.Windows.Forms.ToolBarButton()
        Me.btnOptions = New System.Windows.Forms.ToolBarButton()
        Me.btnAbout = New System.Windows.Forms.ToolBarButton()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lvwList = New System.Windows.Forms.ListView()
        Me.chListMenu = New System.Windows.Forms.ContextMenu()
        Me.chDeleteItem = New System.Windows.Forms.MenuItem()
        Me.chDeleteAllItem = New System.Windows.Forms.MenuItem()
        Me.chSelectAllItem = New System.Windows.Forms.MenuItem()
        Me.chSetFileNameFromTag = New System.Windows.Forms.MenuItem()
        Me.chResetStatus = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.chEncodeOneItem = New System.Windows.Forms.MenuItem()
        Me.chPlayerPlay = New System.Windows.Forms.MenuItem()
        Me.pnlBody = New System.Windows.Forms.Panel()
        Me.pnlPlayer = New System.Windows.Forms.Panel()
        Me.csVolume = New VerticalCustomSeeker()
        Me.csSeeker = New CustomSeeker()
        Me.lblPlayingTime = New System.Windows.Forms.Label()
        Me.btnPlayerPrev = New System.Windows.Forms.Button()
        Me.btnPlayerStop = New System.Windows.Forms.Button()
        Me.btnPlayerPause = New System.Windows.Forms.Button()
        Me.btnPlayerPlay = New System.Windows.Forms.Button()
        Me.btnPlayerNext = New System.Windows.Forms.Button()
        Me.lblPlayerStatus = New System.Windows.Forms.Label()
        Me.lblPlayingFormat = New System.Windows.Forms.Label()
        Me.lblPlayingTitle = New System.Windows.Forms.Label()
        Me.pnlTagInfo = New System.Windows.Forms.Panel()
        Me.txtYear = New System.Windows.Forms.TextBox()
        Me.lblTagTrack = New System.Windows.Forms.Label()
        Me.lblTagYear = New System.Windows.Forms.Label()
        Me.cbGenre = New System.Windows.Forms.ComboBox()
        Me.lblTagGenre = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.txtAlbum = New System.Windows.Forms.TextBox()
        Me.txtArtist = New System.Windows.Forms.TextBox()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.lblTagComment = New System.Windows.Forms.Label()
        Me.lblTagAlbum = New System.Windows.Forms.Label()
        Me.lblTagArtist = New System.Windows.Forms.Label()
        Me.lblTagTitle = New System.Windows.Forms.Label()
        Me.txtTrackNum = New System.Windows.Forms.TextBox()
        Me.AudioFormatSetting1 = New AudioFormatSetting()
        Me.pnlEffect = New System.Windows.Forms.Panel()
        Me.chkStereoToMono = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.udNormalize = New System.Windows.Forms.NumericUpDown()
        Me.chkNormalize = New System.Windows.Forms.CheckBox()
        Me.pnlFileInfo = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtFolder = New System.Windows.Forms.TextBox()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.lblOutFolder = New System.Windows.Forms.Label()
        Me.lblOutFileName = New System.Windows.Forms.Label()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.lblInfoTitle = New System.Windows.Forms.Label()
        Me.lblInfoValue = New System.Windows.Forms.Label()
        Me.pnlProgress = New System.Windows.Forms.Panel()
        Me.pbConvProg = New System.Windows.Forms.ProgressBar()
        Me.lblConvStatus = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.pbTotal = New System.Windows.Forms.ProgressBar()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuOpenFile = New System.Windows.Forms.MenuItem()
        Me.mnuOpenFolder = New System.Windows.Forms.MenuItem()
        Me.mnuOpenCDTrack = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuOpenEncodeList = New System.Windows.Forms.MenuItem()
        Me.mnuSaveEncodeList = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.mnuVis = New System.Windows.Forms.MenuItem()
        Me.mnuVisToolBar = New System.Windows.Forms.MenuItem()
        Me.mnuVisSidewindow = New System.Windows.Forms.MenuItem()
        Me.mnuVisSideWindowTab = New System.Windows.Forms.MenuItem()
        Me.mnuVisInputTag = New System.Windows.Forms.MenuItem()
        Me.mnuVisLang = New System.Windows.Forms.MenuItem()
        Me.mnuItem = New System.Windows.Forms.MenuItem()
        Me.mnuPlay = New System.Windows.Forms.MenuItem()
        Me.mnuRename = New System.Windows.Forms.MenuItem()
        Me.mnuMakeFileName = New System.Windows.Forms.MenuItem()
        Me.mnuResetStatus = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuItemDel = New System.Windows.Forms.MenuItem()
        Me.mnuItemDelAll = New System.Windows.Forms.MenuItem()
        Me.mnuDelConvertedItem = New System.Windows.Forms.MenuItem()
        Me.mnuItemSelAll = New System.Windows.Forms.MenuItem()
        Me.mnuItemUnselAll = New System.Windows.Forms.MenuItem()
        Me.MenuItem13 = New System.Windows.Forms.MenuItem()
        Me.mnuItemSelUp = New System.Windows.Forms.MenuItem()
        Me.mnuItemSelBottom = New System.Windows.Forms.MenuItem()
        Me.mnuPlayer = New System.Windows.Forms.MenuItem()
        Me.mnuPlayerPrevious = New System.Windows.Forms.MenuItem()
        Me.mnuPlayerStop = New System.Windows.Forms.MenuItem()
        Me.mnuPlayerPause = New System.Windows.Forms.MenuItem()
        Me.mnuPlayerPlay = New System.Windows.Forms.MenuItem()
        Me.mnuPlayerNext = New System.Windows.Forms.MenuItem()
        Me.MenuItem16 = New System.Windows.Forms.MenuItem()
        Me.mnuEncodeStart = New System.Windows.Forms.MenuItem()
        Me.mnuEncodeStop = New System.Windows.Forms.MenuItem()
        Me.mnuEncodeOneItem = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.mnuPriority1 = New System.Windows.Forms.MenuItem()
        Me.mnuPriority2 = New System.Windows.Forms.MenuItem()
        Me.mnuPriority3 = New System.Windows.Forms.MenuItem()
        Me.mnuPriority4 = New System.Windows.Forms.MenuItem()
        Me.mnuPriority5 = New System.Windows.Forms.MenuItem()
        Me.MenuItem18 = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuGetNewer = New System.Windows.Forms.MenuItem()
        Me.mnuXreaHomepage = New System.Windows.Forms.MenuItem()
        Me.mnuEnglishHomepage = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.mnuBugReport = New System.Windows.Forms.MenuItem()
        Me.mnuPostFunction = New System.Windows.Forms.MenuItem()
        Me.mnuSupportForum = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.mnuAbout = New System.Windows.Forms.MenuItem()
        Me.MenuItem12 = New System.Windows.Forms.MenuItem()
        Me.FlatTab = New FlatTabHeader()
        Me.Timer1 = New System.Timers.Timer()
        Me.pnlBody.SuspendLayout()
        Me.pnlPlayer.SuspendLayout()
        Me.pnlTagInfo.SuspendLayout()
        Me.pnlEffect.SuspendLayout()
        CType(Me.udNormalize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFileInfo.SuspendLayout()
        Me.pnlInfo.SuspendLayout()
        Me.pnlProgress.SuspendLayout()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TBar
        '
        Me.TBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.TBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnOpen, Me.btnSepa1, Me.btnStart, Me.btnStop, Me.btnSepa2, Me.btnSideWindow, Me.btnOptions, Me.btnAbout})
        Me.TBar.DropDownArrows = True
        Me.TBar.ImageList = Me.ImageList1
        Me.TBar.Name = "TBar"
        Me.TBar.ShowToolTips = True
        Me.TBar.Size = New System.Drawing.Size(576, 29)
        Me.TBar.TabIndex = 0
        Me.TBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        Me.TBar.Wrappable = False
        '
        'btnOpen
        '
        Me.btnOpen.DropDownMenu = Me.chOpenMenu
        Me.btnOpen.ImageIndex = 0
        Me.btnOpen.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        '
        'chOpenMenu
        '
        Me.chOpenMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.chFileOpen, Me.chFolderOpen, Me.chCDOpen})
        '
        'chFileOpen
        '
        Me.chFileOpen.DefaultItem = True
        Me.chFileOpen.Index = 0
        Me.chFileOpen.Text = "File.OpenFile"
        '
        'chFolderOpen
        '
        Me.chFolderOpen.Index = 1
        Me.chFolderOpen.Text = "File.OpenFolder"
        '
        'chCDOpen
        '
        Me.chCDOpen.Index = 2
        Me.chCDOpen.Text = "File.OpenCD"
        '
        'btnSepa1
        '
        Me.btnSepa1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnStart
        '
        Me.btnStart.ImageIndex = 1
        '
        'btnStop
        '
        Me.btnStop.ImageIndex = 2
        '
        'btnSepa2
        '
        Me.btnSepa2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnSideWindow
        '
        Me.btnSideWindow.ImageIndex = 3
        Me.btnSideWindow.Pushed = True
        Me.btnSideWindow.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'btnOptions
        '
        Me.btnOptions.ImageIndex = 4
        '
        'btnAbout
        '
        Me.btnAbout.ImageIndex = 5
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(20, 20)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.White
        '
        'lvwList
        '
        Me.lvwList.AllowDrop = True
        Me.lvwList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwList.ContextMenu = Me.chListMenu
        Me.lvwList.FullRowSelect = True
        Me.lvwList.GridLines = True
        Me.lvwList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.NonClickable
        Me.lvwList.HideSelection = False
        Me.lvwList.LabelEdit = True
        Me.lvwList.Location = New System.Drawing.Point(5, 32)
        Me.lvwList.Name = "lvwList"
        Me.lvwList.Size = New System.Drawing.Size(369, 456)
        Me.lvwList.TabIndex = 1
        Me.lvwList.View = System.Windows.Forms.View.Details
        '
        'chListMenu
        '
        Me.chListMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.chDeleteItem, Me.chDeleteAllItem, Me.chSelectAllItem, Me.chSetFileNameFromTag, Me.chResetStatus, Me.MenuItem6, Me.chEncodeOneItem, Me.chPlayerPlay})
        '
        'chDeleteItem
        '
        Me.chDeleteItem.Index = 0
        Me.chDeleteItem.ShowShortcut = False
        Me.chDeleteItem.Text = "Item.Del"
        '
        'chDeleteAllItem
        '
        Me.chDeleteAllItem.Index = 1
        Me.chDeleteAllItem.Text = "Item.DelAll"
        '
        'chSelectAllItem
        '
        Me.chSelectAllItem.Index = 2
        Me.chSelectAllItem.Text = "Item.SelAll"
        '
        'chSetFileNameFromTag
        '
        Me.chSetFileNameFromTag.Index = 3
        Me.chSetFileNameFromTag.Text = "Item.CreateFilename"
        '
        'chResetStatus
        '
        Me.chResetStatus.Index = 4
        Me.chResetStatus.Text = "Item.Reset"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 5
        Me.MenuItem6.Text = "-"
        '
        'chEncodeOneItem
        '
        Me.chEncodeOneItem.Index = 6
        Me.chEncodeOneItem.Text = "Conv.StartSelItem"
        '
        'chPlayerPlay
        '
        Me.chPlayerPlay.DefaultItem = True
        Me.chPlayerPlay.Index = 7
        Me.chPlayerPlay.Text = "Player.Play"
        '
        'pnlBody
        '
        Me.pnlBody.BackColor = System.Drawing.Color.FromArgb(205, 227, 255)
        Me.pnlBody.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBody.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlPlayer, Me.pnlTagInfo, Me.AudioFormatSetting1, Me.pnlEffect, Me.pnlFileInfo, Me.pnlInfo, Me.pnlProgress})
        Me.pnlBody.Location = New System.Drawing.Point(379, 38)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(192, 450)
        Me.pnlBody.TabIndex = 2
        '
        'pnlPlayer
        '
        Me.pnlPlayer.Controls.AddRange(New System.Windows.Forms.Control() {Me.csVolume, Me.csSeeker, Me.lblPlayingTime, Me.btnPlayerPrev, Me.btnPlayerStop, Me.btnPlayerPause, Me.btnPlayerPlay, Me.btnPlayerNext, Me.lblPlayerStatus, Me.lblPlayingFormat, Me.lblPlayingTitle})
        Me.pnlPlayer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPlayer.Location = New System.Drawing.Point(0, 371)
        Me.pnlPlayer.Name = "pnlPlayer"
        Me.pnlPlayer.Size = New System.Drawing.Size(190, 77)
        Me.pnlPlayer.TabIndex = 8
        '
        'csVolume
        '
        Me.csVolume.Cursor = System.Windows.Forms.Cursors.Hand
        Me.csVolume.Location = New System.Drawing.Point(175, 53)
        Me.csVolume.Maximum = 100
        Me.csVolume.Name = "csVolume"
        Me.csVolume.Size = New System.Drawing.Size(10, 20)
        Me.csVolume.TabIndex = 0
        Me.csVolume.Value = 0
        '
        'csSeeker
        '
        Me.csSeeker.Cursor = System.Windows.Forms.Cursors.UpArrow
        Me.csSeeker.Location = New System.Drawing.Point(5, 38)
        Me.csSeeker.Maximum = 0
        Me.csSeeker.Name = "csSeeker"
        Me.csSeeker.Size = New System.Drawing.Size(180, 12)
        Me.csSeeker.TabIndex = 5
        Me.csSeeker.Value = 0
        '
        'lblPlayingTime
        '
        Me.lblPlayingTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPlayingTime.Location = New System.Drawing.Point(98, 22)
        Me.lblPlayingTime.Name = "lblPlayingTime"
        Me.lblPlayingTime.Size = New System.Drawing.Size(87, 14)
        Me.lblPlayingTime.TabIndex = 3
        Me.lblPlayingTime.Text = "00:00 / 00:00"
        Me.lblPlayingTime.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnPlayerPrev
        '
        Me.btnPlayerPrev.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPlayerPrev.Image = CType(resources.GetObject("btnPlayerPrev.Image"), System.Drawing.Bitmap)
        Me.btnPlayerPrev.Location = New System.Drawing.Point(5, 52)
        Me.btnPlayerPrev.Name = "btnPlayerPrev"
        Me.btnPlayerPrev.Size = New System.Drawing.Size(23, 21)
        Me.btnPlayerPrev.TabIndex = 2
        '
        'btnPlayerStop
        '
        Me.btnPlayerStop.Enabled = False
        Me.btnPlayerStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPlayerStop.Image = CType(resources.GetObject("btnPlayerStop.Image"), System.Drawing.Bitmap)
        Me.btnPlayerStop.Location = New System.Drawing.Point(27, 52)
        Me.btnPlayerStop.Name = "btnPlayerStop"
        Me.btnPlayerStop.Size = New System.Drawing.Size(23, 21)
        Me.btnPlayerStop.TabIndex = 2
        '
        'btnPlayerPause
        '
        Me.btnPlayerPause.Enabled = False
        Me.btnPlayerPause.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPlayerPause.Image = CType(resources.GetObject("btnPlayerPause.Image"), System.Drawing.Bitmap)
        Me.btnPlayerPause.Location = New System.Drawing.Point(49, 52)
        Me.btnPlayerPause.Name = "btnPlayerPause"
        Me.btnPlayerPause.Size = New System.Drawing.Size(23, 21)
        Me.btnPlayerPause.TabIndex = 2
        '
        'btnPlayerPlay
        '
        Me.btnPlayerPlay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPlayerPlay.Image = CType(resources.GetObject("btnPlayerPlay.Image"), System.Drawing.Bitmap)
        Me.btnPlayerPlay.Location = New System.Drawing.Point(71, 52)
        Me.btnPlayerPlay.Name = "btnPlayerPlay"
        Me.btnPlayerPlay.Size = New System.Drawing.Size(23, 21)
        Me.btnPlayerPlay.TabIndex = 2
        '
        'btnPlayerNext
        '
        Me.btnPlayerNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPlayerNext.Image = CType(resources.GetObject("btnPlayerNext.Image"), System.Drawing.Bitmap)
        Me.btnPlayerNext.Location = New System.Drawing.Point(93, 52)
        Me.btnPlayerNext.Name = "btnPlayerNext"
        Me.btnPlayerNext.Size = New System.Drawing.Size(23, 21)
        Me.btnPlayerNext.TabIndex = 2
        '
        'lblPlayerStatus
        '
        Me.lblPlayerStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPlayerStatus.Location = New System.Drawing.Point(119, 53)
        Me.lblPlayerStatus.Name = "lblPlayerStatus"
        Me.lblPlayerStatus.Size = New System.Drawing.Size(53, 20)
        Me.lblPlayerStatus.TabIndex = 3
        Me.lblPlayerStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPlayingFormat
        '
        Me.lblPlayingFormat.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPlayingFormat.Location = New System.Drawing.Point(5, 22)
        Me.lblPlayingFormat.Name = "lblPlayingFormat"
        Me.lblPlayingFormat.Size = New System.Drawing.Size(91, 14)
        Me.lblPlayingFormat.TabIndex = 3
        Me.lblPlayingFormat.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblPlayingTitle
        '
        Me.lblPlayingTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPlayingTitle.Location = New System.Drawing.Point(5, 6)
        Me.lblPlayingTitle.Name = "lblPlayingTitle"
        Me.lblPlayingTitle.Size = New System.Drawing.Size(180, 14)
        Me.lblPlayingTitle.TabIndex = 3
        '
        'pnlTagInfo
        '
        Me.pnlTagInfo.AutoScroll = True
        Me.pnlTagInfo.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtYear, Me.lblTagTrack, Me.lblTagYear, Me.cbGenre, Me.lblTagGenre, Me.txtComment, Me.txtAlbum, Me.txtArtist, Me.txtTitle, Me.lblTagComment, Me.lblTagAlbum, Me.lblTagArtist, Me.lblTagTitle, Me.txtTrackNum})
        Me.pnlTagInfo.Name = "pnlTagInfo"
        Me.pnlTagInfo.Size = New System.Drawing.Size(190, 342)
        Me.pnlTagInfo.TabIndex = 4
        Me.pnlTagInfo.Visible = False
        '
        'txtYear
        '
        Me.txtYear.AutoSize = False
        Me.txtYear.Location = New System.Drawing.Point(20, 256)
        Me.txtYear.Name = "txtYear"
        Me.txtYear.Size = New System.Drawing.Size(144, 19)
        Me.txtYear.TabIndex = 11
        Me.txtYear.Tag = "9"
        Me.txtYear.Text = ""
        '
        'lblTagTrack
        '
        Me.lblTagTrack.AutoSize = True
        Me.lblTagTrack.Location = New System.Drawing.Point(5, 284)
        Me.lblTagTrack.Name = "lblTagTrack"
        Me.lblTagTrack.Size = New System.Drawing.Size(0, 12)
        Me.lblTagTrack.TabIndex = 12
        '
        'lblTagYear
        '
        Me.lblTagYear.AutoSize = True
        Me.lblTagYear.Location = New System.Drawing.Point(5, 240)
        Me.lblTagYear.Name = "lblTagYear"
        Me.lblTagYear.Size = New System.Drawing.Size(0, 12)
        Me.lblTagYear.TabIndex = 10
        '
        'cbGenre
        '
        Me.cbGenre.Location = New System.Drawing.Point(20, 155)
        Me.cbGenre.Name = "cbGenre"
        Me.cbGenre.Size = New System.Drawing.Size(144, 20)
        Me.cbGenre.TabIndex = 7
        Me.cbGenre.Tag = "7"
        '
        'lblTagGenre
        '
        Me.lblTagGenre.AutoSize = True
        Me.lblTagGenre.Location = New System.Drawing.Point(5, 139)
        Me.lblTagGenre.Name = "lblTagGenre"
        Me.lblTagGenre.Size = New System.Drawing.Size(0, 12)
        Me.lblTagGenre.TabIndex = 6
        '
        'txtComment
        '
        Me.txtComment.Location = New System.Drawing.Point(20, 199)
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtComment.Size = New System.Drawing.Size(144, 31)
        Me.txtComment.TabIndex = 9
        Me.txtComment.Tag = "8"
        Me.txtComment.Text = ""
        '
        'txtAlbum
        '
        Me.txtAlbum.Location = New System.Drawing.Point(20, 111)
        Me.txtAlbum.Name = "txtAlbum"
        Me.txtAlbum.Size = New System.Drawing.Size(144, 19)
        Me.txtAlbum.TabIndex = 5
        Me.txtAlbum.Tag = "6"
        Me.txtAlbum.Text = ""
        '
        'txtArtist
        '
        Me.txtArtist.Location = New System.Drawing.Point(20, 66)
        Me.txtArtist.Name = "txtArtist"
        Me.txtArtist.Size = New System.Drawing.Size(144, 19)
        Me.txtArtist.TabIndex = 3
        Me.txtArtist.Tag = "5"
        Me.txtArtist.Text = ""
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(20, 23)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(144, 19)
        Me.txtTitle.TabIndex = 1
        Me.txtTitle.Tag = "4"
        Me.txtTitle.Text = ""
        '
        'lblTagComment
        '
        Me.lblTagComment.AutoSize = True
        Me.lblTagComment.Location = New System.Drawing.Point(5, 183)
        Me.lblTagComment.Name = "lblTagComment"
        Me.lblTagComment.Size = New System.Drawing.Size(0, 12)
        Me.lblTagComment.TabIndex = 8
        '
        'lblTagAlbum
        '
        Me.lblTagAlbum.AutoSize = True
        Me.lblTagAlbum.Location = New System.Drawing.Point(5, 95)
        Me.lblTagAlbum.Name = "lblTagAlbum"
        Me.lblTagAlbum.Size = New System.Drawing.Size(0, 12)
        Me.lblTagAlbum.TabIndex = 4
        '
        'lblTagArtist
        '
        Me.lblTagArtist.AutoSize = True
        Me.lblTagArtist.Location = New System.Drawing.Point(5, 51)
        Me.lblTagArtist.Name = "lblTagArtist"
        Me.lblTagArtist.Size = New System.Drawing.Size(0, 12)
        Me.lblTagArtist.TabIndex = 2
        '
        'lblTagTitle
        '
        Me.lblTagTitle.AutoSize = True
        Me.lblTagTitle.Location = New System.Drawing.Point(5, 7)
        Me.lblTagTitle.Name = "lblTagTitle"
        Me.lblTagTitle.Size = New System.Drawing.Size(0, 12)
        Me.lblTagTitle.TabIndex = 0
        '
        'txtTrackNum
        '
        Me.txtTrackNum.Location = New System.Drawing.Point(20, 300)
        Me.txtTrackNum.Name = "txtTrackNum"
        Me.txtTrackNum.Size = New System.Drawing.Size(144, 19)
        Me.txtTrackNum.TabIndex = 13
        Me.txtTrackNum.Tag = "10"
        Me.txtTrackNum.Text = ""
        '
        'AudioFormatSetting1
        '
        Me.AudioFormatSetting1.AutoScroll = True
        Me.AudioFormatSetting1.Name = "AudioFormatSetting1"
        Me.AudioFormatSetting1.Size = New System.Drawing.Size(190, 150)
        Me.AudioFormatSetting1.TabIndex = 0
        '
        'pnlEffect
        '
        Me.pnlEffect.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkStereoToMono, Me.Label6, Me.udNormalize, Me.chkNormalize})
        Me.pnlEffect.Name = "pnlEffect"
        Me.pnlEffect.Size = New System.Drawing.Size(190, 74)
        Me.pnlEffect.TabIndex = 5
        Me.pnlEffect.Visible = False
        '
        'chkStereoToMono
        '
        Me.chkStereoToMono.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkStereoToMono.Location = New System.Drawing.Point(5, 53)
        Me.chkStereoToMono.Name = "chkStereoToMono"
        Me.chkStereoToMono.Size = New System.Drawing.Size(181, 16)
        Me.chkStereoToMono.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(125, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(11, 12)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "%"
        '
        'udNormalize
        '
        Me.udNormalize.Enabled = False
        Me.udNormalize.Location = New System.Drawing.Point(84, 27)
        Me.udNormalize.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.udNormalize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udNormalize.Name = "udNormalize"
        Me.udNormalize.Size = New System.Drawing.Size(41, 19)
        Me.udNormalize.TabIndex = 1
        Me.udNormalize.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'chkNormalize
        '
        Me.chkNormalize.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkNormalize.Location = New System.Drawing.Point(5, 7)
        Me.chkNormalize.Name = "chkNormalize"
        Me.chkNormalize.Size = New System.Drawing.Size(181, 16)
        Me.chkNormalize.TabIndex = 0
        '
        'pnlFileInfo
        '
        Me.pnlFileInfo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button1, Me.txtFolder, Me.txtFileName, Me.lblOutFolder, Me.lblOutFileName})
        Me.pnlFileInfo.Name = "pnlFileInfo"
        Me.pnlFileInfo.Size = New System.Drawing.Size(190, 98)
        Me.pnlFileInfo.TabIndex = 3
        Me.pnlFileInfo.Visible = False
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(154, 69)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(22, 19)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "...."
        '
        'txtFolder
        '
        Me.txtFolder.Location = New System.Drawing.Point(20, 69)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.Size = New System.Drawing.Size(133, 19)
        Me.txtFolder.TabIndex = 3
        Me.txtFolder.Tag = "3"
        Me.txtFolder.Text = ""
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(20, 23)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(156, 19)
        Me.txtFileName.TabIndex = 1
        Me.txtFileName.Tag = "0"
        Me.txtFileName.Text = ""
        '
        'lblOutFolder
        '
        Me.lblOutFolder.AutoSize = True
        Me.lblOutFolder.Location = New System.Drawing.Point(5, 54)
        Me.lblOutFolder.Name = "lblOutFolder"
        Me.lblOutFolder.Size = New System.Drawing.Size(0, 12)
        Me.lblOutFolder.TabIndex = 2
        '
        'lblOutFileName
        '
        Me.lblOutFileName.AutoSize = True
        Me.lblOutFileName.Location = New System.Drawing.Point(5, 7)
        Me.lblOutFileName.Name = "lblOutFileName"
        Me.lblOutFileName.Size = New System.Drawing.Size(0, 12)
        Me.lblOutFileName.TabIndex = 0
        '
        'pnlInfo
        '
        Me.pnlInfo.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblInfoTitle, Me.lblInfoValue})
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(190, 157)
        Me.pnlInfo.TabIndex = 7
        Me.pnlInfo.Visible = False
        '
        'lblInfoTitle
        '
        Me.lblInfoTitle.Location = New System.Drawing.Point(6, 11)
        Me.lblInfoTitle.Name = "lblInfoTitle"
        Me.lblInfoTitle.Size = New System.Drawing.Size(108, 134)
        Me.lblInfoTitle.TabIndex = 0
        '
        'lblInfoValue
        '
        Me.lblInfoValue.Location = New System.Drawing.Point(113, 11)
        Me.lblInfoValue.Name = "lblInfoValue"
        Me.lblInfoValue.Size = New System.Drawing.Size(1024, 134)
        Me.lblInfoValue.TabIndex = 0
        '
        'pnlProgress
        '
        Me.pnlProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlProgress.Controls.AddRange(New System.Windows.Forms.Control() {Me.pbConvProg, Me.lblConvStatus, Me.lblTotal, Me.pbTotal})
        Me.pnlProgress.Location = New System.Drawing.Point(-1, 365)
        Me.pnlProgress.Name = "pnlProgress"
        Me.pnlProgress.Size = New System.Drawing.Size(192, 84)
        Me.pnlProgress.TabIndex = 6
        Me.pnlProgress.Visible = False
        '
        'pbConvProg
        '
        Me.pbConvProg.Location = New System.Drawing.Point(6, 26)
        Me.pbConvProg.Name = "pbConvProg"
        Me.pbConvProg.Size = New System.Drawing.Size(181, 16)
        Me.pbConvProg.TabIndex = 1
        '
        'lblConvStatus
        '
        Me.lblConvStatus.Location = New System.Drawing.Point(0, 8)
        Me.lblConvStatus.Name = "lblConvStatus"
        Me.lblConvStatus.Size = New System.Drawing.Size(192, 17)
        Me.lblConvStatus.TabIndex = 0
        Me.lblConvStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTotal
        '
        Me.lblTotal.Location = New System.Drawing.Point(79, 68)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(108, 17)
        Me.lblTotal.TabIndex = 0
        Me.lblTotal.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pbTotal
        '
        Me.pbTotal.Location = New System.Drawing.Point(6, 48)
        Me.pbTotal.Name = "pbTotal"
        Me.pbTotal.Size = New System.Drawing.Size(181, 16)
        Me.pbTotal.TabIndex = 1
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuVis, Me.mnuItem, Me.mnuPlayer, Me.MenuItem16, Me.MenuItem3, Me.MenuItem18, Me.MenuItem12})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOpenFile, Me.mnuOpenFolder, Me.mnuOpenCDTrack, Me.MenuItem4, Me.MenuItem5, Me.MenuItem9, Me.mnuExit})
        Me.mnuFile.Text = "File"
        '
        'mnuOpenFile
        '
        Me.mnuOpenFile.Index = 0
        Me.mnuOpenFile.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpenFile.ShowShortcut = False
        Me.mnuOpenFile.Text = "File.OpenFile"
        '
        'mnuOpenFolder
        '
        Me.mnuOpenFolder.Index = 1
        Me.mnuOpenFolder.Shortcut = System.Windows.Forms.Shortcut.CtrlF
        Me.mnuOpenFolder.ShowShortcut = False
        Me.mnuOpenFolder.Text = "File.OpenFolder"
        '
        'mnuOpenCDTrack
        '
        Me.mnuOpenCDTrack.Index = 2
        Me.mnuOpenCDTrack.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.mnuOpenCDTrack.ShowShortcut = False
        Me.mnuOpenCDTrack.Text = "File.OpenCD"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.Text = "-"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 4
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOpenEncodeList, Me.mnuSaveEncodeList})
        Me.MenuItem5.Text = "File.EncodeList"
        '
        'mnuOpenEncodeList
        '
        Me.mnuOpenEncodeList.Index = 0
        Me.mnuOpenEncodeList.Shortcut = System.Windows.Forms.Shortcut.F11
        Me.mnuOpenEncodeList.ShowShortcut = False
        Me.mnuOpenEncodeList.Text = "File.EncodeList.Open"
        '
        'mnuSaveEncodeList
        '
        Me.mnuSaveEncodeList.Index = 1
        Me.mnuSaveEncodeList.Shortcut = System.Windows.Forms.Shortcut.F12
        Me.mnuSaveEncodeList.ShowShortcut = False
        Me.mnuSaveEncodeList.Text = "File.EncodeList.Save"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 5
        Me.MenuItem9.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 6
        Me.mnuExit.Text = "File.Exit"
        '
        'mnuVis
        '
        Me.mnuVis.Index = 1
        Me.mnuVis.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuVisToolBar, Me.mnuVisSidewindow, Me.mnuVisSideWindowTab, Me.mnuVisInputTag, Me.mnuVisLang})
        Me.mnuVis.Text = "Vis"
        '
        'mnuVisToolBar
        '
        Me.mnuVisToolBar.Checked = True
        Me.mnuVisToolBar.Index = 0
        Me.mnuVisToolBar.Text = "Vis.Toolbar"
        '
        'mnuVisSidewindow
        '
        Me.mnuVisSidewindow.Checked = True
        Me.mnuVisSidewindow.Index = 1
        Me.mnuVisSidewindow.Text = "Vis.Sidewin"
        '
        'mnuVisSideWindowTab
        '
        Me.mnuVisSideWindowTab.Checked = True
        Me.mnuVisSideWindowTab.Index = 2
        Me.mnuVisSideWindowTab.Text = "Vis.SidewinTab"
        '
        'mnuVisInputTag
        '
        Me.mnuVisInputTag.Index = 3
        Me.mnuVisInputTag.Text = "Vis.InputTag"
        Me.mnuVisInputTag.Visible = False
        '
        'mnuVisLang
        '
        Me.mnuVisLang.Index = 4
        Me.mnuVisLang.Text = "Vis.Lang"
        '
        'mnuItem
        '
        Me.mnuItem.Index = 2
        Me.mnuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPlay, Me.mnuRename, Me.mnuMakeFileName, Me.mnuResetStatus, Me.MenuItem2, Me.mnuItemDel, Me.mnuItemDelAll, Me.mnuDelConvertedItem, Me.mnuItemSelAll, Me.mnuItemUnselAll, Me.MenuItem13, Me.mnuItemSelUp, Me.mnuItemSelBottom})
        Me.mnuItem.Text = "Item"
        '
        'mnuPlay
        '
        Me.mnuPlay.Index = 0
        Me.mnuPlay.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.mnuPlay.ShowShortcut = False
        Me.mnuPlay.Text = "Item.Play"
        '
        'mnuRename
        '
        Me.mnuRename.Index = 1
        Me.mnuRename.Shortcut = System.Windows.Forms.Shortcut.F2
        Me.mnuRename.ShowShortcut = False
        Me.mnuRename.Text = "Item.Rename"
        '
        'mnuMakeFileName
        '
        Me.mnuMakeFileName.Index = 2
        Me.mnuMakeFileName.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.mnuMakeFileName.ShowShortcut = False
        Me.mnuMakeFileName.Text = "Item.CreateFilename"
        '
        'mnuResetStatus
        '
        Me.mnuResetStatus.Index = 3
        Me.mnuResetStatus.Text = "Item.Reset"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.Text = "-"
        '
        'mnuItemDel
        '
        Me.mnuItemDel.Index = 5
        Me.mnuItemDel.ShowShortcut = False
        Me.mnuItemDel.Text = "Item.Del"
        '
        'mnuItemDelAll
        '
        Me.mnuItemDelAll.Index = 6
        Me.mnuItemDelAll.Text = "Item.DelAll"
        '
        'mnuDelConvertedItem
        '
        Me.mnuDelConvertedItem.Index = 7
        Me.mnuDelConvertedItem.Text = "Item.DelCom"
        '
        'mnuItemSelAll
        '
        Me.mnuItemSelAll.Index = 8
        Me.mnuItemSelAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.mnuItemSelAll.ShowShortcut = False
        Me.mnuItemSelAll.Text = "Item.SelAll"
        '
        'mnuItemUnselAll
        '
        Me.mnuItemUnselAll.Index = 9
        Me.mnuItemUnselAll.Text = "Item.UnSelAll"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 10
        Me.MenuItem13.Text = "-"
        '
        'mnuItemSelUp
        '
        Me.mnuItemSelUp.Index = 11
        Me.mnuItemSelUp.Text = "Item.SelUp"
        '
        'mnuItemSelBottom
        '
        Me.mnuItemSelBottom.Index = 12
        Me.mnuItemSelBottom.Text = "Item.SelBottom"
        '
        'mnuPlayer
        '
        Me.mnuPlayer.Index = 3
        Me.mnuPlayer.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPlayerPrevious, Me.mnuPlayerStop, Me.mnuPlayerPause, Me.mnuPlayerPlay, Me.mnuPlayerNext})
        Me.mnuPlayer.Text = "Player"
        '
        'mnuPlayerPrevious
        '
        Me.mnuPlayerPrevious.Index = 0
        Me.mnuPlayerPrevious.Text = "Player.Previous"
        '
        'mnuPlayerStop
        '
        Me.mnuPlayerStop.Index = 1
        Me.mnuPlayerStop.Text = "Player.Stop"
        '
        'mnuPlayerPause
        '
        Me.mnuPlayerPause.Index = 2
        Me.mnuPlayerPause.Text = "Player.Pause"
        '
        'mnuPlayerPlay
        '
        Me.mnuPlayerPlay.Index = 3
        Me.mnuPlayerPlay.Text = "Player.Play"
        '
        'mnuPlayerNext
        '
        Me.mnuPlayerNext.Index = 4
        Me.mnuPlayerNext.Text = "Player.Next"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 4
        Me.MenuItem16.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEncodeStart, Me.mnuEncodeStop, Me.mnuEncodeOneItem})
        Me.MenuItem16.Text = "Conv"
        '
        'mnuEncodeStart
        '
        Me.mnuEncodeStart.Index = 0
        Me.mnuEncodeStart.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.mnuEncodeStart.ShowShortcut = False
        Me.mnuEncodeStart.Text = "Conv.Start"
        '
        'mnuEncodeStop
        '
        Me.mnuEncodeStop.Enabled = False
        Me.mnuEncodeStop.Index = 1
        Me.mnuEncodeStop.Text = "Conv.Stop"
        '
        'mnuEncodeOneItem
        '
        Me.mnuEncodeOneItem.Index = 2
        Me.mnuEncodeOneItem.Text = "Conv.StartSelItem"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 5
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptions, Me.MenuItem10, Me.MenuItem8})
        Me.MenuItem3.Text = "Opt"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 0
        Me.mnuOptions.Text = "Opt.ShowDialog"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 1
        Me.MenuItem10.Text = "-"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 2
        Me.MenuItem8.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPriority1, Me.mnuPriority2, Me.mnuPriority3, Me.mnuPriority4, Me.mnuPriority5})
        Me.MenuItem8.Text = "Opt.Priority"
        '
        'mnuPriority1
        '
        Me.mnuPriority1.Index = 0
        Me.mnuPriority1.Text = "Opt.Priority.High"
        '
        'mnuPriority2
        '
        Me.mnuPriority2.Index = 1
        Me.mnuPriority2.Text = "Opt.Priority.AboNor"
        '
        'mnuPriority3
        '
        Me.mnuPriority3.Checked = True
        Me.mnuPriority3.Index = 2
        Me.mnuPriority3.Text = "Opt.Priority.Nor"
        '
        'mnuPriority4
        '
        Me.mnuPriority4.Index = 3
        Me.mnuPriority4.Text = "Opt.Priority.BelNor"
        '
        'mnuPriority5
        '
        Me.mnuPriority5.Index = 4
        Me.mnuPriority5.Text = "Opt.Priority.Idle"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 6
        Me.MenuItem18.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem7, Me.mnuAbout})
        Me.MenuItem18.Text = "Help"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuGetNewer, Me.mnuXreaHomepage, Me.mnuEnglishHomepage, Me.MenuItem11, Me.mnuBugReport, Me.mnuPostFunction, Me.mnuSupportForum})
        Me.MenuItem1.Text = "Help.Hp"
        '
        'mnuGetNewer
        '
        Me.mnuGetNewer.Index = 0
        Me.mnuGetNewer.Text = "Help.Hp.Hp1"
        '
        'mnuXreaHomepage
        '
        Me.mnuXreaHomepage.Index = 1
        Me.mnuXreaHomepage.Text = "Help.Hp.Hp2"
        '
        'mnuEnglishHomepage
        '
        Me.mnuEnglishHomepage.Index = 2
        Me.mnuEnglishHomepage.Text = "Help.Hp.Hp3"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 3
        Me.MenuItem11.Text = "-"
        '
        'mnuBugReport
        '
        Me.mnuBugReport.Index = 4
        Me.mnuBugReport.Text = "Help.Hp.BugRep"
        '
        'mnuPostFunction
        '
        Me.mnuPostFunction.Index = 5
        Me.mnuPostFunction.Text = "Help.Hp.Msg"
        '
        'mnuSupportForum
        '
        Me.mnuSupportForum.Index = 6
        Me.mnuSupportForum.Text = "Help.Hp.Sup"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 1
        Me.MenuItem7.Text = "-"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 2
        Me.mnuAbout.Text = "Help.About"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 7
        Me.MenuItem12.Text = ""
        Me.MenuItem12.Visible = False
        '
        'FlatTab
        '
        Me.FlatTab.Buttons = New String() {""}
        Me.FlatTab.Location = New System.Drawing.Point(381, 26)
        Me.FlatTab.Name = "FlatTab"
        Me.FlatTab.SelectTabBgColor = System.Drawing.Color.FromArgb(205, 227, 255)
        Me.FlatTab.SelectTabFontColor = System.Drawing.Color.Black
        Me.FlatTab.Size = New System.Drawing.Size(192, 18)
        Me.FlatTab.TabIndex = 3
        Me.FlatTab.UnSelectTabBgColor = System.Drawing.Color.White
        Me.FlatTab.UnSelectTabFontColor = System.Drawing.Color.FromArgb(80, 80, 80)
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000.0R
        Me.Timer1.SynchronizingObject = Me
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(576, 493)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lvwList, Me.FlatTab, Me.TBar, Me.pnlBody})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.Text = "AudioEncoder"
        Me.pnlBody.ResumeLayout(False)
        Me.pnlPlayer.ResumeLayout(False)
        Me.pnlTagInfo.ResumeLayout(False)
        Me.pnlEffect.ResumeLayout(False)
        CType(Me.udNormalize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFileInfo.ResumeLayout(False)
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlProgress.ResumeLayout(False)
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
