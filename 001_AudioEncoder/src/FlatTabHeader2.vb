' Tab header built on the standard tab pages. The Buttons property turns a string array into one
' page per label and back again. Changing the selected page raises TabSelectChange with its index.
' The colour properties have the same shape as in FlatTabHeader but only store their values, and
' the DrawItem handler draws nothing, so painting is left to the base control.
Imports System.Drawing.Drawing2D
Public Class FlatTabHeader2

    Public bgColor As System.Drawing.Color = BackColor
    Public FntColor As System.Drawing.Color = Color.Black
    Public SelbgColor As System.Drawing.Color = Color.White
    Public SelFntColor As System.Drawing.Color = Color.Black

    Sub New()
        MyBase.New()

        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()


    End Sub

    'It seems that this form cannot change Tab Background ( and font) color when the tab is selected
    'So owner drawing is needed but not be easy.
    'But I give up to solve this problem and continue....


    Private Sub FlatTabHeader2_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem


    End Sub

    Public Event TabSelectChange(ByVal index As Short)

    Private Sub FlatTabHeader2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged
        ' SelectedIndex is -1 when there are no pages, as after Buttons clears them, so no event
        ' is raised then.
        If Me.SelectedIndex >= 0 Then
            RaiseEvent TabSelectChange(Me.SelectedIndex)
        End If
    End Sub

    Public Property Buttons() As String()
        Get
            If Me.TabPages.Count = 0 Then Return Nothing
            Dim btnString As String
            For i = 1 To Me.TabPages.Count
                ' Page texts are joined with Chr(0) and split back into an array. With no pages
                ' the getter returns Nothing.
                btnString = btnString & Me.TabPages.Item(i - 1).Text & Chr(0)
            Next
            btnString = Mid(btnString, 1, Len(btnString) - 1)
            Return Split(btnString, Chr(0))
        End Get
        Set(ByVal value As String())
            ' Clearing first means the new array fully replaces the pages, in the same order.
            Me.TabPages.Clear()
            For i = 0 To value.GetUpperBound(0)
                Me.TabPages.Add(New TabPage(value(i)))
            Next
        End Set
    End Property

    ''' <summary>
    ''' The setters only store the colour, and nothing is repainted.
    ''' </summary>
    Public Property SelectTabFontColor() As Color
        Get
            Return SelFntColor
        End Get
        Set(ByVal value As Color)
            SelFntColor = value
        End Set
    End Property

    Public Property SelectTabBgColor() As Color
        Get
            Return SelbgColor
        End Get
        Set(ByVal value As Color)
            SelbgColor = value
        End Set
    End Property

    Public Property UnSelectTabFontColor() As Color
        Get
            Return FntColor
        End Get
        Set(ByVal value As Color)
            FntColor = value
        End Set
    End Property

    Public Property UnSelectTabBgColor() As Color
        Get
            Return bgColor
        End Get
        Set(ByVal value As Color)
            bgColor = value
        End Set
    End Property

End Class
