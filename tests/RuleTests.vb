Imports System.IO
Imports System.Reflection

''' <summary>The rules the jobs rest on: page breaks, chart thinning and loading, tap tempo, MIDI loading,
''' and the karaoke notes, scores, grades and high scores.</summary>
Public Class RuleTests

    <Fact>
    Public Sub Lyrics_APageThatWouldGrowPast36CharactersBreaksEvenWithoutAGap()
        ' Each body runs on the shared UI thread through UI.Run, and every dialog queued with
        ' Answer must open before the body ends, or the test fails.
        UI.Run(Sub()
                   Dim f = Prepare()
                   LoadLyrics(f, "abcdefghij abcdefghij abcdefghij abcdefghij")
                   ' The file's BPM of 240 gives 16 beats a second, so 0.5 s holds from 1 s start
                   ' at beats 16, 24, 32 and 40, each 8 long; each word and its space is 11
                   ' characters, so a fourth word would take a page from 33 to 44.
                   For i As Integer = 0 To 3
                       Hold(f, Keys.L, 1 + i * 0.5, 1.5 + i * 0.5)
                   Next
                   ' The break goes at the end of the last word, where the next one starts.
                   Assert.Equal({": 16 8 64 abcdefghij ", ": 24 8 64 abcdefghij ", ": 32 8 64 abcdefghij ", "- 40", ": 40 8 64 abcdefghij "},
                                f.OutputBox.Lines.Take(5))
               End Sub)
    End Sub

    <Fact>
    Public Sub Tempo_TapsAtOneInstantGiveAnError()
        UI.Run(Sub()
                   Dim f = Prepare()
                   f.PlayButton.PerformClick()
                   f.ResetBPM.PerformClick()
                   ' Both taps are at 1 s, a zero interval, which must show Error! instead of a
                   ' tempo.
                   Tap(f, "b"c, 1)
                   Tap(f, "b"c, 1)
                   Assert.Equal("Error!", f.BPM.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub StepMania_EasyClearsTheSecondOfTwoNeighbouringRows()
        UI.Run(Sub()
                   Dim f = Prepare()
                   Ready(f, f.StepManiaTab)
                   ' W at 1 s is beat 2 and S at 1.25 s is beat 2.5, so their rows are neighbours:
                   ' Medium keeps both and Easy blanks the second.
                   Hold(f, Keys.W, 1, 1.05)
                   Hold(f, Keys.S, 1.25, 1.3)
                   Answer("No")
                   f.SaveSM.PerformClick()
                   Dim sm As String() = File.ReadAllLines(Path.Combine(Project(f), "My Song.sm"))
                   Dim rows = Function(chart As String) sm.SkipWhile(Function(l) l <> "   " & chart & ":").Skip(7).Take(2)
                   Assert.Equal({"0010", "0100"}, rows("medium"))
                   Assert.Equal({"0010", "0000"}, rows("easy"))
               End Sub)
    End Sub

    <Fact>
    Public Sub StepMania_AnArrowHeldWithShiftIsAMine()
        UI.Run(Sub()
                   Dim f = Prepare()
                   Ready(f, f.StepManiaTab)
                   Dim shift = Function() (Control.ModifierKeys And Keys.Shift) = Keys.Shift
                   ' Control.ModifierKeys reads the real keyboard, which raising OnKeyDown leaves
                   ' alone, so Shift goes down through xdotool on this window.
                   Process.Start("xdotool", "windowfocus --sync " & f.Handle.ToInt64() & " keydown shift").WaitForExit()
                   Assert.True(WaitFor(shift, 3))
                   Hold(f, Keys.D, 1, 2)
                   ' Shift is released and awaited so that later tests do not see it held.
                   Process.Start("xdotool", "keyup shift").WaitForExit()
                   Assert.True(WaitFor(Function() Not shift(), 3))
                   Assert.Equal("+ Right M 4 4|", f.SMOut.Text.Replace(vbCrLf, "|"))
                   ' 1 s is beat 2, and with two rows a beat that is row 4.
                   Assert.Equal("000M", f.AllArrows(4))
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadSM_PadsAFourRowMeasureAndRefusesTwelveRows()
        UI.Run(Sub()
                   Dim f = Prepare()
                   ' CreateDirectory makes the project folder if it is missing, so the .sm can be
                   ' written before anything is saved.
                   Dim sm As String = Path.Combine(Directory.CreateDirectory(Project(f)).FullName, "My Song.sm")
                   Dim head As String() = {"#BPMS:0=120;", "#NOTES:", "   dance-single:", "   Standard:", "   medium:", "   6:", "   0.300:"}
                   ' Four rows in one measure are quarter notes; loading spreads them over eight
                   ' rows, an arrow every other row, hence rows 0, 2, 4 and 6.
                   File.WriteAllLines(sm, head.Concat({"1000", "0100", "0010", "0001", ";"}))
                   f.TabControl1.SelectedTab = f.StepManiaTab
                   Answer("OK")
                   f.LoadStepsButton.PerformClick()
                   Assert.Equal("+ Left 1 0 0|+ Down 1 2 2|+ Up 1 4 4|+ Right 1 6 6|", f.SMOut.Text.Replace(vbCrLf, "|"))
                   Assert.Equal({"1000", "0000", "0100", "0000"}, f.AllArrows.Take(4))
                   ' Twelve rows in a measure are 12th notes, which loading refuses with a
                   ' message.
                   File.WriteAllLines(sm, head.Concat(Enumerable.Repeat("1000", 12)).Concat({";"}))
                   Answer("OK")
                   f.LoadStepsButton.PerformClick()
                   Assert.StartsWith("This file contains 12th notes", LastMessage)
                   Assert.Equal("", f.SMOut.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub PickMidi_AFileThatIsNotMidiFailsToLoad()
        UI.Run(Sub()
                   Dim f = Prepare()
                   f.TabControl1.SelectedTab = f.UltraStarPitchTab
                   ' The dialog is answered with the WAV picked in Prepare, which is not a MIDI
                   ' file.
                   Answer("Open", f.SongFile)
                   f.PickMIDIButton.PerformClick()
                   Assert.Equal("MIDI failed to load.", f.MidiStatus.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub Karaoke_LoadsNotesWithPageBreaksAndRelativeBeats()
        UI.Run(Sub()
                   Dim f = Prepare()
                   Dim txt As String = WriteProject(f, "#RELATIVE:yes", ": 0 4 9 a", "- 6 8", ": 0 4 22 b")
                   ' The note lists are shared, so they are replaced to keep out notes from
                   ' earlier tests.
                   SongEasy.Karaoke.AllNotes = New LinkedList(Of SongEasy.Karaoke.KNote)
                   SongEasy.Karaoke.AllStaticNotes = New List(Of SongEasy.Karaoke.KNote)
                   SongEasy.Karaoke.LoadNotes(txt)
                   Dim notes = SongEasy.Karaoke.AllStaticNotes
                   Assert.Equal(3, notes.Count)
                   Assert.Equal("a ", notes(0).Lyric)
                   Assert.Equal(SongEasy.Karaoke.PAGE_BREAK_FLAG, notes(1).EndTime)
                   ' With relative beats the break at 8 restarts the count, so beat 0 of the last
                   ' note is beat 8, which at 16 beats a second is 0.5 s; its pitch 22 comes back
                   ' as 10, an octave lower.
                   Assert.Equal(0.5, notes(2).StartTime, 3)
                   Assert.Equal(10, notes(2).Note)
                   Assert.Equal(2, SongEasy.Karaoke.AllNotes.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub Karaoke_AnExactPitchScoresFully_OneStepOffScoresFourFifths_FurtherScoresNothing()
        UI.Run(Sub()
                   Dim f = Prepare()
                   f.BPM.Text = "120"
                   SongEasy.Karaoke.AllNotes = New LinkedList(Of SongEasy.Karaoke.KNote)
                   SongEasy.Karaoke.AllStaticNotes = New List(Of SongEasy.Karaoke.KNote)
                   SongEasy.Karaoke.AddNote(":", 0, 16, 9, "la")
                   ' scoreNote is private, so it is reached through reflection.
                   Dim scoreNote As MethodInfo = GetType(SongEasy.Karaoke).GetMethod("scoreNote", BindingFlags.NonPublic Or BindingFlags.Static)
                   Dim score = Function(pitch As Integer)
                                   ' Resetting the last scoring time before each call makes every
                                   ' call start from the same state.
                                   SongEasy.Karaoke.lastNoteScoreTime = 0.5
                                   Return scoreNote.Invoke(Nothing, {0.5F, 0.6, pitch, -1.0, -1.0, SongEasy.Karaoke.SCORE_SPECIAL.None})
                               End Function
                   ' Against pitch 9, both 10 and 20 are one step off, 20 being 8 plus an octave,
                   ' and score 24, four fifths of 30; 11 is two steps off and scores 0.
                   Assert.Equal({30, 24, 24, 0}, {score(9), score(10), score(20), score(11)})
               End Sub)
    End Sub

    <Fact>
    Public Sub Karaoke_GradesByBand()
        UI.Run(Sub()
                   Dim f = Prepare()
                   f.PlayButton.PerformClick()
                   Dim stopKaraoke As MethodInfo = GetType(SongEasy.Karaoke).GetMethod("stopKaraoke", BindingFlags.NonPublic Or BindingFlags.Static)
                   SongEasy.Karaoke.SungSong = Nothing
                   SongEasy.Karaoke.MaxScore = 1000
                   ' With MaxScore 1000, 600 is the lowest D, AA needs exactly the maximum, and
                   ' 1200 goes past it to AAAA.
                   For Each band In {New With {.Score = 599, .Grade = "F"}, New With {.Score = 600, .Grade = "D"}, New With {.Score = 999, .Grade = "A"},
                                     New With {.Score = 1000, .Grade = "AA"}, New With {.Score = 1200, .Grade = "AAAA"}}
                       SongEasy.Karaoke.KaraokeScore = band.Score
                       ' stopKaraoke shows a message ending in the grade, so each call needs its
                       ' own answer.
                       Answer("OK")
                       stopKaraoke.Invoke(Nothing, Nothing)
                       Assert.EndsWith("Grade: " & band.Grade, LastMessage)
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub HighScores_FiveKeepOutALowerScore_AHigherOneEntersFirst()
        UI.Run(Sub()
                   Dim folder As String = NewFolder()
                   Dim song As New SongEasy.KaraokeSong With {.HighScoreFile = Path.Combine(folder, "se-scores.dat")}
                   ' Each line is a name and a score joined by a backtick, highest first.
                   File.WriteAllLines(song.HighScoreFile, {"A`500", "B`400", "C`300", "D`200", "E`100"})
                   song.loadScores()
                   Dim dashboard = SongEasy.My.MyProject.Forms.KaraokeDashboard
                   ' 50 is below the lowest score, 100, so no name is asked for and the file keeps
                   ' five lines; an unanswered dialog here would stop the test at 60 s.
                   dashboard.ProcessScore(song, 50)
                   Assert.Equal(5, File.ReadAllLines(song.HighScoreFile).Length)
                   ' 450 beats 400, so the name dialog gets Ann, who lands second while 100 drops
                   ' off.
                   Answer("OK", "Ann")
                   dashboard.ProcessScore(song, 450)
                   Assert.Equal({"A`500", "Ann`450", "B`400", "C`300", "D`200"}, File.ReadAllLines(song.HighScoreFile))
                   Assert.Equal("Ann: 450", dashboard.HighScoresList.Items(1))
               End Sub)
    End Sub

End Class
