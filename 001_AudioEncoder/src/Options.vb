' Options dialog that loads the program's settings from the "DATA" section of the INI file into
' its controls and writes them back when the dialog closes. The constructor applies the localized
' font and captions, fills the tab titles and the two localized combo boxes, and only then calls
' IniLoad. The Closing handler first has AudioFormatSetting1 save its defaults, then writes every
' control back under the same keys IniLoad reads. Last, it asks the owning frmMain to reload, so
' the dialog must be shown with a frmMain as Owner.
Imports elveVan

Public Class Options

    Public Sub New()
        MyBase.New()

        'このメソッド コールは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' The font is replaced only when a font name is configured. The size string is converted
        ' with CInt, so it is rounded to a whole point size.
        If LangReaderRead("Design.FontName") <> "" Then

            Me.Font = New Font(LangReaderRead("Design.FontName"), CInt(LangReaderRead("Design.FontSize")), GraphicsUnit.Point)

        End If

        SetLangText(Me)

        Dim Count As Integer
        Dim SCount As Integer = 0
        ' Tab captions come from numbered keys, but one key is skipped. Tabs 0 to 5 use
        ' "Options.Tabs:1" to ":6". After tab 5, SCount becomes 1, so tab 6 uses ":8", tab 7 uses
        ' ":9", and so on.
        For Count = 0 To TabCtrl.TabPages.Count() - 1

            TabCtrl.TabPages.Item(Count).Text = LangReaderRead("Options.Tabs:" & CType(Count + 1 + SCount, String))

            ' The check runs after the caption is set, so tab 5 itself still gets key ":6" and
            ' only the later tabs shift.
            If Count = 5 Then SCount = 1

        Next

        ' Keys are 1-based but items are appended in order. Key ":1" becomes index 0, which is the
        ' value stored under "Action".
        For Count = 1 To 5
            cbCompAct.Items.Add(LangReaderRead("Options.CompAct:" & CType(Count, String)))
        Next
        For Count = 1 To 3
            cbWriteMode.Items.Add(LangReaderRead("Options.WriteMode:" & CType(Count, String)))
        Next

        ' This must come after the combo boxes are filled. Setting SelectedIndex on an empty
        ' ComboBox throws ArgumentOutOfRangeException.
        IniLoad()
    End Sub

    Private Sub AudioFormatSetting1_OnChange() Handles AudioFormatSetting1.OnChange

        ' Default quality is saved on every change, not only when the dialog closes.
        AudioFormatSetting1.SaveDefaultQuality()

    End Sub

    Private Sub IniLoad()

        cbCompAct.SelectedIndex = IniManager.ReadInteger("DATA", "Action", 0)
        txtAppPath.Text = IniManager.ReadString("DATA", "RunAppPath", "")
        chkDelItem.Checked = IniManager.ReadBoolean("DATA", "FinishedDeleteItem", False)
        chkDelFile.Checked = IniManager.ReadBoolean("DATA", "FinishedDeleteFile", False)
        chkDelForce.Checked = IniManager.ReadBoolean("DATA", "ForceDelete", False)

        ' Colours are stored as ARGB integers. They are written with ToArgb on close and restored
        ' here with FromArgb.
        picListBG.BackColor = Color.FromArgb(IniManager.ReadInteger("DATA", "ListBgColor", Color.White.ToArgb()))
        picListFore.BackColor = Color.FromArgb(IniManager.ReadInteger("DATA", "ListForeColor", Color.Black.ToArgb()))
        picSideBG.BackColor = Color.FromArgb(IniManager.ReadInteger("DATA", "SideBgColor", &HFF93C9FF))
        picSideFore.BackColor = Color.FromArgb(IniManager.ReadInteger("DATA", "SideForeColor", Color.Black.ToArgb()))

        txtDefOutFolder.Text = IniManager.ReadString("DATA", "DefaultOutputFolder", "")
        chkNormalize.Checked = IniManager.ReadBoolean("DATA", "DefaultNormalize", False)
        nupNormalize.Value = IniManager.ReadInteger("DATA", "DefaultNormalizePer", 100)
        ' Calls the click handler directly so that nupNormalize.Enabled matches the loaded
        ' checkbox state. The handler ignores its arguments, so Nothing is acceptable.
        chkNormalize_Click(Nothing, Nothing)
        chkFocusSelect.Checked = IniManager.ReadBoolean("DATA", "FocusSelect", True)
        cbWriteMode.SelectedIndex = IniManager.ReadInteger("DATA", "WriteMode", 1)
        chkSkipEncodedItem.Checked = IniManager.ReadBoolean("DATA", "SkipEncodedItem", False)

        cbNCan.SelectedItem = IniManager.ReadString("DATA", "TwinVQ_N_CAN", "32")
        nupFrames.Value = IniManager.ReadInteger("DATA", "CDReadFrames", 26)
        ' JitterOn is stored as an integer rather than a boolean. Only the value 1 checks the box;
        ' 0 or any other number leaves it unchecked.
        chkJitter.Checked = IniManager.ReadInteger("DATA", "JitterOn", 1) = 1
        cbMidiSamplingRate.SelectedItem = IniManager.ReadString("DATA", "MidiSamplingRate", "44100")
        cbMidiBitDepth.SelectedItem = IniManager.ReadString("DATA", "MidiBitDepth", "16")
        ' The INI holds a channel count, while the combo box is zero-based. The default of 2
        ' channels selects index 1; the Closing handler adds 1 back.
        cbMidiChannels.SelectedIndex = IniManager.ReadInteger("DATA", "MidiChannels", 2) - 1
        nupAlignment.Text = CStr(IniManager.ReadInteger("DATA", "MidiAlignment", 8))
        nupMidiStartWait.Value = IniManager.ReadInteger("DATA", "MidiStartWait", 500)
        nupMidiEndWait.Value = IniManager.ReadInteger("DATA", "MidiEndWait", 500)

        chkLameCopyright.Checked = IniManager.ReadBoolean("DATA", "LameCopyright", False)
        chkLameCRC.Checked = IniManager.ReadBoolean("DATA", "LameCRC", False)
        chkLameOriginal.Checked = IniManager.ReadBoolean("DATA", "LameOriginal", False)
        chkLamePrivate.Checked = IniManager.ReadBoolean("DATA", "LamePrivate", False)
        chkLameISO.Checked = IniManager.ReadBoolean("DATA", "LameISO", False)
        cbLameStereo.SelectedIndex = IniManager.ReadInteger("DATA", "LameStereo", 1)
        cbLameQuality.SelectedIndex = IniManager.ReadInteger("DATA", "LameQuality", 2)
        cbLameVbrQuality.SelectedIndex = IniManager.ReadInteger("DATA", "LameVBRQuality", 4)
    End Sub

    ''' <summary>
    ''' The order matters here. The settings are written before IniDataLoad runs, so the main form
    ''' reads the new values. If Owner is not a frmMain, the cast on the last line fails.
    ''' </summary>
    Private Sub Options_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        AudioFormatSetting1.SaveSettingForDefault()

        IniManager.Write("DATA", "Action", cbCompAct.SelectedIndex)
        IniManager.Write("DATA", "RunAppPath", txtAppPath.Text)
        IniManager.Write("DATA", "FinishedDeleteItem", chkDelItem.Checked)
        IniManager.Write("DATA", "FinishedDeleteFile", chkDelFile.Checked)
        IniManager.Write("DATA", "ForceDelete", chkDelForce.Checked)

        IniManager.Write("DATA", "ListBgColor", picListBG.BackColor.ToArgb())
        IniManager.Write("DATA", "ListForeColor", picListFore.BackColor.ToArgb())
        IniManager.Write("DATA", "SideBgColor", picSideBG.BackColor.ToArgb())
        IniManager.Write("DATA", "SideForeColor", picSideFore.BackColor.ToArgb())

        IniManager.Write("DATA", "DefaultOutputFolder", txtDefOutFolder.Text)
        IniManager.Write("DATA", "DefaultNormalize", chkNormalize.Checked)
        IniManager.Write("DATA", "DefaultNormalizePer", CInt(nupNormalize.Value))
        IniManager.Write("DATA", "FocusSelect", chkFocusSelect.Checked)
        IniManager.Write("DATA", "WriteMode", cbWriteMode.SelectedIndex)
        IniManager.Write("DATA", "SkipEncodedItem", chkSkipEncodedItem.Checked)

        IniManager.Write("DATA", "TwinVQ_N_CAN", cbNCan.SelectedItem)
        IniManager.Write("DATA", "CDReadFrames", CInt(nupFrames.Value))
        ' Writes 1 or 0 to keep the integer format that IniLoad expects.
        If chkJitter.Checked Then
            IniManager.Write("DATA", "JitterOn", 1)
        Else
            IniManager.Write("DATA", "JitterOn", 0)
        End If
        IniManager.Write("DATA", "MidiSamplingRate", cbMidiSamplingRate.SelectedItem)
        IniManager.Write("DATA", "MidiBitDepth", cbMidiBitDepth.SelectedItem)
        IniManager.Write("DATA", "MidiChannels", cbMidiChannels.SelectedIndex + 1)
        IniManager.Write("DATA", "MidiAlignment", nupAlignment.Text)
        IniManager.Write("DATA", "MidiStartWait", nupMidiStartWait.Text)
        IniManager.Write("DATA", "MidiEndWait", nupMidiEndWait.Text)

        IniManager.Write("DATA", "LameCopyright", chkLameCopyright.Checked)
        IniManager.Write("DATA", "LameCRC", chkLameCRC.Checked)
        IniManager.Write("DATA", "LameOriginal", chkLameOriginal.Checked)
        IniManager.Write("DATA", "LamePrivate", chkLamePrivate.Checked)
        IniManager.Write("DATA", "LameISO", chkLameISO.Checked)
        IniManager.Write("DATA", "LameStereo", cbLameStereo.SelectedIndex)
        IniManager.Write("DATA", "LameQuality", cbLameQuality.SelectedIndex)
        IniManager.Write("DATA", "LameVBRQuality", cbLameVbrQuality.SelectedIndex)

        ' The main form reloads everything from the INI file instead of receiving values directly.
        CType(Owner, frmMain).IniDataLoad()

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()

    End Sub

    Private Sub btnBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse2.Click
        ' Only .exe files are offered. The path stays in the text box until the dialog closes and
        ' the Closing handler saves it.
        Dim OpenFileDialog As New OpenFileDialog
        OpenFileDialog.Filter = "Application (*.exe)|*.exe"

        If OpenFileDialog.ShowDialog() = DialogResult.OK Then
            txtAppPath.Text = OpenFileDialog.FileName
        End If

    End Sub

    ''' <summary>
    ''' One handler serves all four colour swatches. The clicked PictureBox's BackColor is both the
    ''' dialog's starting colour and where the choice is kept until closing. If the dialog is
    ''' cancelled, the colour stays unchanged.
    ''' </summary>
    Private Sub PicColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picListBG.Click, picListFore.Click, picSideBG.Click, picSideFore.Click
        Dim ColorDlg As New ColorDialog

        With ColorDlg
            .FullOpen = True
            .AnyColor = True
            .Color = CType(sender, PictureBox).BackColor

            If .ShowDialog = DialogResult.OK Then
                CType(sender, PictureBox).BackColor = .Color
            End If
        End With

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim DirDlg As New DirectoryDialog

        ' The chosen folder goes into the text box only on OK and is persisted on close.
        If DirDlg.ShowDialog(Me) = DialogResult.OK Then
            txtDefOutFolder.Text = DirDlg.Selected
        End If

    End Sub

    ''' <summary>
    ''' Besides the user's clicks, IniLoad also calls this handler after loading the checkbox state.
    ''' </summary>
    Private Sub chkNormalize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNormalize.Click

        nupNormalize.Enabled = chkNormalize.Checked

    End Sub

    ''' <summary>
    ''' Not joined to TextChanged: under Mono, reading Value while digits are typed re-validates the
    ''' box and scrambles the typing.
    ''' </summary>
    Private Sub NumericUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nupMidiStartWait.ValueChanged, nupNormalize.ValueChanged, nupMidiEndWait.ValueChanged, _
                                            nupAlignment.ValueChanged, nupFrames.ValueChanged
        ' This clamps only the upper bound. For example, with Maximum 1000 and Value 1200, the
        ' value is reset to 1000, which raises ValueChanged once more with no further change.
        Dim nup As NumericUpDown = CType(sender, NumericUpDown)

        If nup.Value > nup.Maximum Then
            nup.Value = nup.Maximum
        End If
    End Sub
End Class
