''' <summary>
''' Asks for a folder (Open Folder, the side window's "...." button, Options' default folder).
''' Selected is the chosen folder after OK.
''' </summary>
Public Class DirectoryDialog
    Public Selected As String = ""

    Public Function ShowDialog(Optional ByVal Owner As IWin32Window = Nothing) As DialogResult
        Using Dlg As New FolderBrowserDialog
            Dlg.SelectedPath = Selected
            ShowDialog = Dlg.ShowDialog(Owner)
            If ShowDialog = DialogResult.OK Then Selected = Dlg.SelectedPath
        End Using
    End Function
End Class
