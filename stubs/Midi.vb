' Stand-in for the Toub.Sound.Midi MIDI file library, which no registry serves. It reads and
' writes Standard MIDI Files for real through the served NAudio.Midi package, and gives each
' event the tab-separated text that SongEasy parses: kind, delta time, channel ("0x00" to "0x0F",
' or the status byte such as "0xFF" for events without a channel), the note name, instrument,
' name, tempo or text, and for notes the velocity.
Imports System.Collections.Generic
Imports System.IO
Imports N = NAudio.Midi

Namespace Toub.Sound.Midi

    Public Class MidiSequence
        Private ReadOnly format As Integer
        Private ReadOnly tracks As New List(Of MidiTrack)

        Public Sub New(ByVal format As Integer, ByVal division As Integer)
            Me.format = format
            Me.Division = division
        End Sub

        Public ReadOnly Property Division As Integer

        Public ReadOnly Property NumberOfTracks As Integer
            Get
                Return tracks.Count
            End Get
        End Property

        ''' <summary>Reads a MIDI file; gives Nothing for a file that is not one.</summary>
        Public Shared Function Import(ByVal path As String) As MidiSequence
            Dim file As N.MidiFile
            Try
                file = New N.MidiFile(path, False)
            Catch ex As Exception
                Return Nothing
            End Try
            Dim sequence As New MidiSequence(file.FileFormat, file.DeltaTicksPerQuarterNote)
            For i As Integer = 0 To file.Tracks - 1
                Dim track As New MidiTrack
                For Each e As N.MidiEvent In file.Events(i)
                    track.Events.Add(New MidiEvent(e))
                Next
                sequence.AddTrack(track)
            Next
            Return sequence
        End Function

        Public Function GetTracks() As MidiTrack()
            Return tracks.ToArray()
        End Function

        Public Sub AddTrack(ByVal track As MidiTrack)
            tracks.Add(track)
        End Sub

        ''' <summary>Writes the file with each event's current DeltaTime.</summary>
        Public Sub Save(ByVal path As String)
            Using writer As New BinaryWriter(File.Create(path))
                WriteChunk(writer, "MThd", Sub(w)
                                              WriteBigEndian(w, format, 2)
                                              WriteBigEndian(w, tracks.Count, 2)
                                              WriteBigEndian(w, Division, 2)
                                          End Sub)
                For Each track As MidiTrack In tracks
                    WriteChunk(writer, "MTrk", Sub(w)
                                                   Dim time As Long = 0
                                                   For i As Integer = 0 To track.Events.Count - 1
                                                       Dim e As N.MidiEvent = track.Events(i).Inner
                                                       e.AbsoluteTime = time + track.Events(i).DeltaTime
                                                       e.Export(time, w)
                                                   Next
                                               End Sub)
                Next
            End Using
        End Sub

        ''' <summary>The length in seconds, from the ticks, the division and the tempo events.</summary>
        Friend Function Seconds() As Double
            Dim tempos As New SortedList(Of Long, Integer)
            Dim lastTick As Long = 0
            For Each track As MidiTrack In tracks
                Dim tick As Long = 0
                For i As Integer = 0 To track.Events.Count - 1
                    tick += track.Events(i).DeltaTime
                    Dim tempo As N.TempoEvent = TryCast(track.Events(i).Inner, N.TempoEvent)
                    If tempo IsNot Nothing Then tempos(tick) = tempo.MicrosecondsPerQuarterNote
                Next
                lastTick = Math.Max(lastTick, tick)
            Next
            Dim total As Double = 0
            Dim fromTick As Long = 0
            Dim microseconds As Integer = 500000
            For Each change As KeyValuePair(Of Long, Integer) In tempos
                If change.Key > lastTick Then Exit For
                total += (change.Key - fromTick) * microseconds / 1000000.0 / Division
                fromTick = change.Key
                microseconds = change.Value
            Next
            Return total + (lastTick - fromTick) * microseconds / 1000000.0 / Division
        End Function

        Private Shared Sub WriteChunk(ByVal writer As BinaryWriter, ByVal id As String, ByVal body As Action(Of BinaryWriter))
            Dim data As New MemoryStream
            body(New BinaryWriter(data))
            writer.Write(Text.Encoding.ASCII.GetBytes(id))
            WriteBigEndian(writer, data.Length, 4)
            writer.Write(data.ToArray())
        End Sub

        Private Shared Sub WriteBigEndian(ByVal writer As BinaryWriter, ByVal value As Long, ByVal bytes As Integer)
            For i As Integer = bytes - 1 To 0 Step -1
                writer.Write(CByte((value >> (8 * i)) And &HFF))
            Next
        End Sub
    End Class

    Public Class MidiTrack
        Public ReadOnly Property Events As New MidiEventCollection
    End Class

    Public Class MidiEventCollection
        Private ReadOnly items As New List(Of MidiEvent)

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As MidiEvent
            Get
                Return items(index)
            End Get
        End Property

        Public Sub Add(ByVal e As MidiEvent)
            items.Add(e)
        End Sub
    End Class

    Public Class MidiEvent
        Private Shared ReadOnly NoteNames() As String = {"C", "C#", "D", "D#", "E", "F", "F#", "G", "G#", "A", "A#", "B"}

        Friend ReadOnly Inner As N.MidiEvent

        Friend Sub New(ByVal inner As N.MidiEvent)
            Me.Inner = inner
            DeltaTime = inner.DeltaTime
        End Sub

        Public Property DeltaTime As Long

        Public Overrides Function ToString() As String
            Dim kind As String = Inner.CommandCode.ToString()
            Dim status As Integer = Inner.CommandCode
            Dim value As String = ""
            Dim velocity As String = Nothing
            If Inner.CommandCode < N.MidiCommandCode.Sysex Then status = Inner.Channel - 1
            If TypeOf Inner Is N.NoteEvent AndAlso Inner.CommandCode <> N.MidiCommandCode.KeyAfterTouch Then
                Dim note As N.NoteEvent = DirectCast(Inner, N.NoteEvent)
                value = NoteNames(note.NoteNumber Mod 12) & (note.NoteNumber \ 12 - 1).ToString()
                velocity = "0x" & note.Velocity.ToString("X2")
            ElseIf TypeOf Inner Is N.PatchChangeEvent Then
                kind = "ProgramChange"
                value = N.PatchChangeEvent.GetPatchName(DirectCast(Inner, N.PatchChangeEvent).Patch)
            ElseIf TypeOf Inner Is N.TempoEvent Then
                kind = "Tempo"
                value = DirectCast(Inner, N.TempoEvent).MicrosecondsPerQuarterNote.ToString()
            ElseIf TypeOf Inner Is N.MetaEvent Then
                Dim meta As N.MetaEvent = DirectCast(Inner, N.MetaEvent)
                kind = If(meta.MetaEventType = N.MetaEventType.EndTrack, "EndOfTrack", meta.MetaEventType.ToString())
                If TypeOf Inner Is N.TextEvent Then value = DirectCast(Inner, N.TextEvent).Text
            End If
            If value = "" Then value = "-"
            Dim text As String = kind & vbTab & DeltaTime.ToString() & vbTab & "0x" & status.ToString("X2") & vbTab & value
            If velocity IsNot Nothing Then text &= vbTab & velocity
            Return text
        End Function
    End Class

    Public Class Lyric
        Inherits MidiEvent

        Public Sub New(ByVal deltaTime As Long, ByVal text As String)
            MyBase.New(New N.TextEvent(text, N.MetaEventType.Lyric, 0))
            Me.DeltaTime = deltaTime
        End Sub
    End Class

    Public Class EndOfTrack
        Inherits MidiEvent

        Public Sub New(ByVal deltaTime As Long)
            MyBase.New(New N.MetaEvent(N.MetaEventType.EndTrack, 0, 0))
            Me.DeltaTime = deltaTime
        End Sub
    End Class

End Namespace
