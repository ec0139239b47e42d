' Dialog for editing the file-name format. The constructor localizes its captions and loads the
' saved format from the INI file, falling back to a built-in pattern. OK saves the text and also
' returns it through Tag, while Cancel only closes.
Option Strict Off
Option Explicit On

Public Class CreateFileNameDlg

    Public Sub New()
        MyBase.New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' The font is changed only when a font name is configured, and the size is then converted
        ' with CInt, so it must be numeric.
        If LangReaderRead("Design.FontName") <> "" Then
            Me.Font = New Font(LangReaderRead("Design.FontName"), CInt(LangReaderRead("Design.FontSize")), GraphicsUnit.Point)
        End If

        Me.Text = LangReaderRead("CreateFileNameDlg.WindowTitle")
        lblFormat.Text = LangReaderRead("CreateFileNameDlg.lblFormat")
        Button1.Text = LangReaderRead("OKButton")
        Button2.Text = LangReaderRead("CancelButton")
        TextBox2.Text = LangReaderRead("Desc.CreateFileName")
        TextBox1.Text = IniManager.ReadString("DATA", "FileNameFormat", "$(%ARTIST%) - $$(%ALBUM%) - $$%TITLE%$")

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Tag = TextBox1.Text
        IniManager.Write("DATA", "FileNameFormat", TextBox1.Text)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel leaves both Tag and the INI value untouched.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
