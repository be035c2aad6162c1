Imports System.IO

''' <summary>One short test for each job of the program, through its own windows and handlers.</summary>
Public Class JobTests

    <Fact>
    Public Sub Start_OpensMainWindowAndReadsOptions()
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
        ' The program itself, started as the README starts it, opens the same window.
        Dim program As Process = Process.Start("mono", """" & Path.Combine(Application.StartupPath, "SongEasy.exe") & """")
        Dim search As Process = Process.Start(New ProcessStartInfo("timeout", "20 xdotool search --sync --name ""SongEasy v4.4""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        search.WaitForExit()
        program.Kill()
        Assert.Equal(0, search.ExitCode)
    End Sub

End Class
