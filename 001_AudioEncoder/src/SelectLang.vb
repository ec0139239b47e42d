' Lists the .xml files in the "lang" folder beside the executable and makes the user pick one,
' saving the choice under DATA/LangFile. The form cancels every close until blnFlag is set. The
' flag is set either after OK saves a selection or when no language file exists, in which case the
' whole process exits.
Option Strict On

Imports System.IO

Public Class SelectLang
    Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		'この呼び出しは、Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub

	'------------------------------------------------------------------------
	' 宣言
	'------------------------------------------------------------------------
    Private blnFlag As Boolean = False	' 入力済みですか?

	'------------------------------------------------------------------------
	' ロード
	'------------------------------------------------------------------------
	Private Sub SelectLang_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles MyBase.Load
		'ファイル一覧を取得する
		Try
			Dim files As FileInfo()
			' Any error here, such as a missing folder, is swallowed and leaves the list empty,
			' which leads to the exit branch below.
			Dim di As New DirectoryInfo(PublicModule.GetFolderName(Application.ExecutablePath) & "lang" & PathSepString)
			files = di.GetFiles()
			If files.Length > 0 Then
				Dim i As Integer
				For i = 0 To files.Length - 1
					' The extension is lowercased, so ".XML" matches as well.
					If files(i).Extension.ToLower = ".xml" Then
						Me.ListBox1.Items.Add(files(i).Name)
					End If
				Next
			End If
		Catch
		End Try
		If Me.ListBox1.Items.Count = 0 Then
			blnFlag = True
			MessageBox.Show("A language file is not found. Please re-install.")
			Me.DialogResult = DialogResult.No
			' Ends the process with exit code 1, so the caller never receives control back from
			' this dialog.
			Environment.Exit(1)
		Else
			' Preselecting the first entry means OK normally has a selection to save.
			Me.ListBox1.SelectedIndex = 0
		End If
	End Sub
	'------------------------------------------------------------------------
	' 閉じる時
	'------------------------------------------------------------------------
	Private Sub SelectLang_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
	Handles MyBase.Closing
		' Blocks closing by any means, including the title bar, until a choice is saved or the
		' exit path runs.
		If blnFlag = False Then
			e.Cancel = True
		End If
	End Sub

	'------------------------------------------------------------------------
	' OK
	'------------------------------------------------------------------------
	Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles Button1.Click
		If Me.ListBox1.SelectedIndex < 0 Then
			MessageBox.Show("Please choice a language")
		Else
			IniManager.Write("DATA", "LangFile", CStr(Me.ListBox1.SelectedItem))
			blnFlag = True
			Me.Close()
		End If
	End Sub
End Class
