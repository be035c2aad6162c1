Imports System.IO

''' <summary>One short test for each job of the program, through its own windows and handlers.</summary>
Public Class JobTests

    <Fact>
    Public Sub Start_OpensMainWindowAndReadsOptions()
        ' The program itself, started as the README starts it, opens its window (no other is open).
        UI.Run(Sub() SongEasy.My.MyProject.Forms.MainForm = Nothing)
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", "SongEasy.exe") With {.UseShellExecute = False})
        ' xdotool's --sync makes the search wait until a window titled SongEasy v4.4 appears.
        ' timeout ends the search after 20 seconds with a non-zero exit code, so an exit code of 0
        ' means the window opened in time.
        Dim search As Process = Process.Start(New ProcessStartInfo("timeout", "20 xdotool search --sync --name ""SongEasy v4.4""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        search.WaitForExit()
        ' The short pause lets a program that fails just after showing its window exit before
        ' HasExited is checked.
        Threading.Thread.Sleep(300)
        Assert.False(program.HasExited)
        program.Kill()
        Assert.Equal(0, search.ExitCode)
        Dim songs As String = NewFolder()
        ' The six lines are, in order: songs folder, MIDI path, song path, recording threshold,
        ' gold-notes flag and keep-dashes flag, the same order the options test reads back. All
        ' three paths name one new folder here.
        File.WriteAllLines(Path.Combine(Application.StartupPath, "options.dat"), {songs, songs, songs, "7", "False", "True"})
        UI.Run(Sub()
                   ' Each assertion below matches one line of the file just written, so the form
                   ' must take every field from options.dat rather than from defaults.
                   Dim f = Fresh(keepOptions:=True)
                   Assert.Equal("SongEasy v4.4", f.Text)
                   Assert.Equal(songs, f.SongsDirLabel.Text)
                   Assert.True(f.PickSongButton.Enabled)
                   Assert.Equal("7", f.RecThresh.Text)
                   Assert.False(f.UseGoldNotes.Checked)
                   Assert.True(f.KeepDashes.Checked)
               End Sub)
    End Sub


    <Fact>
    Public Sub SetSongsDirectory_ShowsFolderEnablesPickSongAndSavesOptions()
        UI.Run(Sub()
                   Dim f = Fresh()
                   Dim songs As String = NewFolder()
                   ' The folder is placed in SongsDirectory before the click, and with OK as the
                   ' answer it is accepted. It is then shown, Pick Song is enabled, and the folder
                   ' becomes the first line of options.dat.
                   f.SongsDirectory = songs
                   Answer("OK")
                   f.SetSongDirButton.PerformClick()
                   Assert.Equal(songs, f.SongsDirLabel.Text)
                   Assert.True(f.PickSongButton.Enabled)
                   Assert.Equal(songs, File.ReadAllLines(Path.Combine(Application.StartupPath, "options.dat"))(0))
                   ' A folder that does not exist is refused.
                   f.SongsDirectory = Path.Combine(songs, "missing")
                   ' With Cancel and a folder that does not exist, the label falls back to its
                   ' not-set text and Pick Song is disabled. This happens even though a valid
                   ' folder was set a moment before.
                   Answer("Cancel")
                   f.SetSongDirButton.PerformClick()
                   Assert.Equal("Songs Directory Not Set", f.SongsDirLabel.Text)
                   Assert.False(f.PickSongButton.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub PickSong_ShowsNameEnablesPlayAndClearsNotesAndSteps()
        UI.Run(Sub()
                   Dim f = Prepare()
                   ' Sample note and step lines are put in both boxes so the test can see whether
                   ' a pick clears them.
                   f.OutputBox.Text = ": 0 1 64 old"
                   f.SMOut.Text = "+ Up 1 0 0"
                   ' A cancelled dialog keeps them.
                   Answer("Cancel")
                   f.PickSongButton.PerformClick()
                   Assert.Equal("+ Up 1 0 0", f.SMOut.Text)
                   ' The name ends in .ogg.wav, so the label check shows that only the last
                   ' extension is removed and Other.ogg remains.
                   Dim song As String = MakeWav(Path.Combine(NewFolder(), "Other.ogg.wav"), 2)
                   Answer("Open", song)
                   f.PickSongButton.PerformClick()
                   Assert.Equal("Other.ogg", f.SLabel.Text)
                   Assert.Equal(song, f.SongFile)
                   Assert.True(f.PlayButton.Enabled)
                   ' Opening a song empties both the UltraStar notes and the StepMania steps,
                   ' while the cancelled dialog above left them as they were.
                   Assert.Equal("", f.OutputBox.Text)
                   Assert.Equal("", f.SMOut.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub PlayStopSpeedAndProgressBar()
        UI.Run(Sub()
                   Dim f = Prepare()
                   f.PlayButton.PerformClick()
                   ' The speed field and the rate go together: 70 in the field gives rate 0.7, so
                   ' a play that starts at 0.8 means a speed of 80.
                   Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, f.Player.playState)
                   Assert.Equal(0.8, f.Player.settings.rate)
                   ' Both the bar value and the label have to leave their zero values while
                   ' playing. The wait allows for them being refreshed some time after Play.
                   Assert.True(WaitFor(Function() f.SongProgress.Value > 0 AndAlso f.SongPositionLabel.Text <> "0s"))
                   f.SlowB.PerformClick()
                   Assert.Equal("70", f.SongSpeed.Text)
                   Assert.Equal(0.7, f.Player.settings.rate, 3)
                   ' The one slow click lowered the speed by 10. Twelve fast clicks of that size
                   ' would reach 190, so the expected 170 shows the speed is held at that ceiling.
                   For i As Integer = 1 To 12
                       f.FastB.PerformClick()
                   Next
                   Assert.Equal("170", f.SongSpeed.Text)
                   ' A left click in the middle of the bar seeks to the middle of the song.
                   Cursor.Position = New Point(f.Location.X + 3 + f.SongProgress.Left + f.SongProgress.Width \ 2, f.Location.Y + 300)
                   Raise(f.SongProgress, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                   Cursor.Position = Point.Empty
                   ' Half of the prepared song falls between 9.5 and 10.5 s, so that song runs
                   ' about 20 s.
                   Assert.InRange(f.Player.controls.currentPosition, 9.5, 10.5)
                   ' Seeking leaves playback running, which is checked before the right clicks
                   ' toggle it.
                   Assert.True(WaitFor(Function() f.Player.playState = WMPLib.WMPPlayState.wmppsPlaying))
                   ' Another button pauses, and again resumes.
                   Raise(f.SongProgress, "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                   Assert.Equal(WMPLib.WMPPlayState.wmppsPaused, f.Player.playState)
                   Raise(f.SongProgress, "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                   Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, f.Player.playState)
                   ' PauseSongButton stops playback rather than pausing it, and the position label
                   ' returns to 0s.
                   f.PauseSongButton.PerformClick()
                   Assert.Equal(WMPLib.WMPPlayState.wmppsStopped, f.Player.playState)
                   Assert.True(WaitFor(Function() f.SongPositionLabel.Text = "0s"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Tempo_TappingBSetsBpmAndFirstBeat_FSetsFirstBeat()
        UI.Run(Sub()
                   Dim f = Prepare()
                   f.PlayButton.PerformClick()
                   ' The tempo is reset first so that the sixteen B taps alone decide the BPM.
                   f.ResetBPM.PerformClick()
                   ' Taps every 0.5 s give 60 / 0.5 = 120 beats a minute. They land 0.2 s past
                   ' each half-second mark (1.2, 1.7, 2.2 …), which the first-beat field shows as
                   ' -.2.
                   For i As Integer = 0 To 15
                       Tap(f, "b"c, 1.2 + i * 0.5)
                   Next
                   Assert.Equal("120", f.BPM.Text)
                   Assert.Equal("-.2", f.firstBeat.Text)
                   ' A single F at 10.3 s moves the first beat only. 10.3 s is 0.3 s past a
                   ' half-second mark at 120 BPM, so the field becomes -.3.
                   Tap(f, "f"c, 10.3)
                   Assert.Equal("-.3", f.firstBeat.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub MediaFields_AreWrittenIntoSavedFilesAndCopied()
        UI.Run(Sub()
                   Dim f = Prepare()
                   Dim media As String = NewFolder()
                   Dim background As String = Path.Combine(media, "bg.png")
                   Dim cover As String = Path.Combine(media, "cover.png")
                   Dim video As String = Path.Combine(media, "clip.avi")
                   ' One 4 by 4 bitmap is saved as both background and cover, so its byte length
                   ' is known for the check at the end.
                   Using image As New Bitmap(4, 4)
                       image.Save(background)
                       image.Save(cover)
                   End Using
                   File.WriteAllText(video, "video")
                   Answer("Open", background)
                   f.BrowseBI.PerformClick()
                   Answer("Open", cover)
                   f.BrowseCI.PerformClick()
                   Answer("Open", video)
                   f.BrowseBV.PerformClick()
                   f.VideoGap.Text = "1.5"
                   ' A lyric and one held L give the UltraStar file a note, and the held W on the
                   ' StepMania tab gives the .sm file a step, so both saves have content.
                   LoadLyrics(f, "la")
                   Hold(f, Keys.L, 1, 1.5)
                   Answer("OK")
                   f.SaveUSButton.PerformClick()
                   f.TabControl1.SelectedTab = f.StepManiaTab
                   Hold(f, Keys.W, 1, 1.2)
                   Answer("No")
                   f.SaveSM.PerformClick()
                   Dim txt As String() = File.ReadAllLines(Path.Combine(Project(f), "My Song.txt"))
                   ' The .txt names each media file by its bare name. The .sm uses the cover as
                   ' its banner and the video as its background, and every media file plus the
                   ' song is copied into the project folder.
                   Assert.Contains("#COVER:cover.png", txt)
                   Assert.Contains("#BACKGROUND:bg.png", txt)
                   Assert.Contains("#VIDEO:clip.avi", txt)
                   Assert.Contains("#VIDEOGAP:1.5", txt)
                   Dim sm As String() = File.ReadAllLines(Path.Combine(Project(f), "My Song.sm"))
                   Assert.Contains("#BANNER:cover.png;", sm)
                   Assert.Contains("#BACKGROUND:clip.avi;", sm)
                   For Each name As String In {"bg.png", "cover.png", "clip.avi", "My Song.wav"}
                       Assert.True(File.Exists(Path.Combine(Project(f), name)), name)
                   Next
                   ' Saved again from its own copy, the cover keeps its bytes.
                   f.CoverPic.Text = Path.Combine(Project(f), "cover.png")
                   f.TabControl1.SelectedTab = f.UltraStarTab
                   Answer("OK")
                   f.SaveUSButton.PerformClick()
                   Assert.Equal(New FileInfo(cover).Length, New FileInfo(f.CoverPic.Text).Length)
               End Sub)
    End Sub

    <Fact>
    Public Sub Lyrics_HoldLPerWordWritesNotesWithPageBreaks_XUndoes_SaveWritesTxt()
        UI.Run(Sub()
                   Dim f = Prepare()
                   ' Hel-lo splits at the hyphen into two syllables, so together with world! the
                   ' loader counts three words.
                   LoadLyrics(f, "Hel-lo" & vbCrLf & "world!")
                   Assert.Equal("3 words loaded.", f.LoadedWords.Text)
                   Hold(f, Keys.L, 1, 1.5)
                   Hold(f, Keys.L, 1.5, 2)
                   Hold(f, Keys.L, 3, 3.5)
                   ' At 16 beats a second (#BPM:240, times four, over 60), a hold from 1 to 1.5 s
                   ' is start 16 and length 8. lo follows at 24, and world at 3 s starts at 48. A
                   ' trailing space ends each word, world loses its !, and the line break becomes
                   ' the page break at 33, one beat after lo ends at 24 + 8 = 32.
                   Dim notes As String = ": 16 8 64 Hel" & vbCrLf & ": 24 8 64 lo " & vbCrLf & "- 33" & vbCrLf & ": 48 8 64 world " & vbCrLf
                   Assert.Equal(notes, f.OutputBox.Text)
                   ' X at 3.6 s removes the last note together with the page break before it. The
                   ' current word goes back to world, so the same hold can place it again.
                   Tap(f, "x"c, 3.6)
                   Assert.Equal(": 16 8 64 Hel" & vbCrLf & ": 24 8 64 lo " & vbCrLf, f.OutputBox.Text)
                   Assert.StartsWith("Word: world", f.CurrentWord.Text)
                   Hold(f, Keys.L, 3, 3.5)
                   Assert.Equal(notes, f.OutputBox.Text)
                   Answer("OK")
                   f.SaveUSButton.PerformClick()
                   ' The file holds the header lines, the notes and a final E. Line ends of either
                   ' kind become |, so the whole file is compared as one string.
                   Assert.Equal("#TITLE:My Song|#ARTIST:My Song|#LANGUAGE:English|#MP3:My Song.wav|#BPM:240|#GAP:0|" & notes.Replace(vbCrLf, "|") & "E",
                                File.ReadAllText(Path.Combine(Project(f), "My Song.txt")).Replace(vbCrLf, "|").Replace(vbLf, "|"))
                   ' The song is copied into the project folder under the project name, keeping
                   ' its .wav extension.
                   Assert.True(File.Exists(Path.Combine(Project(f), "My Song.wav")))
                   f.ClearButton.PerformClick()
                   Assert.Equal("", f.OutputBox.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub StepMania_WSADPlaceArrows_CUndoes_SaveWritesThreeChartsAndDeletesCache()
        UI.Run(Sub()
                   Dim f = Prepare()
                   Ready(f, f.StepManiaTab)
                   ' A unit is a quarter second, which is an eighth note at 120 BPM. W held from 1
                   ' to 1.2 s is a tap (kind 1) at unit 4, A held from 2 to 3 s is a hold (kind 2)
                   ' from 8 to 12, D at 3.5 s is unit 14, and W at 0.5 s is unit 2.
                   Hold(f, Keys.W, 1, 1.2)
                   Hold(f, Keys.A, 2, 3)
                   Hold(f, Keys.S, 3, 3.1)
                   ' C at 3.2 s removes the S step just placed, so no Down arrow appears in the
                   ' result.
                   Tap(f, "c"c, 3.2)
                   Hold(f, Keys.D, 3.5, 3.6)
                   Hold(f, Keys.W, 0.5, 0.6)
                   ' Steps stay in the order they were entered, not sorted by time, so the W at
                   ' 0.5 s comes last.
                   Assert.Equal("+ Up 1 4 4|+ Left 2 8 12|+ Right 1 14 14|+ Up 1 2 2|", f.SMOut.Text.Replace(vbCrLf, "|"))
                   ' A Cache folder beside the songs folder is created so that the Yes answer can
                   ' be seen to delete it.
                   Dim cache As String = Directory.CreateDirectory(Path.Combine(f.SongsDirectory, "..", "Cache")).FullName
                   Answer("Yes")
                   f.SaveSM.PerformClick()
                   Assert.False(Directory.Exists(cache))
                   Dim sm As String() = File.ReadAllLines(Path.Combine(Project(f), "My Song.sm"))
                   Assert.Contains("#BPMS:0=120;", sm)
                   Dim charts As New List(Of String)
                   For i As Integer = 0 To sm.Length - 1
                       ' Lines ending in m:, y: or r: are taken as the medium, easy and beginner
                       ' names. The 18 lines starting three below each name are two measures of 8
                       ' rows plus their commas, which skips the meter and groove lines.
                       If sm(i).StartsWith("   ") AndAlso sm(i).EndsWith("m:") OrElse sm(i).EndsWith("y:") OrElse sm(i).EndsWith("r:") Then
                           charts.Add(sm(i).Trim() & String.Join("", sm.Skip(i + 3).Take(18)))
                       End If
                   Next
                   ' Each row reads Left, Down, Up, Right, and a measure has 8 rows, one per unit.
                   ' The Ups at units 2 and 4 fill rows 2 and 4. In measure two, the A hold starts
                   ' (2) at unit 8 and ends (3) at unit 12, and the Right at unit 14 is row 6.
                   Dim medium As String = String.Join("", {"0000", "0000", "0010", "0000", "0010", "0000", "0000", "0000", ",", "2000", "0000", "0000", "0000", "3000", "0000", "0001", "0000", ","})
                   ' Easy equals medium. Beginner keeps only the Up at unit 2 and the hold,
                   ' dropping the arrows at units 4 and 14.
                   Dim beginner As String = String.Join("", {"0000", "0000", "0010", "0000", "0000", "0000", "0000", "0000", ",", "2000", "0000", "0000", "0000", "3000", "0000", "0000", "0000", ","})
                   Assert.Equal("medium:" & medium & " easy:" & medium & " beginner:" & beginner, String.Join(" ", charts))
                   ' With no steps the charts are saved too.
                   f.ClearSM.PerformClick()
                   Answer("No")
                   f.SaveSM.PerformClick()
                   Assert.StartsWith("StepMania song saved", LastMessage)
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadSM_ReadsMediumChartBpmOffsetBackgroundAndBanner()
        UI.Run(Sub()
                   Dim f = Prepare()
                   Directory.CreateDirectory(Project(f))
                   ' The medium chart has a Left tap at row 0, a Down hold from row 2 to row 4 and
                   ' a Right tap at row 6. The header gives 120 BPM, offset -.25, a background and
                   ' a banner.
                   File.WriteAllLines(Path.Combine(Project(f), "My Song.sm"), {"#TITLE:My Song;", "#BANNER:Cover.png;", "#BACKGROUND:bg.png;", "#BPMS:0=120;", "#OFFSET:-.25;",
                                      "#NOTES:", "   dance-single:", "   Standard:", "   medium:", "   6:", "   0.300,0.300,0.300,0.300,0.300:",
                                      "1000", "0000", "0200", "0000", "0300", "0000", "0001", "0000", ";"})
                   Using image As New Bitmap(4, 4)
                       image.Save(Path.Combine(Project(f), "Cover.png"))
                   End Using
                   Dim bytes As Long = New FileInfo(Path.Combine(Project(f), "Cover.png")).Length
                   f.TabControl1.SelectedTab = f.StepManiaTab
                   Answer("OK")
                   f.LoadStepsButton.PerformClick()
                   Assert.Equal("3 steps loaded. Basic tab updated.", LastMessage)
                   Assert.Equal("120", f.BPM.Text)
                   Assert.Equal("-.25", f.firstBeat.Text)
                   ' Both picture fields hold paths joined with /, built from the project folder
                   ' and the names in the file.
                   Assert.Equal(Project(f) & "/bg.png", f.BackgroundPic.Text)
                   Assert.Equal(Project(f) & "/Cover.png", f.CoverPic.Text)
                   ' Chart rows become units directly: 1000 at row 0 is Left 1 0 0, 0200 through
                   ' 0300 is Down 2 2 4, and 0001 at row 6 is Right 1 6 6. AllArrows keeps the raw
                   ' rows, so index 4 is the hold's end, 0300.
                   Assert.Equal("+ Left 1 0 0|+ Down 2 2 4|+ Right 1 6 6|", f.SMOut.Text.Replace(vbCrLf, "|"))
                   Assert.Equal("0300", f.AllArrows(4))
                   ' Saved back, the banner is still named and keeps its bytes.
                   Answer("No")
                   f.SaveSM.PerformClick()
                   ' Saving again must keep the banner name and the cover's size, even though the
                   ' cover already lies in the project folder.
                   Assert.Contains("#BANNER:Cover.png;", File.ReadAllLines(Path.Combine(Project(f), "My Song.sm")))
                   Assert.Equal(bytes, New FileInfo(f.CoverPic.Text).Length)
               End Sub)
    End Sub

    <Fact>
    Public Sub PitchFromMidi_TracksInstrumentsPlayBeginNRAndSave()
        UI.Run(Sub()
                   Dim f = Prepare()
                   Dim txt As String = WriteProject(f, ": 16 8 64 one", ": 40 8 64 two", ": 60 4 64 three")
                   f.TabControl1.SelectedTab = f.UltraStarPitchTab
                   Answer("Open", VocalMidi())
                   f.PickMIDIButton.PerformClick()
                   ' The file has two tracks. The first has no name and is listed with a
                   ' placeholder, and the Vocals track offers two instruments.
                   Assert.Equal("MIDI loaded: 2 tracks.", f.MidiStatus.Text)
                   Assert.Equal({"(unnamed track)", "Vocals"}, f.TrackList.Items.Cast(Of String))
                   f.TrackList.SelectedIndex = 1
                   Assert.Equal(2, f.InstrumentList.Items.Count)
                   f.InstrumentList.SelectedIndex = 0
                   f.PlayTrack.PerformClick()
                   Assert.EndsWith("track.mid", f.Player.URL)
                   Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, f.Player.playState)
                   ' While a MIDI track plays, the fast speed button is disabled.
                   Assert.False(f.FastB.Enabled)
                   f.PlayVocalEvents.PerformClick()
                   Assert.EndsWith("vocal.mid", f.Player.URL)
                   ' The vocal MIDI built from the chosen instrument lasts 4 s, as the player
                   ' measures it from the file's ticks and tempo.
                   Assert.Equal(4, f.Player.currentMedia.duration, 2)
                   f.BeginPitchRecording.PerformClick()
                   Assert.True(WaitFor(Function() f.SongDuration > 0))
                   Assert.Equal("Word: one", f.CurrentPitchWord.Text)
                   ' Before the first vocal note (E at 1 s) there is no pitch.
                   At(f, 0.5)
                   Assert.True(WaitFor(Function() f.CurrentPlayingPitch.Text = "Current Pitch: #-1"), f.CurrentPlayingPitch.Text)
                   Hold(f, Keys.N, 1.2, 1.8)
                   Assert.Equal("Last Pitch Added: #16", f.LastNote.Text)
                   Hold(f, Keys.N, 2.6, 2.9)
                   ' R on the third word goes back to the second, replayed from a MIDI trimmed to 1.5 s before it.
                   Tap(f, "r"c, 3.0)
                   Assert.Equal("Word: two", f.CurrentPitchWord.Text)
                   Assert.EndsWith("trimmed.mid", f.Player.URL)
                   ' Word two starts at beat 40, which is 2.5 s at 16 beats a second. The trimmed
                   ' MIDI therefore begins 1.5 s earlier, and the offset is 1.0 s.
                   Assert.Equal(1.0, f.MidiTimeOffset, 3)
                   ' Played from 1 s on: "two" again, then "three" after the last NoteOn (C at 3 s).
                   Hold(f, Keys.N, 1.6, 1.9)
                   Hold(f, Keys.N, 2.1, 2.3)
                   Answer("OK")
                   f.SavePitch.PerformClick()
                   ' Skip(5) passes the header lines. Each word keeps its start and length, and
                   ' only the pitch column, 64 before, is replaced.
                   Assert.Equal({": 16 8 16 one", ": 40 8 19 two", ": 60 4 12 three"}, File.ReadAllLines(txt).Skip(5).Take(3))
                   f.PlayButton.PerformClick()
                   ' Pressing Play for the song puts the MIDI time offset back to 0.
                   Assert.Equal(0.0, f.MidiTimeOffset)
               End Sub)
    End Sub

    <Fact>
    Public Sub PitchFromMicrophone_SavedTimingGathersCommonestPitchAndConfidence()
        UI.Run(Sub()
                   SingA()
                   Dim f = Prepare()
                   Dim txt As String = WriteProject(f, ": 4 8 64 la")
                   f.TabControl1.SelectedTab = f.UltraStarPitchTab
                   ' Index 1 of PitchMethod selects the microphone and shows its panel.
                   f.PitchMethod.SelectedIndex = 1
                   Assert.True(f.MicPanel.Visible)
                   f.BeginPitchRecording.PerformClick()
                   Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, f.Player.playState)
                   ' Recording follows the timing already saved, so the word label reads No words
                   ' remaining! once the single note has passed.
                   Assert.True(WaitFor(Function() f.CurrentPitchWord.Text = "No words remaining!"))
                   Assert.Equal("Confidence: 100%", f.LastNote.Text)
                   Answer("OK")
                   f.SavePitch.PerformClick()
                   ' Only the pitch column changes, from 64 to the pitch found. Start 4 and length
                   ' 8 stay as they were.
                   Assert.Contains(": 4 8 9 la", File.ReadAllLines(txt))
               End Sub)
    End Sub

    <Fact>
    Public Sub ExistingProject_OpensTxtAndSmInTextEditor()
        Dim editor As String = NewFolder()
        ' The script named notepad appends its first argument to a file named opened, so each file
        ' the program hands to notepad is recorded in order.
        File.WriteAllText(Path.Combine(editor, "notepad"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & editor & "/opened""" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(editor, "notepad") & """").WaitForExit()
        Dim search As String = Environment.GetEnvironmentVariable("PATH")
        ' With this folder first in PATH, the script is the notepad found by name. PATH is
        ' restored in Finally even when an assertion fails.
        Environment.SetEnvironmentVariable("PATH", editor & ":" & search)
        Try
            UI.Run(Sub()
                       Dim f = Prepare()
                       Answer("OK")
                       f.OpenFolder.PerformClick()
                       ' With no .txt or .sm saved yet, OpenFolder only reports that no project
                       ' exists.
                       Assert.Equal("Could not find any existing projects for this song.", LastMessage)
                       Dim txt As String = WriteProject(f)
                       File.WriteAllText(Path.ChangeExtension(txt, ".sm"), "")
                       f.OpenExisting.PerformClick()
                       ' The editor runs as a separate process, so the test waits until both file
                       ' names have been written.
                       Assert.True(WaitFor(Function() File.Exists(editor & "/opened") AndAlso File.ReadAllLines(editor & "/opened").Length = 2))
                       Assert.Equal({txt, Path.ChangeExtension(txt, ".sm")}, File.ReadAllLines(editor & "/opened"))
                   End Sub)
        Finally
            Environment.SetEnvironmentVariable("PATH", search)
        End Try
    End Sub

    <Fact>
    Public Sub Karaoke_PlayCurrentSongScoresTheMicrophoneAndShowsScoreLifeGrade()
        UI.Run(Sub()
                   SingA()
                   Dim f = Prepare(3)
                   WriteProject(f, "#BACKGROUND:bg.png", "  ", ": 8 8 9 la")
                   Dim paint = Sub(file As String, color As Color)
                                   Using image As New Bitmap(4, 4), g As Graphics = Graphics.FromImage(image)
                                       g.Clear(color)
                                       image.Save(file)
                                   End Using
                               End Sub
                   paint(Path.Combine(Project(f), "bg.png"), Color.Blue)
                   ' The copy of an earlier song's background is held open, so this song's cannot be copied over it.
                   Dim earlier As String = Path.Combine(Application.StartupPath, "tempbg.png")
                   paint(earlier, Color.Red)
                   f.TabControl1.SelectedTab = f.KaraokeTab
                   Answer("OK")
                   ' FileShare.None keeps tempbg.png locked for the whole click, so the program
                   ' cannot write over it. The check below shows the song's own blue background is
                   ' loaded anyway.
                   Using held As New FileStream(earlier, FileMode.Open, FileAccess.Read, FileShare.None)
                       f.KaraokeButton.PerformClick()
                   End Using
                   ' Bitmap is a Friend field of Surface, so it is read through reflection to
                   ' check the colour of a pixel.
                   Dim background As Bitmap = GetType(SdlDotNet.Graphics.Surface).GetField("Bitmap", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(SongEasy.Karaoke.BackgroundImage)
                   Assert.Equal(Color.Blue.ToArgb(), background.GetPixel(background.Width \ 2, background.Height \ 2).ToArgb())
                   Assert.True(WaitFor(Function() Application.OpenForms.Cast(Of Form).Any(Function(w) w.Text = "SongEasy Karaoke")))
                   ' The main form's timer is off while karaoke runs, and it is on again once the
                   ' score message has appeared.
                   Assert.False(f.SETimer.Enabled)
                   Assert.True(WaitFor(Function() LastMessage.StartsWith("Score: "), 15), LastMessage)
                   ' The final message has a score of at least 1, a life percentage and a letter
                   ' grade.
                   Assert.Matches("^Score: [1-9][0-9]*\s+Life: [0-9]+%\s+Grade: [A-F]+$", LastMessage)
                   Assert.True(f.SETimer.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub KaraokeDashboard_ListsFiltersImportsPreviewsSingsAndKeepsHighScores()
        UI.Run(Sub()
                   SingA()
                   Dim f = Prepare(30)
                   WriteProject(f, "#COVER:cover.png", ": 8 8 9 la")
                   File.Copy(f.SongFile, Path.Combine(Project(f), "My Song.wav"))
                   Using image As New Bitmap(4, 4)
                       image.Save(Path.Combine(Project(f), "cover.png"))
                   End Using
                   ' The scores file holds one entry per line, as a name and a score joined by a
                   ' backtick.
                   File.WriteAllText(Path.Combine(Project(f), "se-scores.dat"), "Bob`300" & vbLf)
                   Directory.CreateDirectory(Path.Combine(f.SongsDirectory, "Lost"))
                   ' This project's MP3 does not exist, so it is never listed. Importing its
                   ' folder alone gives an empty list.
                   File.WriteAllLines(Path.Combine(f.SongsDirectory, "Lost", "Lost.txt"), {"#TITLE:Lost", "#MP3:missing.mp3"})
                   f.TabControl1.SelectedTab = f.KaraokeTab
                   f.StartKaraokeDashboard.PerformClick()
                   Dim dashboard = SongEasy.My.MyProject.Forms.KaraokeDashboard
                   Assert.False(f.Enabled)
                   ' Every control of the dashboard must end within its client width.
                   Assert.All(dashboard.Controls.Cast(Of Control), Sub(c) Assert.InRange(c.Right, 0, dashboard.ClientSize.Width))
                   Assert.Equal({"Me - My Song"}, dashboard.SongList.Items.Cast(Of Object).Select(Function(s) s.ToString()))
                   dashboard.SongsFilter.Text = "zz"
                   Assert.Equal(0, dashboard.SongList.Items.Count)
                   ' The filter ignores case: my s finds My Song.
                   dashboard.SongsFilter.Text = "my s"
                   Assert.Equal(1, dashboard.SongList.Items.Count)
                   dashboard.ImportedDirectory = Path.Combine(f.SongsDirectory, "Lost")
                   Answer("OK")
                   dashboard.SetSongListDir.PerformClick()
                   Assert.Equal(0, dashboard.SongList.Items.Count)
                   dashboard.ImportedDirectory = f.SongsDirectory
                   Answer("OK")
                   dashboard.SetSongListDir.PerformClick()
                   dashboard.SongList.SelectedIndex = 0
                   Assert.NotNull(dashboard.CoverPicture.Image)
                   Assert.Equal({"Bob: 300"}, dashboard.HighScoresList.Items.Cast(Of String))
                   ' Selecting a song previews it from a point 25 to 26 s in, rather than from its
                   ' start.
                   Assert.InRange(f.Player.controls.currentPosition, 25, 26)
                   ' Enter on the list starts karaoke. Q in the karaoke window ends it, after
                   ' which the score dialog's OK is clicked and a new name is given.
                   Raise(dashboard.SongList, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                   Dim screen As Form = Application.OpenForms.Cast(Of Form).First(Function(w) w.Text = "SongEasy Karaoke")
                   Assert.True(WaitFor(Function() f.getSongPos() > 1.5))
                   WhenDialog(Sub(score)
                                  Find(Of Button)(score, Function(b) b.Text = "OK").PerformClick()
                                  Answer("OK", "Ann")
                              End Sub)
                   Raise(screen, "OnKeyDown", New KeyEventArgs(Keys.Q))
                   Assert.True(WaitFor(Function() dashboard.HighScoresList.Items.Count = 2, 15))
                   Dim scores As String() = File.ReadAllLines(Path.Combine(Project(f), "se-scores.dat"))
                   ' The new score is written above the existing line, which is kept unchanged.
                   Assert.StartsWith("Ann`", scores(0))
                   Assert.Equal("Bob`300", scores(1))
                   ' After a karaoke the main timer runs again: each preview makes it read the song's duration anew.
                   dashboard.SongList.SelectedIndex = -1
                   dashboard.SongList.SelectedIndex = 0
                   Assert.True(WaitFor(Function() f.SongDuration > 0))
                   dashboard.SongList.SelectedIndex = -1
                   dashboard.SongList.SelectedIndex = 0
                   Assert.Equal(-1.0, f.SongDuration)
                   dashboard.Close()
                   ' Closing the dashboard enables the main form again, and its timer keeps
                   ' running.
                   Assert.True(f.Enabled)
                   Assert.True(f.SETimer.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub Options_AreSavedOnCloseAndReadBackAtStart()
        UI.Run(Sub()
                   Dim f = Prepare()
                   Dim midi As String = VocalMidi()
                   f.TabControl1.SelectedTab = f.UltraStarPitchTab
                   Answer("Open", midi)
                   f.PickMIDIButton.PerformClick()
                   f.PitchMethod.SelectedIndex = 1
                   ' Each option changed here is one of the six lines the form writes when it
                   ' closes.
                   f.RecThresh.Text = "12"
                   f.UseGoldNotes.Checked = False
                   f.KeepDashes.Checked = True
                   Dim songs As String = f.SongsDirectory, song As String = f.SongFile
                   f.Close()
                   f = Fresh(keepOptions:=True)
                   ' On disk the order is songs folder, MIDI file, song file, threshold, gold
                   ' notes and keep dashes. The fresh form fills each field from its matching
                   ' line.
                   Assert.Equal({songs, midi, song, "12", "False", "True"}, File.ReadAllLines(Path.Combine(Application.StartupPath, "options.dat")))
                   Assert.Equal(songs, f.SongsDirectory)
                   Assert.Equal(midi, f.MIDIDir)
                   Assert.Equal(song, f.MP3Dir)
                   Assert.Equal("12", f.RecThresh.Text)
                   Assert.False(f.UseGoldNotes.Checked)
                   Assert.True(f.KeepDashes.Checked)
               End Sub)
    End Sub

End Class
