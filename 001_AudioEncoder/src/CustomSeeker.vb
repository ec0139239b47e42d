' Horizontal seek bar that fills a bar in proportion to Value out of Maximum and lets the user
' drag to set Value. Each paint draws into an off-screen bitmap, then copies that bitmap to the
' control in one step. Mouse down starts a drag only when Maximum is positive. While dragging,
' each move maps the pointer X to a value and raises ValueChanging. Mouse up applies the last
' position, ends the drag and raises ValueChanged, so listeners can treat ValueChanged as the
' committed value.
Imports System.Drawing.Drawing2D
Public Class CustomSeeker

    Public Event ValueChanging()
    Public Event ValueChanged()

    Public Sub New()
        MyBase.New()

        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        ' With user painting and all painting done in WM_PAINT, background erasing is skipped, and
        ' the bitmap copied below covers the whole control.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)

        Me.Cursor = Cursors.UpArrow
    End Sub

    Public BorderColor As System.Drawing.Color = Color.Black
    Public BarColor As System.Drawing.Color = Color.White

    Private m_Max As Integer = 0
    Private m_Value As Integer = 0
    Private m_cur_border As Integer

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        If Width = 0 Or Height = 0 Then
            Exit Sub
        End If

        Dim pixelFormat As System.Drawing.Imaging.PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppRgb
        Dim bm As New Bitmap(Width, Height, pixelFormat)
        Dim g As Graphics = Graphics.FromImage(bm)
        g.Clear(BackColor)

        Using p As New Pen(Me.BorderColor)
            g.DrawRectangle(p, 0, 0, Width - 1, Height - 1)
        End Using

        ' The fill width scales the inner width by Value/Maximum. For example, Width 102, Maximum
        ' 1000 and Value 250 give 100*250/1000 = 25 pixels, starting at x = 1 inside the border.
        If m_Max > 0 And m_Value > 0 Then
            Dim tValue As Single = CDbl(Width - 2) * m_Value / m_Max
            If tValue > 0 Then
                Using b As New SolidBrush(Me.BarColor)
                    g.FillRectangle(b, 1, 1, tValue, Height - 2)
                End Using
            End If

            m_cur_border = tValue + 1
        End If

        pe.Graphics.DrawImage(bm, 0, 0)

        pe.Graphics.Dispose()
        g.Dispose() : g = Nothing
        bm.Dispose() : bm = Nothing
    End Sub


    Public Property Maximum() As Integer
        Get
            Return m_Max
        End Get
        Set(ByVal value As Integer)
            m_Max = value

            ' A zero Maximum forces Value to 0, and a Maximum below the current Value clamps Value
            ' down to it. In both cases the bar repaints at once.
            If m_Max = 0 Then
                Me.Value = 0
            Else
                If m_Max < Me.Value Then
                    Me.Value = value
                End If
            End If

            OnPaint(New PaintEventArgs(CreateGraphics, New Rectangle(0, 0, 0, 0)))
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return m_Value
        End Get
        Set(ByVal value As Integer)
            m_Value = value
            ' Setting Value paints at once through CreateGraphics instead of waiting for the next
            ' paint message, so the bar follows the drag.
            OnPaint(New PaintEventArgs(CreateGraphics, Rectangle.Empty))
        End Set
    End Property

    Public ReadOnly Property Seeking() As Boolean
        Get
            Return m_MouseDownFlag
        End Get
    End Property

    Private m_MouseDownFlag As Boolean = False
    Private m_MouseX As Integer = 1

    Private Sub CustomSeeker_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If m_Max > 0 Then
            m_MouseDownFlag = True
            ' Calling the move handler here makes a plain click jump to the clicked spot.
            CustomSeeker_MouseMove(sender, e)
        End If
    End Sub

    Private Sub CustomSeeker_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If m_MouseDownFlag Then
            ' The pointer X, less the 1-pixel offset and the border, is clamped to the inner
            ' width. For example, Width 102, Maximum 1000 and X 51 give 49, and then Value =
            ' 1000/100*49 = 490.
            Dim tValue As Integer = e.X - m_MouseX - 1
            If tValue < 0 Then tValue = 0
            If tValue > Width - 2 Then tValue = Width - 2

            Me.Value = ((Me.Maximum) / (Me.Width - 2)) * tValue

            RaiseEvent ValueChanging()
        End If
    End Sub

    Private Sub CustomSeeker_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If m_MouseDownFlag Then
            ' The release position is applied first, so ValueChanged reports the final value.
            CustomSeeker_MouseMove(sender, e)
            m_MouseDownFlag = False

            RaiseEvent ValueChanged()
        End If
    End Sub

End Class
