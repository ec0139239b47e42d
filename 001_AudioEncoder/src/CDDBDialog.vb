Public Class CDDBDialog

#Region " インスタンス変数"

    Public WithEvents p_CDDB As CDDBClass
    Private p_DriveIndex As Integer
    Private p_UserName As String
    Private Thrd As Threading.Thread
    Private p_Picked As New Threading.ManualResetEvent(False)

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

    Private Sub CDDBDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Show()
        Application.DoEvents()

        Thrd = New Threading.Thread(AddressOf CDDBThread)
        ' A worker left waiting for a match choice when the form is closed does not keep the
        ' program running.
        Thrd.IsBackground = True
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
                ' status row. The form is changed on its own thread.
                Me.Invoke(New MethodInvoker(Sub()
                    Me.ClientSize = New Size(Me.ClientSize.Width, 135)

                    Me.ListBox1.Items.Clear()
                    For lngcounter As Integer = 0 To UBound(p_CDDB.CDInfo.QueryLists)
                        Me.ListBox1.Items.Add(p_CDDB.CDInfo.QueryLists(lngcounter))
                    Next
                    Me.ListBox1.SelectedIndex = 0
                    Me.btnOK.Enabled = True
                    Me.ListBox1.Focus()
                End Sub))
                ' The worker waits here until btnOK sets p_Picked (a click that comes first is
                ' kept), so SelectedIndex is read only after the user has picked a match.
                p_Picked.WaitOne()
                Index = CInt(Me.Invoke(New Func(Of Integer)(Function() Me.ListBox1.SelectedIndex)))
            Else
                Index = 0
            End If

            If p_CDDB.ReadData(Index) = 0 Then

                Me.BeginInvoke(New MethodInvoker(Sub() Me.DialogResult = Windows.Forms.DialogResult.OK))

            End If


        Catch ex As Exception
            Try
                Me.BeginInvoke(New MethodInvoker(Sub() Me.DialogResult = System.Windows.Forms.DialogResult.No))
            Catch
            End Try

        Finally
            ' Errors from closing are swallowed so Me.Close always runs.
            Try
                p_CDDB.ConnectionClose()
            Catch
            End Try
            ' Every early exit ends the dialog as No; only a successful ReadData sets OK. The
            ' result and the closing go to the form's own thread, in order, unless it has closed
            ' already; the worker does not wait for them.
            Try
                Me.BeginInvoke(New MethodInvoker(Sub()
                    If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Me.DialogResult = Windows.Forms.DialogResult.No
                    Me.Close()
                End Sub))
            Catch
            End Try
        End Try
    End Sub

    Private Sub p_CDDB_ChangeStatus(ByVal Msg As String) Handles p_CDDB.ChangeStatus
        ' Raised on the worker thread, it is passed to the form's own thread; once the form has
        ' closed the status is dropped.
        If lblStatus.InvokeRequired Then
            Try
                Me.BeginInvoke(New CDDBClass.ChangeStatusEventHandler(AddressOf p_CDDB_ChangeStatus), Msg)
            Catch
            End Try
            Exit Sub
        End If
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
        ' Running, waiting for the match choice or blocked in network I/O alike.
        If Thrd.IsAlive Then
            Thrd.Abort()
        End If
        If Not p_CDDB Is Nothing Then p_CDDB.ConnectionClose()
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Me.ListBox1.SelectedIndex >= 0 Then
            Me.ClientSize = New Size(Me.ClientSize.Width, 34)

            p_Picked.Set()
        End If

        Me.btnOK.Enabled = False
    End Sub

    Private Sub ListBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnOK_Click(Me.btnOK, Nothing)
        End If
    End Sub

#End Region

End Class
