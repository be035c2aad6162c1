Imports System.IO

''' <summary>One short test for each job of the program, through its own windows and handlers.</summary>
Public Class JobTests

    <Fact>
    Public Sub Start_OpensMainWindowAndReadsOptions()
        ' The program itself, started as the README starts it, opens its window (no other is open).
        UI.Run(Sub() SongEasy.My.MyProject.Forms.MainForm = Nothing)
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", "SongEasy.exe") With {.UseShellExecute = False})
        Dim search As Process = Process.Start(New ProcessStartInfo("timeout", "20 xdotool search --sync --name ""SongEasy v4.4""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        search.WaitForExit()
        Threading.Thread.Sleep(300)
        Assert.False(program.HasExited)
        program.Kill()
        Assert.Equal(0, search.ExitCode)
        Dim songs As String = NewFolder()
        File.WriteAllLines(Path.Combine(Application.StartupPath, "options.dat"), {songs, songs, songs, "7", "False", "True"})
        UI.Run(Sub()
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
                   f.SongsDirectory = songs
                   Answer("OK")
                   f.SetSongDirButton.PerformClick()
                   Assert.Equal(songs, f.SongsDirLabel.Text)
                   Assert.True(f.PickSongButton.Enabled)
                   Assert.Equal(songs, File.ReadAllLines(Path.Combine(Application.StartupPath, "options.dat"))(0))
                   ' A folder that does not exist is refused.
                   f.SongsDirectory = Path.Combine(songs, "missing")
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
                   f.OutputBox.Text = ": 0 1 64 old"
                   f.SMOut.Text = "+ Up 1 0 0"
                   Dim song As String = MakeWav(Path.Combine(NewFolder(), "Other.ogg.wav"), 2)
                   Answer("Open", song)
                   f.PickSongButton.PerformClick()
                   Assert.Equal("Other.ogg", f.SLabel.Text)
                   Assert.Equal(song, f.SongFile)
                   Assert.True(f.PlayButton.Enabled)
                   Assert.Equal("", f.OutputBox.Text)
                   Assert.Equal("", f.SMOut.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub PlayStopSpeedAndProgressBar()
        UI.Run(Sub()
                   Dim f = Prepare()
                   f.PlayButton.PerformClick()
                   Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, f.Player.playState)
                   Assert.Equal(0.8, f.Player.settings.rate)
                   Assert.True(WaitFor(Function() f.SongProgress.Value > 0 AndAlso f.SongPositionLabel.Text <> "0s"))
                   f.SlowB.PerformClick()
                   Assert.Equal("70", f.SongSpeed.Text)
                   Assert.Equal(0.7, f.Player.settings.rate, 3)
                   For i As Integer = 1 To 12
                       f.FastB.PerformClick()
                   Next
                   Assert.Equal("170", f.SongSpeed.Text)
                   ' A left click in the middle of the bar seeks to the middle of the song.
                   Cursor.Position = New Point(f.Location.X + 3 + f.SongProgress.Left + f.SongProgress.Width \ 2, f.Location.Y + 300)
                   Raise(f.SongProgress, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                   Assert.InRange(f.Player.controls.currentPosition, 9.5, 10.5)
                   Assert.True(WaitFor(Function() f.Player.playState = WMPLib.WMPPlayState.wmppsPlaying))
                   ' Another button pauses, and again resumes.
                   Raise(f.SongProgress, "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                   Assert.Equal(WMPLib.WMPPlayState.wmppsPaused, f.Player.playState)
                   Raise(f.SongProgress, "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                   Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, f.Player.playState)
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
                   f.ResetBPM.PerformClick()
                   For i As Integer = 0 To 15
                       Tap(f, "b"c, 1.2 + i * 0.5)
                   Next
                   Assert.Equal("120", f.BPM.Text)
                   Assert.Equal("-.2", f.firstBeat.Text)
                   Tap(f, "f"c, 10.3)
                   Assert.Equal("-.3", f.firstBeat.Text)
               End Sub)
    End Sub

End Class
