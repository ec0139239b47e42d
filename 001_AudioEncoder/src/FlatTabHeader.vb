' Owner-drawn tab strip that measures labels held in a 1-based Collection and draws them side by
' side as rounded tabs in an off-screen bitmap. The selected tab gets its own colours and is left
' open at the bottom. Each paint rebuilds TabWidth, which the mouse-down handler uses to turn the
' pointer X into bIndex. The Click handler that follows compares bIndex with SelectedIndex, raises
' TabSelectChange on a change, stores the index and repaints. The label and colour property
' setters call ReDraw, so changes show at once.
Imports System.Drawing.Drawing2D
Public Class FlatTabHeader

    ''' <summary>
    ''' The Collection is 1-based, so tab i in TabWidth is item i + 1 here.
    ''' </summary>
    Public TabCollection As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Holds the pixel width of each tab, zero-based. It is rebuilt on every paint and read by the
    ''' hit test in MouseDown.
    ''' </summary>
    Private TabWidth() As Short
    Public bgColor As System.Drawing.Color = BackColor
    Public FntColor As System.Drawing.Color = Color.Black
    Public SelbgColor As System.Drawing.Color = Color.White
    Public SelFntColor As System.Drawing.Color = Color.Black


    Sub New()
        MyBase.New()

        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
    End Sub

    ''' <summary>
    ''' Paints at once through CreateGraphics with an empty clip rectangle rather than invalidating
    ''' the control.
    ''' </summary>
    Public Sub ReDraw()
        Me.OnPaint(New PaintEventArgs(Me.CreateGraphics, New Rectangle(0, 0, 0, 0)))
    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        If Me.Width = 0 Or Me.Height = 0 Then
            Return
        End If

        Dim tabBgColor As Color
        Dim cPixelFormat As System.Drawing.Imaging.PixelFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb
        Dim cBmp As New Bitmap(Width, Height, cPixelFormat)
        Dim cGraphics As Graphics = Graphics.FromImage(cBmp)
        Dim tabFntColor As Color
        Dim x, y As Integer
        Dim totalWidth As Integer = 0


        MyBase.OnPaint(pe)

        'draw background

        cGraphics.Clear(Me.BackColor)
        'draw the buttons
        ReDim TabWidth(Me.TabCollection.Count - 1)
        ' With no tabs, the ReDim above gives an empty array and this loop does not run.
        For i = 0 To TabCollection.Count - 1
            If i = SelectedIndex Then
                tabBgColor = SelbgColor
                tabFntColor = SelFntColor
            Else
                tabBgColor = Me.bgColor
                tabFntColor = Me.FntColor
            End If
            Dim fntSize As SizeF = cGraphics.MeasureString(TabCollection.Item(i + 1), Me.Font)
            ' The tab width is the measured label width minus 2, rounded by CShort, plus 4. For
            ' example, a measured 37.6 gives 36 + 4 = 40.
            y = CShort(fntSize.Width - 2)
            TabWidth(i) = y + 4
            ' The path is 20 pixels taller than the control, so its lower corners fall outside the
            ' bitmap and only the rounded top shows.
            Using bgBrush As New SolidBrush(tabBgColor), fntBrush As New SolidBrush(tabFntColor), blackPen As New Pen(Color.Black), tabPath As GraphicsPath = PublicModule.GetRoundRectPath(totalWidth, 0, TabWidth(i), Me.Height + 20, 10)
                cGraphics.FillPath(bgBrush, tabPath)
                cGraphics.DrawPath(blackPen, tabPath)
                cGraphics.DrawString(TabCollection.Item(i + 1), Me.Font, fntBrush, totalWidth + 2, (Me.Height - Me.Font.Height) \ 2)
                ' Only unselected tabs get a bottom line, which leaves the selected tab open
                ' toward the area beneath it.
                If i <> SelectedIndex Then
                    cGraphics.DrawLine(blackPen, totalWidth, Height - 1, totalWidth + TabWidth(i), Height - 1)
                End If
            End Using
            totalWidth += TabWidth(i)

        Next
        Using blackPen As New Pen(Color.Black)
            ' Continues the bottom line from the end of the last tab to the right edge.
            cGraphics.DrawLine(blackPen, totalWidth, Height - 1, Width, Height - 1)
        End Using

        cGraphics.Dispose()
        pe.Graphics.DrawImage(cBmp, 0, 0)
        pe.Graphics.Dispose()
        pe.Dispose()
        cBmp.Dispose() : cBmp = Nothing
        cGraphics = Nothing
        tabBgColor = Nothing : tabFntColor = Nothing
    End Sub

    Private Sub FlatTabHeader_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.ReDraw()
    End Sub

    Public Event TabSelectChange(ByVal index As Short)

    Private Sub FlatTabHeader_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' bIndex was set by the MouseDown handler that ran before this. The event fires only on a
        ' real change, but the repaint always happens.
        If Me.SelectedIndex <> bIndex Then
            RaiseEvent TabSelectChange(bIndex)
        End If
        Me.SelectedIndex = bIndex
        Me.OnPaint(New PaintEventArgs(Me.CreateGraphics, New Rectangle(0, 0, 0, 0)))
    End Sub

    Public SelectedIndex As Byte = 0
    Public bIndex As Byte
    Private Sub FlatTabHeader_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim preWidth As Short = 0
        ' Finds the first tab whose right edge lies past the pointer. For example, with widths 40
        ' and 60 and X 70, the first test gives 40-70 and fails, then 60+40-70 = 30 > 0 gives
        ' bIndex 1. A click past the last tab leaves bIndex unchanged.
        For i = 0 To UBound(TabWidth)
            If TabWidth(i) + preWidth - e.X > 0 Then
                bIndex = i
                Exit For
            End If
            preWidth += TabWidth(i)
        Next
    End Sub

    Public Property Buttons() As String()
        Get
            If TabCollection.Count = 0 Then Return Nothing
            Dim btnString As String
            For i = 1 To TabCollection.Count
                ' Labels are joined with Chr(0), the trailing separator is cut off, and the string
                ' is split back into an array. With no tabs the getter returns Nothing.
                btnString = btnString & CStr(TabCollection.Item(i)) & Chr(0)
            Next
            btnString = Mid(btnString, 1, Len(btnString) - 1)
            Return Split(btnString, Chr(0))
        End Get
        Set(ByVal value As String())
            ' Replacing the collection drops all old labels, while SelectedIndex keeps its value.
            Me.TabCollection = New Collection
            For i = 0 To value.GetUpperBound(0)
                Me.TabCollection.Add(value(i))
            Next
            Me.ReDraw()
        End Set
    End Property

    ''' <summary>
    ''' Each colour property stores the colour and redraws. Writing the public colour fields
    ''' directly does not redraw.
    ''' </summary>
    Public Property SelectTabFontColor() As Color
        Get
            Return SelFntColor
        End Get
        Set(ByVal value As Color)
            SelFntColor = value
            Me.ReDraw()
        End Set
    End Property

    Public Property SelectTabBgColor() As Color
        Get
            Return SelbgColor
        End Get
        Set(ByVal value As Color)
            SelbgColor = value
            Me.ReDraw()
        End Set
    End Property

    Public Property UnSelectTabFontColor() As Color
        Get
            Return FntColor
        End Get
        Set(ByVal value As Color)
            FntColor = value
            Me.ReDraw()
        End Set
    End Property

    Public Property UnSelectTabBgColor() As Color
        Get
            Return bgColor
        End Get
        Set(ByVal value As Color)
            bgColor = value
            Me.ReDraw()
        End Set
    End Property

End Class
