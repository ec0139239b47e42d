' Settings dialog that works only with a frmPlayer owner: on load it copies the owner's settings
' into its controls, OK writes them back and applies them, and Cancel closes without changing
' anything. Key presses in the three numeric boxes are filtered so that typed text cannot exceed
' each box's Maximum.
Partial Public Class frmSettings

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' Prepends the application's product name and a line break to the text set up for
        ' TextBox1.
        TextBox1.Text = Application.ProductName & vbCrLf & TextBox1.Text

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim fPlayer As frmPlayer
        ' The owner is converted to frmPlayer, so the dialog must be shown with a frmPlayer owner;
        ' with no owner, the next line throws NullReferenceException.
        fPlayer = Me.Owner
        fPlayer.TitleFormatString = txtTitleFormat.Text
        fPlayer.waveOutBufferCount = Convert.ToInt32(upBufferCount.Value)
        fPlayer.waveOutBufferLengthMS = Convert.ToInt32(upBufferLength.Value)
        fPlayer.AutoShutdownMinute = Convert.ToInt32(udAutoShutdown.Value)
        fPlayer.ShutdownAfterAllTrackPlayed = chkShutdownAfterAllPlayed.Checked
        fPlayer.TopMost = chkTopMost.Checked
        fPlayer.SetPriorityHigher = chkPriority.Checked
        ' This runs only after every property above has been assigned, so the player applies the
        ' new values rather than the old ones.
        fPlayer.EnableSettings()
        Me.Close()
    End Sub

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fPlayer As frmPlayer
        fPlayer = Me.Owner
        txtTitleFormat.Text = fPlayer.TitleFormatString
        ' NumericUpDown throws ArgumentOutOfRangeException if a stored value lies outside the
        ' control's Minimum and Maximum.
        upBufferCount.Value = fPlayer.waveOutBufferCount
        upBufferLength.Value = fPlayer.waveOutBufferLengthMS
        udAutoShutdown.Value = fPlayer.AutoShutdownMinute
        chkTopMost.Checked = fPlayer.TopMost
        chkPriority.Checked = fPlayer.SetPriorityHigher
        chkShutdownAfterAllPlayed.Checked = fPlayer.ShutdownAfterAllTrackPlayed
    End Sub

    Private Sub Updown_KeyPress(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles upBufferCount.KeyPress, upBufferLength.KeyPress, _
        udAutoShutdown.KeyPress
        ' Judges the key as typed into the edited text, in place of its selection; with Maximum
        ' 1000 and all of 500 selected, typing 3 gives 3 and passes, while with the caret after it
        ' gives 5003 and is dropped. Control keys such as Backspace always pass.
        Dim Edit As TextBox = CType(sender, NumericUpDown).Controls.OfType(Of TextBox)().First()
        If Not Char.IsControl(e.KeyChar) AndAlso (Not Char.IsNumber(e.KeyChar) _
            OrElse Not CType(sender, NumericUpDown).Maximum >= Val(Edit.Text.Remove(Edit.SelectionStart, Edit.SelectionLength).Insert(Edit.SelectionStart, e.KeyChar))) Then
            e.Handled = True
        End If
    End Sub
End Class
