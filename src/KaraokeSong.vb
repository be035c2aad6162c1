''' <summary>
''' Holds one song's file paths and tags and keeps its top-five high-score list, which is stored in
''' a text file with one backtick-separated "name`score" line per entry. loadScores and saveScores
''' both refill HighScoresList on the KaraokeDashboard default instance, so the list shown matches
''' the scores in memory. HighScore.CompareTo orders entries highest first, and the save routine
''' depends on that order to keep the best five.
''' </summary>
Public Class KaraokeSong
    Public SongName As String
    Public MusicFile As String
    Public TxtFile As String
    Public HighScoreFile As String
    Public CoverFile As String
    Public Artist As String
    Public Movie As String

    Public HighScores As New List(Of HighScore)

    Public Overrides Function ToString() As String
        Return Artist & " - " & SongName
    End Function

    Public Function loadScores() As Boolean
        HighScores.Clear()
        ' The shown list is cleared even when no score file exists, so a song without scores shows
        ' an empty list.
        KaraokeDashboard.HighScoresList.Items.Clear()
        If Not IO.File.Exists(HighScoreFile) Then Return False
        Dim lines() As String = IO.File.ReadAllLines(HighScoreFile)
        For Each line As String In lines
            Dim tokens() As String = line.Split("`".ToCharArray)
            Dim hs As New HighScore
            hs.Name = tokens(0)
            ' Val reads the leading number in the text, and text that doesn't start with a number
            ' gives 0.
            hs.Score = Val(tokens(1))
            HighScores.Add(hs)
        Next

        updateScores(KaraokeDashboard.HighScoresList)

        Return True
    End Function

    Public Function saveScores() As Boolean
        ' Sorts highest first (see HighScore.CompareTo), keeps the best five, then rewrites the
        ' whole file.
        HighScores.Sort()
        If HighScores.Count > 5 Then HighScores.RemoveRange(5, HighScores.Count - 5)
        updateScores(KaraokeDashboard.HighScoresList)
       
        Dim f As New IO.StreamWriter(HighScoreFile, False)
        For Each hs As HighScore In HighScores
            f.WriteLine(hs.Name & "`" & hs.Score.ToString)
        Next
        f.Close()
    End Function

    Private Sub updateScores(ByRef list As ListBox)
        list.Items.Clear()
        For Each hs As HighScore In HighScores
            list.Items.Add(hs.Name & ": " & hs.Score.ToString())
        Next
    End Sub
End Class


Public Class HighScore
    Implements IComparable

    Public Name As String
    Public Score As Integer

    ''' <summary>
    ''' The order is reversed, so a larger Score sorts first. Score is read from obj by late
    ''' binding.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If obj Is Nothing Then
            Return 0
        End If

        If obj.Score > Score Then
            Return 1
        ElseIf obj.Score < Score Then
           Return -1
        End If

        Return 0
    End Function
End Class
