' Shows a message with a caller-supplied row of buttons and returns the choice in the form's Tag:
' the clicked button's text, or the default button's text when the optional countdown runs out.
' The constructor fills the label, builds the buttons inside Panel1 and may start the countdown,
' while Load and every resize fit the form around the text and center the buttons.
Option Explicit On

Public Class MsgDlg
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' DefaultIndex must be a valid index into Button or the lookup throws; TimeOut is counted down
    ''' by 1000 per timer tick, and zero or less disables the countdown.
    ''' </summary>
    Sub New(ByVal Title As String, ByVal Message As String, ByVal Button() As String, Optional ByVal DefaultIndex As Integer = 0, Optional ByVal TimeOut As Integer = 0)

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        If LangReaderRead("Design.FontName") <> "" Then
            Me.Font = New System.Drawing.Font(LangReaderRead("Design.FontName"), CType(LangReaderRead("Design.FontSize"), Integer), System.Drawing.GraphicsUnit.Point)
        End If

        mDef = Button(DefaultIndex)
        mMsg = Message
        Label1.Text = Message
        Me.Text = Title

        If TimeOut > 0 Then
            Timer1.Enabled = True
            ' One extra 1000 is added because the direct call below subtracts 1000 at once:
            ' TimeOut 5000 becomes 6000, then 5000, so the label starts at "(5)".
            mTimeOut = TimeOut + 1000
            Timer1_Elapsed(Nothing, Nothing)
        End If

        Dim tmpLeft, i As Integer
        Dim btn As Windows.Forms.Button

        tmpLeft = 0
        For i = 0 To Button.GetUpperBound(0)
            btn = New Windows.Forms.Button()
            Panel1.Controls.Add(btn)
            btn.Text = Button(i)
            Dim g As Graphics = Me.CreateGraphics
            ' Each button is its measured text width plus 16 pixels. It is placed right after the
            ' previous one, so Panel1 ends up exactly as wide as all the buttons together.
            btn.Width = g.MeasureString(Button(i), Me.Font).Width + 16
            g.Dispose()
            btn.Height = Me.FontHeight + 16
            btn.Top = 0
            btn.Left = tmpLeft
            btn.FlatStyle = System.Windows.Forms.FlatStyle.System
            tmpLeft = tmpLeft + btn.Width
            AddHandler btn.Click, AddressOf btn_Click
        Next

        Panel1.Width = tmpLeft

    End Sub

#End Region
    Private mTimeOut As Integer
    Private mMsg, mDef As String

    Private Sub MsgDlg_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Dim g As Graphics = Me.CreateGraphics
        ' Text is measured as if wrapped inside a 600 by 480 box, plus a 20 pixel margin, and the
        ' width is raised to 320 when smaller.
        Dim w As Integer = g.MeasureString(mMsg, Me.Font, New System.Drawing.SizeF(600, 480)).Width + 20
        g.Dispose()

        If w < 320 Then
            w = 320
        End If
        ' The button panel goes 20 pixels under the label, and the client height stops 10 pixels
        ' below the panel.
        Panel1.Top = Label1.Top + Label1.Height + 20
        Me.ClientSize = New System.Drawing.Size(w, Panel1.Height + Panel1.Top + 10)
        Panel1.Left = CType(Me.ClientSize.Width / 2 - Panel1.Width / 2, Integer)
    End Sub

    Private Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Tag = DirectCast(sender, Windows.Forms.Button).Text
        Timer1.Enabled = False
        Me.Close()
    End Sub

    Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        mTimeOut = mTimeOut - 1000
        Label1.Text = mMsg & " (" & CStr(mTimeOut \ 1000) & ")"
        If mTimeOut <= 0 Then
            Timer1.Enabled = False
            ' Expiry reports the default button's text, just as if that button had been clicked.
            Me.Tag = mDef
            Me.Close()
        End If
    End Sub

    Private Sub MsgDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MsgDlg_Resize(Nothing, Nothing)
    End Sub
End Class
