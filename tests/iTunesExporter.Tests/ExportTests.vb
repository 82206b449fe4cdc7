' Each test drives the window as a user would: fills its fields and check boxes, clicks Start
' and reads what was written under a temporary export folder.
Public Class ExportTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own random folder under the temp path, so sources, library files
    ''' and exports from different tests never share a directory.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly ExportFolder As String = Path.Combine(Root, "out")

    Public Sub New()
        ' Only the export folder is created; tests that need a folder which does not exist build a
        ' different path under Root.
        Directory.CreateDirectory(ExportFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes the source songs, the library files and everything exported
        ' in one step.
        Directory.Delete(Root, True)
    End Sub

    ' Makes a song file holding its own name and returns its file:/// URL.
    Private Function Source(Name As String) As String
        Dim FilePath As String = Path.Combine(Root, Name)
        ' The content is the file's own name, so reading a copy back shows which source it came
        ' from.
        File.WriteAllText(FilePath, Name)
        Return New Uri(FilePath).AbsoluteUri
    End Function

    Private Function XmlLibrary() As String
        ' Tracks 1 to 3 are the ones a default export should copy: track 4 is disabled, track 5
        ' has no Location, track 6 is not an MP3, and track 7 points at gone.mp3, which Source
        ' never creates. The Empty playlist has no items.
        Dim Plist =
            <plist version="1.0"><dict>
                <key>Tracks</key><dict>
                    <key>1</key><dict><key>Track ID</key><integer>1</integer><key>Name</key><string>Song One</string>
                        <key>Artist</key><string>Artist A</string><key>Album Artist</key><string>AC/DC</string>
                        <key>Album</key><string>Müller: Straße?</string><key>Disc Number</key><integer>2</integer>
                        <key>Disc Count</key><integer>2</integer><key>Track Number</key><integer>5</integer>
                        <key>Location</key><string><%= Source("one.mp3") %></string></dict>
                    <key>2</key><dict><key>Track ID</key><integer>2</integer><key>Name</key><string>Two</string>
                        <key>Artist</key><string>Guest</string><key>Album Artist</key><string></string>
                        <key>Album</key><string>Hits</string><key>Track Number</key><integer>3</integer>
                        <key>Compilation</key><true/><key>Location</key><string><%= Source("two.mp3") %></string></dict>
                    <key>3</key><dict><key>Track ID</key><integer>3</integer><key>Name</key><string>Three</string>
                        <key>Artist</key><string>Composer</string><key>Album</key><string>Film</string>
                        <key>Genre</key><string>Soundtrack</string><key>Track Number</key><integer>1</integer>
                        <key>Location</key><string><%= Source("three.mp3") %></string></dict>
                    <key>4</key><dict><key>Track ID</key><integer>4</integer><key>Name</key><string>Off</string>
                        <key>Artist</key><string>X</string><key>Album</key><string>Y</string><key>Disabled</key><true/>
                        <key>Location</key><string><%= Source("off.mp3") %></string></dict>
                    <key>5</key><dict><key>Track ID</key><integer>5</integer><key>Name</key><string>Nowhere</string></dict>
                    <key>6</key><dict><key>Track ID</key><integer>6</integer><key>Name</key><string>Other</string>
                        <key>Artist</key><string>X</string><key>Album</key><string>Y</string>
                        <key>Location</key><string><%= Source("other.m4a") %></string></dict>
                    <key>7</key><dict><key>Track ID</key><integer>7</integer><key>Name</key><string>Gone</string>
                        <key>Location</key><string><%= New Uri(Path.Combine(Root, "gone.mp3")).AbsoluteUri %></string></dict>
                </dict>
                <key>Playlists</key><array>
                    <dict><key>Name</key><string>Mix/Best</string><key>Playlist Items</key><array>
                        <dict><key>Track ID</key><integer>3</integer></dict>
                        <dict><key>Track ID</key><integer>4</integer></dict>
                        <dict><key>Track ID</key><integer>1</integer></dict>
                        <dict><key>Track ID</key><integer>7</integer></dict>
                    </array></dict>
                    <dict><key>Name</key><string>Empty</string></dict>
                </array>
            </dict></plist>
        Dim LibraryFile As String = Path.Combine(Root, "Library.xml")
        ' The declaration and DOCTYPE are written by hand because the XML literal's ToString
        ' output contains only the element tree.
        File.WriteAllText(LibraryFile, "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf &
            "<!DOCTYPE plist PUBLIC ""-//Apple//DTD PLIST 1.0//EN"" ""http://www.apple.com/DTDs/PropertyList-1.0.dtd"">" & vbLf &
            Plist.ToString())
        Return LibraryFile
    End Function

    ' Fills the window, clicks Start and closes the message box that ends the click.
    Private Sub Export(Library As String, Target As String, Optional IncludeDisabled As Boolean = False,
                       Optional OnlyMP3 As Boolean = True, Optional OneFolder As Boolean = False)
        ' The timer starts before PerformClick, so its Tick can run while the click is still in
        ' progress and close whatever it opened.
        Using Window As New frmMain, Closer As New Timer With {.Interval = 100}
            Window.Show()
            Window.Controls("textITunesXML").Text = Library
            Window.Controls("textExportFolder").Text = Target
            CType(Window.Controls("chkIncludeDisabled"), CheckBox).Checked = IncludeDisabled
            CType(Window.Controls("chkOnlyCopyMP3"), CheckBox).Checked = OnlyMP3
            CType(Window.Controls("chkExportPlaylistInOneFolder"), CheckBox).Checked = OneFolder
            AddHandler Closer.Tick, Sub()
                                        ' ToList copies OpenForms first, because closing a form
                                        ' changes that collection while it is being enumerated.
                                        For Each Other As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            If Other IsNot Window Then Other.Close()
                                        Next
                                    End Sub
            Closer.Start()
            CType(Window.Controls("btStart"), Button).PerformClick()
        End Using
    End Sub

    ' Every file under the export folder, relative, with / between folders.
    Private Function Written() As String()
        ' Cutting ExportFolder.Length + 1 characters removes the folder and its separator. Ordinal
        ' order sorts uppercase before lowercase, so "ACDC/..." comes before "All.m3u".
        Return Directory.GetFiles(ExportFolder, "*", SearchOption.AllDirectories).
            Select(Function(f) f.Substring(ExportFolder.Length + 1)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

    Private Function M3u(Name As String) As String()
        Return File.ReadAllLines(Path.Combine(ExportFolder, Name))
    End Function

    <Fact>
    Public Sub XmlLibraryIsCopiedIntoArtistAlbumFoldersWithPlaylists()
        ' The expected names show the folder and file rules. Album artist AC/DC becomes ACDC, and
        ' "Müller: Straße?" becomes "Mueller Strasse". Disc 2 of 2 and track 5 give "2-05". Two (a
        ' compilation with an empty album artist) and Three (a Soundtrack) go under their album
        ' only and keep the artist in the file name.
        Export(XmlLibrary(), ExportFolder)

        Assert.Equal({"ACDC/Mueller Strasse/2-05 - Song One.mp3", "All.m3u", "Film/01 - Composer - Three.mp3",
                      "Hits/03 - Guest - Two.mp3", "MixBest.m3u"}, Written())
        Assert.Equal("one.mp3", File.ReadAllText(Path.Combine(ExportFolder, "ACDC/Mueller Strasse/2-05 - Song One.mp3")))
        ' The playlist entries use backslashes and follow library order. MixBest keeps its own
        ' order 3, 1, leaving out disabled track 4 and missing track 7. The Empty playlist
        ' produces no file.
        Assert.Equal({"ACDC\Mueller Strasse\2-05 - Song One.mp3", "Hits\03 - Guest - Two.mp3",
                      "Film\01 - Composer - Three.mp3"}, M3u("All.m3u"))
        Assert.Equal({"Film\01 - Composer - Three.mp3", "ACDC\Mueller Strasse\2-05 - Song One.mp3"}, M3u("MixBest.m3u"))
    End Sub

    <Fact>
    Public Sub TextExportIsCopiedAndListedInAllOnly()
        ' The row has 27 tab-separated columns, indexes 0 to 26. The header names only the first
        ' two, and the data row fills Name (0), Artist (1), Album (3), track number (10) and the
        ' local path (26).
        Dim Columns(26) As String
        Columns(0) = "Name" : Columns(1) = "Artist"
        Dim Header As String = String.Join(vbTab, Columns)
        Columns(0) = "Tune" : Columns(1) = "Singer" : Columns(3) = "Record" : Columns(10) = "7"
        Columns(26) = New Uri(Source("tune.mp3")).LocalPath
        Dim LibraryFile As String = Path.Combine(Root, "Library.txt")
        File.WriteAllLines(LibraryFile, {Header, String.Join(vbTab, Columns)})

        Export(LibraryFile, ExportFolder)

        ' A text library has no playlists, so All.m3u is the only list written, with "7" padded to
        ' "07".
        Assert.Equal({"All.m3u", "Singer/Record/07 - Tune.mp3"}, Written())
        Assert.Equal({"Singer\Record\07 - Tune.mp3"}, M3u("All.m3u"))
    End Sub

    <Fact>
    Public Sub CheckBoxesIncludeUncheckedAndAllTypesInOneNumberedFolder()
        ' With every box flipped, the disabled track and the m4a are copied too, and everything
        ' lands in the export folder itself. Files are numbered 001 to 005 in library order.
        ' Tracks 5 and 7 still have no source and are left out.
        Export(XmlLibrary(), ExportFolder, IncludeDisabled:=True, OnlyMP3:=False, OneFolder:=True)

        Assert.Equal({"001 - Song One.mp3", "002 - Guest - Two.mp3", "003 - Composer - Three.mp3", "004 - Off.mp3",
                      "005 - Other.m4a", "All.m3u", "MixBest.m3u"}, Written())
        Assert.Equal({"003 - Composer - Three.mp3", "004 - Off.mp3", "001 - Song One.mp3"}, M3u("MixBest.m3u"))
    End Sub

    <Fact>
    Public Sub MissingLibraryOrExportFolderWritesNothing()
        ' A missing library file must leave the existing export folder empty.
        Export(Path.Combine(Root, "missing.xml"), ExportFolder)
        Assert.Empty(Written())

        Dim MissingFolder As String = Path.Combine(Root, "missing")
        Export(XmlLibrary(), MissingFolder)
        ' A missing export folder must not be created by the export.
        Assert.False(Directory.Exists(MissingFolder))
    End Sub

    <Fact>
    Public Sub RerunKeepsSameLengthTargetsAndOverwritesOthers()
        Dim Library As String = XmlLibrary()
        Export(Library, ExportFolder)
        Dim Kept As String = Path.Combine(ExportFolder, "Hits/03 - Guest - Two.mp3")
        Dim Replaced As String = Path.Combine(ExportFolder, "Film/01 - Composer - Three.mp3")
        ' "TWO.MP3" has the same length as the source text "two.mp3". The rerun is expected to
        ' leave it untouched.
        File.WriteAllText(Kept, "TWO.MP3")
        ' This text differs in length from the source, so the rerun is expected to overwrite it
        ' with the source content.
        File.WriteAllText(Replaced, "longer than the source")
        ' Removing the source of Song One means the second run should leave that track out of
        ' All.m3u.
        File.Delete(Path.Combine(Root, "one.mp3"))

        Export(Library, ExportFolder)

        Assert.Equal({"Hits\03 - Guest - Two.mp3", "Film\01 - Composer - Three.mp3"}, M3u("All.m3u"))
        Assert.Equal("TWO.MP3", File.ReadAllText(Kept))
        Assert.Equal("three.mp3", File.ReadAllText(Replaced))
    End Sub
End Class
