Partial Public Class frmSettings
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
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpVisible As System.Windows.Forms.TabPage
    Friend WithEvents tpAbout As System.Windows.Forms.TabPage
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents txtTitleFormat As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents upBufferCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents upBufferLength As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkTopMost As System.Windows.Forms.CheckBox
    Friend WithEvents udAutoShutdown As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkShutdownAfterAllPlayed As System.Windows.Forms.CheckBox
    Friend WithEvents chkPriority As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tpVisible = New System.Windows.Forms.TabPage
        Me.chkTopMost = New System.Windows.Forms.CheckBox
        Me.chkShutdownAfterAllPlayed = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.upBufferCount = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.upBufferLength = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtTitleFormat = New System.Windows.Forms.TextBox
        Me.udAutoShutdown = New System.Windows.Forms.NumericUpDown
        Me.chkPriority = New System.Windows.Forms.CheckBox
        Me.tpAbout = New System.Windows.Forms.TabPage
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.tpVisible.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.upBufferCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.upBufferLength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udAutoShutdown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpAbout.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.tpVisible, Me.tpAbout})
        Me.TabControl1.Location = New System.Drawing.Point(10, 10)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(454, 332)
        Me.TabControl1.TabIndex = 0
        '
        'tpVisible
        '
        Me.tpVisible.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkTopMost, Me.chkShutdownAfterAllPlayed, Me.Label5, Me.Label4, Me.GroupBox1, Me.Label1, Me.txtTitleFormat, Me.udAutoShutdown, Me.chkPriority})
        Me.tpVisible.Location = New System.Drawing.Point(4, 21)
        Me.tpVisible.Name = "tpVisible"
        Me.tpVisible.Size = New System.Drawing.Size(446, 307)
        Me.tpVisible.TabIndex = 0
        Me.tpVisible.Text = "設定"
        '
        'chkTopMost
        '
        Me.chkTopMost.Location = New System.Drawing.Point(16, 108)
        Me.chkTopMost.Name = "chkTopMost"
        Me.chkTopMost.Size = New System.Drawing.Size(201, 18)
        Me.chkTopMost.TabIndex = 7
        Me.chkTopMost.Text = "常に最前面に表示"
        '
        'chkShutdownAfterAllPlayed
        '
        Me.chkShutdownAfterAllPlayed.Location = New System.Drawing.Point(16, 89)
        Me.chkShutdownAfterAllPlayed.Name = "chkShutdownAfterAllPlayed"
        Me.chkShutdownAfterAllPlayed.Size = New System.Drawing.Size(397, 17)
        Me.chkShutdownAfterAllPlayed.TabIndex = 6
        Me.chkShutdownAfterAllPlayed.Text = "最後の曲を再生し終わったら終了する"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(202, 66)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(215, 12)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "※ここでOKを押してからの時間。0分で無効"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 66)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(117, 12)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "自動シャットダウン(分)："
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.upBufferCount, Me.Label3, Me.Label2, Me.upBufferLength})
        Me.GroupBox1.Location = New System.Drawing.Point(10, 188)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(427, 112)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "waveOutの設定"
        '
        'upBufferCount
        '
        Me.upBufferCount.Location = New System.Drawing.Point(127, 23)
        Me.upBufferCount.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.upBufferCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.upBufferCount.Name = "upBufferCount"
        Me.upBufferCount.Size = New System.Drawing.Size(69, 19)
        Me.upBufferCount.TabIndex = 2
        Me.upBufferCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 12)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "バッファ長(ミリ秒/個)："
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "バッファ数（個）："
        '
        'upBufferLength
        '
        Me.upBufferLength.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.upBufferLength.Location = New System.Drawing.Point(127, 44)
        Me.upBufferLength.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.upBufferLength.Minimum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.upBufferLength.Name = "upBufferLength"
        Me.upBufferLength.Size = New System.Drawing.Size(69, 19)
        Me.upBufferLength.TabIndex = 2
        Me.upBufferLength.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "曲名の表示書式："
        '
        'txtTitleFormat
        '
        Me.txtTitleFormat.Location = New System.Drawing.Point(14, 33)
        Me.txtTitleFormat.Name = "txtTitleFormat"
        Me.txtTitleFormat.Size = New System.Drawing.Size(414, 19)
        Me.txtTitleFormat.TabIndex = 0
        Me.txtTitleFormat.Text = "$[%ARTIST%] $$%TITLE%$"
        '
        'udAutoShutdown
        '
        Me.udAutoShutdown.Increment = New Decimal(New Integer() {30, 0, 0, 0})
        Me.udAutoShutdown.Location = New System.Drawing.Point(130, 63)
        Me.udAutoShutdown.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.udAutoShutdown.Name = "udAutoShutdown"
        Me.udAutoShutdown.Size = New System.Drawing.Size(69, 19)
        Me.udAutoShutdown.TabIndex = 2
        '
        'chkPriority
        '
        Me.chkPriority.Location = New System.Drawing.Point(16, 128)
        Me.chkPriority.Name = "chkPriority"
        Me.chkPriority.Size = New System.Drawing.Size(201, 18)
        Me.chkPriority.TabIndex = 7
        Me.chkPriority.Text = "優先度を高に設定する"
        '
        'tpAbout
        '
        Me.tpAbout.Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBox1})
        Me.tpAbout.DockPadding.All = 10
        Me.tpAbout.Location = New System.Drawing.Point(4, 21)
        Me.tpAbout.Name = "tpAbout"
        Me.tpAbout.Size = New System.Drawing.Size(446, 307)
        Me.tpAbout.TabIndex = 1
        Me.tpAbout.Text = "情報"
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox1.Location = New System.Drawing.Point(10, 10)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(426, 287)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = "Copyright(C) 2003 Taro Yamada" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "このプログラムはAudioEncoderのデコードエンジンを使用しています。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "■バージョン履歴" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "AlphaBuild#4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ キーボードショートカットに対応" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 区間リピートに対応" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 一曲リピート再生に対応" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　* 8bit PCM WAVEが再生できないのを修正" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　* 停止処理を行うとフリーズするのをたぶん修正" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "AlphaBuild#3 (2003/05/06)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ プレイリストの並べ替え機能を追加" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ フォルダからファイルを開くのに対応" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 合計演奏時間を表示するようにした" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ プレイリストのアイテム数を表示するようにした" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 再生中のプレイリストのアイテムの色を変更するようにした" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ プレイヤーの再生時間表示を経過時間か残り時間と選べるようにした" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ コマンドラインのファイルを開けるようになりました。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 設定時間後にWindowsを終了するオプション追加" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 最後のアイテムを再生後に終了するオプション追加" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 優先度を高にする設定を追加" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 常に最前面に表示するオプション追加" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　! デコードサイズ" & _
            "もwaveOutバッファサイズになるべく合わせるようにした。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　! 再生中のアイテムの背景を変更するように変更" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　* 再生しながら終了すると変な音が鳴りながら終了するのを修正" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　* ウィンドウ位置が保存されないバグを修正" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "AlphaBuild#2(2003/05/04)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ プレイリスト保存機能を追加" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 設定＆情報ダイアログを追加" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ プレイヤーのタイトル欄に表示する曲名の書式変更できるようになった" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ プレイリ" & _
            "ストのアイテムをドラッグで移動できるようにした" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ 設定をINIファイルに保存するようにした" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ プレイリストの全アイテムの再生時間を取得するメニューを追加" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　+ waveOutバッファの長さ・数を設定できるようにした" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　! シークバーの上ではカーソルアイコンを変更するようにした" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　* リサイズ時にシークバーの" & _
            "現在位置表示がおかしかったのを修正" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　* Mp3やTwinVQを再生できないバグを修正" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "AlphaBuild#1 (2003/05/03)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　アルファ版初リリース"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(298, 352)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(78, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(386, 352)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(78, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "キャンセル"
        '
        'frmSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(474, 384)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.TabControl1, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "設定"
        Me.TabControl1.ResumeLayout(False)
        Me.tpVisible.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.upBufferCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.upBufferLength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udAutoShutdown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpAbout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
