' Handles the editor's keyboard timing. Key presses read the song position from the media player,
' plus MidiTimeOffset, and turn it into three kinds of output: lyric note lines in OutputBox,
' arrow steps in AllArrows and the SMOut log, and pitches in modifiedPitchLyrics. Times become
' beat numbers through timeToBeatNumber and go back through BeatNumbertoTime; both use BPM.Text
' and the offset in firstBeat.Text, which the f and b keys set. lyricStart and StartArrow work as
' press states: -1 means idle, and a key-down only records a start time from that state. The c, r
' and x keys undo the last arrow, pitch line or lyric and seek playback back through
' SetNewPosition, while the options persist as six lines that saveOptions writes and loadOptions
' reads in the same order.
Imports System.IO
Imports SdlDotNet
Imports Toub.Sound.Midi
Imports Bass.Net
Imports System.Math
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one value per line in a fixed order that loadOptions reads back line by line, so
    ''' adding or reordering a setting means changing both methods together. Check boxes are written
    ''' as True or False text, and any I/O error is swallowed.
    ''' </summary>
    Private Sub saveOptions()
        Try
            Dim writer As New StreamWriter(SEOptions)
            writer.WriteLine(SongsDirectory)
            writer.WriteLine(MIDIDir)
            writer.WriteLine(MP3Dir)
            writer.WriteLine(RecThresh.Text)
            writer.WriteLine(UseGoldNotes.Checked)
            writer.WriteLine(KeepDashes.Checked)
            writer.Close()
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    Private Sub loadOptions()
        ' A missing file leaves every setting as it is and skips SetSongDir, so the song picker
        ' keeps its current state.
        If Not File.Exists(SEOptions) Then Exit Sub
        Try
            Using reader As New StreamReader(SEOptions)
                SongsDirectory = reader.ReadLine
                MIDIDir = reader.ReadLine
                MP3Dir = reader.ReadLine
                RecThresh.Text = reader.ReadLine
                ' These lines are converted to Boolean implicitly; if one fails to convert, the
                ' Catch keeps the values already assigned and skips the rest, including
                ' SetSongDir.
                UseGoldNotes.Checked = reader.ReadLine
                KeepDashes.Checked = reader.ReadLine
            End Using
            ' SetSongDir runs only after a full read; it saves the options again when the folder
            ' exists and otherwise blanks SongsDirectory.
            SetSongDir()

        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Seeks playback to a frame-aligned time, but only while the player is playing or paused; when
    ''' stopped, calls such as the undo keys' rewinds have no effect.
    ''' </summary>
    Public Sub SetNewPosition(ByVal sec As Double)
        If Player Is Nothing Then Exit Sub
        If (Player.playState = WMPLib.WMPPlayState.wmppsPlaying) Or Player.playState = WMPLib.WMPPlayState.wmppsPaused Then
            ' Mod binds tighter than subtraction, so this is sec minus its remainder within one
            ' MP3_FRAME_LENGTH, plus 1 ms: the seek lands just after the start of the frame that
            ' holds sec. A negative sec has a negative remainder, so it moves toward zero instead.
            Dim newpos As Double = sec - (sec Mod (MP3_FRAME_LENGTH) - 1 / 1000)
            If Player.playState = WMPLib.WMPPlayState.wmppsPlaying Then
                Player.controls.pause()
            End If
            Player.controls.currentPosition = newpos
            ' A playing player is paused before the seek and is not resumed here; waitToPlay is
            ' set to 30 in both the playing and the paused case.
            waitToPlay = 30
        End If
    End Sub

    Private Sub SetSongDir()            'validates the Songs Directory and saves the options
        If Directory.Exists(SongsDirectory) Then

            PickSongButton.Enabled = True
            saveOptions()
            SongsDirLabel.Text = SongsDirectory
            ScrollToBottom(SongsDirLabel)
        Else
            SongsDirLabel.Text = "Songs Directory Not Set"
            PickSongButton.Enabled = False
            ' Blanking the path means the next saveOptions writes an empty first line and the
            ' folder dialog opens with nothing preselected.
            SongsDirectory = ""
        End If
    End Sub

    Public Sub SetSongDirButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetSongDirButton.Click
        ' Preselects the current folder; on Cancel SongsDirectory is kept, and SetSongDir still
        ' rechecks it.
        FindFolder.SelectedPath = SongsDirectory
        If FindFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SongsDirectory = FindFolder.SelectedPath
        End If
        SetSongDir()      'checks if dir is valid and enables pick-a-song button if it is

    End Sub

    ''' <summary>
    ''' Starts a pitch capture for the current line, but only from the idle state lyricStart = -1.
    ''' With PitchMethod at index 0 it stores the press time for N_Key_Up's midpoint lookup;
    ''' otherwise it starts a fresh sample tally.
    ''' </summary>
    Public Sub N_Key_Down(ByVal tme As Double)
        If lyricStart <> -1 Then Exit Sub
        ' This is recorded before the checks below, so the r key can rewind to this moment even
        ' when no capture starts.
        NoteAddedTime(currentPitchLine) = tme
        If Me.PitchMethod.SelectedIndex = 0 Then
            If vocalEvents Is Nothing OrElse vocalEvents.Count = 0 Then Exit Sub
            If modifiedPitchLyrics Is Nothing OrElse modifiedPitchLyrics.Length = 0 Then Exit Sub
            lyricStart = tme
        Else
            ' The twelve counters are the tally N_Key_Up reads, and -2 marks the line as being
            ' sampled rather than timed.
            For i As Integer = 0 To 11
                notesGathered(i) = 0
            Next
            lyricStart = -2
        End If
        CurrentPitchWord.ForeColor = HIGHLIGHT_COLOR
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        saveOptions()
    End Sub

    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The position is sampled once before dispatch, so every key uses the same moment.
        Dim tme As Double = getSongPos()
        Select Case e.KeyCode
            Case Keys.N
                N_Key_Down(tme)
            Case Keys.L
                ' Starts timing the current word only when words remain and nothing is already
                ' being timed; lyricStart then holds the press time.
                If (Lyrics Is Nothing OrElse Lyrics.Length = 0) OrElse currentWordPosition >= Lyrics.Length Then Exit Sub
                If lyricStart <> -1 Then Exit Sub
                lyricStart = tme
                CurrentWord.ForeColor = HIGHLIGHT_COLOR
            Case Keys.W
                ' A value other than -1 means the key is already down, so keyboard auto-repeat
                ' keeps the first press time. Indices follow A=0, S=1, W=2, D=3, the same order
                ' the c key maps Left, Down, Up and Right to.
                If StartArrow(2) <> -1 Then Exit Sub
                StartArrow(2) = tme
                WLab.ForeColor = HIGHLIGHT_COLOR

            Case Keys.S
                If StartArrow(1) <> -1 Then Exit Sub
                StartArrow(1) = tme
                SLab.ForeColor = HIGHLIGHT_COLOR

            Case Keys.A
                If StartArrow(0) <> -1 Then Exit Sub
                StartArrow(0) = tme
                ALab.ForeColor = HIGHLIGHT_COLOR

            Case Keys.D
                If StartArrow(3) <> -1 Then Exit Sub
                StartArrow(3) = tme
                DLab.ForeColor = HIGHLIGHT_COLOR

        End Select
    End Sub


    ''' <summary>
    ''' Adding MidiTimeOffset keeps positions on the full song's timeline while a trimmed MIDI from
    ''' makeNewMidi is playing. With no player the result is 0.
    ''' </summary>
    Public Function getSongPos() As Double
        If Player Is Nothing = False Then
            Return Player.controls.currentPosition + MidiTimeOffset
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Example: BPM 120 with multiplier 4 gives a beat length of 60 / 480 = 0.125 s, so 1.3 s maps
    ''' to 10.4 and rounds to beat 10. Val reads only the leading number, so a BPM box showing "15
    ''' Taps.." counts as 15.
    ''' </summary>
    Public Function timeToBeatNumber(ByVal tme As Double, ByVal multiplier As Double) As Integer
        ' returns the beat position for a given time with the specified BPM multiplier
        Dim beatLength As Double = (Val(BPM.Text) * multiplier) ^ -1 * 60   ' and 60 secs / min
        ' Math.Round sends halves to the even neighbour, so 10.5 becomes 10 and 11.5 becomes 12.
        Return Round(tme / beatLength)

    End Function

    ''' <summary>
    ''' This is the unrounded inverse of timeToBeatNumber: beat 10 at BPM 120 with multiplier 4
    ''' gives 10 / 480 * 60 = 1.25 s.
    ''' </summary>
    Public Function BeatNumbertoTime(ByVal beat As Double, ByVal multiplier As Double) As Double
        ' returns the time for a given beat number with the specified BPM multiplier
        Return beat / (Val(BPM.Text) * multiplier) * 60
    End Function

    ''' <summary>
    ''' Appends one note line to OutputBox: the start and length become beats, a ':' or gold '*'
    ''' marker is chosen, and the word follows a fixed 64 in the fourth field, the same position
    ''' where N_Key_Up writes pitches into modifiedPitchLyrics.
    ''' </summary>
    Private Sub addLyric(ByVal Lyric As String, ByVal startLyric As Double, ByVal LyricBeatLength As Double)
        ' The start is measured from the firstBeat.Text offset, and the x key adds that offset
        ' back when turning beats into times. The length is a duration, so it needs no offset.
        startLyric = timeToBeatNumber(startLyric - Val(firstBeat.Text), BEAT_MULTIPLIER_FOR_ULTRASTAR)
        LyricBeatLength = timeToBeatNumber(LyricBeatLength, BEAT_MULTIPLIER_FOR_ULTRASTAR)

        Dim lastChar As String
        Dim sign As String = ":"
        ' Only notes longer than 3 eighth-beats can be gold, and then with a 1 in 15 chance,
        ' because Next(0, SPECIAL_NOTE_PER_NOTES_FOR_ULTRASTAR) returns 0 to 14.
        If (UseGoldNotes.Checked And Round(LyricBeatLength) > 3 And randNum.Next(0, SPECIAL_NOTE_PER_NOTES_FOR_ULTRASTAR) = 0) Then sign = "*"
        ' A trailing '@' marks a word that runs into the next note: it is shown as '-' and gets no
        ' trailing space or pageLength step. The '@' test below reads the unmodified Lyric, so it
        ' still works when dashes are dropped.
        Dim lyr As String = Lyric.Replace("@", "-")
        If Not (KeepDashes.Checked) Then lyr = lyr.Replace("-", "")
        OutputBox.Text = OutputBox.Text & sign & " " & Round(startLyric).ToString & " " & Round(LyricBeatLength).ToString & " 64 " & lyr
        ' Lyric must be non-empty, since its last character is taken with Substring.
        lastChar = Lyric.Substring(Lyric.Length - 1, 1)
        If Not (lastChar = "@") Then
            OutputBox.Text = OutputBox.Text & " "
            pageLength = pageLength + 1
        End If
        OutputBox.Text = OutputBox.Text & vbCrLf

        ScrollToBottom(OutputBox)

    End Sub

    ''' <summary>
    ''' Writes a page-break line of the form '- beat', using the same offset and rounding as
    ''' addLyric; the x key recognises these lines by their leading '-'.
    ''' </summary>
    Private Sub addPageBreak(ByVal startBreak As Double)
        startBreak = timeToBeatNumber(startBreak - Val(firstBeat.Text), BEAT_MULTIPLIER_FOR_ULTRASTAR)
        OutputBox.Text = OutputBox.Text & "- " & Round(startBreak).ToString & vbCrLf
    End Sub


    Private Function removeLine(ByRef txtBox As TextBox) As String()       'removes the last line from the text box and returns all of its lines
        ' Splitting on both CR and LF with RemoveEmptyEntries drops blank lines, so the box is
        ' rebuilt without them. The returned array still holds the removed line last; for an empty
        ' box it is empty and the box stays empty.
        Dim newText() As String = txtBox.Text.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        txtBox.Text = ""
        For i As Integer = 0 To newText.Length - 2
            txtBox.Text = txtBox.Text & newText(i) & vbCrLf
        Next
        Return newText
    End Function


    ''' <summary>
    ''' Rewrites tempMIDI so playback can start near trimToStart. In each track, events before that
    ''' time get a zero delta and so all fire at the start, while later events keep their deltas.
    ''' The returned offset lets getSongPos map the trimmed file's clock back to the original
    ''' timeline.
    ''' </summary>
    Private Function makeNewMidi(ByVal trimToStart As Double) As Double             'saves a new MIDI with the events before the given time collapsed and returns the time offset of the first remaining event
        If trimToStart < 0 Then trimToStart = 0
        Dim newMidiOffset As Double = 0
        Dim resEvents() As String
        Dim thisTrackTime As Long
        Dim thisScaleEventTime As Double

        'Set up new MIDI
        Dim s1 As MidiSequence = MidiSequence.Import(tempMIDI)
        Dim t1() As MidiTrack = s1.GetTracks

        For i As Integer = 0 To t1.Length - 1
            thisTrackTime = 0
            For j As Integer = 0 To t1(i).Events.Count - 1
                ' Deltas accumulate into this track's absolute tick, which getSecondFromMidiTick
                ' turns into seconds.
                thisTrackTime = thisTrackTime + t1(i).Events(j).DeltaTime
                thisScaleEventTime = getSecondFromMidiTick(thisTrackTime)

                If thisScaleEventTime < trimToStart Then
                    ' Zeroing the delta keeps the event, so earlier events still take effect, but
                    ' moves it to the start.
                    t1(i).Events(j).DeltaTime = 0
                Else
                    resEvents = t1(i).Events(j).ToString.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' The first kept event is treated as playing at its own delta time, so the
                    ' offset is its original time minus that delta. Example: an event at 12 s with
                    ' a 3 s delta gives an offset of 9 s. Each track that reaches the trim point
                    ' overwrites the offset, so the last such track's value is returned, or 0 if
                    ' none does.
                    newMidiOffset = -getSecondFromMidiTick(t1(i).Events(j).DeltaTime) + thisScaleEventTime
                    Exit For
                End If
            Next
        Next
        ' The changed sequence is saved to midiTrimmedFN; tempMIDI is only read.
        s1.Save(midiTrimmedFN)
        Return newMidiOffset



    End Function


    Private Sub MainForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim tme As Double = getSongPos()
        Select Case Char.ToLower(e.KeyChar())
            Case "f"
                ' Sets only the beat offset, keeping BPM: how far tme lies into its beat becomes
                ' the negated firstBeat. Example: at BPM 120 a beat lasts 0.5 s, so at 10.2 s beat
                ' 20 began at 10.0 and firstBeat becomes -0.2.
                Dim beatLength As Double = (Val(BPM.Text)) ^ -1 * 60
                Dim currentBeat As Integer = Math.Floor(tme / beatLength)
                Dim firstBeatTime As Double = tme - currentBeat * beatLength

                ' The '#.####' format omits the leading zero, giving text such as '-.2', which Val
                ' still reads as -0.2.
                firstBeat.Text = (-firstBeatTime).ToString("#.####")
            Case "b"
                ' An empty BPM box starts a new tap run, with this tap as the reference time.
                ' Until the box is cleared, every later tap extends the same run, even after the
                ' final BPM or an error is shown.
                If BPM.Text.Length = 0 Then
                    beatStart = tme
                    BPM.Text = "15 Taps.."
                    firstBeat.Text = "15 Taps.."
                    beatHits = 0
                Else
                    Dim newBeatTime As Double = tme - beatStart
                    beatHits = beatHits + 1
                    ' This is the average interval since the first tap. Example: taps at 2.0, 2.5
                    ' and 3.0 s give 1.0 / 2 = 0.5 s, which is 60 / 0.5 = 120 BPM once enough taps
                    ' exist.
                    Dim totalBeatLength As Double = newBeatTime / beatHits
                    ' A tap at the same position as the first would give a zero interval and
                    ' divide by zero below.
                    If totalBeatLength = 0 Then
                        BPM.Text = "Error!"
                        Exit Select
                    End If
                    Dim currentBeat As Integer = Math.Floor(tme / totalBeatLength)
                    Dim firstBeatTime As Double = tme - currentBeat * totalBeatLength

                    ' Until BEATS_TO_TAP taps have followed the first, both boxes show a
                    ' countdown; after that they show the averaged BPM and an offset computed as
                    ' for the f key.
                    If beatHits < BEATS_TO_TAP Then
                        BPM.Text = (BEATS_TO_TAP - beatHits).ToString & " Taps.."
                        firstBeat.Text = (BEATS_TO_TAP - beatHits).ToString & " Taps.."
                    Else
                        BPM.Text = (60 / totalBeatLength).ToString("#.###")
                        firstBeat.Text = (-firstBeatTime).ToString("#.####")
                    End If
                End If

            Case "c"
                If SMOut.Text.Length = 0 Then Exit Sub
                If AllArrows Is Nothing OrElse AllArrows(0) Is Nothing Then Exit Sub

                ' Undoes the last arrow logged by PlaceArrow: the last SMOut line is removed and
                ' parsed as '+ direction code startBeat endBeat'.
                Dim splitText() As String = SMOut.Text.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                Dim lastArrow() As String = splitText(splitText.Length - 1).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                SMOut.Text = ""
                For i As Integer = 0 To splitText.Length - 2
                    SMOut.Text = SMOut.Text & splitText(i) & vbCrLf
                Next
                Me.ScrollToBottom(SMOut)

                Dim startArrowBeat As Integer = Val(lastArrow(3))
                Dim endArrowBeat As Integer = Val(lastArrow(4))
                Dim arrowDir As Integer
                ' Direction names come from KeyDirection.ToString in PlaceArrow and map back to
                ' the column order of AllArrows; a name that matches none of these leaves column
                ' 0.
                Select Case lastArrow(1)
                    Case "Left"
                        arrowDir = 0
                    Case "Down"
                        arrowDir = 1
                    Case "Up"
                        arrowDir = 2
                    Case "Right"
                        arrowDir = 3
                End Select

                ' Both the start and end slots are cleared; for taps and mines endBeat equals
                ' startBeat, so the same slot is cleared twice.
                AllArrows(startArrowBeat) = AllArrows(startArrowBeat).Remove(arrowDir, 1)
                AllArrows(startArrowBeat) = AllArrows(startArrowBeat).Insert(arrowDir, "0")
                AllArrows(endArrowBeat) = AllArrows(endArrowBeat).Remove(arrowDir, 1)
                AllArrows(endArrowBeat) = AllArrows(endArrowBeat).Insert(arrowDir, "0")
                ' Half-beat units and the first-beat offset match PlaceArrow, so playback rewinds to
                ' the undone arrow.
                SetNewPosition(BeatNumbertoTime(startArrowBeat, BEAT_MULTIPLIER_FOR_SM) - Val(firstBeat.Text) - CORRECTION_TIME)


            Case "r"            'reset current pitch line
                If modifiedPitchLyrics Is Nothing OrElse modifiedPitchLyrics.Length = 0 Then Exit Sub
                ' Resets the current pitch line: its text returns to the original, and confidence
                ' -1 keeps it out of recalculateConfidence's average. Playback then goes back to
                ' the time its note was started.
                lyricStart = -1
                CurrentPitchWord.ForeColor = NORMAL_COLOR
                modifiedPitchLyrics(currentPitchLine) = originalPitchLyrics(currentPitchLine)
                Confidence(currentPitchLine) = -1
                recalculateConfidence(1)

                Dim reselectLine As Boolean = Not (SelectPitchLine(-1))
                Dim RestartPos As Double = NoteAddedTime(currentPitchLine) - CORRECTION_TIME
                If Me.PitchMethod.SelectedIndex = 0 Then
                    If (vocalEvents Is Nothing OrElse vocalEvents.Count = 0) Then Exit Sub
                    Player.URL = ""

                    ' When SelectPitchLine(-1) reported success and the restart time is positive,
                    ' a trimmed MIDI plays with its offset, so getSongPos keeps reporting original
                    ' times; otherwise the full MIDI plays from the start with no offset.
                    If Not (reselectLine) And RestartPos > 0 Then
                        'build new midi with the MIDI notes only starting from line recording begin
                        MidiTimeOffset = makeNewMidi(RestartPos)
                        Player.URL = midiTrimmedFN
                    Else
                        MidiTimeOffset = 0
                        Player.URL = midiFileName
                    End If
                    setSpeed()
                    Player.controls.play()
                ElseIf Me.PitchMethod.SelectedIndex = 1 Then

                    ' In the other mode, playback restarts through PlayButton_Click when
                    ' SelectPitchLine(-1) returned False; otherwise SetNewPosition seeks, which
                    ' only acts while playing or paused.
                    If reselectLine Then
                        PlayButton_Click(sender, e)
                    Else
                        SetNewPosition(RestartPos)

                    End If
                End If

            Case "x"            'remove last line
                ' Undoes the last lyric note. It needs no note being timed and at least one placed
                ' word; with only one word placed, the whole output is cleared and playback goes
                ' to 0.
                If lyricStart <> -1 OrElse currentWordPosition = 0 OrElse Lyrics Is Nothing Then Exit Sub
                If (OutputBox.Text.Length = 0) Then Exit Sub
                Dim lastLine As String()
                If currentWordPosition = 1 Then 'the first line
                    ClearButton_Click(sender, e)
                    SetNewPosition(0)
                    Exit Sub
                Else
                    lastLine = removeLine(OutputBox)
                    ScrollToBottom(OutputBox)
                End If

                Dim lastRow() As String = lastLine(lastLine.Length - 1).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                Dim backup As Integer
                ' lastRow(4) is the word text of the removed line; pageLength loses its length,
                ' plus one more for the trailing space unless the word ends in '-'.
                backup = lastRow(4).Length
                If Not lastRow(4).Substring(backup - 1) = "-" Then backup = backup + 1
                pageLength = pageLength - backup
                ' If the line before the removed note is a page break, the break is removed too,
                ' the page index steps back and pageLength is restored from wordsOnPage.
                If lastLine(lastLine.Length - 2).StartsWith("-") Then
                    currentPage = currentPage - 1
                    pageLength = wordsOnPage(currentPage)
                    lastLine = removeLine(OutputBox)
                    ScrollToBottom(OutputBox)
                End If



                ' Either way, the second-to-last entry of lastLine is now the note line that ends
                ' OutputBox. Its start, and its start plus length, are turned back into times by
                ' adding the firstBeat.Text offset.
                lastRow = lastLine(lastLine.Length - 2).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                Dim totalBeatPos As Integer = Val(lastRow(1))
                Dim totalBeatLength As Integer = totalBeatPos + Val(lastRow(2))

                Dim timeStartLyric As Double = BeatNumbertoTime(totalBeatPos, BEAT_MULTIPLIER_FOR_ULTRASTAR) + Val(firstBeat.Text)
                ' Playback seeks to just before that note's start, so the removed word can be
                ' timed again after currentWordPosition steps back.
                lastLyricEnd = BeatNumbertoTime(totalBeatLength, BEAT_MULTIPLIER_FOR_ULTRASTAR) + Val(firstBeat.Text)
                SetNewPosition(timeStartLyric - CORRECTION_TIME)
                currentWordPosition = currentWordPosition - 1
                updateCurrentWord()

        End Select
    End Sub

    ''' <summary>
    ''' Every slot from 0 to MAX_ARROWS gets four '0' columns, one per direction, so PlaceArrow sees
    ''' every column as free. StartArrow entries return to -1, the idle value KeyDown checks.
    ''' </summary>
    Private Sub clearAllArrows()
        For i As Integer = 0 To MAX_ARROWS
            AllArrows(i) = "0000"
        Next
        For i As Integer = 0 To 4
            StartArrow(i) = -1
        Next
        SMOut.Text = ""
    End Sub


    ''' <summary>
    ''' Moving an empty selection to the end and scrolling to the caret keeps the newest appended
    ''' line visible.
    ''' </summary>
    Private Sub ScrollToBottom(ByRef txtBox As TextBox)
        txtBox.SelectionLength = 0
        txtBox.SelectionStart = txtBox.Text.Length
        txtBox.ScrollToCaret()
    End Sub


    ''' <summary>
    ''' Turns a press time and a release time into a step: both are shifted by firstBeat.Text and
    ''' rounded to beats. The start slot's direction column then gets a code, and the step is logged
    ''' to SMOut for the c key.
    ''' </summary>
    Private Sub PlaceArrow(ByVal keyDir As KeyDirection, ByVal startArrow As Double, ByVal endArrow As Double)
        If (AllArrows Is Nothing) OrElse AllArrows(0) Is Nothing Then Exit Sub
        Dim startBeat As Integer = timeToBeatNumber(startArrow + Val(firstBeat.Text), BEAT_MULTIPLIER_FOR_SM)
        Dim endBeat As Integer = timeToBeatNumber(endArrow + Val(firstBeat.Text), BEAT_MULTIPLIER_FOR_SM)
        ' Steps that fall before the first beat are dropped.
        If startBeat < 0 Or endBeat < 0 Then Exit Sub
        Dim arrowCode As String
        ' Shift makes a mine ('M') and a span of at most one beat unit makes a tap ('1'); both use
        ' only the start slot. Longer spans make a freeze, with '2' at the start and '3' at the
        ' end. Example: start 8 and end 9 give a tap at 8, while start 8 and end 12 give a freeze
        ' from 8 to 12.
        If My.Computer.Keyboard.ShiftKeyDown Then
            arrowCode = "M"
            endBeat = startBeat
        ElseIf endBeat - startBeat <= 1 Then

            arrowCode = "1"
            endBeat = startBeat
        Else
            arrowCode = "2"
        End If
        ' A column already set in the start slot is never overwritten, so a repeat press there
        ' logs nothing. A freeze's end slot is written without this check.
        If (AllArrows(startBeat).Substring(keyDir, 1)) = "0" Then
            If arrowCode = "2" Then
                AllArrows(endBeat) = AllArrows(endBeat).Remove(keyDir, 1)
                AllArrows(endBeat) = AllArrows(endBeat).Insert(keyDir, "3")
                EndFreezeArrowBeat(startBeat, keyDir) = endBeat
            End If
            AllArrows(startBeat) = AllArrows(startBeat).Remove(keyDir, 1)
            AllArrows(startBeat) = AllArrows(startBeat).Insert(keyDir, arrowCode)
            SMOut.Text = SMOut.Text & "+ " & keyDir.ToString & " " & arrowCode & " " & startBeat.ToString & " " & endBeat.ToString & vbCrLf
            ScrollToBottom(SMOut)

        End If
    End Sub

    ''' <summary>
    ''' Takes a weighted average of every line confidence that is not -1: the current pitch line
    ''' counts thisMultiplier times and every other line counts once. Example: a line at 80 plus the
    ''' current line at 50 with weight 4 give (80 + 200) / 5 = 56%. With nothing counted the result
    ''' is 0.
    ''' </summary>
    Private Sub recalculateConfidence(ByVal thisMultiplier As Integer)
        Dim totConfidence As Integer = 0
        Dim totMultiplier As Integer = 0
        For i As Integer = 0 To MAX_LYRICS
            If Confidence(i) > -1 Then
                If i = currentPitchLine Then
                    totConfidence = totConfidence + Confidence(i) * thisMultiplier
                    totMultiplier = totMultiplier + thisMultiplier
                Else
                    totConfidence = totConfidence + Confidence(i)
                    totMultiplier = totMultiplier + 1
                End If
            End If
        Next
        If totMultiplier = 0 Then
            CurrentRecordingConfidence = 0
        Else
            CurrentRecordingConfidence = Round(totConfidence / totMultiplier)
        End If
        LastNote.Text = "Confidence: " & CurrentRecordingConfidence.ToString & "%"


    End Sub


    ''' <summary>
    ''' Finishes a pitch capture: it picks a pitch, writes it into the fourth field of the current
    ''' line in modifiedPitchLyrics and moves on to the next line.
    ''' </summary>
    Private Sub N_Key_Up(ByVal tme As Double)
        Dim pitch As Integer
        If Me.PitchMethod.SelectedIndex = 0 Then
            If vocalEvents Is Nothing OrElse vocalEvents.Count = 0 Then Exit Sub
            ' The pitch is looked up at the midpoint between the press time held in lyricStart and
            ' this release.
            pitch = findPitch((lyricStart + tme) / 2, 0)
        ElseIf Me.PitchMethod.SelectedIndex = 1 Then
            Dim highestNote As Integer = 0
            Dim notesTot As Integer = 0
            For i As Integer = 0 To 11
                notesTot = notesTot + notesGathered(i)
                ' Because '>=' is used, the later bin wins ties, so with no samples at all the
                ' last bin is chosen.
                If notesGathered(i) >= highestNote Then
                    pitch = i - 3 + ULTRASTAR_PITCH_OFFSET
                    highestNote = notesGathered(i)
                End If
            Next
            If notesTot = 0 Then
                Confidence(currentPitchLine) = 0
            Else
                ' Confidence is the winning bin's percentage of all samples, e.g. 6 of 8 gives 75;
                ' the sample count then weights this line in the average.
                Confidence(currentPitchLine) = Round((100 * highestNote) / notesTot)
            End If
            recalculateConfidence(notesTot)
        End If
        CurrentPitchWord.ForeColor = NORMAL_COLOR

        If modifiedPitchLyrics Is Nothing OrElse modifiedPitchLyrics.Length = 0 Then Exit Sub
        Dim lineWords() As String = modifiedPitchLyrics(currentPitchLine).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        ' pitchPos is the index just past the fourth field and its following space, assuming
        ' single spaces and at least four fields. Example: ': 12 3 64 la ' gives 1 + 2 + 1 + 2 + 4
        ' = 10, the 'l'; with pitch 60 the line becomes ': 12 3 60 la '.
        Dim pitchPos As Integer = lineWords(0).Length + lineWords(1).Length + lineWords(2).Length + lineWords(3).Length + 4
        Dim textPieces() As String = modifiedPitchLyrics(currentPitchLine).Substring(0, pitchPos).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

        Dim newLyric As String = textPieces(0) & " " & textPieces(1) & " " & textPieces(2) & " " & pitch.ToString & " " & modifiedPitchLyrics(currentPitchLine).Substring(pitchPos)
        If Me.PitchMethod.SelectedIndex = 0 Then LastNote.Text = "Last Pitch Added: #" & pitch.ToString
        modifiedPitchLyrics(currentPitchLine) = newLyric
        ' When no next line can be selected, lyricStart becomes -3, so N_Key_Down refuses new
        ' captures. Otherwise -1 makes the next capture possible.
        If Not (Me.SelectPitchLine(1)) Then
            CurrentPitchWord.Text = "No words remaining!"
            lyricStart = -3
        Else
            lyricStart = -1
        End If

    End Sub


End Class
