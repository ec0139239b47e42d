Option Explicit On 

Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System.ComponentModel

Public Class frmMain

	Public Sub New()
		MyBase.New()

		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()

		'InitializeComponent() 呼び出しの後で初期化処理を追加してください。
	End Sub

	Public Shared Sub Main()
		Application.Run(New frmMain())
	End Sub

	' 編集中の DataSet
	Private DSet As DataSet = Nothing

	' TreeView の枝選択時に表示するテキスト
	Private LangTextKeys() As String
	Private LangTextAry() As String

	'************************************************************************
	' Private Sub FileOpen
	'========================================================================
	' パラメータ   [ XmlPath: XML ファイルの Path ]
	'
	' 功・機能	  [ XMLファイルを読み込む ]
	'
	' 関・連	  [ Calls         : BuildTree]
	'           ; [ Called from : TBar_ButtonClick ]
	'************************************************************************
	Private Sub FileOpen(ByVal XmlPath As String)

		' 空のとき
		If (DSet Is Nothing) Then

			' XML ファイル読み込み
			DSet = New DataSet() : DSet.ReadXml(XmlPath)

			' 画面の tree view を作り直す
			Call Me.BuildTree()

		Else

			' FileClose sets DSet to Nothing, so the recursive call below takes the first branch
			' and recurses only once.
			Call Me.FileClose()

			Call Me.FileOpen(XmlPath)

		End If

	End Sub

	'************************************************************************
	' Private Sub FileSave
	'========================================================================
	' パラメータ   [ XmlPath: 書き込む XML ファイルの Path ]
	'
	' 功・機能	  [ XMLファイルに上書き保存する]
	'
	' 関・連	  [ Called from : TBar_ButtonClick ]
	'************************************************************************
	Private Sub FileSave(ByVal XmlPath As String)

		' ファイル未読込のときは保存しない
		If (DSet Is Nothing) Then Exit Sub

		' The rows are walked in the same order BuildTree filled the arrays, so a row's index is
		' its slot, also for rows sharing a name.
		Dim Rows As DataRowCollection = If(DSet.Tables.Item("section"), New DataTable()).Rows
		Dim Row As DataRow
		Dim Index As Integer

		For Each Row In Rows

			Index = Rows.IndexOf(Row)

			If (Index >= 0) Then

				Row.Item("value") = LangTextAry.GetValue(Index)

			Else

				' A row without a slot keeps its original value and is still written out.
				Console.WriteLine("Error: name=" & Row("name"))

			End If

		Next

		' 書き出し
		DSet.WriteXml(XmlPath)

	End Sub

	'************************************************************************
	' Private Sub FileClose
	'========================================================================
	' 功・機能	  [ XMLファイルを閉じる]
	'************************************************************************
	Private Sub FileClose()
		' Callers must ensure DSet is not Nothing.
		DSet.Clear() : DSet.Dispose() : DSet = Nothing
	End Sub

	'************************************************************************
	' Private Sub BuildTree
	'========================================================================
	' 功・機能	  [ XML の tree を作成 ]
	'************************************************************************
	Private Sub BuildTree()

		tvElements.Nodes.Clear()

		' 検索文字列を作り直す
		Dim nIndex As Integer

		Dim Row As DataRow

		' データ表示
		If Not DSet Is Nothing Then
			nIndex = 0

			' A file without section elements has no "section" table and gives zero rows.
			Dim Rows As DataRowCollection = If(DSet.Tables.Item("section"), New DataTable()).Rows

			' LangTextKeys and LangTextAry are parallel: index i holds the name and text of the
			' i-th row. With zero rows, Count - 1 = -1 gives empty arrays.
			LangTextKeys = New String(Rows.Count - 1) {}
			LangTextAry = New String(Rows.Count - 1) {}

			For Each Row In Rows

				tvElements.Nodes.Add(Row.Item("name"))
				LangTextKeys(nIndex) = CStr(Row.Item("name"))
				' A section without a value gives "".
				LangTextAry(nIndex) = Row.Item("value").ToString()

				nIndex += 1

			Next

		End If

	End Sub

	Private Sub TBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TBar.ButtonClick

		Dim Dlg As FileDialog	' XML ファイル File Dialog

		' Index 0 and 1 follow the AddRange order in InitializeComponent, so reordering the
		' buttons changes which action runs.
		Select Case TBar.Buttons.IndexOf(e.Button)

			Case 0		' 開く
				Dlg = New OpenFileDialog() : Dlg.Filter = "XML File(*.xml)|*.xml"
				If (Dlg.ShowDialog() = DialogResult.OK) Then
					Call Me.FileOpen(Dlg.FileName)
				End If

			Case 1		' 保存
				Dlg = New SaveFileDialog() : Dlg.Filter = "XML File(*.xml)|*.xml"
				If (Dlg.ShowDialog() = DialogResult.OK) Then
					Call Me.FileSave(Dlg.FileName)
				End If

		End Select

	End Sub


	Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		If (Not DSet Is Nothing) Then
			Call Me.FileClose()
		End If
	End Sub

	Private Sub tvElements_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvElements.AfterSelect

		' Nodes were added in row order, so a node's index is its slot.
		Dim Index As Integer = e.Node.Index

		If (Index >= 0) Then
			' Setting Text raises TextChanged, which writes the same text back for this node.
			txtValue.Text = LangTextAry(Index)
		End If

	End Sub

	Private Sub txtValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValue.TextChanged

		Dim Index As Integer

		' 変更があったときは、textArray を変更
		If (Not tvElements.SelectedNode Is Nothing) Then

			Index = tvElements.SelectedNode.Index

			If (Index >= 0) Then

				LangTextAry.SetValue(txtValue.Text, Index)

			Else

				MessageBox.Show("変更をメモリ上に適用中にエラーが発生しました")

			End If

		End If

	End Sub

	Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, txtValue.KeyDown
		Try
			If e.Alt And e.KeyCode = Keys.Down Then
				If Not tvElements.SelectedNode Is Nothing Then
					' At the last node the index is out of range and the exception is swallowed
					' below, so the selection stays put.
					tvElements.SelectedNode = tvElements.Nodes.Item(tvElements.SelectedNode.Index + 1)
				End If
			ElseIf e.Alt And e.KeyCode = Keys.Up Then
				If Not tvElements.SelectedNode Is Nothing Then
					' At the first node the index is -1; the same Catch leaves the selection
					' unchanged.
					tvElements.SelectedNode = tvElements.Nodes.Item(tvElements.SelectedNode.Index - 1)
				End If
			End If
		Catch

		End Try
	End Sub
End Class
