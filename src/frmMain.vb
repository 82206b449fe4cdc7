' Reads a music library export, either an XML property list or a tab-separated text file, into
' Song and Playlist objects. It then copies each song's file into an export folder and writes M3U
' playlists that point at the copies by relative path. btStart_Click does all of this in one pass:
' parse, then copy songs while writing All.m3u, then write one .m3u per playlist. The playlist
' step depends on RelativeTargetPath, which only the copy step sets. ReplaceInvalidFileCharacters
' cleans folder and file names, and the browse handlers only fill the two text boxes that the
' start handler reads.
Imports System.Xml
Imports System.IO

Public Class frmMain

    ''' <summary>
    ''' One track as parsed; Artist may be replaced by a nonempty Album Artist, and Location is
    ''' rewritten to a local path during export.
    ''' </summary>
    Private Class Song
        ''' <summary>
        ''' Matched against Playlist.SongIDs; the text branch never sets it, so those songs keep 0.
        ''' </summary>
        Public SongID As Integer
        Public Artist, Title, Location, Genre, Album As String
        Public TrackNumber As Integer
        Public DiscNumber As Integer
        Public DiscCount As Integer
        Public IsCompilation As Boolean
        Public IsDisabled As Boolean
        ''' <summary>
        ''' Path below the export folder, such as "Artist\Album\03 - Title.mp3"; it stays Nothing
        ''' unless the copy step succeeds.
        ''' </summary>
        Public RelativeTargetPath As String
    End Class
    ''' <summary>
    ''' Only the XML branch fills playlists, and a playlist is kept only if it lists at least one
    ''' song ID.
    ''' </summary>
    Private Class Playlist
        Public SongIDs As New List(Of Integer)
        Public Name As String
    End Class

    Private Sub btStart_Click(sender As System.Object, e As System.EventArgs) Handles btStart.Click

        ' Quotes are stripped so a path pasted with surrounding quotes still passes File.Exists.
        Dim iTunesXMLFile As String = textITunesXML.Text.Replace("""", "")
        If File.Exists(iTunesXMLFile) = False Then
            MsgBox("iTunes XML File does not exist!")
            Exit Sub
        End If

        Dim ExportFolder As String = textExportFolder.Text.Replace("""", "")
        If Directory.Exists(ExportFolder) = False Then
            MsgBox("Export Folder does not exist!")
            Exit Sub
        End If

        ' The UI is disabled only after both checks pass, so the early exits leave the button
        ' usable.
        btStart.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Dim writer As StreamWriter = Nothing
        Dim Songs As New List(Of Song)
        Dim Playlists As New List(Of Playlist)

        Try

            progressBar.Value = 0
            Dim ExportCount As Integer = 0


            ' The extension alone picks the parser; any file not ending in .xml is read as
            ' tab-separated text.
            If LCase(Path.GetExtension(iTunesXMLFile)) = ".xml" Then
                Dim xmlDoc As New XmlDocument
                ' With no resolver, external references such as a DTD are not fetched while
                ' loading.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(iTunesXMLFile)


                ' Each dict nested two levels below the root dict is taken as one track.
                Dim xmlSongNodes As XmlNodeList = xmlDoc.SelectNodes("plist/dict/dict/dict")
                For Each xmlSong As XmlNode In xmlSongNodes
                    ' Defaults give a track that lacks a key empty text, track 0 and disc 1 of 1.
                    Dim Song As New Song
                    Song.Artist = ""
                    Song.Title = ""
                    Song.Album = ""
                    Song.IsCompilation = False
                    Song.TrackNumber = 0
                    Song.DiscNumber = 1
                    Song.DiscCount = 1
                    Song.Location = ""
                    Song.Genre = ""
                    Song.IsDisabled = False

                    ' Property-list dicts alternate a key element and a value element, so xmlKey
                    ' holds the last key to tell what the next value means.
                    Dim xmlKey As String = ""
                    For Each xmlProperty As XmlNode In xmlSong.ChildNodes
                        Select Case xmlProperty.Name
                            Case "key"
                                xmlKey = xmlProperty.InnerText

                            Case "string"
                                Select Case xmlKey
                                    Case "Artist"
                                        Song.Artist = xmlProperty.InnerText

                                    Case "Name"
                                        Song.Title = xmlProperty.InnerText

                                    ' Whichever of Artist and a nonempty Album Artist comes later
                                    ' in the dict wins, because both write Song.Artist.
                                    Case "Album Artist"
                                        If xmlProperty.InnerText <> "" Then
                                            Song.Artist = xmlProperty.InnerText
                                        End If

                                    Case "Album"
                                        Song.Album = xmlProperty.InnerText

                                    Case "Location"
                                        Song.Location = xmlProperty.InnerText.Replace("file://localhost/", "")

                                    Case "Genre"
                                        Song.Genre = xmlProperty.InnerText

                                End Select

                            Case "integer"
                                Select Case xmlKey
                                    Case "Track Number"
                                        ' CInt throws on non-numeric text, and the exception ends
                                        ' the whole export through the Finally block.
                                        Song.TrackNumber = CInt(xmlProperty.InnerText)

                                    Case "Disc Number"
                                        Song.DiscNumber = CInt(xmlProperty.InnerText)

                                    Case "Disc Count"
                                        Song.DiscCount = CInt(xmlProperty.InnerText)

                                    Case "Track ID"
                                        Song.SongID = CInt(xmlProperty.InnerText)

                                End Select

                            ' Boolean values are empty elements named true or false; only true
                            ' changes the defaults.
                            Case "true"
                                If xmlKey = "Compilation" Then Song.IsCompilation = True
                                If xmlKey = "Disabled" Then Song.IsDisabled = True

                        End Select
                    Next

                    Songs.Add(Song)
                Next

                'Playlists
                Dim xmlPlaylistsNodes As XmlNodeList = xmlDoc.SelectNodes("plist/dict[key='Playlists']/array/dict")
                Dim xmlPlaylistKey As String = ""
                ' The XPath selects the item dicts of the array inside the root dict that has a
                ' key named Playlists; xmlPlaylistKey is reset by each key element it meets.
                For Each xmlPlaylist As XmlNode In xmlPlaylistsNodes
                    Dim Playlist As New Playlist
                    For Each xmlPlaylistProperty As XmlNode In xmlPlaylist.ChildNodes
                        Select Case xmlPlaylistProperty.Name
                            Case "key"
                                xmlPlaylistKey = xmlPlaylistProperty.InnerText

                            Case "string"
                                Select Case xmlPlaylistKey
                                    Case "Name"
                                        Playlist.Name = xmlPlaylistProperty.InnerText
                                End Select

                            Case "array"
                                Dim xmlPlaylistSongNodes As XmlNodeList = xmlPlaylistProperty.SelectNodes("dict")
                                For Each xmlPlaylistSongNode As XmlNode In xmlPlaylistSongNodes
                                    ' The first integer inside each item dict is taken as a track
                                    ' ID; an item with no integer child throws here.
                                    Playlist.SongIDs.Add(Integer.Parse(xmlPlaylistSongNode.SelectSingleNode("integer").InnerText))
                                Next

                        End Select
                    Next
                    ' Empty playlists are dropped, so no empty .m3u is written for them.
                    If Playlist.SongIDs.Count > 0 Then
                        Playlists.Add(Playlist)
                    End If
                Next


            Else
                'Assume text export
                Dim reader As New StreamReader(iTunesXMLFile)
                Do While reader.EndOfStream = False
                    Dim line As String = reader.ReadLine
                    Dim fields() As String = line.Split(vbTab)
                    ' The header row, whose first column is "Name", is skipped. Columns are fixed
                    ' by position: 0 title, 1 artist, 3 album, 5 genre, 8 disc, 9 disc count, 10
                    ' track, 26 location. A row with fewer than 27 fields throws.
                    If fields(0) <> "Name" Then
                        Dim textSong As New Song
                        textSong.Artist = fields(1)
                        textSong.Title = fields(0)
                        textSong.Album = fields(3)
                        textSong.IsCompilation = False
                        If fields(10) = "" Then
                            textSong.TrackNumber = 0
                        Else
                            textSong.TrackNumber = CInt(fields(10))
                        End If
                        If fields(8) = "" Then
                            textSong.DiscNumber = 1
                        Else
                            textSong.DiscNumber = CInt(fields(8))
                        End If
                        If fields(9) = "" Then
                            textSong.DiscCount = 1
                        Else
                            textSong.DiscCount = CInt(fields(9))
                        End If
                        textSong.Location = fields(26)
                        textSong.Genre = fields(5)
                        textSong.IsDisabled = False
                        Songs.Add(textSong)
                    End If
                Loop
                reader.Close()
            End If


            ' False means All.m3u is overwritten, not appended to.
            writer = New StreamWriter(Path.Combine(ExportFolder, "All.m3u"), False)
            For Each currentSong In Songs
                progressBar.Maximum = Songs.Count
                ' Disabled songs are counted in the progress bar but produce no file or playlist
                ' entry unless the box is checked.
                If chkIncludeDisabled.Checked = False And currentSong.IsDisabled Then
                    progressBar.Increment(1)
                Else

                    ' A song with no location is only counted in the progress bar.
                    If currentSong.Location = "" Then
                        progressBar.Increment(1)

                    Else

                        ' Location is replaced by a decoded local path, so "C:/Music/a%20b.mp3"
                        ' becomes "C:\Music\a b.mp3". The Find step later sees this new value.
                        Dim Uri = New Uri(currentSong.Location)
                        currentSong.Location = Uri.UnescapeDataString(Uri.LocalPath)

                        Dim Extension As String = Path.GetExtension(currentSong.Location)
                        ' The comparison ignores case, so ".MP3" is copied too while only MP3 is
                        ' checked.
                        If LCase(Extension) = ".mp3" Or chkOnlyCopyMP3.Checked = False Then
                            ' The counter rises before the copy is tried, so in one-folder mode a
                            ' failed copy still uses up a number.
                            ExportCount += 1
                            Dim targetPath As String = ""
                            ' The folder layout is Artist\Album\, or just Album\ for compilations
                            ' and soundtracks.
                            If chkExportPlaylistInOneFolder.Checked = False Then

                                ' Folder names lose the characters a file name may not hold, so
                                ' "AC/DC" gives one folder "ACDC".
                                For Each invalidChar In Path.GetInvalidFileNameChars
                                    currentSong.Artist = currentSong.Artist.Replace(CStr(invalidChar), "")
                                    currentSong.Album = currentSong.Album.Replace(CStr(invalidChar), "")
                                Next
                                If Not (currentSong.IsCompilation Or currentSong.Genre = "Soundtrack") Then
                                    ' Trailing dots are trimmed because Windows does not keep them
                                    ' at the end of folder names.
                                    targetPath = targetPath & currentSong.Artist.TrimEnd("."c) & "\"
                                End If
                                targetPath = targetPath & currentSong.Album.TrimEnd("."c) & "\"
                                For Each invalidChar In Path.GetInvalidPathChars
                                    targetPath = targetPath.Replace(CStr(invalidChar), "")
                                Next
                                ' The cleanup runs before ExportFolder is prepended, so the drive
                                ' colon in the export folder is kept while colons in names are
                                ' removed.
                                targetPath = ReplaceInvalidFileCharacters(targetPath)
                                targetPath = ExportFolder & "\" & targetPath

                            Else

                                'Export all in one Folder
                                targetPath = ExportFolder & "\"

                            End If

                            'Create Folder
                            Directory.CreateDirectory(targetPath)

                            'Filename
                            Dim Filename As String = ""

                            If chkExportPlaylistInOneFolder.Checked = False Then
                                ' Disc 2 of 2, track 3 gives "2-03 - Title.mp3"; a single-disc
                                ' track 3 gives "03 - Title.mp3".
                                If currentSong.DiscCount > 1 Then
                                    Filename = Filename & currentSong.DiscNumber.ToString & "-"
                                End If
                                Filename = Filename & currentSong.TrackNumber.ToString("00") & " - "
                            Else
                                ' One-folder mode numbers files in export order, for example "007
                                ' - Title.mp3" for the seventh exported song.
                                Filename = Filename & ExportCount.ToString("000") & " - "
                            End If
                            If currentSong.IsCompilation Or currentSong.Genre = "Soundtrack" Then
                                Filename = Filename & currentSong.Artist & " - "
                            End If
                            Filename = Filename & currentSong.Title & Extension
                            For Each invalidChar In Path.GetInvalidFileNameChars
                                Filename = Filename.Replace(CStr(invalidChar), "")
                            Next
                            Filename = ReplaceInvalidFileCharacters(Filename)
                            targetPath = targetPath & Filename


                            'Copy
                            If File.Exists(targetPath) And File.Exists(currentSong.Location) Then
                                Dim ExistingFile As New FileInfo(targetPath)
                                Dim SourceFile As New FileInfo(currentSong.Location)
                                If ExistingFile.Length <> SourceFile.Length Then
                                    File.Copy(currentSong.Location, targetPath, True)
                                End If
                            Else
                                ' A failed copy is reported, and the song is left out of All.m3u and
                                ' the playlists.
                                Try
                                    File.Copy(currentSong.Location, targetPath)
                                Catch ex As Exception
                                    MsgBox(ex.Message)
                                    targetPath = Nothing
                                End Try
                            End If
                            If targetPath IsNot Nothing Then
                                ' Removing the export folder prefix makes the M3U entries
                                ' relative, so the export folder can be moved as a whole.
                                currentSong.RelativeTargetPath = targetPath.Replace(ExportFolder & "\", "")

                                'Add to playlist All
                                writer.WriteLine(currentSong.RelativeTargetPath)
                            End If

                        End If

                        progressBar.Increment(1)
                        Application.DoEvents()

                    End If
                End If

            Next
            ' All.m3u must be closed before the variable is reused for the playlist writers below.
            writer.Close()

            'Remaining Playlists
            For Each Playlist In Playlists
                ' Playlists whose cleaned names match write to the same file, and the last one
                ' wins.
                For Each invalidChar In Path.GetInvalidFileNameChars
                    Playlist.Name = Playlist.Name.Replace(CStr(invalidChar), "")
                Next
                writer = New StreamWriter(Path.Combine(ExportFolder, ReplaceInvalidFileCharacters(Playlist.Name) & ".m3u"), False)
                For Each SongID In Playlist.SongIDs
                    ' RelativeTargetPath is set only by the copy loop above, so this must run after
                    ' it. Songs skipped there (disabled, no location, not MP3, failed copy) stay
                    ' Nothing and are left out of the playlist.
                    Dim FoundSong = Songs.Find(Function(x) x.SongID = SongID)
                    ' IDs that match no parsed song are ignored.
                    If Not FoundSong Is Nothing Then
                        If FoundSong.Location <> "" And FoundSong.RelativeTargetPath IsNot Nothing Then
                            writer.WriteLine(FoundSong.RelativeTargetPath)
                        End If
                    End If
                Next
                writer.Close()
            Next
        Finally
            ' Also runs when the export throws, so the window can be used again.
            If writer IsNot Nothing Then writer.Close()
            btStart.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
        ' Shown only when no exception escaped, since an exception leaves the method after the
        ' Finally block runs.
        MessageBox.Show("Finished")

    End Sub


    ''' <summary>
    ''' Removes "?" and ":", writes German umlauts and ß out in two letters, and turns every other
    ''' character above code 127 into "_". For example, "Für Elise?" becomes "Fuer Elise".
    ''' </summary>
    Private Function ReplaceInvalidFileCharacters(FilePath As String) As String

        Dim NewPath As String = FilePath
        NewPath = NewPath.Replace("?", "")
        NewPath = NewPath.Replace(":", "")
        NewPath = NewPath.Replace("ä", "ae")
        NewPath = NewPath.Replace("Ä", "Ae")
        NewPath = NewPath.Replace("ü", "ue")
        NewPath = NewPath.Replace("Ü", "Ue")
        NewPath = NewPath.Replace("ö", "oe")
        NewPath = NewPath.Replace("Ö", "Oe")
        NewPath = NewPath.Replace("ß", "ss")

        ' Each Replace swaps one character for one, so the length and the loop bound stay valid,
        ' and every occurrence of that character is replaced at once.
        For i = 0 To NewPath.Length - 1
            Dim character As String = NewPath.Substring(i, 1)
            If Asc(character) > 127 Then
                NewPath = NewPath.Replace(character, "_")
            End If
        Next

        Return NewPath
    End Function

    ''' <summary>
    ''' Only fills the text box; the path is checked when Start is clicked.
    ''' </summary>
    Private Sub btBrowseITunesXML_Click(sender As System.Object, e As System.EventArgs) Handles btBrowseITunesXML.Click
        Dim fileDialog As New OpenFileDialog
        With fileDialog
            .DefaultExt = "xml"
            .Filter = "XML|*.xml|Text Files|*.txt|All Files|*.*"
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                textITunesXML.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' The chosen folder must already exist, because the start handler checks for it and does not
    ''' create it.
    ''' </summary>
    Private Sub btBrowseExportFolder_Click(sender As System.Object, e As System.EventArgs) Handles btBrowseExportFolder.Click
        Dim folderDialog As New FolderBrowserDialog
        If folderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            textExportFolder.Text = folderDialog.SelectedPath
        End If
    End Sub
End Class
