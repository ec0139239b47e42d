Public Class CDDBDialog

#Region " インスタンス変数"

    Public WithEvents p_CDDB As CDDBClass
    Private p_DriveIndex As Integer
    Private p_UserName As String
    Private Thrd As Threading.Thread

#End Region

#Region " CDDBDialog クラス"

    Sub New(ByVal DriveIndex As Integer, ByVal UserName As String)
        InitializeComponent()
        p_DriveIndex = DriveIndex
        p_UserName = UserName
        Me.btnDisconnect.Text = LangReaderRead("CDDBDialog.Disconnect")
        Me.Label2.Text = LangReaderRead("CDDBDialog.ChoiceMsg")
    End Sub

#End Region

#Region " Form Events"

    Private Sub QueryList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Show()
        Application.DoEvents()

        Thrd = New Threading.Thread(AddressOf CDDBThread)
        Thrd.Start()

    End Sub

#End Region

#Region " Thread"

    Public Sub CDDBThread()
        Try

            p_CDDB = New CDDBClass(p_UserName)
            If Not p_CDDB.GetCDInfo(p_DriveIndex) = 0 Then Exit Sub
            If Not p_CDDB.ConnectServer = 0 Then Exit Sub
            If Not p_CDDB.GetDataQuery = 0 Then Exit Sub

            Dim Index As Integer

            ' An upper bound above zero means several matches; with exactly one, index 0 is read
            ' without asking the user.
            If UBound(p_CDDB.CDInfo.QueryLists) > 0 Then

                ' Height 135 uncovers the list and the OK button, which sit below the 34-pixel
                ' status row.
                Me.ClientSize = New Size(Me.ClientSize.Width, 135)

                Me.ListBox1.Items.Clear()
                For lngcounter As Integer = 0 To UBound(p_CDDB.CDInfo.QueryLists)
                    Me.ListBox1.Items.Add(p_CDDB.CDInfo.QueryLists(lngcounter))
                Next
                Me.ListBox1.SelectedIndex = 0
                Me.btnOK.Enabled = True
                Me.ListBox1.Focus()
                ' The worker parks itself here until btnOK resumes it, so SelectedIndex is read
                ' only after the user has picked a match.
                Me.Thrd.Suspend()
                Index = Me.ListBox1.SelectedIndex
            Else
                Index = 0
            End If

            If p_CDDB.ReadData(Index) = 0 Then

                Me.DialogResult = Windows.Forms.DialogResult.OK

            End If


        Catch ex As Exception
            Me.DialogResult = System.Windows.Forms.DialogResult.No

        Finally
            ' Errors from closing are swallowed so Me.Close always runs.
            Try
                p_CDDB.ConnectionClose()
            Catch
            End Try
            ' Every early exit ends the dialog as No; only a successful ReadData sets OK.
            If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Me.DialogResult = Windows.Forms.DialogResult.No
            Me.Close()
        End Try
    End Sub

    Private Sub p_CDDB_ChangeStatus(ByVal Msg As String) Handles p_CDDB.ChangeStatus
        lblStatus.Text = Msg
        Try
            lblStatus.Update()
        Catch
        End Try
        Application.DoEvents()
        ' ConnectionClose raises "quit" as its last status, so the dialog closes once the
        ' connection is down.
        If Msg = "quit" Then
            Me.Close()
        End If
    End Sub

#End Region

#Region " Controll Event"

    Private Sub btnDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisconnect.Click
        If Thrd.ThreadState = Threading.ThreadState.Running Or Thrd.ThreadState = Threading.ThreadState.Stopped Then
            Thrd.Abort()
        End If
        p_CDDB.ConnectionClose()
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Me.ListBox1.SelectedIndex >= 0 Then
            Me.ClientSize = New Size(Me.ClientSize.Width, 34)

            Select Case Me.Thrd.ThreadState
                Case Threading.ThreadState.Stopped, Threading.ThreadState.StopRequested, Threading.ThreadState.Suspended, Threading.ThreadState.SuspendRequested
                    Me.Thrd.Resume()
            End Select
        End If

        Me.btnOK.Enabled = False
    End Sub

    Private Sub ListBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox1.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Enter Then
            btnOK_Click(Me.btnOK, Nothing)
        End If
    End Sub

#End Region

End Class
