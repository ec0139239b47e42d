''' <summary>
''' A seek-bar user control whose thumb button is dragged along the control's width, mapping pixel
''' positions to values from 0 to Maximum. While the thumb is dragged, only the overlay label moves,
''' and Seeking is raised each time the mapped value changes. On release, the thumb jumps to the
''' label and Seeked and ValueChanged are raised. A short left click on the base-line panel also
''' raises Seeked. Right clicks cycle a range selection (start, end, clear), which DrawRange paints
''' on the base-line panel in ForeColor.
''' </summary>
Public Class OriginalSeeker
    ''' <summary>
    ''' Set only between a left press and release on the thumb; the base-line panel handlers ignore
    ''' presses and releases while it is set.
    ''' </summary>
    Private m_MouseDowned As Boolean = False
    ''' <summary>
    ''' During a thumb drag this is the thumb's Left minus the press X, so adding a later e.X gives
    ''' the new left edge; for a base-line press it is the pressed X, compared on release.
    ''' </summary>
    Private m_MouseDownedPosition As Integer
    Private m_Maxim As Integer
    Private m_Value As Integer
    ''' <summary>
    ''' Seeking is raised only when the dragged value differs from this; the Value setter resets it.
    ''' </summary>
    Private m_LastValue As Integer
    Public Event ValueChanged(ByVal sender As Object)
    Public Event Seeking(ByVal sender As Object, ByVal NewValue As Integer)
    Public Event Seeked(ByVal sender As Object, ByVal NewValue As Integer)

#Region "Range機能"
    Private m_RangeSelectType As Short = 0 '0=範囲指定OFF 1=範囲指定1点目設定 2=範囲指定解除
    ''' <summary>
    ''' -1 marks an unset end; DrawRange only clears the panel when both ends are negative.
    ''' </summary>
    Private m_RangeStart As Integer = -1
    Private m_RangeEnd As Integer = -1
#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property IsSeeking() As Boolean
        Get
            Return m_MouseDowned
        End Get
    End Property

    ''' <summary>
    ''' Assigning True has no effect; only False clears the range.
    ''' </summary>
    Public Property RangeSelected() As Boolean
        Get
            Return m_RangeSelectType = 2
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                ClearRange()
            End If
        End Set
    End Property

    Public Property RangeStartValue() As Integer
        Get
            Return m_RangeStart
        End Get
        Set(ByVal value As Integer)
            m_RangeStart = value
        End Set
    End Property

    Public Property RangeEndValue() As Integer
        Get
            Return m_RangeEnd
        End Get
        Set(ByVal value As Integer)
            m_RangeEnd = value
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Maximum = m_Maxim
        End Get
        Set(ByVal value As Integer)
            ' The reset happens before m_Maxim changes, so the setter's range check still uses the
            ' old maximum.
            If value < Me.Value Then
                Me.Value = 0
            End If
            m_Maxim = value
            ' A zero maximum hides the thumb and skips SetPosition, which divides by m_Maxim.
            If m_Maxim = 0 Then
                btnSeekButton.Hide()
            Else
                btnSeekButton.Show()
                SetPosition()
            End If
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Value = m_Value
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range values are ignored without an event. Example: Maximum 100, width 211,
            ' thumb 10: 50 places the thumb at (200/100)*50 = 100.
            If value >= 0 And value <= m_Maxim Then
                m_Value = value
                m_LastValue = value
                If m_Maxim > 0 Then
                    SetPosition()
                End If
                RaiseEvent ValueChanged(Me)
                ' The panel position of the value becomes DrawRange's pending end while only a
                ' start is marked.
                DrawRange(pnlBaseLine.CreateGraphics(), GetPnlBasePosition(value))
            End If
        End Set
    End Property

    Private Sub btnSeekButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnSeekButton.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Example: thumb Left 40, pressed at e.X 5 gives 35. Because the thumb stays put
            ' during the drag, e.X stays relative to its old place, so X = 35 + e.X.
            m_MouseDownedPosition = -e.X + btnSeekButton.Left
            lblSeeking.Location = btnSeekButton.Location
            lblSeeking.Size = btnSeekButton.Size
            m_MouseDowned = True
            lblSeeking.Show()
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            MouseRightButtonClick(Me.Value)
        End If
    End Sub

    Private Sub btnSeekButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnSeekButton.MouseMove
        If m_MouseDowned Then
            Dim X As Integer = e.X + m_MouseDownedPosition

            If X < 0 Then X = 0
            ' The right bound is the same track span (width minus thumb minus 1) that SetPosition
            ' and GetValue use.
            If X > Me.Width - btnSeekButton.Width - 1 Then X = Me.Width - btnSeekButton.Width - 1

            lblSeeking.Left = X
            Dim NewValue As Integer = GetValue(X)
            If NewValue <> m_LastValue Then
                RaiseEvent Seeking(Me, NewValue)
                m_LastValue = NewValue
            End If

        End If
    End Sub

    Private Sub btnSeekButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnSeekButton.MouseUp
        If m_MouseDowned Then
            ' This replays the release coordinates so the label reaches the final point before the
            ' thumb is moved onto it.
            btnSeekButton_MouseMove(sender, e)
            btnSeekButton.Location = lblSeeking.Location
            m_MouseDowned = False
            lblSeeking.Hide()
            RaiseEvent Seeked(Me, GetValue(btnSeekButton.Left))
            RaiseEvent ValueChanged(Me)
        End If
    End Sub

    Private Sub SetPosition()
        ' The Single result is converted to Integer with rounding; callers check that m_Maxim is
        ' non-zero.
        btnSeekButton.Left = (CSng(Me.Width - btnSeekButton.Width - 1) / m_Maxim) * m_Value
    End Sub

    Private Function GetValue(ByVal X As Integer) As Integer
        If X < 0 Then X = 0
        If X > Me.Width - btnSeekButton.Width - 1 Then X = Me.Width - btnSeekButton.Width - 1

        ' Example: X 100, span 200, Maximum 100 gives 50.
        Return (CSng(X) / (Me.Width - btnSeekButton.Width - 1)) * m_Maxim
    End Function

    Private Function GetPnlBasePosition(ByVal Value As Integer) As Integer
        Try
            ' Five pixels are kept off the panel width. When the Single result cannot convert to
            ' Integer, as when m_Maxim is 0, the catch returns 0.
            Return (CSng(pnlBaseLine.Width - 4 - 1) / m_Maxim) * Value
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Sub pnlBaseLine_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlBaseLine.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If m_MouseDowned Then Exit Sub
            m_MouseDownedPosition = e.X
        Else
            ' Any non-left button marks a range point at the value under the pointer.
            MouseRightButtonClick(GetValue(e.X))
        End If
    End Sub

    Private Sub pnlBaseLine_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlBaseLine.MouseUp
        If m_MouseDowned Then Exit Sub

        ' A press and release counts as a click only when the release is within 2 pixels of the
        ' press (e.g. a press at 50 seeks on a release at 49 to 51). The panel's Left is added to
        ' convert to control coordinates for GetValue.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            'シーク
            If m_MouseDownedPosition + 2 > e.X And m_MouseDownedPosition - 2 < e.X Then
                RaiseEvent Seeked(Me, GetValue(e.X + pnlBaseLine.Left))
            End If
        End If
    End Sub

    Private Sub OriginalSeeker_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Try
            If m_Maxim > 0 Then
                Me.SetPosition()
            End If
        Catch ex As Exception
            '処理なし
        End Try
    End Sub

    Private Sub MouseRightButtonClick(ByVal Value As Integer)
        ' No range can be marked while there is nothing to seek.
        If Maximum <= 0 Then
            Exit Sub
        End If

        Select Case m_RangeSelectType
            Case 0 '範囲設定1点目
                m_RangeStart = Value
            Case 1 '範囲設定2点目
                ' Ends are stored in order, so a second point before the start becomes the new
                ' start.
                If Value < m_RangeStart Then
                    m_RangeEnd = m_RangeStart
                    m_RangeStart = Value
                Else
                    m_RangeEnd = Value
                End If
            Case 2 '範囲指定解除
                ClearRange()
                ' Set to -1 so the increment below brings the cycle back to 0.
                m_RangeSelectType = -1
        End Select

        m_RangeSelectType += 1
        Console.WriteLine(m_RangeSelectType)

        ' After the first point, this draws from the start to the clicked position.
        DrawRange(pnlBaseLine.CreateGraphics, GetPnlBasePosition(Value))
    End Sub

    Private Sub ClearRange()
        m_RangeSelectType = 0
        m_RangeStart = -1
        m_RangeEnd = -1
        DrawRange(pnlBaseLine.CreateGraphics, -1)
    End Sub

    Private Sub DrawRange(ByVal g As Drawing.Graphics, Optional ByVal CX As Integer = -1)
        'setting
        Dim EndX As Integer = m_RangeEnd
        ' An unset start maps to a negative position, so no fill is drawn.
        Dim StartX As Integer = GetPnlBasePosition(m_RangeStart)

        If m_RangeEnd < 0 Then
            ' With no end stored, CX is the pending end; -1 leaves only the start, which draws
            ' nothing.
            EndX = CX
        Else
            EndX = GetPnlBasePosition(EndX)
        End If

        If EndX < StartX Then
            Dim SwapX As Integer = StartX
            StartX = EndX
            EndX = SwapX
        End If
        'end

        If m_RangeStart < 0 And m_RangeEnd < 0 Then
            g.Clear(Me.BackColor)
        Else
            ' A fill happens only when both ends are non-negative. Otherwise the panel is left as
            ' it was.
            If EndX >= 0 And StartX >= 0 Then
                g.Clear(Me.BackColor)
                Using Brush As New SolidBrush(Me.ForeColor)
                    g.FillRectangle(Brush, New Rectangle(StartX, 0, EndX - StartX, pnlBaseLine.Height))
                End Using
            End If
        End If
        g.Dispose()
        g = Nothing
    End Sub

    Private Sub pnlBaseLine_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlBaseLine.Paint
        ' DrawRange disposes what it is given, so it draws on a Graphics of its own and not on
        ' e.Graphics, which belongs to the panel's painting.
        DrawRange(pnlBaseLine.CreateGraphics(), -1)
    End Sub

End Class
