Partial Class OriginalSeeker
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlBaseLine As System.Windows.Forms.Panel
    Friend WithEvents btnSeekButton As System.Windows.Forms.Button

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlBaseLine = New System.Windows.Forms.Panel
        Me.btnSeekButton = New System.Windows.Forms.Button
        Me.lblSeeking = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'pnlBaseLine
        '
        Me.pnlBaseLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlBaseLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlBaseLine.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pnlBaseLine.Location = New System.Drawing.Point(0, 4)
        Me.pnlBaseLine.Name = "pnlBaseLine"
        Me.pnlBaseLine.Size = New System.Drawing.Size(296, 8)
        Me.pnlBaseLine.TabIndex = 0
        '
        'btnSeekButton
        '
        Me.btnSeekButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSeekButton.Name = "btnSeekButton"
        Me.btnSeekButton.Size = New System.Drawing.Size(16, 16)
        Me.btnSeekButton.TabIndex = 2
        '
        'lblSeeking
        '
        Me.lblSeeking.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblSeeking.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSeeking.Location = New System.Drawing.Point(76, 0)
        Me.lblSeeking.Name = "lblSeeking"
        Me.lblSeeking.Size = New System.Drawing.Size(20, 18)
        Me.lblSeeking.TabIndex = 3
        Me.lblSeeking.Visible = False
        '
        'OriginalSeeker
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSeeking, Me.btnSeekButton, Me.pnlBaseLine})
        Me.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Name = "OriginalSeeker"
        Me.Size = New System.Drawing.Size(296, 16)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblSeeking As System.Windows.Forms.Label

End Class
