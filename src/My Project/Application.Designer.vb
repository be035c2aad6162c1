Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SongEasy.MainForm
        End Sub

    End Class

End Namespace
