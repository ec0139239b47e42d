Partial Public Class frmPlayer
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
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnPlay As System.Windows.Forms.Button
    Friend WithEvents btnPause As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents Seeker As OriginalSeeker
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents lstTracks As System.Windows.Forms.ListBox
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tmrPlayer As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnOpen = New System.Windows.Forms.Button
        Me.btnPlay = New System.Windows.Forms.Button
        Me.btnPause = New System.Windows.Forms.Button
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnNext = New System.Windows.Forms.Button
        Me.btnSettings = New System.Windows.Forms.Button
        Me.Seeker = New OriginalSeeker
        Me.lblTime = New System.Windows.Forms.Label
        Me.lstTracks = New System.Windows.Forms.ListBox
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog
        Me.tmrPlayer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(8, 8)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(48, 24)
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "Open"
        '
        'btnPlay
        '
        Me.btnPlay.Location = New System.Drawing.Point(58, 8)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(48, 24)
        Me.btnPlay.TabIndex = 1
        Me.btnPlay.Text = "Play"
        '
        'btnPause
        '
        Me.btnPause.Location = New System.Drawing.Point(108, 8)
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Size = New System.Drawing.Size(48, 24)
        Me.btnPause.TabIndex = 2
        Me.btnPause.Text = "Pause"
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(158, 8)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(48, 24)
        Me.btnStop.TabIndex = 3
        Me.btnStop.Text = "Stop"
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(208, 8)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(48, 24)
        Me.btnNext.TabIndex = 4
        Me.btnNext.Text = "Next"
        '
        'btnSettings
        '
        Me.btnSettings.Location = New System.Drawing.Point(258, 8)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(54, 24)
        Me.btnSettings.TabIndex = 5
        Me.btnSettings.Text = "Settings"
        '
        'Seeker
        '
        Me.Seeker.Location = New System.Drawing.Point(8, 40)
        Me.Seeker.Name = "Seeker"
        Me.Seeker.Size = New System.Drawing.Size(220, 16)
        Me.Seeker.TabIndex = 6
        '
        'lblTime
        '
        Me.lblTime.Location = New System.Drawing.Point(232, 40)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(80, 16)
        Me.lblTime.TabIndex = 7
        Me.lblTime.Text = "00:00 / 00:00"
        '
        'lstTracks
        '
        Me.lstTracks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTracks.IntegralHeight = False
        Me.lstTracks.Location = New System.Drawing.Point(8, 64)
        Me.lstTracks.Name = "lstTracks"
        Me.lstTracks.Size = New System.Drawing.Size(304, 160)
        Me.lstTracks.TabIndex = 8
        '
        'dlgOpen
        '
        Me.dlgOpen.Filter = "Audio|*.wav;*.mp3;*.mp2;*.mp1;*.rmp;*.ogg;*.flac;*.ape;*.vqf;*.wma;*.asf;*.wmv;*.wm;*.avi;*.mid;*.midi;*.kzt;*.cda|*.*|*.*"
        Me.dlgOpen.Multiselect = True
        '
        'tmrPlayer
        '
        Me.tmrPlayer.Enabled = True
        Me.tmrPlayer.Interval = 200
        '
        'frmPlayer
        '
        Me.ClientSize = New System.Drawing.Size(320, 232)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOpen, Me.btnPlay, Me.btnPause, Me.btnStop, Me.btnNext, Me.btnSettings, Me.Seeker, Me.lblTime, Me.lstTracks})
        Me.Name = "frmPlayer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Player"
        Me.ResumeLayout(False)

    End Sub

End Class
