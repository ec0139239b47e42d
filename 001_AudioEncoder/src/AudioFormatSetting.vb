''' <summary>
''' The output format chooser on the side window's Format tab and in Options. Its string is
''' "format name [quality]", as AudioConverterCore.AudioConvert reads it. The default format
''' string and each format's last quality are kept in the ini (section AudioFormatSetting).
''' </summary>
Public Class AudioFormatSetting
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised from the quality box's change handler except while Loading is set, and also when a
    ''' format with no qualities is picked, because that path calls the handler directly.
    ''' </summary>
    Public Event OnChange()
    ''' <summary>
    ''' Raised once from OnLoad with the height the control needs: cbQuality.Bottom is 68 + 21 = 89,
    ''' plus 8 gives 97.
    ''' </summary>
    Public Event OnSizeChange(ByVal NewHeight As Integer)

    Private WithEvents cbFormat As New ComboBox
    Private WithEvents cbQuality As New ComboBox
    Private lblFormat As New Label
    Private lblQuality As New Label
    ''' <summary>
    ''' SetFormatString sets this so that selecting a format and quality from code does not raise
    ''' OnChange.
    ''' </summary>
    Private Loading As Boolean = False

    Public Sub New()
        MyBase.New()
        lblFormat.SetBounds(4, 4, 180, 16)
        cbFormat.SetBounds(4, 22, 180, 21)
        lblQuality.SetBounds(4, 50, 180, 16)
        cbQuality.SetBounds(4, 68, 180, 21)
        cbFormat.DropDownStyle = ComboBoxStyle.DropDownList
        cbQuality.DropDownStyle = ComboBoxStyle.DropDownList
        cbFormat.Items.AddRange(New String() {cstPCMWaveName, cstMpegAudioLayer3NameLAME, cstMpegAudioLayer3NameGOGO, _
            cstOggVorbisName, cstFLACName, cstMonkeysAudioName, cstTwinVQName, cstWindowsMediaAudioName})
        Me.Controls.AddRange(New Control() {lblFormat, cbFormat, lblQuality, cbQuality})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        lblFormat.Text = LangReaderRead("AudioFormatSetting.Format")
        lblQuality.Text = LangReaderRead("AudioFormatSetting.Quality")
        ' The ini default is applied only when nothing is selected yet, so a string set through
        ' SetFormatString before the control loads is kept.
        If cbFormat.SelectedIndex < 0 Then SetFormatString(ReadSettingForDefault())
        RaiseEvent OnSizeChange(cbQuality.Bottom + 8)
    End Sub

    ''' <summary>The qualities each format offers, in the forms SetEncodeQuality reads.</summary>
    Private Function QualityList(ByVal FormatName As String) As String()
        Select Case FormatName
            Case cstPCMWaveName
                Return New String() {"16bit", "8bit"}
            Case cstMpegAudioLayer3NameLAME
                Return New String() {"CBR:64", "CBR:96", "CBR:128", "CBR:160", "CBR:192", "CBR:256", "CBR:320", _
                    "VBR:96-256", "VBR:128-320", "ABR:96-128-192", "ABR:128-192-256"}
            Case cstOggVorbisName
                Dim q As String = LangReaderRead("AudioFormatSetting.OggQuality")
                Return New String() {q & ":2", q & ":3", q & ":4", q & ":5", q & ":6", q & ":7", q & ":8", q & ":9", q & ":10", _
                    "CBR:96", "CBR:128", "CBR:192", "ABR:96-128-192"}
            Case cstFLACName
                Return New String() {"Level 0", "Level 1", "Level 2", "Level 3", "Level 4", "Level 5", "Level 6", "Level 7", "Level 8"}
            Case cstMonkeysAudioName
                Return New String() {LangReaderRead("AudioFormatSetting.ApeLevel:1"), LangReaderRead("AudioFormatSetting.ApeLevel:2"), _
                    LangReaderRead("AudioFormatSetting.ApeLevel:3"), LangReaderRead("AudioFormatSetting.ApeLevel:4")}
            Case cstTwinVQName
                Return New String() {"40kbps", "48kbps"}
            Case cstWindowsMediaAudioName
                Dim v1 As String = LangReaderRead("AudioFormatSetting.WMA1VBR")
                Return New String() {"CBR:64", "CBR:96", "CBR:128", "CBR:160", "CBR:192", "2-Pass CBR:64", "2-Pass CBR:128", _
                    v1 & ":50", v1 & ":75", v1 & ":90", "VBR:50", "VBR:75", "VBR:90", _
                    LangReaderRead("AudioFormatSetting.WMA2VBR") & ":128-192", LangReaderRead("AudioFormatSetting.WMALL")}
        End Select
        ' Any name matched by no Case gets an empty list, which leaves the quality box empty and
        ' disabled.
        Return New String() {}
    End Function

    Public Function GetFormatString() As String
        ' For a format "X" with quality "CBR:128" this gives "X [CBR:128]". With an empty quality
        ' list it gives "X []".
        Return cbFormat.Text & " [" & cbQuality.Text & "]"
    End Function

    Public Sub SetFormatString(ByVal s As String)
        Loading = True
        cbFormat.SelectedItem = Mid(s, 1, InStr(s, " [") - 1)
        ' An unknown format name falls back to the first entry in the list.
        If cbFormat.SelectedIndex < 0 Then cbFormat.SelectedIndex = 0
        ' The quality is everything after the first "[" with the closing "]" trimmed, so "X
        ' [VBR:96-256]" gives "VBR:96-256".
        Dim Qty As String = Mid(s, InStr(s, "[") + 1).TrimEnd("]"c)
        ' A quality that the format does not offer leaves the one the format handler chose, which
        ' is the saved quality or the first entry.
        If cbQuality.Items.Contains(Qty) Then cbQuality.SelectedItem = Qty
        Loading = False
    End Sub

    Public Function ReadSettingForDefault() As String
        Return IniManager.ReadString("AudioFormatSetting", "Default", cstPCMWaveName & " [16bit]")
    End Function

    Public Sub SaveSettingForDefault()
        IniManager.Write("AudioFormatSetting", "Default", GetFormatString())
    End Sub

    Public Sub SaveDefaultQuality()
        ' The key is the format name, so each format keeps its own last quality, which
        ' cbFormat_SelectedIndexChanged reads back.
        IniManager.Write("AudioFormatSetting", cbFormat.Text, cbQuality.Text)
    End Sub

    Private Sub cbFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFormat.SelectedIndexChanged
        cbQuality.Items.Clear()
        cbQuality.Items.AddRange(QualityList(cbFormat.Text))
        cbQuality.Enabled = cbQuality.Items.Count > 0
        If cbQuality.Items.Count = 0 Then
            ' With no items, no quality selection change will happen, so the handler is called
            ' here so that OnChange is still raised.
            cbQuality_SelectedIndexChanged(sender, e)
            Exit Sub
        End If
        ' A missing or unlisted saved quality leaves no selection, and the next line then picks
        ' the first entry.
        cbQuality.SelectedItem = IniManager.ReadString("AudioFormatSetting", cbFormat.Text, "")
        If cbQuality.SelectedIndex < 0 Then cbQuality.SelectedIndex = 0
    End Sub

    Private Sub cbQuality_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbQuality.SelectedIndexChanged
        If Not Loading Then RaiseEvent OnChange()
    End Sub
End Class
