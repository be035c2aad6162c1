' Times lyrics and dance arrows against a playing song, shows playback and pitch feedback, and
' saves the results as UltraStar and StepMania song files. Key releases take one song position
' from getSongPos and close the open item: N ends a note, L ends a lyric word and may add a page
' break, and W/A/S/D pass StartArrow values to PlaceArrow. The fields lyricStart, lastLyricEnd,
' pageLength, currentPage, wordsOnPage and currentWordPosition carry the lyric state between
' presses, and ClearButton_Click resets them. A Windows Media Player object created at load plays
' songs and MIDI tracks, and SETimer polls it for progress, beat marker and pitch data. Both
' savers write into SongsDirectory/SongEasy Songs/<song name> and copy the song and any chosen
' media there.
Imports System.Runtime.InteropServices
Imports Un4seen.Bass
Imports SdlDotNet.Audio
Imports SdlDotNet.Core
Imports System.IO.Ports

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the song position once, so every action in one key release uses the same time. Each
    ''' letter key closes what was opened on press. For A, S, W and D the opened start is kept in
    ''' StartArrow at indexes 0, 1, 2 and 3.
    ''' </summary>
    Private Sub MainForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim SongPos As Double = getSongPos()


        Select Case e.KeyCode

            Case Keys.N ' Colon
                N_Key_Up(SongPos)

            Case Keys.L ' Singleline
                ' The label colour is restored even when no word is left to time.
                CurrentWord.ForeColor = NORMAL_COLOR
                If Lyrics Is Nothing OrElse Lyrics.Length = 0 Then Exit Select
                ' Once every loaded word is timed, further L releases change nothing else.
                If currentWordPosition >= Lyrics.Length Then Exit Select


                ' Add invisible page breaks automatically

                If ((lyricStart - lastLyricEnd) * (Val(SongSpeed.Text) / 100) > NEW_PAGE_THRESHOLD_FOR_ULTRASTAR OrElse (pageLength + Lyrics(currentWordPosition).Replace("@", "").Length) >= MAX_PAGE_LENGTH_FOR_ULTRASTAR) And lastLyricEnd > 0 Then

                    ' This block runs only after a first lyric exists, because lastLyricEnd is 0
                    ' before one. It also needs one of two triggers: the gap from lastLyricEnd to
                    ' lyricStart, times SongSpeed/100, is above NEW_PAGE_THRESHOLD_FOR_ULTRASTAR,
                    ' or this word's length without "@" would make the page reach
                    ' MAX_PAGE_LENGTH_FOR_ULTRASTAR. PageBreakMS is what BeatNumbertoTime returns
                    ' for beat 1 with the UltraStar multiplier.
                    Dim PageBreakMS As Double = BeatNumbertoTime(1, BEAT_MULTIPLIER_FOR_ULTRASTAR)

                    ' Don't let the page break collide with the next lyric
                    If PageBreakMS + lastLyricEnd > lyricStart Then PageBreakMS = 0

                    ' The break goes right after the previous lyric's end, or exactly at that end
                    ' when the offset would pass the new lyric's start.
                    addPageBreak(lastLyricEnd + PageBreakMS)

                    ' The finished page's character count is stored under its page index, and the
                    ' count restarts for the new page.
                    wordsOnPage(currentPage) = pageLength
                    currentPage += 1
                    pageLength = 0

                End If
                ' The release time becomes the end that the next word's gap check measures from.
                lastLyricEnd = SongPos

                ' "@" marks joined syllables and doesn't count toward page length.
                pageLength += Lyrics(currentWordPosition).Replace("@", "").Length
                ' The word's length is the release time minus its start, and lyricStart -1 then
                ' marks that no word is open.
                addLyric(Lyrics(currentWordPosition), lyricStart, (SongPos - lyricStart))
                lyricStart = -1

                currentWordPosition += 1
                updateCurrentWord()

            Case Keys.W ' W
                WLab.ForeColor = NORMAL_COLOR
                ' After the arrow is placed its start is set to -1, the same as for S, A and D
                ' below.
                PlaceArrow(KeyDirection.Up, StartArrow(2), SongPos)

                StartArrow(2) = -1

            Case Keys.S ' S
                SLab.ForeColor = NORMAL_COLOR
                PlaceArrow(KeyDirection.Down, StartArrow(1), SongPos)

                StartArrow(1) = -1

            Case Keys.A ' A
                ALab.ForeColor = NORMAL_COLOR
                PlaceArrow(KeyDirection.Left, StartArrow(0), SongPos)

                StartArrow(0) = -1

            Case Keys.D ' D

                DLab.ForeColor = NORMAL_COLOR
                PlaceArrow(KeyDirection.Right, StartArrow(3), SongPos)

                StartArrow(3) = -1

        End Select

    End Sub
    
    ''' <summary>
    ''' Choosing a new song resets all lyric and arrow timing, because those timings belong to the
    ''' previous song.
    ''' </summary>
    Private Sub PickSongButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PickSongButton.Click


        ' MP3Dir holds the last song's full file path, so the dialog opens in that song's folder.
        If IO.File.Exists(MP3Dir) Then FindFile.InitialDirectory = IO.Path.GetDirectoryName(MP3Dir)
        If FindFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SongFile = FindFile.FileName
        Else
            ' A cancelled dialog keeps the song, the lyrics and the arrows as they are.
            Return
        End If

        ' Only an existing file is accepted. It is also stored as MP3Dir and saved in the options.
        If IO.File.Exists(SongFile) Then
            MP3Dir = SongFile
            saveOptions()
            PlayButton.Enabled = True

            ClearButton_Click(sender, e)
            clearAllArrows()

            SLabel.Text = IO.Path.GetFileNameWithoutExtension(SongFile)
        Else
            ' A missing file leaves Play disabled, although SongFile already holds the new name.
            PlayButton.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Sets the player rate from the percentage in SongSpeed. Val returns 0 for text that isn't a
    ''' number, and the lower bound turns that into 10.
    ''' </summary>
    Private Sub setSpeed()


        Dim currentSpeed As Integer = Val(SongSpeed.Text)
        ' The rate is limited to 10 through 200 percent; e.g. 150 gives a
        ' player rate of 1.5.
        If currentSpeed > 200 Then currentSpeed = 200
        If currentSpeed < 10 Then currentSpeed = 10

        Player.settings.rate = currentSpeed / 100

    End Sub

    ''' <summary>
    ''' Starts the song from the beginning. Stopping before play restarts the media even if it was
    ''' already playing. The -1 values discard any open lyric and make SETimer read the duration
    ''' again once the media reports it.
    ''' </summary>
    Private Sub PlayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayButton.Click

        lyricStart = -1
        Player.URL = SongFile
        MidiTimeOffset = 0

        setSpeed()
        Player.controls.stop()
        Player.controls.play()
        SongDuration = -1

    End Sub

    ''' <summary>
    ''' A note still held (lyricStart -2) is closed at the current position first, so stopping
    ''' doesn't drop it. Clearing the URL unloads the media. The speed buttons are enabled again
    ''' because PlayTrack_Click disables them.
    ''' </summary>
    Public Sub PauseSongButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseSongButton.Click

        If lyricStart = -2 Then
            N_Key_Up(getSongPos)
        End If
        Player.controls.stop()
        Player.URL = ""
        FastB.Enabled = True
        SlowB.Enabled = True
    End Sub

    Private Sub ResetBPM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetBPM.Click
        ' An empty BPM reads as 0, so loading lyrics and both savers refuse to run until it is set
        ' again.
        BPM.Text = ""
    End Sub


    ''' <summary>
    ''' Shows the next word, with "@" shown as "-", and the share of words done. For example,
    ''' position 3 of 8 words shows 37.5%.
    ''' </summary>
    Private Sub updateCurrentWord()

        If Lyrics Is Nothing Then
            CurrentWord.Text = "No words to update."
        ElseIf currentWordPosition >= Lyrics.Length Then
            CurrentWord.Text = "All done with words! (100%)"
        Else
            CurrentWord.Text = "Word: " & Lyrics(currentWordPosition).Replace("@", "-") & "   (" & (currentWordPosition / Lyrics.Length * 100).ToString("0.#") & "%)"
        End If

    End Sub

    ''' <summary>
    ''' Builds the word list from the clipboard text. Line breaks and the characters . ! ? become
    ''' spaces.
    ''' </summary>
    Private Sub LoadLyricsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadLyricsButton.Click

        If Val(BPM.Text) = 0 Then
            MsgBox("Please set a BPM in the first tab!", vbOKOnly, "No Beats per Minute")
            Return
        End If

        Dim ClipboardText As String = Clipboard.GetText(TextDataFormat.Text)

        ClipboardText = ClipboardText.Replace(vbCrLf, " ")
        ClipboardText = ClipboardText.Replace(vbCr, " ")
        ClipboardText = ClipboardText.Replace(vbLf, " ")

        ClipboardText = ClipboardText.Replace(".", " ") ' Get rid of periods
        ClipboardText = ClipboardText.Replace("!", " ") ' Get rid of exclamation points
        ClipboardText = ClipboardText.Replace("?", " ") ' Get rid of question marks

        ' An "@" is put before each "~" and "-", and the split removes the separators themselves.
        ' So "lo-ve~" becomes "lo@" and "ve@", with "@" marking a piece that joins the next.
        ClipboardText = ClipboardText.Replace("~", "@~") ' Don't change these again later
        ClipboardText = ClipboardText.Replace("-", "@-")

        ' Empty pieces from runs of separators are dropped.
        Lyrics = ClipboardText.Split({" "c, "-"c, "~"c}, StringSplitOptions.RemoveEmptyEntries)

        ' Split doesn't return Nothing here, so this branch is reached when the clipboard had no
        ' words at all.
        If Lyrics Is Nothing OrElse Lyrics.Length = 0 Then
            MsgBox("Error loading words!", vbOKOnly, "Lyrics error!")
        Else
            LoadedWords.Text = Lyrics.Length.ToString & " words loaded."
            ' A new load starts again at the first word, but existing output in OutputBox is kept.
            currentWordPosition = 0
            updateCurrentWord()
        End If


    End Sub

    ''' <summary>
    ''' Writes the UltraStar text file from the header fields and the note lines in OutputBox, then
    ''' copies the song next to it.
    ''' </summary>
    Private Sub SaveUSButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveUSButton.Click

        If OutputBox.Text.Length = 0 Then
            MsgBox("Nothing to save!", vbOKOnly, "No Lyrics To Save")
            Return
        End If

        If Not IO.File.Exists(SongFile) Then
            MsgBox("Song file does not exist!", vbOKOnly, "Song File Not Found")
            Return
        End If

        If Not IO.Directory.Exists(SongsDirectory) Then
            MsgBox("Songs directory does not exist!", vbOKOnly, "Songs Directory Not Found")
            Return
        End If

        If Val(BPM.Text) = 0 Then
            MsgBox("BPM are set incorrectly!", vbOKOnly, "Beats Per Minute Invalid")
            Return
        End If

        Dim OutTxtFile As IO.StreamWriter
        Dim SongName As String = IO.Path.GetFileNameWithoutExtension(SongFile)

        ' The folder and file are both named after the song's file name without its extension.
        Dim songFolder As String = SongsDirectory & "/SongEasy Songs/" & SongName
        Dim targetTxtFile As String = songFolder & "/" & SongName & ".txt"


        ' The folder is created if needed, and an existing .txt file is overwritten.
        Try
            IO.Directory.CreateDirectory(songFolder)
            OutTxtFile = New IO.StreamWriter(targetTxtFile, False)
        Catch ex As Exception
            MsgBox("Could not save to '" & songFolder & "', make sure you have the correct permissions.")
            Return
        End Try


        ' Title and artist both come from the file name.
        OutTxtFile.WriteLine("#TITLE:" & SongName)
        OutTxtFile.WriteLine("#ARTIST:" & SongName)
        OutTxtFile.WriteLine("#LANGUAGE:English")
        OutTxtFile.WriteLine("#MP3:" & IO.Path.GetFileName(SongFile))

        ' Each optional media tag is written only when its path exists. A failed copy is ignored,
        ' so the tag stays even if the file is missing from the folder.
        If IO.File.Exists(CoverPic.Text) Then

            OutTxtFile.WriteLine("#COVER:" & IO.Path.GetFileName(CoverPic.Text))
            Try
                CopySongFile(CoverPic.Text, songFolder)
            Catch ex As Exception
            End Try
        End If

        If IO.File.Exists(BackgroundPic.Text) Then

            OutTxtFile.WriteLine("#BACKGROUND:" & IO.Path.GetFileName(BackgroundPic.Text))
            Try
                CopySongFile(BackgroundPic.Text, songFolder)
            Catch ex As Exception
            End Try
        End If

        If IO.File.Exists(BackgroundVid.Text) Then

            OutTxtFile.WriteLine("#VIDEO:" & IO.Path.GetFileName(BackgroundVid.Text))
            ' VIDEOGAP is the number in the VideoGap box, or 0 if it isn't a number.
            OutTxtFile.WriteLine("#VIDEOGAP:" & Val(VideoGap.Text).ToString)
            Try
                CopySongFile(BackgroundVid.Text, songFolder)
            Catch ex As Exception
            End Try
        End If

        ' The BPM written is twice the entered BPM, with "." replaced by ",". For example, 60.25
        ' is written as "120,5".
        OutTxtFile.WriteLine("#BPM:" & (Val(BPM.Text) * 2).ToString.Replace(".", ",") & "")
        ' GAP is firstBeat in seconds times 1000, rounded. For example, 1.234 is written as 1234.
        OutTxtFile.WriteLine("#GAP:" & Math.Round(Val(firstBeat.Text) * 1000).ToString)

        OutTxtFile.Write(OutputBox.Text)

        ' When no page break was ever added, the two lines "- 999999999" and ": 0 0 0  " are
        ' written before the closing "E".
        If currentPage = 0 Then

            OutTxtFile.WriteLine("- 999999999")
            OutTxtFile.WriteLine(": 0 0 0  ")

        End If

        OutTxtFile.Write("E")

        ' The text file is closed before the song copy, so it is complete even when that copy
        ' fails.
        OutTxtFile.Close()

        Try
            ' The asterisk (*) wildcard isn't working using CopyDirectory
            CopySongFile(SongFile, songFolder)
        Catch ex As Exception
            MsgBox("Could not copy the song file to '" & songFolder & "', make sure you have the correct permissions.")
            Return
        End Try

        MsgBox("UltraStar song saved. Use the next tab to set pitch (unless you want to use an editor like YASS).", vbOKOnly, "Saved.")

    End Sub

    ''' <summary>
    ''' Polls the player on each tick to update progress, beat marker and pitch display, to resume
    ''' delayed playback, and to time notes automatically.
    ''' </summary>
    Private Sub SETimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SETimer.Tick

        If Player Is Nothing Then Exit Sub

        Dim SongPos As Double = getSongPos()

        ' The duration is read only once, on the first tick after playback resets it to -1 and the
        ' media reports a positive length.
        If SongDuration = -1 Then
            If Not Player.currentMedia Is Nothing Then
                If Player.currentMedia.duration > 0 Then
                    SongDuration = Player.currentMedia.duration
                End If
            End If
        End If
        
        Dim ProgVal As Integer

        ' Speed buttons disabled for a MIDI track become usable again once playback stops.
        If Player.currentMedia Is Nothing OrElse Player.playState = WMPLib.WMPPlayState.wmppsStopped Then
            SongPositionLabel.Text = "0s"
            SongProgress.Value = 0
            FastB.Enabled = True
            SlowB.Enabled = True
        Else

            ' Progress is a whole percentage, e.g. 30 s of a 120 s song gives 25.
            ProgVal = SongPos / SongDuration * 100
            SongProgress.Value = ProgVal
            SongPositionLabel.Text = SongPos.ToString("0.#") & "s"

        End If

        ' The beat marker is shown only for a finite position above zero.
        If SongPos > 0 And Not Double.IsNaN(SongPos) And Not Double.IsInfinity(SongPos) Then
            Dim cBeat As Integer = timeToBeatNumber(SongPos, BEAT_MULTIPLIER_FOR_SM)
            SMCMarker.Text = "Current Marker: " & cBeat.ToString
        Else
            SMCMarker.Text = "Current Marker: --"
        End If

        ' waitToPlay counts timer ticks. When it reaches zero, a paused player is resumed.
        If waitToPlay > 0 Then
            waitToPlay -= 1
            If waitToPlay <= 0 Then
                waitToPlay = 0
                If (Not Player Is Nothing) AndAlso Player.playState = WMPLib.WMPPlayState.wmppsPaused Then Player.controls.play()
            End If
        End If

        ' Live pitch runs only when PitchMethod is at index 1, a recording channel is open and the
        ' UltraStar pitch tab is showing. Otherwise the pitch comes from the MIDI vocal events, if
        ' there are any.
        If PitchMethod.SelectedIndex = 1 And Not RecordingChannel = -1 And TabControl1.SelectedTab Is UltraStarPitchTab Then


            Dim Amplitude As Single = 0
            Dim FoundPitch As Integer = findPitch(SongPos, Amplitude)

            ' With LyricTiming checked, notes open and close by themselves. The position minus
            ' firstBeat is compared with wordSavedStartTime and wordSavedEndTime, and N_Key_Down
            ' runs when the start is reached and no note is held. N_Key_Up runs at the end only
            ' while a note is held (-2).
            If LyricTiming.Checked AndAlso SongPos > 0 Then

                Dim elapsedRealTime = SongPos - Val(firstBeat.Text)
                If elapsedRealTime >= wordSavedStartTime Then
                    If lyricStart <> -2 Then
                        N_Key_Down(SongPos)
                    ElseIf elapsedRealTime >= wordSavedEndTime AndAlso lyricStart = -2 Then
                        N_Key_Up(SongPos)
                    End If
                End If

            End If


            ' RecThresh is a percentage, e.g. 25 means Amplitude must be above 0.25.
            If Amplitude > (Val(RecThresh.Text) / 100) Then
                CurrentPlayingPitch.Text = "Current Pitch: #" & FoundPitch.ToString
                ' While a note is held, each tick adds one count for the found pitch to
                ' notesGathered, at index pitch minus 9.
                If lyricStart = -2 Then
                    FoundPitch -= 9
                    notesGathered(FoundPitch) += 1
                End If
            Else
                CurrentPlayingPitch.Text = "Current Pitch: #--"

            End If

        ElseIf Not vocalEvents Is Nothing AndAlso vocalEvents.Count > 0 Then

            CurrentPlayingPitch.Text = "Current Pitch: #" & findPitch(SongPos, 0).ToString

        End If

    End Sub

    ''' <summary>
    ''' Resets only the UltraStar timing state. The loaded Lyrics and the arrows are kept, and word
    ''' timing restarts from the first word.
    ''' </summary>
    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click

        OutputBox.Text = ""
        pageLength = 0

        currentWordPosition = 0
        updateCurrentWord()

        lyricStart = -1
        lastLyricEnd = 0

        currentPage = 0
        ' wordsOnPage is cleared from index 0 through MAX_PAGES inclusive.
        For i As Integer = 0 To MAX_PAGES
            wordsOnPage(i) = 0
        Next

    End Sub

    ''' <summary>
    ''' The options file is read before anything else, so the saved paths are set before any dialog
    ''' opens.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If System.IO.File.Exists(SEOptions) Then loadOptions()


        Me.Text = VERSION

        
        ' The program ends if the media player object can't be created, because every playback
        ' path uses Player.
        Try
            Player = New WMPLib.WindowsMediaPlayer
        Catch ex As Exception
            MsgBox("Error loading the Windows Media Player object. Please try re-installing Windows Media Player.", vbOKOnly, "Critical Error")
            End
        End Try
        If Player Is Nothing Then
            MsgBox("Windows Media Player object uninitialized. Please re-install Windows Media Player.", vbOKOnly, "Not Initialized")
            End
        End If

        Player.settings.volume = 100

        ' Recording is set up on the default device, -1.
        Bass.BASS_RecordInit(-1)


        ' Maps the 4097 bins from 0 to half of an 8192-point FFT at RECORDING_FREQ to frequencies
        ' in hertz.
        For i As Integer = 0 To 4096
            FrequencyTable(i) = Utils.FFTIndex2Frequency(i, 8192, RECORDING_FREQ)
        Next


        ' The delegate is kept in a field, so it stays referenced while native code may call it.
        _myRecProc = New RECORDPROC(AddressOf MyRecording)


        ' The handler is called directly so its setup runs even if setting the index raised no
        ' change event.
        PitchMethod.SelectedIndex = 0
        PitchMethod_SelectedIndexChanged(sender, e)

    End Sub

    Private Sub BrowseBI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseBI.Click
        If FindImg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            BackgroundPic.Text = FindImg.FileName
        End If
    End Sub

    ''' <summary>
    ''' The video path is picked with the same dialog that is used for images.
    ''' </summary>
    Private Sub BrowseBV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseBV.Click
        If FindImg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            BackgroundVid.Text = FindImg.FileName
        End If
    End Sub

    Private Sub BrowseCI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseCI.Click
        If FindImg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            CoverPic.Text = FindImg.FileName
        End If
    End Sub

    Private Sub ClearSM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearSM.Click
        clearAllArrows()
    End Sub

    ''' <summary>
    ''' Clears every freeze start ("2") in one arrow row. For each one, EndFreezeArrowBeat finds the
    ''' row where it ends, and the same column is set to "0" in both rows. The loop stops when the
    ''' row has no "2" left. For example, "0200" at row 10 that ends at row 14 leaves column 1 as
    ''' "0" in both rows.
    ''' </summary>
    Private Sub RemoveFreezeArrows(ByVal arrowPos As Integer, ByRef AllModifiedArrows() As String)

        Dim Found As Integer = -1
        Do
            Found = AllModifiedArrows(arrowPos).IndexOf("2")
            If Found > -1 Then
                Dim EndBeat As Integer = EndFreezeArrowBeat(arrowPos, Found)
                AllModifiedArrows(EndBeat) = AllModifiedArrows(EndBeat).Remove(Found, 1)
                AllModifiedArrows(EndBeat) = AllModifiedArrows(EndBeat).Insert(Found, "0")
                AllModifiedArrows(arrowPos) = AllModifiedArrows(arrowPos).Remove(Found, 1)
                AllModifiedArrows(arrowPos) = AllModifiedArrows(arrowPos).Insert(Found, "0")
            End If
        Loop While Found <> -1

    End Sub

    ''' <summary>
    ''' Writes one dance-single chart, eight rows per measure, with a "," after each measure. Whole
    ''' measures are written until one contains highestBeat. AllModifiedArrows is changed in place,
    ''' so each difficulty thins what the call before it left.
    ''' </summary>
    Private Sub SaveArrows(ByRef AllModifiedArrows() As String, ByRef outSMFile As IO.StreamWriter, ByVal diff As String, ByVal highestBeat As Integer)


        outSMFile.WriteLine("#NOTES:")
        outSMFile.WriteLine("   dance-single:")
        outSMFile.WriteLine("   Standard:")

        outSMFile.WriteLine("   " & diff & ":")

        ' The difficulty's meter, 6, 4 or 2, follows its name.
        Select Case diff
            Case "medium"
                outSMFile.WriteLine("   6:")
            Case "easy"
                outSMFile.WriteLine("   4:")
            Case "beginner"
                outSMFile.WriteLine("   2:")

        End Select

        ' The five radar values are fixed for every chart.
        outSMFile.WriteLine("   0.300,0.300,0.300,0.300,0.300:")

        Dim j As Integer = 0

        Dim toggle As Boolean = True

        Do
            For i As Integer = j To (j + 7)
                Select Case diff
                    Case "easy"
                        ' Easy: when a row and the row after it both have arrows ("3" freeze ends
                        ' don't count), the taps and freezes in the next row are removed. This
                        ' leaves no two arrow rows in a row up to highestBeat.
                        If AllModifiedArrows(i).Replace("3", "0") <> "0000" AndAlso i < highestBeat AndAlso AllModifiedArrows(i + 1).Replace("3", "0") <> "0000" Then
                            AllModifiedArrows(i + 1) = AllModifiedArrows(i + 1).Replace("1", "0")
                            RemoveFreezeArrows(i + 1, AllModifiedArrows)
                        End If
                    Case "beginner"
                        ' Beginner: toggle flips at every arrow row, starting from True, so the
                        ' first arrow row is kept, the second is cleared, and so on.
                        If AllModifiedArrows(i).Replace("3", "0") <> "0000" Then
                            toggle = Not toggle
                        End If
                        If toggle Then
                            AllModifiedArrows(i) = AllModifiedArrows(i).Replace("1", "0")
                            RemoveFreezeArrows(i, AllModifiedArrows)
                        End If

                End Select
                outSMFile.WriteLine(AllModifiedArrows(i))
            Next
            outSMFile.WriteLine(",")
            j += 8
        Loop While j <= highestBeat

        ' A closing measure of four empty rows ends the chart.
        outSMFile.WriteLine("0000")
        outSMFile.WriteLine("0000")
        outSMFile.WriteLine("0000")
        outSMFile.WriteLine("0000")
        outSMFile.WriteLine(";")

    End Sub

    ' Copies a file into the song folder. A file that already is the target is left as it is,
    ' because copying a file onto itself empties it under Mono.
    Private Sub CopySongFile(ByVal source As String, ByVal songFolder As String)
        Dim target As String = songFolder & "/" & IO.Path.GetFileName(source)
        ' Full paths are compared so that the same file reached by two different paths counts as
        ' one. Any other existing target is overwritten.
        If IO.Path.GetFullPath(source) <> IO.Path.GetFullPath(target) Then IO.File.Copy(source, target, True)
    End Sub

    ''' <summary>
    ''' Writes the StepMania .sm file with medium, easy and beginner charts built from AllArrows,
    ''' then copies the song next to it.
    ''' </summary>
    Private Sub SaveSM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveSM.Click

        If Not IO.File.Exists(SongFile) Then
            MsgBox("Song file does not exist!", vbOKOnly, "Song File Not Found")
            Return
        End If

        If Not IO.Directory.Exists(SongsDirectory) Then
            MsgBox("Songs directory does not exist!", vbOKOnly, "Songs Directory Not Found")
            Return
        End If

        If Val(BPM.Text) = 0 Then
            MsgBox("BPM are set incorrectly!", vbOKOnly, "Beats Per Minute Invalid")
            Return
        End If


        Dim OutSMFile As IO.StreamWriter
        Dim SongName As String = IO.Path.GetFileNameWithoutExtension(SongFile)
        
        Dim songFolder As String = SongsDirectory & "/SongEasy Songs/" & SongName
        Dim targetSMFile As String = songFolder & "/" & SongName & ".sm"


        Try
            IO.Directory.CreateDirectory(songFolder)
            OutSMFile = New IO.StreamWriter(targetSMFile, False)
        Catch ex As Exception
            MsgBox("Could not save to '" & songFolder & "', make sure you have the correct permissions.")
            Return
        End Try


        OutSMFile.WriteLine("#TITLE:" & SongName & ";")
        OutSMFile.WriteLine("#ARTIST:" & SongName & ";")
        OutSMFile.WriteLine("#MUSIC:" & IO.Path.GetFileName(SongFile) & ";")


        If IO.File.Exists(CoverPic.Text) Then

            OutSMFile.WriteLine("#BANNER:" & IO.Path.GetFileName(CoverPic.Text) & ";")
            Try
                CopySongFile(CoverPic.Text, songFolder)
            Catch ex As Exception
            End Try
        End If

        ' A background video takes priority over a background picture, and only one of them is
        ' written and copied.
        If IO.File.Exists(BackgroundVid.Text) Then

            OutSMFile.WriteLine("#BACKGROUND:" & IO.Path.GetFileName(BackgroundVid.Text) & ";")
            Try
                CopySongFile(BackgroundVid.Text, songFolder)
            Catch ex As Exception
            End Try
        ElseIf IO.File.Exists(BackgroundPic.Text) Then
            OutSMFile.WriteLine("#BACKGROUND:" & IO.Path.GetFileName(BackgroundPic.Text) & ";")
            Try
                CopySongFile(BackgroundPic.Text, songFolder)
            Catch ex As Exception
            End Try
        End If


        ' highestBeat is the highest fifth space-separated field (the end beat) over all the lines of
        ' SMOut, because an arrow placed after a rewind can lie before earlier ones.
        Dim SplitOutPut() As String = SMOut.Text.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Dim highestBeat As Integer = 0
        For Each line As String In SplitOutPut
            Dim SmResults() As String = line.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            highestBeat = Math.Max(highestBeat, Val(SmResults(4)))
        Next

        ' A single BPM starts at beat 0, using the BPM text as typed.
        OutSMFile.WriteLine("#BPMS:0=" & BPM.Text & ";")
        ' With the "#.###" format, 0.25 is written as ".25".
        OutSMFile.WriteLine("#OFFSET:" & Val(firstBeat.Text).ToString("#.###") & ";")


        ' The preview always starts at 20 s and lasts 20 s.
        OutSMFile.WriteLine("#SAMPLESTART:20.0;")
        OutSMFile.WriteLine("#SAMPLELENGTH:20.0;")

        ' The row strings are copied so that thinning for easier charts never changes AllArrows.
        Dim AllModifiedArrows(MAX_ARROWS) As String


        For i As Integer = 0 To MAX_ARROWS
            AllModifiedArrows(i) = AllArrows(i)
        Next

        ' The order matters: easy is thinned from the medium rows, and beginner from the easy
        ' rows.
        SaveArrows(AllModifiedArrows, OutSMFile, "medium", highestBeat)
        SaveArrows(AllModifiedArrows, OutSMFile, "easy", highestBeat)
        SaveArrows(AllModifiedArrows, OutSMFile, "beginner", highestBeat)

        OutSMFile.Close()

        Try
            ' The asterisk (*) wildcard isn't working using CopyDirectory
            CopySongFile(SongFile, songFolder)
        Catch ex As Exception
            MsgBox("Could not copy the song file to '" & songFolder & "', make sure you have the correct permissions.")
            Return
        End Try


        ' The Cache folder is the one next to SongsDirectory, and it is deleted with all its
        ' contents.
        If MsgBox("StepMania song saved with 3 difficulties. Do you want to delete the Cache? (this will force StepMania to re-read Songs information)", MsgBoxStyle.YesNo, "Saved. Delete Cache?") = MsgBoxResult.Yes Then
            Try
                IO.Directory.Delete(SongsDirectory & "/../Cache", True)
            Catch ex As Exception
                MsgBox("Error finding the Cache directory. You either have the wrong 'Songs' directory, incorrect permissions, or the Cache folder has already been deleted.", MsgBoxStyle.OkOnly, "Cache Not Found")
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Each press lowers the speed by 10, down to 20, and applies it at once.
    ''' </summary>
    Private Sub SlowB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlowB.Click
        Dim newSpeed As Integer = Val(SongSpeed.Text) - 10
        If newSpeed < 20 Then newSpeed = 20

        SongSpeed.Text = newSpeed.ToString

        setSpeed()
    End Sub

    ''' <summary>
    ''' Each press raises the speed by 10, up to 170, and applies it at once.
    ''' </summary>
    Private Sub FastB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FastB.Click
        Dim newSpeed As Integer = Val(SongSpeed.Text) + 10
        If newSpeed > 170 Then newSpeed = 170

        SongSpeed.Text = newSpeed.ToString

        setSpeed()

    End Sub


    ''' <summary>
    ''' Imports a MIDI file and lists its tracks. Track names and tempo are read from the text form
    ''' of each event.
    ''' </summary>
    Private Sub PickMIDIButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PickMIDIButton.Click

        FindMIDI.InitialDirectory = IO.Path.GetDirectoryName(MIDIDir)

        If FindMIDI.ShowDialog() = Windows.Forms.DialogResult.OK Then
            MidiSong = Toub.Sound.Midi.MidiSequence.Import(FindMIDI.FileName)

            ' A new MIDI file discards the previous track and instrument choices and any vocal
            ' events taken from them.
            If Not MidiSong Is Nothing Then

                MIDIDir = FindMIDI.FileName
                saveOptions()

                MidiStatus.Text = "MIDI loaded: " & MidiSong.NumberOfTracks.ToString & " tracks."
                TrackList.Items.Clear()
                TrackList.Text = ""
                SelectedTrack = Nothing
                InstrumentList.Items.Clear()
                InstrumentList.Text = ""

                vocalEvents = Nothing

                midiFileName = FindMIDI.FileName

                For Each songTrack As Toub.Sound.Midi.MidiTrack In MidiSong.GetTracks

                    Dim noName As Boolean = False

                    ' The fourth tab-separated field of a track name event is used as the name.
                    ' Across all tracks, the last tempo event found sets MidiTempo.
                    For i As Integer = 0 To (songTrack.Events.Count - 1)
                        If songTrack.Events.Item(i).ToString.IndexOf("SequenceTrackName") > -1 Then
                            Dim NameInfo() As String = songTrack.Events.Item(i).ToString.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            TrackList.Items.Add(NameInfo(3))
                            noName = True
                        End If
                        If songTrack.Events.Item(i).ToString.IndexOf("Tempo") > -1 Then
                            Dim TempoInfo() As String = songTrack.Events.Item(i).ToString.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            MidiTempo = Val(TempoInfo(3))
                        End If
                    Next

                    ' noName turns True once a name event is found. Tracks without one are listed
                    ' as "(unnamed track)".
                    If Not noName Then TrackList.Items.Add("(unnamed track)")
                Next

            Else
                MidiStatus.Text = "MIDI failed to load."
            End If

        End If

    End Sub

    ''' <summary>
    ''' Plays the selected track alone. The track is saved as a one-track file with the song's
    ''' division, and that file is played through the same player.
    ''' </summary>
    Private Sub PlayTrack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayTrack.Click

        If SelectedTrack Is Nothing OrElse SelectedTrack.Events.Count = 0 Then Exit Sub

        
        Dim TempSequence As New Toub.Sound.Midi.MidiSequence(0, MidiSong.Division)
        TempSequence.AddTrack(SelectedTrack)

        Dim MidiLocation As String = Application.StartupPath & "/track.mid"

        ' The player is unloaded before track.mid is rewritten and loaded again.
        Player.URL = ""
        TempSequence.Save(MidiLocation)
        Player.URL = MidiLocation
        MidiTimeOffset = 0

        ' Speeds above 100 are reset to 100, and the speed buttons stay off until Pause or the
        ' timer sees the player stopped.
        If Val(SongSpeed.Text) > 100 Then SongSpeed.Text = "100"
        FastB.Enabled = False
        SlowB.Enabled = False

        setSpeed()
        Player.controls.play()
        SongDuration = -1

    End Sub


End Class
