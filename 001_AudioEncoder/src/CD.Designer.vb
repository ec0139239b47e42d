Partial Class CD
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.DriveList = New System.Windows.Forms.ComboBox
        Me.lblDrive = New System.Windows.Forms.Label
        Me.TrackList = New System.Windows.Forms.ListView
        Me.TBar = New System.Windows.Forms.ToolBar
        Me.AddSelectItem = New System.Windows.Forms.ToolBarButton
        Me.AddAllItem = New System.Windows.Forms.ToolBarButton
        Me.Separator1 = New System.Windows.Forms.ToolBarButton
        Me.RefreshInfo = New System.Windows.Forms.ToolBarButton
        Me.Separator2 = New System.Windows.Forms.ToolBarButton
        Me.CDDB = New System.Windows.Forms.ToolBarButton
        Me.Separator3 = New System.Windows.Forms.ToolBarButton
        Me.CloseWindow = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblArtist = New System.Windows.Forms.Label
        Me.lblAlbum = New System.Windows.Forms.Label
        Me.lblGenre = New System.Windows.Forms.Label
        Me.cbGenre = New System.Windows.Forms.ComboBox
        Me.txtArtist = New System.Windows.Forms.TextBox
        Me.txtAlbum = New System.Windows.Forms.TextBox
        Me.lblYear = New System.Windows.Forms.Label
        Me.txtYear = New System.Windows.Forms.TextBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'DriveList
        '
        Me.DriveList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DriveList.Location = New System.Drawing.Point(98, 217)
        Me.DriveList.Name = "DriveList"
        Me.DriveList.Size = New System.Drawing.Size(376, 20)
        Me.DriveList.TabIndex = 0
        '
        'lblDrive
        '
        Me.lblDrive.AutoSize = True
        Me.lblDrive.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblDrive.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblDrive.Location = New System.Drawing.Point(4, 221)
        Me.lblDrive.Name = "lblDrive"
        Me.lblDrive.Size = New System.Drawing.Size(0, 12)
        Me.lblDrive.TabIndex = 1
        '
        'TrackList
        '
        Me.TrackList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TrackList.CheckBoxes = True
        Me.TrackList.FullRowSelect = True
        Me.TrackList.GridLines = True
        Me.TrackList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TrackList.HideSelection = False
        Me.TrackList.LabelEdit = True
        Me.TrackList.Location = New System.Drawing.Point(0, 74)
        Me.TrackList.MultiSelect = False
        Me.TrackList.Name = "TrackList"
        Me.TrackList.Size = New System.Drawing.Size(474, 136)
        Me.TrackList.TabIndex = 2
        Me.TrackList.View = System.Windows.Forms.View.Details
        '
        'TBar
        '
        Me.TBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.TBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.AddSelectItem, Me.AddAllItem, Me.Separator1, Me.RefreshInfo, Me.Separator2, Me.CDDB, Me.Separator3, Me.CloseWindow})
        Me.TBar.Divider = False
        Me.TBar.DropDownArrows = True
        Me.TBar.ImageList = Me.ImageList1
        Me.TBar.Location = New System.Drawing.Point(2, 4)
        Me.TBar.Name = "TBar"
        Me.TBar.ShowToolTips = True
        Me.TBar.Size = New System.Drawing.Size(472, 8)
        Me.TBar.TabIndex = 3
        Me.TBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        Me.TBar.Wrappable = False
        '
        'Separator1
        '
        Me.Separator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'Separator2
        '
        Me.Separator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'Separator3
        '
        Me.Separator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(1, 1)
        Me.ImageList1.TransparentColor = System.Drawing.Color.White
        '
        'lblArtist
        '
        Me.lblArtist.AutoSize = True
        Me.lblArtist.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblArtist.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblArtist.Location = New System.Drawing.Point(6, 33)
        Me.lblArtist.Name = "lblArtist"
        Me.lblArtist.Size = New System.Drawing.Size(0, 12)
        Me.lblArtist.TabIndex = 4
        '
        'lblAlbum
        '
        Me.lblAlbum.AutoSize = True
        Me.lblAlbum.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblAlbum.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblAlbum.Location = New System.Drawing.Point(6, 56)
        Me.lblAlbum.Name = "lblAlbum"
        Me.lblAlbum.Size = New System.Drawing.Size(0, 12)
        Me.lblAlbum.TabIndex = 5
        '
        'lblGenre
        '
        Me.lblGenre.AutoSize = True
        Me.lblGenre.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblGenre.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblGenre.Location = New System.Drawing.Point(333, 33)
        Me.lblGenre.Name = "lblGenre"
        Me.lblGenre.Size = New System.Drawing.Size(0, 12)
        Me.lblGenre.TabIndex = 6
        '
        'cbGenre
        '
        Me.cbGenre.Location = New System.Drawing.Point(389, 29)
        Me.cbGenre.Name = "cbGenre"
        Me.cbGenre.Size = New System.Drawing.Size(80, 20)
        Me.cbGenre.TabIndex = 7
        '
        'txtArtist
        '
        Me.txtArtist.Location = New System.Drawing.Point(82, 29)
        Me.txtArtist.Name = "txtArtist"
        Me.txtArtist.Size = New System.Drawing.Size(246, 19)
        Me.txtArtist.TabIndex = 8
        Me.txtArtist.Text = ""
        '
        'txtAlbum
        '
        Me.txtAlbum.Location = New System.Drawing.Point(82, 52)
        Me.txtAlbum.Name = "txtAlbum"
        Me.txtAlbum.Size = New System.Drawing.Size(246, 19)
        Me.txtAlbum.TabIndex = 8
        Me.txtAlbum.Text = ""
        '
        'lblYear
        '
        Me.lblYear.AutoSize = True
        Me.lblYear.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblYear.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblYear.Location = New System.Drawing.Point(333, 56)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(0, 12)
        Me.lblYear.TabIndex = 6
        '
        'txtYear
        '
        Me.txtYear.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtYear.Location = New System.Drawing.Point(389, 52)
        Me.txtYear.MaxLength = 4
        Me.txtYear.Name = "txtYear"
        Me.txtYear.Size = New System.Drawing.Size(80, 19)
        Me.txtYear.TabIndex = 9
        Me.txtYear.Text = ""
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label6.Location = New System.Drawing.Point(-1, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(476, 240)
        Me.Label6.TabIndex = 10
        '
        'CD
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(474, 243)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtYear, Me.txtArtist, Me.cbGenre, Me.lblGenre, Me.lblAlbum, Me.lblArtist, Me.lblDrive, Me.lblYear, Me.TBar, Me.TrackList, Me.DriveList, Me.txtAlbum, Me.Label6})
        Me.DockPadding.Left = 2
        Me.DockPadding.Top = 4
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CD"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

#Region "windowsコントロールおよび変数"

    Friend WithEvents AddSelectItem As System.Windows.Forms.ToolBarButton
    Friend WithEvents AddAllItem As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents CDDB As System.Windows.Forms.ToolBarButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents DriveList As System.Windows.Forms.ComboBox
    Friend WithEvents TrackList As System.Windows.Forms.ListView
    Friend WithEvents TBar As System.Windows.Forms.ToolBar
    Friend WithEvents RefreshInfo As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents CloseWindow As System.Windows.Forms.ToolBarButton
    Friend WithEvents cbGenre As System.Windows.Forms.ComboBox
    Friend WithEvents txtArtist As System.Windows.Forms.TextBox
    Friend WithEvents txtAlbum As System.Windows.Forms.TextBox
    Friend WithEvents txtYear As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblDrive As System.Windows.Forms.Label
    Friend WithEvents lblArtist As System.Windows.Forms.Label
    Friend WithEvents lblAlbum As System.Windows.Forms.Label
    Friend WithEvents lblGenre As System.Windows.Forms.Label
    Friend WithEvents lblYear As System.Windows.Forms.Label

#End Region

End Class
