''' <summary>
''' Shows a searchable list of karaoke songs found under a folder, previews the selected song's
''' cover and music, and starts a karaoke session for it. Load takes MainForm as owner and disables
''' it and its timer until FormClosing turns them back on. Load also records each control's starting
''' location and size, in Me.Controls order, and Resize scales from those records. ImportSongs
''' rebuilds KaraokeSongs from song text files, FilterIntoList copies the matching entries into
''' SongList, and selecting an entry loads that song's high scores. ProcessScore adds a finished
''' score to the song's stored list when it qualifies.
''' </summary>
Public Class KaraokeDashboard
    Public KaraokeSongs As New List(Of KaraokeSong)

    Public OriginalWidth As Integer = Me.Width
    Public OriginalHeight As Integer = Me.Height
    Public WidthScale As Double
    Public HeightScale As Double

    Public ImportedDirectory As String

    Public Locations As List(Of Point)
    Public Sizes As List(Of Size)


    Private Sub KaraokeDashboard_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        SongList.Focus()
    End Sub

    Private Sub KaraokeDashboard_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Width is scaled to 90% of the true ratio and height is not. For example, a form 800 wide
        ' at load and now 1000 wide gives 1.25 * 0.9 = 1.125.
        WidthScale = (Me.Width / OriginalWidth) * 0.9
        HeightScale = (Me.Height / OriginalHeight)

        Dim newFontSize As Integer
        ' Assigning to an Integer rounds the value, so a height ratio of 1.5 gives 8 * 1.5 = 12
        ' pt, and 1.3 gives 10.4, which rounds to 10 pt.
        newFontSize = (8 * HeightScale)
        Dim fontSizeScaled As New Drawing.Font(Label1.Font.FontFamily, newFontSize, FontStyle.Bold)
        Dim oldFont As Drawing.Font = Label1.Font
        Dim i As Integer = 0
        Dim c As Control
        ' The counter i only finds a control's saved layout while Me.Controls keeps the order it
        ' had when Load took its snapshot.
        For Each c In Me.Controls
            ' Location and Size are properties, so VB passes them ByRef as copy-in/copy-out, and
            ' the new value is written back to the control.
            UpdateLocation(c.Location, i)
            UpdateSize(c.Size, i)
            c.Font = fontSizeScaled
            i += 1
        Next
        ' The font of the previous resize is released; the form's own font stays.
        If oldFont IsNot Me.Font Then oldFont.Dispose()
    End Sub

    Private Sub UpdateLocation(ByRef location As Point, ByVal i As Integer)
        ' Resize is raised while the designer code sizes the form, before Load captures the layout.
        If Locations Is Nothing Then Return
        ' Each point is the layout saved at load times the current scales. For example, X = 100 at
        ' a width scale of 1.125 becomes 112.5, which rounds to 112.
        location = New Point(Locations(i).X * WidthScale, Locations(i).Y * HeightScale)
    End Sub

    Private Sub UpdateSize(ByRef size As Size, ByVal i As Integer)
        If Sizes Is Nothing Then Return
        size = New Size(Sizes(i).Width * WidthScale, Sizes(i).Height * HeightScale)
    End Sub

    Private Sub KaraokeDashboard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The main window stays disabled with its timer stopped while this form is open.
        Me.Owner = MainForm
        MainForm.Enabled = False
        MainForm.SETimer.Enabled = False

        ' The layout is recorded before the first call to Resize, so the scales are worked out
        ' against the form's size at load.
        OriginalWidth = Me.Width
        OriginalHeight = Me.Height
        Locations = New List(Of Point)
        Sizes = New List(Of Size)
        For Each c As Control In Me.Controls
            Locations.Add(c.Location)
            Sizes.Add(c.Size)
        Next

        KaraokeDashboard_Resize(sender, e)

        ImportSongs(MainForm.SongsDirectory)
    End Sub

    Public Sub ImportSongs(ByVal dir As String)
        ' The old list is cleared first, so a folder that doesn't exist leaves no songs.
        KaraokeSongs.Clear()

        If Not IO.Directory.Exists(dir) Then Return
        ' Text files in every subfolder are scanned, and each one becomes a candidate song.
        Dim txtFiles() As String = IO.Directory.GetFiles(dir, "*.txt", IO.SearchOption.AllDirectories)
        For Each txtFilename As String In txtFiles
            Dim ks As New KaraokeSong
            Dim lines() As String = IO.File.ReadAllLines(txtFilename)
            Dim directory As String = IO.Path.GetDirectoryName(txtFilename)

            ks.TxtFile = txtFilename
            ' The score file sits in the song's own folder, so all songs in one folder share it.
            ks.HighScoreFile = directory & "/se-scores.dat"

            For Each line As String In lines
                ' Tags are matched in any case, and the value is taken as written after the tag.
                ' The offset is the tag's length, for example 7 for "#title:".
                If line.ToLower.StartsWith("#title:") Then ks.SongName = line.Substring(7)
                If line.ToLower.StartsWith("#mp3:") Then
                    ks.MusicFile = directory & "/" & line.Substring(5)
                    ' A song is listed only once an #mp3 line names a file that exists. Tags read
                    ' after that line still reach the listed entry, because the same object is
                    ' added.
                    If IO.File.Exists(ks.MusicFile) Then KaraokeSongs.Add(ks)
                End If
                If line.ToLower.StartsWith("#artist:") Then ks.Artist = line.Substring(8)
                If line.ToLower.StartsWith("#cover:") Then ks.CoverFile = directory & "/" & line.Substring(7)
                If line.ToLower.StartsWith("#video:") Then ks.Movie = directory & "/" & line.Substring(7)
            Next
        Next

        FilterIntoList()
    End Sub

    Public Sub FilterIntoList()
        SongList.Items.Clear()

        ' The match ignores case and is a substring test on "Artist - SongName". For example, "
        ' ABBA " becomes "abba" and matches "ABBA - Waterloo". An empty filter lists every song.
        Dim filter As String = SongsFilter.Text.ToLower.Trim
        For Each k As KaraokeSong In KaraokeSongs
            If filter = "" OrElse k.ToString.ToLower.IndexOf(filter) > -1 Then
                SongList.Items.Add(k)
            End If
        Next
    End Sub

    Private Sub SetSongListDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetSongListDir.Click
        MainForm.FindFolder.SelectedPath = ImportedDirectory
        If MainForm.FindFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            ImportedDirectory = MainForm.FindFolder.SelectedPath
            ImportSongs(ImportedDirectory)
        End If
    End Sub

    Private Sub SongsFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SongsFilter.TextChanged
        FilterIntoList()
    End Sub

    Private Sub SongList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SongList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Pressing Enter in the list starts the selected song, the same as clicking the
            ' button.
            PlaySongButton_Click(sender, e)
        End If
    End Sub

    Private Sub SongList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SongList.SelectedIndexChanged
        Dim k As KaraokeSong = SongList.SelectedItem        
        ' The previous cover is released, so its file is no longer held open.
        If CoverPicture.Image IsNot Nothing Then CoverPicture.Image.Dispose()
        If k IsNot Nothing AndAlso IO.File.Exists(k.CoverFile) Then
            Try
                CoverPicture.Image = Image.FromFile(k.CoverFile)
            Catch ex As Exception
                CoverPicture.Image = Nothing
            End Try
        Else
            CoverPicture.Image = Nothing
        End If

        If k IsNot Nothing AndAlso IO.File.Exists(k.MusicFile) Then
            Try
                MainForm.Player.URL = k.MusicFile
                MainForm.SongDuration = -1
                MainForm.Player.controls.play()

                ' Playback of the preview starts and then moves straight to position 25. Any
                ' failure here is ignored, and the form stays usable.
                MainForm.Player.controls.currentPosition = 25
            Catch ex As Exception

            End Try
        End If

        ' Loading scores also refills HighScoresList for the song now selected.
        If k IsNot Nothing Then k.loadScores()
    End Sub

    Private Sub PlaySongButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlaySongButton.Click

        Dim ks As KaraokeSong = SongList.SelectedItem
        If ks Is Nothing Then Return

        MainForm.pitchTXTfile = ks.TxtFile

        ' SungSong is set only when StartKaraoke reports success, and it is cleared otherwise.
        If Karaoke.StartKaraoke(ks.MusicFile, ks.TxtFile) Then
            Karaoke.SungSong = ks
        Else
            Karaoke.SungSong = Nothing
        End If
    End Sub


    Private Sub KaraokeDashboard_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing reverses what Load did: the preview stops, and the main window and its timer are
        ' enabled again.
        MainForm.Player.controls.stop()
        MainForm.Enabled = True
        MainForm.SETimer.Enabled = True
        MainForm.Focus()
    End Sub

    Public Function ProcessScore(ByRef song As KaraokeSong, ByVal score As Integer) As Boolean
        If song Is Nothing Then Return False
        If score <= 0 Then Return False

        ' Check for higher than current scores only:
        Dim higherScoreThanCurrent As Boolean = False
        ' A score qualifies by beating any one stored entry, not only the best one.
        For Each hs As HighScore In song.HighScores
            If score > hs.Score Then
                higherScoreThanCurrent = True
            End If
        Next

        ' Enter into the high score list if higher than current, or results < 5
        If higherScoreThanCurrent OrElse song.HighScores.Count < 5 Then
            Dim newHS As New HighScore
            newHS.Name = InputBox("You have earned a high score! Please enter your name:", "High Score!", "Player1")
            newHS.Score = score
            song.HighScores.Add(newHS)
            song.saveScores()
            Return True
        End If
    End Function
End Class
