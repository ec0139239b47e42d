' Dialog that shows a tag grid filled from the main list's rows. The constructor localizes the
' column headers. It then copies each row's title, artist, album, genre, comment, year and track
' sub-items into new items, using frmMain's column indexes, and adds them all to lvBase. The
' passed collection is also kept in ListItems.
Option Strict Off
Option Explicit On

Public Class InputTag

    Public Sub New(ByRef Lc As ListView.ListViewItemCollection)
        MyBase.New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        If LangReaderRead("Design.FontName") <> "" Then
            Me.Font = New Font(LangReaderRead("Design.FontName"), CInt(LangReaderRead("Design.FontSize")), GraphicsUnit.Point)
        End If

        Me.Text = LangReaderRead("InputTag.WindowTitle")
        ListItems = Lc

        chAlbum.Text = LangReaderRead("frmMain.lvwList.Album")
        chArtist.Text = LangReaderRead("frmMain.lvwList.Artist")
        chComments.Text = LangReaderRead("frmMain.lvwList.Comment")
        chGenre.Text = LangReaderRead("frmMain.lvwList.Genre")
        chTitle.Text = LangReaderRead("frmMain.lvwList.Title")
        chTrack.Text = LangReaderRead("frmMain.lvwList.Track")
        chYear.Text = LangReaderRead("frmMain.lvwList.Year")

        ' The upper bound Lc.Count - 1 gives a zero-length array for an empty collection, so the
        ' grid simply stays empty.
        Dim Iv(Lc.Count - 1) As ListViewItem
        Dim i As Integer
        Dim TmpItem As ListViewItem

        For i = 0 To Iv.Length - 1
            ' Each new item takes the title as its own text, then the other fields as sub-items in
            ' the order added below.
            TmpItem = New ListViewItem(Lc(i).SubItems(frmMain.ListSubItem_Title).Text)
            TmpItem.SubItems.Add(Lc(i).SubItems(frmMain.ListSubItem_Artist).Text)
            TmpItem.SubItems.Add(Lc(i).SubItems(frmMain.ListSubItem_Album).Text)
            TmpItem.SubItems.Add(Lc(i).SubItems(frmMain.ListSubItem_Genre).Text)
            TmpItem.SubItems.Add(Lc(i).SubItems(frmMain.ListSubItem_Comment).Text)
            TmpItem.SubItems.Add(Lc(i).SubItems(frmMain.ListSubItem_Year).Text)
            TmpItem.SubItems.Add(Lc(i).SubItems(frmMain.ListSubItem_TrackNum).Text)
            Iv(i) = TmpItem
        Next

        ' AddRange inserts all rows in a single call.
        lvBase.Items.AddRange(Iv)

    End Sub

    Dim ListItems As ListView.ListViewItemCollection
End Class
