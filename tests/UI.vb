Imports System.IO
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test body on one UI thread with a message loop, answers the program's modal dialogs,
''' raises its key and mouse events the way Windows Forms does, and makes test files.
''' </summary>
Public Module UI
    Private host As Form
    Public LastMessage As String
    Private ReadOnly pending As New List(Of Windows.Forms.Timer)

    Public Sub Run(ByVal body As Action)
        If host Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim thread As New Thread(Sub()
                                         host = New Form
                                         Dim handle As IntPtr = host.Handle
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
            thread.SetApartmentState(ApartmentState.STA)
            thread.IsBackground = True
            thread.Start()
            ready.WaitOne()
            ' Under the test host the program's folder (Application.StartupPath) is the host's own.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "arial.ttf"), Path.Combine(Application.StartupPath, "arial.ttf"), True)
        End If
        Dim failure As Exception = Nothing
        Dim done As IAsyncResult = host.BeginInvoke(Sub()
                                                        Try
                                                            body()
                                                            If pending.Count > 0 Then Throw New InvalidOperationException("A dialog the test answered did not open")
                                                        Catch ex As Exception
                                                            failure = ex
                                                        End Try
                                                        For Each timer As Windows.Forms.Timer In pending
                                                            timer.Dispose()
                                                        Next
                                                        pending.Clear()
                                                    End Sub)
        If Not done.AsyncWaitHandle.WaitOne(60000) Then
            ' A dialog nobody answered: close every open dialog so that later tests can run.
            Dim open As String = ""
            host.BeginInvoke(Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                     open &= f.GetType().Name & " '" & f.Text & "' " & f.Modal & "; "
                                     If f.Modal Then f.Close()
                                 Next
                             End Sub)
            done.AsyncWaitHandle.WaitOne(10000)
            Throw New TimeoutException("The test was still running after 60 s: " & LastMessage & " / " & open)
        End If
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>A new main window, as the program opens it, with options.dat kept or removed.</summary>
    Public Function Fresh(Optional ByVal keepOptions As Boolean = False) As SongEasy.MainForm
        If Not keepOptions Then File.Delete(Path.Combine(Application.StartupPath, "options.dat"))
        SongEasy.My.MyProject.Forms.MainForm = Nothing
        Dim form As SongEasy.MainForm = SongEasy.My.MyProject.Forms.MainForm
        form.Show()
        form.Activate()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Pumps messages until the condition holds or the time runs out.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 10) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > until Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>Once a modal dialog opens, keeps its message in LastMessage and hands it to answer.</summary>
    Public Sub WhenDialog(ByVal answer As Action(Of Form))
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        Dim created As Date = Date.Now
        pending.Add(timer)
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                       If f.Modal AndAlso (Not TypeOf f.Tag Is Date OrElse CDate(f.Tag) < created) Then f.Tag = Date.Now.AddSeconds(0.5)
                                       ' Answered once it has been open a while: Mono's file dialog hangs when it
                                       ' is closed while still making thumbnails of the folder's pictures.
                                       If f.Modal AndAlso f.Visible AndAlso Date.Now > CDate(f.Tag) Then
                                           timer.Stop()
                                           pending.Remove(timer)
                                           Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                           LastMessage = If(text Is Nothing, f.Text, CStr(text.GetValue(f)))
                                           answer(f)
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Answers the next dialog with the button of that text.</summary>
    Public Sub Answer(ByVal button As String)
        WhenDialog(Sub(f)
                       Dim b As Button = Find(Of Button)(f, Function(c) c.Text = button)
                       If b Is Nothing Then LastMessage = "No " & button & " in " & LastMessage : f.Close() Else b.PerformClick()
                   End Sub)
    End Sub

    ''' <summary>Answers the next dialog by typing text into its box and pressing its button.</summary>
    Public Sub Answer(ByVal button As String, ByVal text As String)
        WhenDialog(Sub(f)
                       Dim box As Control = Find(Of ComboBox)(f, Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                       If box Is Nothing Then box = Find(Of TextBox)(f, Function(t) True)
                       box.Text = text
                       Find(Of Button)(f, Function(b) b.Text = button).PerformClick()
                   End Sub)
    End Sub

    Public Function Find(Of T As Control)(ByVal parent As Control, ByVal match As Func(Of T, Boolean)) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso match(DirectCast(child, T)) Then Return DirectCast(child, T)
            Dim inner As T = Find(child, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Calls a protected On... event raiser of a control, as Windows Forms does.</summary>
    Public Sub Raise(ByVal control As Control, ByVal name As String, ByVal e As EventArgs)
        Dim method As MethodInfo = GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing)
        method.Invoke(control, {e})
    End Sub

    ''' <summary>Pauses the player at that song position, so that the next key lands exactly there.</summary>
    Public Sub At(ByVal form As SongEasy.MainForm, ByVal seconds As Double)
        form.Player.controls.pause()
        form.Player.controls.currentPosition = seconds
    End Sub

    Public Sub Hold(ByVal form As SongEasy.MainForm, ByVal key As Keys, ByVal down As Double, ByVal up As Double)
        At(form, down)
        Raise(form, "OnKeyDown", New KeyEventArgs(key))
        At(form, up)
        Raise(form, "OnKeyUp", New KeyEventArgs(key))
    End Sub

    Public Sub Tap(ByVal form As SongEasy.MainForm, ByVal key As Char, ByVal seconds As Double)
        At(form, seconds)
        Raise(form, "OnKeyPress", New KeyPressEventArgs(key))
    End Sub

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "songeasy-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Writes a 16-bit mono WAV file holding a sine of that frequency (0 for silence).</summary>
    Public Function MakeWav(ByVal file As String, ByVal seconds As Double, Optional ByVal frequency As Double = 0, Optional ByVal rate As Integer = 8000) As String
        Dim count As Integer = CInt(seconds * rate)
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + count * 2)
            w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1))
            w.Write(rate) : w.Write(rate * 2) : w.Write(CShort(2)) : w.Write(CShort(16))
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(count * 2)
            For i As Integer = 0 To count - 1
                w.Write(CShort(16000 * Math.Sin(2 * Math.PI * frequency * i / rate)))
            Next
        End Using
        Return file
    End Function

    ''' <summary>Writes a Standard MIDI File (format 1, 480 ticks a quarter) from each track's raw events.</summary>
    Public Function MakeMidi(ByVal file As String, ParamArray tracks As Byte()()) As String
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(New Byte() {&H4D, &H54, &H68, &H64, 0, 0, 0, 6, 0, 1, 0, CByte(tracks.Length), 1, &HE0})
            For Each track As Byte() In tracks
                w.Write(New Byte() {&H4D, &H54, &H72, &H6B, 0, 0, CByte(track.Length \ 256), CByte(track.Length Mod 256)})
                w.Write(track)
            Next
        End Using
        Return file
    End Function
End Module

Public Module Songs
    ''' <summary>A new main window with a new Songs directory and a song picked, both through their dialogs.</summary>
    Public Function Prepare(Optional ByVal seconds As Double = 20, Optional ByVal frequency As Double = 0) As SongEasy.MainForm
        Dim f As SongEasy.MainForm = Fresh()
        f.SongsDirectory = Directory.CreateDirectory(Path.Combine(NewFolder(), "Songs")).FullName
        Answer("OK")
        f.SetSongDirButton.PerformClick()
        Dim song As String = MakeWav(Path.Combine(NewFolder(), "My Song.wav"), seconds, frequency)
        Answer("Open", song)
        f.PickSongButton.PerformClick()
        Return f
    End Function

    ''' <summary>Sets BPM 120 and First Beat 0, the tab, and plays the song (then paused by each key).</summary>
    Public Sub Ready(ByVal f As SongEasy.MainForm, ByVal tab As TabPage)
        f.BPM.Text = "120"
        f.firstBeat.Text = "0"
        f.TabControl1.SelectedTab = tab
        f.PlayButton.PerformClick()
    End Sub

    ''' <summary>Loads the lyrics from the clipboard with gold notes off, as the Lyrics tab does.</summary>
    Public Sub LoadLyrics(ByVal f As SongEasy.MainForm, ByVal lyrics As String)
        Ready(f, f.UltraStarTab)
        f.UseGoldNotes.Checked = False
        SetClipboard(lyrics)
        f.LoadLyricsButton.PerformClick()
    End Sub

    ''' <summary>Writes the picked song's UltraStar project: BPM 120 (240 in the file), gap 0, and these lines.</summary>
    Public Function WriteProject(ByVal f As SongEasy.MainForm, ParamArray lines As String()) As String
        Dim txt As String = Path.Combine(Directory.CreateDirectory(Project(f)).FullName, "My Song.txt")
        File.WriteAllLines(txt, {"#TITLE:My Song", "#ARTIST:Me", "#MP3:My Song.wav", "#BPM:240", "#GAP:0"}.Concat(lines).Concat({"E"}))
        Return txt
    End Function

    ''' <summary>Two tracks: the tempo (120 BPM), then "Vocals" with a choir on channel 0 singing E4 at 1 s, G4 at
    ''' 2 s and C5 at 3 s, and a piano on channel 1 playing C3 at 1 s.</summary>
    Public Function VocalMidi() As String
        Dim vocals As New List(Of Byte) From {0, &HFF, 3, 6}
        vocals.AddRange(Text.Encoding.ASCII.GetBytes("Vocals"))
        vocals.AddRange({0, &HC0, 52, 0, &HC1, 0, &H87, &H40, &H90, 64, 100, 0, &H91, 48, 100, &H87, &H40, &H80, 64, 64, 0, &H81, 48, 64,
                         0, &H90, 67, 100, &H87, &H40, &H80, 67, 64, 0, &H90, 72, 100, &H83, &H60, &H80, 72, 64, 0, &HFF, &H2F, 0})
        Return MakeMidi(Path.Combine(NewFolder(), "song.mid"), New Byte() {0, &HFF, &H51, 3, 7, &HA1, &H20, 0, &HFF, &H2F, 0}, vocals.ToArray())
    End Function

    ''' <summary>Makes SONGEASY_MIC_WAV a 440 Hz tone (UltraStar pitch 9), heard once recording starts.</summary>
    Public Sub SingA()
        Environment.SetEnvironmentVariable("SONGEASY_MIC_WAV", MakeWav(Path.Combine(NewFolder(), "mic.wav"), 30, 440, 44100))
    End Sub

    Public Sub SetClipboard(ByVal text As String)
        Dim xclip As Process = Process.Start(New ProcessStartInfo("xclip", "-selection clipboard") With {.UseShellExecute = False, .RedirectStandardInput = True})
        xclip.StandardInput.Write(text)
        xclip.StandardInput.Close()
        xclip.WaitForExit()
    End Sub

    ''' <summary>The folder where the program saves the picked song's project.</summary>
    Public Function Project(ByVal f As SongEasy.MainForm) As String
        Return Path.Combine(f.SongsDirectory, "SongEasy Songs", "My Song")
    End Function
End Module
