' Drives the form's pitch and project-file work. Picking a MIDI track and instrument builds
' vocalEvents, with absolute tick times kept in vocalTimes. makeVocalTrack writes those events to
' tempMIDI for playback, and findPitch scans them to report the pitch sounding at a given time; it
' can instead read an FFT of the live recording that PitchMethod_SelectedIndexChanged starts.
' BeginPitchRecording_Click loads a song's .txt note file into two line arrays and reads its
' header, then SelectPitchLine and getNextWordLine walk its note lines, and SavePitch_Click writes
' modifiedPitchLyrics back. LoadStepsButton_Click turns the medium block of a .sm file into lines
' in SMOut, and FindNotesFile is the shared lookup behind every button that opens a project file.
Imports Toub.Sound.Midi
Imports SdlDotNet.Audio
Imports System.IO
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Midi
Imports Un4seen.Bass.AddOn.Enc
Imports Un4seen
Imports System.Windows.Forms

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Values follow the column order of a four-character step row, from column 0 Left to column 3
    ''' Right; LoadStepsButton_Click casts the column index to this enum and writes its name into
    ''' SMOut.
    ''' </summary>
    Public Enum KeyDirection As Integer
        Left = 0
        Down = 1
        Up = 2
        Right = 3
    End Enum

    ''' <summary>
    ''' Fills InstrumentList from the ProgramChange events of the chosen track, skipping names
    ''' already listed so each instrument appears once; the SelectedTrack set here is what
    ''' InstrumentList_SelectedIndexChanged reads later.
    ''' </summary>
    Private Sub TrackList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackList.SelectedIndexChanged
        'Initialize selections to Strings
        Dim MyTracks As MidiTrack()
        Dim CurrentTrack As MidiEventCollection
        Dim MyEvent As String
        Dim MyEventArray As String()
        Dim i As Integer = 0

        MyTracks = MidiSong.GetTracks

        SelectedTrack = MyTracks(TrackList.SelectedIndex)

        'clear current instructions
        InstrumentList.Items.Clear()
        InstrumentList.Text = ""
        CurrentTrack = SelectedTrack.Events

        'Read through selected track and add any used instruments to the combobox
        For i = 0 To SelectedTrack.Events.Count - 1

            MyEvent = CurrentTrack(i).ToString()
            If MyEvent.IndexOf("ProgramChange") > -1 Then
                ' Event text is split on tabs with empty entries dropped; a ProgramChange must
                ' yield at least four fields, with the instrument name at index 3.
                MyEventArray = MyEvent.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

                If Not InstrumentList.Items.Contains(MyEventArray(3)) Then
                    InstrumentList.Items.Add(MyEventArray(3))
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Rebuilds vocalEvents from SelectedTrack: every event that is not a NoteOn is kept, and
    ''' NoteOn events are kept only on vocalChannel. Each kept event is preceded by a Delay lyric
    ''' and both get an entry in vocalTimes, so index i in vocalEvents always matches index i in
    ''' vocalTimes, which findPitch depends on.
    ''' </summary>
    Private Sub InstrumentList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstrumentList.SelectedIndexChanged
        'Initialize Variables
        vocalEvents = New MidiEventCollection()
        Dim CurrentTrack As MidiEventCollection
        Dim MyEvent As String
        Dim MyEventArray As String()
        Dim MyLyric As Lyric
        Dim CurrentChannel As Integer = -1
        Dim totalTime As Long = 0 ' cumulative of every event
        Dim delayTime As Long = 0 ' how much to delay next note (all notes that have no pitch)
        Dim vocalCount As Integer = 0
        Dim i As Integer

        'Set vocalChannel to Selected Instrument
        'We don't care about the drums, etc
        CurrentTrack = SelectedTrack.Events
        For i = 0 To SelectedTrack.Events.Count - 1

            ' totalTime is the absolute tick position of event i, counted over all events,
            ' including the ones that get dropped.
            totalTime += CurrentTrack(i).DeltaTime
            MyEvent = CurrentTrack(i).ToString()
            MyEventArray = MyEvent.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

            If MyEvent.IndexOf("ProgramChange") > -1 Then
                If MyEventArray(3) = InstrumentList.Text.Trim() Then
                    ' vocalChannel is set only when a ProgramChange names the selected instrument;
                    ' the channel field is parsed as hex after its first two characters, so "0x02"
                    ' gives 2.
                    vocalChannel = Integer.Parse(MyEventArray(2).Substring(2), System.Globalization.NumberStyles.HexNumber)
                End If
            End If

            CurrentChannel = -1
            If MyEventArray(2).StartsWith("0x") Then
                CurrentChannel = Integer.Parse(MyEventArray(2).Substring(2), System.Globalization.NumberStyles.HexNumber)
                ' Numbers above 15 fall outside the 16 MIDI channels and are treated like a field
                ' that holds no channel.
                If CurrentChannel > 15 Then CurrentChannel = -1
            End If


            ' The deltas of dropped NoteOn events pile up in delayTime and are handed to the next
            ' kept event through the Delay lyric, so absolute timing survives. For example, a
            ' skipped NoteOn with delta 10 followed by a vocal NoteOn with delta 5 gives Delay(10)
            ' and then the note with delta 5, which still lands at tick 15.
            If CurrentChannel = vocalChannel Or Not MyEventArray(0).StartsWith("NoteOn") Then

                MyLyric = New Lyric(delayTime, "Delay")
                delayTime = 0

                vocalEvents.Add(MyLyric)
                vocalEvents.Add(CurrentTrack(i))

                ' The Delay entry and the event share the same absolute time.
                vocalTimes(vocalCount) = totalTime
                vocalTimes(vocalCount + 1) = totalTime
                vocalCount = vocalCount + 2
            Else

                delayTime += CurrentTrack(i).DeltaTime
            End If

        Next

    End Sub

    ' Returns a value of 0-11 (an integer step from 0-12)
    Private Function convertFreqToNote(ByVal freq As Integer) As Integer
        ' A zero frequency comes from findPitch when no bin in the vocal band was louder than
        ' silence; it maps to 0 before the offset is added.
        If freq = 0 Then Return 0

        ' Convert frequency to old, craptastick UltraStar note
        Dim p As Double = Math.Log(freq / C0_FREQ, 2)
        ' p Mod 1 keeps only the position inside the octave, so multiplying by 12 and rounding
        ' (half to even) gives 0 to 12 semitones above a C0_FREQ octave.
        Dim note As Integer = Math.Round((p Mod 1) * 12)

        ' Results 9 to 12 are shifted down an octave; 0 to 8 pass through.
        If note > 8 Then note -= 12

        ' The result spans -3 to 8, the same scale pitchToInteger uses (a = -3, c = 0, g# = 8), so
        ' microphone and MIDI pitches line up once ULTRASTAR_PITCH_OFFSET is added. For example,
        ' 10 semitones above a C0_FREQ octave becomes -2, matching a#, and a result of 12 becomes
        ' 0, matching c.
        Return note
    End Function

    ''' <summary>
    ''' Reads only the first character and whether a '#' appears anywhere, so octave digits are
    ''' ignored and "C4" and "c5" both give 0. Letters outside a to g, and sharps with no case such
    ''' as "b#" or "e#", fall through to 0; an empty string makes Substring throw.
    ''' </summary>
    Private Function pitchToInteger(ByVal pitch As String) As Integer
        If pitch.IndexOf("#") > -1 Then

            Select Case pitch.Substring(0, 1).ToLower()
                Case "a" : Return -2
                Case "c" : Return 1
                Case "d" : Return 3
                Case "f" : Return 6
                Case "g" : Return 8
            End Select
        Else

            Select Case pitch.Substring(0, 1).ToLower()
                Case "a" : Return -3
                Case "b" : Return -1
                Case "c" : Return 0
                Case "d" : Return 2
                Case "e" : Return 4
                Case "f" : Return 5
                Case "g" : Return 7
            End Select

        End If

        Return 0
    End Function

    Private Function getSecondFromMidiTick(ByVal tick As Long) As Double
        ' Ticks divided by Division give quarter notes, and dividing by (1000000 / MidiTempo)
        ' treats MidiTempo as microseconds per quarter. With Division 480 and MidiTempo 500000,
        ' tick 960 is 2 quarters, or 1.0 second.
        Return tick / MidiSong.Division / (1000000 / MidiTempo)
    End Function

    Private Function getTickFromSecond(ByVal tme As Double) As Long
        ' Inverse of getSecondFromMidiTick, with the Double narrowed to Long by VB rounding; with
        ' Division 480 and MidiTempo 500000, 0.5 seconds gives 480 ticks.
        Return 1000000 * MidiSong.Division * tme / MidiTempo
    End Function

    ' Return the ultrastar pitch for a given time. Returns -1 for no data.
    Public Function findPitch(ByVal tme As Double, Optional ByRef outVolume As Single = 0.0) As Integer
        ' PitchMethod index 0 selects MIDI and index 1 the microphone; any other index returns 0,
        ' and only the microphone branch ever writes outVolume.
        If PitchMethod.SelectedIndex = 0 Then
            ' Return pitch based on MIDI event
            If vocalEvents Is Nothing OrElse vocalEvents.Count = 0 Then Return 0

            ' lastNoteIndex 0 means no NoteOn has been passed yet.
            Dim lastNoteIndex As Integer = 0
            Dim lastNoteTime As Double = 0.0
            For i As Integer = 0 To vocalEvents.Count - 1
                Dim s As String = vocalEvents(i).ToString()
                Dim myEventArray As String() = s.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

                ' A NoteOn whose fifth field is "0x00" has zero velocity and acts as a release, so
                ' it is skipped; only sounding notes count, and their fourth field holds the note
                ' name that pitchToInteger reads.
                If s.StartsWith("NoteOn") AndAlso myEventArray(4) <> "0x00" Then

                    ' vocalTimes(i) is valid here because InstrumentList_SelectedIndexChanged
                    ' fills vocalTimes one-to-one with vocalEvents.
                    Dim noteTime As Double = getSecondFromMidiTick(vocalTimes(i))
                    ' The result is the last NoteOn starting at or before tme, found once the
                    ' first later NoteOn appears; a tme before the first NoteOn gives -1.
                    If noteTime > tme Then
                        If lastNoteIndex = 0 Then Return -1
                        Dim myEventArray2 As String() = vocalEvents(lastNoteIndex).ToString().Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                        Dim noteAS As String = myEventArray2(3)
                        Return pitchToInteger(noteAS) + ULTRASTAR_PITCH_OFFSET
                    End If
                    lastNoteIndex = i
                    lastNoteTime = noteTime
                End If
            Next

            ' A tme at or after the final NoteOn start gives that NoteOn; -1 means no NoteOn at all
            ' (vocalEvents(0) is always a Delay).
            If lastNoteIndex > 0 Then Return pitchToInteger(vocalEvents(lastNoteIndex).ToString().Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)(3)) + ULTRASTAR_PITCH_OFFSET
            Return -1
        ElseIf PitchMethod.SelectedIndex = 1 Then

            ' Return pitch based on microphone data
            Dim i As Integer
            Dim curVolume As Single = 0.0F
            Dim bin As Integer = 0
            Dim whichFreq As Integer = 0
            ' Fills FFT with magnitudes from the live recording channel; FrequencyTable maps each
            ' bin index to its frequency, and only the first half of FFT is scanned.
            Bass.BASS_ChannelGetData(RecordingChannel, FFT, BASSData.BASS_DATA_FFT8192)
            For i = 0 To FFT.Length \ 2 - 1
                whichFreq = FrequencyTable(i)

                ' Bins below VOCAL_LOW_FREQ are zeroed, and the first bin above VOCAL_HIGH_FREQ is
                ' zeroed and ends the scan, which relies on FrequencyTable rising with the index.
                ' Among the bins in between, bin keeps the frequency, not the index, of the
                ' loudest one.
                If whichFreq < VOCAL_LOW_FREQ Then
                    FFT(i) = 0.0F
                ElseIf whichFreq > VOCAL_HIGH_FREQ Then
                    FFT(i) = 0.0F
                    Exit For
                ElseIf FFT(i) > curVolume Then
                    curVolume = FFT(i)
                    bin = whichFreq
                End If
            Next

            ' outVolume is written only when the caller passed 0, the default, so a non-zero value
            ' passed in is left alone. If no bin beat 0.0, bin is still 0 and the pitch is just
            ' the offset.
            If outVolume = 0.0F Then outVolume = curVolume
            Return convertFreqToNote(bin) + ULTRASTAR_PITCH_OFFSET
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Writes vocalEvents as a one-track MIDI file at tempMIDI using the song's own Division, so
    ''' tick deltas, including those carried by the Delay lyrics, keep their timing.
    ''' </summary>
    Public Sub makeVocalTrack(ByVal shorten As Boolean)
        If vocalEvents Is Nothing OrElse vocalEvents.Count = 0 Then Return

        Dim vocalSequence As MidiSequence = New MidiSequence(0, MidiSong.Division)

        Dim vocalTrack As MidiTrack = New MidiTrack()
        For i As Integer = 0 To vocalEvents.Count - 1
            vocalTrack.Events.Add(vocalEvents(i))
        Next

        ' Drop in an EndOfTrack event. This is arbitrary; originally it would cut off the last note, so I had to kill half a second
        Dim endTrack As EndOfTrack = New EndOfTrack(0)
        vocalTrack.Events.Add(endTrack)
        ' The end marker sits half a second of ticks after the last event (480 ticks at Division
        ' 480 and tempo 500000), which gives the final note room to sound.
        endTrack.DeltaTime = getTickFromSecond(0.5)

        ' Write the MIDI file
        vocalSequence.AddTrack(vocalTrack)
        ' The player's URL is cleared before Save overwrites tempMIDI, so the player is not
        ' pointed at the file while it is rewritten; callers set the URL again afterwards.
        Player.URL = ""
        vocalSequence.Save(tempMIDI)

    End Sub

    'Play the track
    Private Sub PlayVocalEvents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlayVocalEvents.Click

        Player.URL = "" '<-- without this the media player will stop playing every so often for no reason.

        ' Rebuilds tempMIDI from the current vocalEvents before the player loads it.
        makeVocalTrack(False)
        Player.URL = tempMIDI
        MidiTimeOffset = 0
        If Val(SongSpeed.Text) > 100 Then SongSpeed.Text = "100" '<-- prevent crash

        ' Disabling SlowB also makes SongProgress_MouseClick ignore clicks, so seeking is off
        ' during this playback.
        FastB.Enabled = False
        SlowB.Enabled = False
        setSpeed()
        Player.controls.play()
        SongDuration = -1

    End Sub

    ''' <summary>
    ''' Reads header tags case-insensitively until the first note line, returning True only if
    ''' "#RELATIVE:YES" came before it. BPM, firstBeat and BackgroundPic are cleared first, while
    ''' BackgroundVid and VideoGap change only when their tags appear. Paths are built from
    ''' pitchTXTfile's folder, so pitchTXTfile must be set before the call.
    ''' </summary>
    Public Function LoadBPMGapFromLines(ByRef lines As String()) As Boolean
        Dim relativeSongs As Boolean = False
        BPM.Text = ""
        firstBeat.Text = ""
        BackgroundPic.Text = ""

        For Each s As String In lines
            If s.ToLower().StartsWith("#bpm:") Then
                ' Commas become points before Val, and the value is halved: "#BPM:240,5" gives
                ' 120.25.
                BPM.Text = (Val(s.Substring(5).Replace(",", ".")) / 2).ToString("0.###")
            End If
            If s.ToLower().StartsWith("#gap:") Then
                ' The gap is read in milliseconds: "#GAP:1500" puts 1.5 into firstBeat.
                firstBeat.Text = (Val(s.Substring(5).Replace(",", ".")) / 1000.0).ToString("0.####")
            End If
            If s.ToLower().StartsWith("#background:") Then
                BackgroundPic.Text = Path.GetDirectoryName(pitchTXTfile) + "/" + s.Substring(12)
            End If
            If s.ToLower().StartsWith("#video:") Then
                BackgroundVid.Text = Path.GetDirectoryName(pitchTXTfile) + "/" + s.Substring(7)
            End If
            If s.ToLower().StartsWith("#videogap:") Then
                VideoGap.Text = Val(s.Substring(10))
            End If
            If s.ToLower().StartsWith("#relative:yes") Then
                relativeSongs = True
            End If

            ' A line starting with ':', '*', or f/F is a note line and ends the header.
            If s.StartsWith(":") OrElse s.ToLower().StartsWith("f") OrElse s.StartsWith("*") Then Return relativeSongs

        Next

        Return relativeSongs

    End Function

    ''' <summary>
    ''' Tries SongsDirectory/SongEasy Songs/&lt;name&gt;/&lt;name&gt;&lt;ext&gt; first. Failing
    ''' that, it searches the song's own folder for files with the extension, preferring a name that
    ''' matches the song ignoring case (the last such match wins), otherwise the first file listed.
    ''' outString keeps the last path tried even on failure, and the message shows it; ignoreMsgs
    ''' hides both message boxes.
    ''' </summary>
    Public Function FindNotesFile(ByRef outString As String, ByVal fileExtension As String, Optional ByVal ignoreMsgs As Boolean = False) As Boolean
        If SongFile = "" Then
            If ignoreMsgs = False Then
                MsgBox("You need to pick a song!", MsgBoxStyle.OkOnly, "Song File Not Found")
            End If
            Return False
        End If

        Dim songName As String = Path.GetFileNameWithoutExtension(SongFile)

        outString = SongsDirectory + "/SongEasy Songs/" + songName + "/" + songName + fileExtension
        If Not File.Exists(outString) Then
            ' If the normal pitch text file fails, search for any similar ones that exist
            Dim files As String() = Directory.GetFiles(Path.GetDirectoryName(SongFile), "*" + fileExtension, SearchOption.TopDirectoryOnly)
            For Each foundFile As String In files
                If Path.GetFileNameWithoutExtension(foundFile).ToLower() = Path.GetFileNameWithoutExtension(SongFile).ToLower() Then
                    outString = foundFile
                End If
            Next
            If Not File.Exists(outString) AndAlso files.Length > 0 Then outString = files(0)
        End If
        If Not File.Exists(outString) Then
            If ignoreMsgs = False Then
                MsgBox("Could not find '" + outString + "'! Make sure you have selected an MP3/OGG file, and that notes have been saved for this song.", MsgBoxStyle.OkOnly, "Not Found")
            End If
            Return False
        End If

        Return True
    End Function

    'Record vocals with selected midi track
    Private Sub BeginPitchRecording_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeginPitchRecording.Click
        ' FindNotesFile stores the chosen path in pitchTXTfile, which LoadBPMGapFromLines and
        ' SavePitch_Click use later.
        If FindNotesFile(pitchTXTfile, ".txt") = False Then Return

        ' Two separate reads give two arrays; modifiedPitchLyrics is the one SavePitch_Click
        ' writes out, and originalPitchLyrics stays as read.
        originalPitchLyrics = System.IO.File.ReadAllLines(pitchTXTfile)
        modifiedPitchLyrics = System.IO.File.ReadAllLines(pitchTXTfile)
        LoadBPMGapFromLines(originalPitchLyrics)

        ' getNextWordLine moves before it reads, so starting at 0 makes the search for the first
        ' note line begin at index 1.
        currentPitchLine = 0
        lyricStart = -1
        'first parameter = direction to search for a coherent line
        If Not SelectPitchLine(1) Then
            MsgBox("No valid lyrics included in '" + pitchTXTfile + "'!")
            modifiedPitchLyrics = Nothing
            originalPitchLyrics = Nothing
            Exit Sub
        End If

        If PitchMethod.SelectedIndex = 0 Then
            ' The MIDI path needs vocalEvents built by choosing an instrument in InstrumentList.
            If vocalEvents Is Nothing OrElse vocalEvents.Count = 0 Then
                MsgBox("You need to select a valid vocal instrument!", MsgBoxStyle.OkOnly, "No Vocal Notes")
                Exit Sub
            End If

            Player.URL = ""
            makeVocalTrack(True)
            Player.URL = tempMIDI
            MidiTimeOffset = 0
            If Val(SongSpeed.Text) > 100 Then SongSpeed.Text = "100" '<-- prevent crash

            FastB.Enabled = False
            SlowB.Enabled = False
            setSpeed()
            Player.controls.play()
            SongDuration = -1
        ElseIf PitchMethod.SelectedIndex = 1 Then
            ' Resets Confidence at indices 0 through MAX_LYRICS inclusive.
            For i As Integer = 0 To MAX_LYRICS
                Confidence(i) = -1
            Next

            ' The song audio starts only when PlayMP3 is checked.
            If (PlayMP3.Checked) Then
                PlayButton_Click(sender, e)
            End If
            saveOptions()
        End If

    End Sub

    'Retrieves the next line in the given direction that starts with :, f or *
    Function getNextWordLine(ByVal dir As Integer, ByRef lineNumber As Integer) As String
        ' Preconditions
        If modifiedPitchLyrics Is Nothing OrElse modifiedPitchLyrics.Length = 0 Then Return ""
        ' lineNumber is ByRef: on success it is left on the found line; if the search runs off
        ' either end, it is restored and "" is returned. dir must be non-zero, since 0 would never
        ' move off a line that is not a note line; the callers here pass 1.
        Dim oldLineNumber As Integer = lineNumber

        Dim s As String
        Do
            lineNumber = lineNumber + dir

            ' Out of bounds?
            If lineNumber < 0 Then
                lineNumber = oldLineNumber
                Return ""
            End If
            If lineNumber >= modifiedPitchLyrics.Length Then
                lineNumber = oldLineNumber
                Return ""
            End If

            s = modifiedPitchLyrics(lineNumber)
        Loop Until (s.StartsWith(":") = True Or s.ToLower().StartsWith("f") Or s.StartsWith("*"))

        Return s

    End Function

    ' Return false if we couldn't find a line
    Function SelectPitchLine(ByVal dir As Integer) As Boolean
        ' Moves currentPitchLine to the next note line, sets wordSavedStartTime and
        ' wordSavedEndTime from its beat fields, and shows its word. The space-separated fields
        ' are the marker, start beat, length in beats, pitch and then the text.
        Dim s As String, sa As String()

        s = getNextWordLine(dir, currentPitchLine)

        If s = "" Then Return False

        'parse file
        sa = s.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

        wordSavedStartTime = BeatNumbertoTime(Val(sa(1)), BEAT_MULTIPLIER_FOR_ULTRASTAR)
        ' The end adds 0.25 seconds to the note's length and is then cut back to the next note
        ' line's start, so one word's window never runs into the next.
        wordSavedEndTime = wordSavedStartTime + BeatNumbertoTime(Val(sa(2)), BEAT_MULTIPLIER_FOR_ULTRASTAR) + 0.25 '+0.25 from SINGING_SPACE
        Dim endstart As Double = TimeOfNextWordStart()
        If (wordSavedEndTime > endstart) Then wordSavedEndTime = endstart

        ' For ": 12 4 5 hello" the sum is 1+2+1+1+4 = 9, and Substring(9) gives "hello". This
        ' assumes single spaces between the first four fields; a line needs four fields and at
        ' least one character after the pitch's space, or Split indexing or Substring throws.
        Dim newlength As Integer = sa(0).Length + sa(1).Length + sa(2).Length + sa(3).Length + 4 'one for the space
        CurrentPitchWord.Text = "Word: " + s.Substring(newlength)
        Return True
    End Function

    'finds when next word starts
    Private Function TimeOfNextWordStart() As Double
        ' Searching on the copy ln leaves currentPitchLine where it is.
        Dim ln As Integer = currentPitchLine
        Dim s As String = getNextWordLine(1, ln)
        ' The huge value means the last note line never gets its end time clamped.
        If s = "" Then Return 99999999999.0
        Dim sa As String() = s.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        Return BeatNumbertoTime(Val(sa(1)), BEAT_MULTIPLIER_FOR_ULTRASTAR)
    End Function

    Private Sub SavePitch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavePitch.Click
        If modifiedPitchLyrics Is Nothing OrElse modifiedPitchLyrics.Length = 0 Then
            MsgBox("No pitch information to save!", MsgBoxStyle.OkOnly, "No Pitch Info")
            Exit Sub
        End If
        If File.Exists(SongFile) = False Then
            MsgBox("Song file does not exist!", MsgBoxStyle.OkOnly, "Song File Not Found")
            Exit Sub
        End If
        If (Not Directory.Exists(Path.GetDirectoryName(pitchTXTfile))) Then
            MsgBox("'" + Path.GetDirectoryName(pitchTXTfile) + "' does not exist!", MsgBoxStyle.OkOnly, "Songs Directory Not Found")
            Exit Sub
        End If

        Dim outFile As System.IO.StreamWriter
        Try
            ' Passing False makes the writer replace the file instead of appending to it.
            outFile = New System.IO.StreamWriter(pitchTXTfile, False)
        Catch ex As Exception
            MsgBox("Could not open file '" + pitchTXTfile + "' for writing. Make sure you have the correct permissions.")
            Exit Sub
        End Try

        For Each s As String In modifiedPitchLyrics
            outFile.WriteLine(s)
        Next

        outFile.Close()

        MsgBox("Song updated with pitch information.", MsgBoxStyle.OkOnly, "Save Successful")

    End Sub

    ''' <summary>
    ''' Turns the first block whose line contains "medium:" into "+ Direction type start end" lines
    ''' in SMOut, where start and end count arrow slots in AllArrows. Tags seen before that block
    ''' also fill BPM, firstBeat, BackgroundPic and CoverPic. A ";" line ends the block with a
    ''' success message.
    ''' </summary>
    Private Sub LoadStepsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadStepsButton.Click
        Dim smFilename As String = Nothing

        If FindNotesFile(smFilename, ".sm") = False Then Return
        Dim songFolder As String = Path.GetDirectoryName(smFilename)
        ClearSM_Click(sender, e)
        Dim smLines As String() = System.IO.File.ReadAllLines(smFilename)

        ' Holds one freeze start slot per column; only indices 0 to 3 are used.
        Dim lastFreezeArrow As Integer() = New Integer(4) {}

        'find the Easy notes
        Dim numArrows As Integer = 0

        Dim relativeSongs As Boolean = False
        Dim checkBeats As Boolean = True

        For lineNumber As Integer = 0 To smLines.Length - 1

            ' Tags are matched on the lowercased line; background and banner names keep their case.
            Dim lowSmStr As String = smLines(lineNumber).ToLower()
            ' Keeps everything after the first '=': "#BPMS:0.000=120.000;" gives "120.000".
            If lowSmStr.StartsWith("#bpms") Then BPM.Text = lowSmStr.Substring(lowSmStr.IndexOf("=") + 1).Replace(";", "")
            If lowSmStr.StartsWith("#offset") Then
                ' Substring(8) skips "#offset:". The "#.###" format drops the leading zero, so
                ' -0.123 shows as "-.123" and 0 shows as an empty string.
                firstBeat.Text = Val(lowSmStr.Substring(8).Replace(";", "")).ToString("#.###")

            End If
            If lowSmStr.StartsWith("#background") Then
                Dim background As String = smLines(lineNumber).Substring(12).Replace(";", "")
                If background.Length > 0 Then BackgroundPic.Text = songFolder + "/" + background
            End If
            If lowSmStr.StartsWith("#banner") Then
                Dim banner As String = smLines(lineNumber).Substring(8).Replace(";", "")
                If banner.Length > 0 Then CoverPic.Text = songFolder + "/" + banner
            End If

            If lowSmStr.IndexOf("medium:") > -1 Then

                ' Notes start three lines after the "medium:" line, so the two lines between are
                ' skipped.
                Dim arrowNumber As Integer = 0

                'look at all the arrows
                For difLine As Integer = lineNumber + 3 To smLines.Length - 1

                    'stop when we get to the end
                    If smLines(difLine) = ";" Then
                        MsgBox(numArrows.ToString() + " steps loaded. Basic tab updated.", MsgBoxStyle.OkOnly, "Load Success")

                        Exit Sub
                    End If

                    'a comma starts a new measure, so check its beats again
                    If smLines(difLine).StartsWith(",") Then
                        ' The next row starts a new measure, so its row count is checked again.
                        checkBeats = True
                        Continue For
                    End If

                    ' Counts the measure's rows from difLine up to the next line starting with ','
                    ' or ';'. Four rows set relativeSongs, so each row is followed by a blank
                    ' "0000" slot, making 8 slots. More than 8 rows are rejected, and any other
                    ' count uses one slot per row. The measure must end in such a line, or
                    ' diffBeat runs past the array.
                    If checkBeats Then
                        Dim curBeat As Integer = 1
                        Dim diffBeat As Integer = difLine + 1

                        While Not (smLines(diffBeat).StartsWith(",") OrElse smLines(diffBeat).StartsWith(";"))
                            curBeat += 1
                            diffBeat += 1
                        End While

                        If curBeat = 4 Then
                            relativeSongs = True
                        ElseIf curBeat > 8 Then
                            MsgBox("This file contains 12th notes (or higher). SongEasy is only compatible with 8th notes or smaller.", MsgBoxStyle.OkOnly, "Beat Incompatibility")
                            ClearSM_Click(sender, e)
                            Exit Sub
                        Else
                            relativeSongs = False
                        End If

                        checkBeats = False
                    End If

                    'take all the arrows and scoot them over a step
                    AllArrows(arrowNumber) = smLines(difLine)
                    ' Only the first four characters are read, so each row needs at least four.
                    Dim aaArray As Char() = AllArrows(arrowNumber).ToCharArray()

                    'loop through them
                    For i As Integer = 0 To 3
                        Dim curDirection As KeyDirection = CType(i, KeyDirection)
                        ' '2' opens a freeze in that column, and '3' closes it with one line from
                        ' the start slot to this slot. Any other non-'0' character is a tap with
                        ' equal start and end. For example, "1002" at slot 5 emits "+ Left 1 5 5"
                        ' and opens Right, and "0003" at slot 9 then emits "+ Right 2 5 9".
                        ' numArrows counts taps and closed freezes, not freeze starts.
                        If aaArray(i) = "2" Then

                            'start new freeze
                            lastFreezeArrow(i) = arrowNumber
                        ElseIf aaArray(i) = "3" Then

                            'end the freeze
                            SMOut.Text += "+ " + curDirection.ToString() + " 2 " + lastFreezeArrow(i).ToString() + " " + arrowNumber.ToString() + vbCr + vbLf
                            ' EndFreezeArrowBeat is indexed by the freeze's start slot and its
                            ' column.
                            EndFreezeArrowBeat(lastFreezeArrow(i), i) = arrowNumber
                            numArrows += 1
                        ElseIf aaArray(i) <> "0" Then 'ignore empty notes
                            'press a button
                            numArrows += 1
                            SMOut.Text += "+ " + curDirection.ToString() + " " + aaArray(i) + " " + arrowNumber.ToString() + " " + arrowNumber.ToString() + vbCr + vbLf
                        End If
                    Next
                    arrowNumber += 1

                    If relativeSongs Then
                        AllArrows(arrowNumber) = "0000"
                        arrowNumber += 1
                    End If
                    ScrollToBottom(SMOut)
                Next

            End If
        Next

        ' This is reached only when no "medium:" block ends with a ";" line.
        MsgBox("Could not find 'medium' difficulty steps!", MsgBoxStyle.OkOnly, "Loading Error")

    End Sub

    ' Disable/Enable microphone or MIDI controls based on selection
    Private Sub PitchMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PitchMethod.SelectedIndexChanged
        ' Switching to MIDI stops the recording and marks RecordingChannel as -1. Switching to the
        ' microphone starts a mono recording at RECORDING_FREQ, and findPitch reads its FFT
        ' through RecordingChannel.
        If PitchMethod.SelectedIndex = 0 Then   ' MIDI
            PickMIDIButton.Enabled = True
            TrackList.Enabled = True
            InstrumentList.Enabled = True
            PlayTrack.Enabled = True
            PlayVocalEvents.Enabled = True

            ' Turn off recording
            Bass.BASS_ChannelStop(RecordingChannel)
            RecordingChannel = -1

            MicPanel.Visible = False
            LastNote.Text = "Last Pitch Added: #--"
        Else                                    ' Microphone
            PickMIDIButton.Enabled = False
            TrackList.Enabled = False
            InstrumentList.Enabled = False
            PlayTrack.Enabled = False
            PlayVocalEvents.Enabled = False

            ' Turn on recording
            RecordingChannel = Bass.BASS_RecordStart(RECORDING_FREQ, 1, BASSFlag.BASS_DEFAULT, _myRecProc, IntPtr.Zero)
            MicPanel.Visible = True

            LastNote.Text = "Confidence: --%"

        End If

    End Sub

    ''' <summary>
    ''' Ignores the recorded buffer and returns True, which tells BASS to keep recording; pitch data
    ''' is pulled separately by findPitch.
    ''' </summary>
    Private Function MyRecording(ByVal handle As Integer, ByVal buffer As IntPtr, ByVal length As Integer, ByVal user As IntPtr) As Boolean

        ' Return if user wants to continue recording
        Return True
    End Function

    Private Sub KaraokeButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles KaraokeButton.Click
        If FindNotesFile(pitchTXTfile, ".txt") = False Then Return

        ' Options are saved before karaoke starts with the song and the .txt path found above.
        saveOptions()
        Karaoke.StartKaraoke(SongFile, pitchTXTfile)

    End Sub

    Private Sub SongProgress_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SongProgress.MouseClick

        ' SlowB is off while the MIDI vocal track plays, since both play paths disable it, so
        ' clicks do nothing then.
        If SlowB.Enabled = False Then Exit Sub
        Dim relX As Double

        Dim here As System.Drawing.Point = Control.MousePosition
        ' relX is the click's fraction of the bar's width. For example, with the form at X 100,
        ' the bar at X 20, width 400 and the mouse at 323, (323 - 100 - 3 - 20) / 400 = 0.5, so a
        ' left click seeks to half the duration.
        relX = (here.X - Me.Location().X - 3 - SongProgress.Location().X) / SongProgress.Width

        ' A left click seeks; any other button toggles between play and pause.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Player.currentMedia IsNot Nothing Then

                SetNewPosition(Player.currentMedia.duration * relX)
            End If
        Else


            If Player.playState = WMPLib.WMPPlayState.wmppsPlaying Then
                Player.controls.pause()
            Else
                Player.controls.play()


            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens the .txt and the .sm in Notepad, each one that exists, with FindNotesFile's messages
    ''' suppressed, and shows one message only if neither was found; filename is reused for the
    ''' second lookup.
    ''' </summary>
    Private Sub OpenExisting_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenExisting.Click
        Dim filename As String = Nothing
        Dim foundSomething As Boolean = False
        If FindNotesFile(filename, ".txt", True) Then
            Try
                ' Shell throws if Notepad cannot be started; each file catches this on its own.
                Shell("notepad """ + filename + """", AppWinStyle.NormalFocus)
                foundSomething = True
            Catch ex As Exception
                MsgBox("Notepad not found!", MsgBoxStyle.OkOnly, "Notepad Not Found")
            End Try
        End If
        If FindNotesFile(filename, ".sm", True) Then
            Try
                Shell("notepad """ + filename + """", AppWinStyle.NormalFocus)
                foundSomething = True
            Catch ex As Exception
                MsgBox("Notepad not found!", MsgBoxStyle.OkOnly, "Notepad Not Found")
            End Try
        End If

        If Not foundSomething Then
            MsgBox("Could not find any existing projects for this song.", MsgBoxStyle.OkOnly, "No TXT/SM Found")
        End If
    End Sub

    Private Sub StartKaraokeDashboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartKaraokeDashboard.Click
        ' Shows the default instance of KaraokeDashboard and maximizes it.
        My.Forms.KaraokeDashboard.Show()
        My.Forms.KaraokeDashboard.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub OpenFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenFolder.Click
        Dim filename As String = Nothing
        Dim foundSomething As Boolean

        ' The .txt is preferred, and the .sm is tried only when no .txt is found; Process.Start on
        ' a folder path opens that folder in the shell.
        foundSomething = FindNotesFile(filename, ".txt", True)
        If foundSomething = False Then foundSomething = FindNotesFile(filename, ".sm", True)
        If foundSomething Then
            Process.Start(Path.GetDirectoryName(filename))
        End If
        If Not foundSomething Then
            MsgBox("Could not find any existing projects for this song.", MsgBoxStyle.OkOnly, "No TXT/SM Found")
        End If
    End Sub
End Class
