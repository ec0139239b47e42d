Option Explicit On 

Partial Class frmMain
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

	Friend WithEvents tbbOpen As System.Windows.Forms.ToolBarButton
	Friend WithEvents txtValue As System.Windows.Forms.TextBox
	Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
	Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
	Friend WithEvents tvElements As System.Windows.Forms.TreeView
	Friend WithEvents TBar As System.Windows.Forms.ToolBar
	Friend WithEvents tbbSave As System.Windows.Forms.ToolBarButton
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。  
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
		Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
		Me.TBar = New System.Windows.Forms.ToolBar()
		Me.tbbOpen = New System.Windows.Forms.ToolBarButton()
		Me.tbbSave = New System.Windows.Forms.ToolBarButton()
		Me.txtValue = New System.Windows.Forms.TextBox()
		Me.tvElements = New System.Windows.Forms.TreeView()
		Me.Splitter1 = New System.Windows.Forms.Splitter()
		Me.SuspendLayout()
		'
		'ImageList1
		'
		Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
		Me.ImageList1.ImageSize = New System.Drawing.Size(18, 18)
		Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageList1.TransparentColor = System.Drawing.Color.FromArgb(CType(215, Byte), CType(207, Byte), CType(207, Byte))
		'
		'TBar
		'
		Me.TBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
		Me.TBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbOpen, Me.tbbSave})
		Me.TBar.Divider = False
		Me.TBar.DropDownArrows = True
		Me.TBar.ImageList = Me.ImageList1
		Me.TBar.Name = "TBar"
		Me.TBar.ShowToolTips = True
		Me.TBar.Size = New System.Drawing.Size(619, 25)
		Me.TBar.TabIndex = 0
		Me.TBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
		'
		'tbbOpen
		'
		Me.tbbOpen.ImageIndex = 0
		Me.tbbOpen.Text = "Open"
		Me.tbbOpen.ToolTipText = "Open XML File"
		'
		'tbbSave
		'
		Me.tbbSave.ImageIndex = 1
		Me.tbbSave.Text = "Save"
		Me.tbbSave.ToolTipText = "Save XML File"
		'
		'txtValue
		'
		Me.txtValue.AcceptsReturn = True
		Me.txtValue.AcceptsTab = True
		Me.txtValue.Dock = System.Windows.Forms.DockStyle.Right
		Me.txtValue.Location = New System.Drawing.Point(227, 25)
		Me.txtValue.Multiline = True
		Me.txtValue.Name = "txtValue"
		Me.txtValue.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.txtValue.Size = New System.Drawing.Size(392, 494)
		Me.txtValue.TabIndex = 1
		Me.txtValue.TabStop = False
		Me.txtValue.Text = ""
		Me.txtValue.WordWrap = False
		'
		'tvElements
		'
		Me.tvElements.Dock = System.Windows.Forms.DockStyle.Left
		Me.tvElements.FullRowSelect = True
		Me.tvElements.HideSelection = False
		Me.tvElements.ImageIndex = -1
		Me.tvElements.Location = New System.Drawing.Point(0, 25)
		Me.tvElements.Name = "tvElements"
		Me.tvElements.SelectedImageIndex = -1
		Me.tvElements.ShowLines = False
		Me.tvElements.ShowPlusMinus = False
		Me.tvElements.ShowRootLines = False
		Me.tvElements.Size = New System.Drawing.Size(227, 494)
		Me.tvElements.TabIndex = 2
		'
		'Splitter1
		'
		Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Right
		Me.Splitter1.Location = New System.Drawing.Point(224, 25)
		Me.Splitter1.Name = "Splitter1"
		Me.Splitter1.Size = New System.Drawing.Size(3, 494)
		Me.Splitter1.TabIndex = 3
		Me.Splitter1.TabStop = False
		'
		'frmMain
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
		Me.ClientSize = New System.Drawing.Size(619, 519)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Splitter1, Me.tvElements, Me.txtValue, Me.TBar})
		Me.Name = "frmMain"
		Me.Text = "LangEditor"
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
