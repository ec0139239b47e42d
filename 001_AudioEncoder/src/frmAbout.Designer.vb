Partial Class frmAbout
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナによって生成されたコード "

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
    Friend WithEvents FTab As FlatTabHeader
    Friend WithEvents txtVerHis As System.Windows.Forms.TextBox
    Friend WithEvents txtKeyShort As System.Windows.Forms.TextBox
    Friend WithEvents pnlAbout As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.FTab = New FlatTabHeader
        Me.txtVerHis = New System.Windows.Forms.TextBox
        Me.txtKeyShort = New System.Windows.Forms.TextBox
        Me.pnlAbout = New System.Windows.Forms.Panel
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlAbout.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FTab
        '
        Me.FTab.Buttons = New String() {" "}
        Me.FTab.Location = New System.Drawing.Point(2, 2)
        Me.FTab.Name = "FTab"
        Me.FTab.SelectTabBgColor = System.Drawing.Color.White
        Me.FTab.SelectTabFontColor = System.Drawing.Color.Black
        Me.FTab.Size = New System.Drawing.Size(360, 20)
        Me.FTab.TabIndex = 0
        Me.FTab.UnSelectTabBgColor = System.Drawing.Color.Empty
        Me.FTab.UnSelectTabFontColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        '
        'txtVerHis
        '
        Me.txtVerHis.AutoSize = False
        Me.txtVerHis.BackColor = System.Drawing.Color.White
        Me.txtVerHis.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtVerHis.Location = New System.Drawing.Point(202, 74)
        Me.txtVerHis.Multiline = True
        Me.txtVerHis.Name = "txtVerHis"
        Me.txtVerHis.ReadOnly = True
        Me.txtVerHis.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtVerHis.Size = New System.Drawing.Size(103, 67)
        Me.txtVerHis.TabIndex = 1
        Me.txtVerHis.Text = ""
        Me.txtVerHis.Visible = False
        '
        'txtKeyShort
        '
        Me.txtKeyShort.AutoSize = False
        Me.txtKeyShort.BackColor = System.Drawing.Color.White
        Me.txtKeyShort.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtKeyShort.Location = New System.Drawing.Point(202, 143)
        Me.txtKeyShort.Multiline = True
        Me.txtKeyShort.Name = "txtKeyShort"
        Me.txtKeyShort.ReadOnly = True
        Me.txtKeyShort.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtKeyShort.Size = New System.Drawing.Size(103, 67)
        Me.txtKeyShort.TabIndex = 2
        Me.txtKeyShort.Text = ""
        Me.txtKeyShort.Visible = False
        '
        'pnlAbout
        '
        Me.pnlAbout.BackColor = System.Drawing.Color.White
        Me.pnlAbout.Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBox1})
        Me.pnlAbout.DockPadding.Bottom = 30
        Me.pnlAbout.DockPadding.Left = 15
        Me.pnlAbout.DockPadding.Right = 15
        Me.pnlAbout.DockPadding.Top = 15
        Me.pnlAbout.Location = New System.Drawing.Point(16, 52)
        Me.pnlAbout.Name = "pnlAbout"
        Me.pnlAbout.Size = New System.Drawing.Size(175, 183)
        Me.pnlAbout.TabIndex = 3
        Me.pnlAbout.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.White
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(15, 15)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(145, 138)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = ""
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label2, Me.Label1})
        Me.Panel1.Location = New System.Drawing.Point(4, 273)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(419, 28)
        Me.Panel1.TabIndex = 4
        Me.Panel1.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(193, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(229, 14)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Copyright(C) 1999-2003 DradaRa"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "AudioEncoder Ver."
        '
        'frmAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(426, 307)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1, Me.pnlAbout, Me.txtKeyShort, Me.txtVerHis, Me.FTab})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.pnlAbout.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
