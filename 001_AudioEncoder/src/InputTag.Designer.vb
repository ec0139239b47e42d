Option Strict Off
Option Explicit On

Partial Class InputTag
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents chTitle As System.Windows.Forms.ColumnHeader
    Friend WithEvents chArtist As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAlbum As System.Windows.Forms.ColumnHeader
    Friend WithEvents chGenre As System.Windows.Forms.ColumnHeader
    Friend WithEvents chComments As System.Windows.Forms.ColumnHeader
    Friend WithEvents chYear As System.Windows.Forms.ColumnHeader
    Friend WithEvents chTrack As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvBase As System.Windows.Forms.ListView
    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    'メモ : 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lvBase = New System.Windows.Forms.ListView()
        Me.chTitle = New System.Windows.Forms.ColumnHeader()
        Me.chArtist = New System.Windows.Forms.ColumnHeader()
        Me.chAlbum = New System.Windows.Forms.ColumnHeader()
        Me.chGenre = New System.Windows.Forms.ColumnHeader()
        Me.chComments = New System.Windows.Forms.ColumnHeader()
        Me.chYear = New System.Windows.Forms.ColumnHeader()
        Me.chTrack = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'lvBase
        '
        Me.lvBase.BackColor = System.Drawing.SystemColors.Window
        Me.lvBase.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chTitle, Me.chArtist, Me.chAlbum, Me.chGenre, Me.chComments, Me.chYear, Me.chTrack})
        Me.lvBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvBase.FullRowSelect = True
        Me.lvBase.GridLines = True
        Me.lvBase.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvBase.Name = "lvBase"
        Me.lvBase.Size = New System.Drawing.Size(456, 461)
        Me.lvBase.TabIndex = 1
        Me.lvBase.View = System.Windows.Forms.View.Details
        '
        'chTitle
        '
        Me.chTitle.Text = ""
        Me.chTitle.Width = 120
        '
        'chArtist
        '
        Me.chArtist.Text = ""
        Me.chArtist.Width = 120
        '
        'chAlbum
        '
        Me.chAlbum.Text = ""
        Me.chAlbum.Width = 120
        '
        'chGenre
        '
        Me.chGenre.Text = ""
        '
        'chComments
        '
        Me.chComments.Text = ""
        '
        'chYear
        '
        Me.chYear.Text = ""
        '
        'chTrack
        '
        Me.chTrack.Text = ""
        '
        'InputTag
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(456, 461)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lvBase})
        Me.Name = "InputTag"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
