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
    End Sub

End Class
