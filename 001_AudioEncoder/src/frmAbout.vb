' Fills the about dialog's texts from language resources and shows one of three pages at a time
' through the tab change handler, which the constructor calls once with index 0. The paint handler
' draws a white, black-bordered frame under the tab strip behind the visible page.
Imports System.Drawing.Drawing2D
Public Class frmAbout

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。
        '//Designer Font
        If LangReaderRead("Design.FontName") <> "" Then
            ' The size string is read as pixels, so "12" gives a 12-pixel font.
            Me.Font = New System.Drawing.Font(LangReaderRead("Design.FontName"), CInt(LangReaderRead("Design.FontSize")), System.Drawing.GraphicsUnit.Pixel)
        End If
        '//Single Labels
        TextBox1.Text = LangReaderRead("About.Description").Replace("%v", GetVersionNumber)
        txtVerHis.Text = LangReaderRead("About.History")
        txtKeyShort.Text = LangReaderRead("About.ShortcutKeys")
        '//Window Title
        Me.Text = LangReaderRead("About.WindowTitle")

        '//Tab System
        FTab.Buttons = New String() {LangReaderRead("About.Tabs:1"), LangReaderRead("About.Tabs:2"), LangReaderRead("About.Tabs:3")}
        FTab.Location = New Point(3, 3)
        FTab.Width = ClientSize.Width - 6

        Label1.Text &= GetVersionNumber()
        Panel1.Location = New Point(4, ClientSize.Height - 4 - Panel1.Height)
        Panel1.Width = ClientSize.Width - 8
        ' Called directly so the About page is sized and shown before any tab is clicked.
        FTab_TabSelectChange(0)
    End Sub

    Private Sub FTab_TabSelectChange(ByVal index As Short) Handles FTab.TabSelectChange
        pnlAbout.Visible = False
        txtKeyShort.Visible = False
        txtVerHis.Visible = False
        Panel1.Visible = False
        Dim ctl As Control
        Select Case index
            Case 0
                ctl = pnlAbout
                Panel1.Visible = True
                Panel1.BringToFront()
            Case 1 : ctl = txtKeyShort
            Case 2 : ctl = txtVerHis
        End Select
        ' The page fills the area below the tab strip, keeping a 4-pixel margin at left, right and
        ' bottom.
        ctl.Size = New Size(ClientSize.Width - 8, ClientSize.Height - FTab.Top - FTab.Height - 4)
        ctl.Location = New Point(4, FTab.Height + FTab.Top)
        ctl.Visible = True
    End Sub

    Private Sub frmAbout_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim gc As Graphics = e.Graphics
        ' Starts one pixel left of and above the page placed by the tab handler, so the border
        ' frames that page.
        Dim rect As New Rectangle(3, FTab.Height + FTab.Top - 1, ClientSize.Width - 7, ClientSize.Height - FTab.Top - 3 - FTab.Height)
        Using b As New SolidBrush(Color.White), p As New Pen(Color.Black, 1)
            gc.FillRectangle(b, rect)
            gc.DrawRectangle(p, rect)
        End Using
    End Sub
End Class
