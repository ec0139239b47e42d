' Shows a splash form that draws part of the version number and paints itself at once in the
' constructor. StartClose closes it after a one-shot 800 ms timer.
Imports System.Diagnostics.FileVersionInfo

Public Class Splash
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        'このメソッド・コールは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' With UserPaint and AllPaintingInWmPaint set, drawing goes through the Paint handler, and
        ' double buffering is off.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, False)
        SetStyle(ControlStyles.Opaque, False)
        SetStyle(ControlStyles.SupportsTransparentBackColor, False)
        SetStyle(ControlStyles.UserPaint, True)

        ' The form is shown and then painted directly through CreateGraphics, so the text appears
        ' without waiting for a WM_PAINT message; the empty rectangle is harmless because the
        ' handler ignores the clip area.
        Show()
        Using g As Graphics = CreateGraphics()
            Splash_Paint(Me, New PaintEventArgs(g, New Rectangle))
        End Using
    End Sub

    Private WithEvents Tim As System.Windows.Forms.Timer
    '閉じる
    Public Sub StartClose()
        Tim = New Timer
        Tim.Interval = 800
        Tim.Enabled = True
    End Sub

    Private Sub Tim_Tick(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Tim.Tick
        ' The timer is stopped and disposed before the close, so it fires only once.
        Tim.Enabled = False
        Tim.Dispose()
        Tim = Nothing
        Me.Close()
    End Sub

    Private Sub Splash_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) _
    Handles MyBase.Paint
        Dim g As Graphics = e.Graphics
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        Using b As New SolidBrush(Drawing.Color.Black)
            ' Draws the first four characters of the version string at pixel position (279, 34),
            ' so that string must have at least four characters.
            g.DrawString(PublicModule.GetVersionNumber.Substring(0, 4), Me.Font, b, 279, 34)
        End Using
    End Sub
End Class
