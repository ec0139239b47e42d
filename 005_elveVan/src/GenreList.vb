''' <summary>
''' Builds the table of genre names for genre numbers 0 to 255, so any one-byte genre code can be
''' used directly as an index. Names for 0 to 147 come from the array literal, 148 to 247 are blank
''' and 248 to 255 are set one by one.
''' </summary>
Public Module GenreList
  ''' <summary>
  ''' Each call builds a new array, so a caller may change the one it gets without affecting later
  ''' calls.
  ''' </summary>
  Public Function GetGenreArray() As String()
    ' The literal holds 148 names in genre order, "Blues" at 0 through "Synthpop" at 147.
    Dim Genres As String() = New String() _
    {"Blues", "Classicrock", "Country", "Dance", "Disco", "Funk", _
    "Grunge", "Hip-hop", "Jazz", "Metal", "Newage", "Oldies", _
    "Other", "Pop", "R&b", "Rap", "Reggae", "Rock", "Techno", _
    "Industrial", "Alternative", "Ska", "Deathmetal", "Pranks", _
    "Soundtrack", "Euro-techno", "Ambient", "Trip-hop", "Vocal", _
    "Jazz+funk", "Fusion", "Trance", "Classical", "Instrumental", _
    "Acid", "House", "Game", "Soundclip", "Gospel", "Noise", _
    "Alt.rock", "Bass", "Soul", "Punk", "Space", "Meditative", _
    "Instrumentalpop", "Instrumentalrock", "Ethnic", "Gothic", _
    "Darkwave", "Techno-industrial", "Electronic", "Pop-folk", _
    "Eurodance", "Dream", "Southernrock", "Comedy", "Cult", _
    "Gangsta", "Top40", "Christianrap", "Pop/funk", "Jungle", _
    "Nativeamerican", "Cabaret", "Newwave", "Psychadelic", "Rave", _
    "Showtunes", "Trailer", "Lo-fi", "Tribal", "Acidpunk", "Acidjazz", _
    "Polka", "Retro", "Musical", "Rock&roll", "Hardrock", "Folk", _
    "Folk/rock", "Nationalfolk", "Swing", "Fusion", "Bebob", "Latin", _
    "Revival", "Celtic", "Bluegrass", "Avantgarde", "Gothicrock", _
    "Progressiverock", "Psychedelicrock", "Symphonicrock", "Slowrock", _
    "Bigrand", "Chorus", "Easylistening", "Acoustic", "Humour", _
    "Speech", "Chanson", "Opera", "Chambermusic", "Sonata", "Symphony", _
    "Bootybass", "Primus", "Porngroove", "Satire", "Slowjam", "Club", _
    "Tango", "Samba", "Folklore", "Ballad", "Power ballad", _
    "Rhytmic soul ", "Freestyle ", "Duet", "Punk rock", _
    "Drum solo", "Acapella", "Euro-house", "Dance hall", "Goa", _
    "Drum & bass", "Club-house", "Hardcore", "Terror", "Indie", _
    "Britpop", "Negerpunk", "Polsk punk", "Beat", _
    "Christian gangsta rap", "Heavy metal", "Black metal", _
    "Crossover", "Contemporary christian", "Christian rock", _
    "Merengue", "Salsa", "Trash metal", "Anime", "Jpop", "Synthpop"}
    ' Grows the array to 256 entries (0-255) while keeping the names above. Each position is the
    ' genre number, so the order must not change.
    ReDim Preserve Genres(255)
    ' Unused numbers stay as empty strings rather than Nothing.
    For Count As Integer = 148 To 247
      ' The loop starts just past the literal's last index, 147, and stops below 248, where the
      ' named entries resume.
      Genres(Count) = ""
    Next
    Genres(248) = "Heavy rock(J)"
    Genres(249) = "Doom rock(J)"
    Genres(250) = "J-pop(J)"
    Genres(251) = "Seiyu(J)"
    Genres(252) = "Tecno ambient(J)"
    Genres(253) = "Moemoe(J)"
    Genres(254) = "Tokusatsu"
    Genres(255) = "Anime(J)"
    ' The returned array has 256 entries, none of them Nothing.
    Return Genres
  End Function
End Module
