' Declares the main window's controls and the shared state behind its tabs: song and tap timing,
' lyric pages, MIDI vocal tracks, microphone recording with FFT buffers, and step-arrow tables.
' Fields here are set up with fixed sizes and starting values before any event handler runs. The
' constructor builds the controls, and Dispose releases the component container before handing off
' to the base form.
#Region " Imports "

Imports System.IO
Imports System.ComponentModel
Imports System.Media
Imports System.Drawing.Bitmap
Imports System.Threading
Imports SdlDotNet
Imports Toub.Sound.Midi
Imports Un4seen.Bass
Imports WMPLib

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is declared WithEvents, so Handles clauses can bind to it; assigning a
    ''' different object to one of these fields moves its handlers to the new object.
    ''' </summary>
    Friend WithEvents SetSongDirButton As System.Windows.Forms.Button
    Friend WithEvents PickSongButton As System.Windows.Forms.Button
    Friend WithEvents SLabel As System.Windows.Forms.Label
    Friend WithEvents FindFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents FindFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents BasicTab As System.Windows.Forms.TabPage
    Friend WithEvents UltraStarTab As System.Windows.Forms.TabPage
    Friend WithEvents StepManiaTab As System.Windows.Forms.TabPage
    Friend WithEvents PlayButton As System.Windows.Forms.Button
    Friend WithEvents SpeedLabel As System.Windows.Forms.Label
    Friend WithEvents ResetBPM As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BPM As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PauseSongButton As System.Windows.Forms.Button
    Friend WithEvents CurrentWord As System.Windows.Forms.Label
    Friend WithEvents LoadedWords As System.Windows.Forms.Label
    Friend WithEvents LoadLyricsButton As System.Windows.Forms.Button
    Friend WithEvents SaveUSButton As System.Windows.Forms.Button
    Friend WithEvents OutputBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents SETimer As System.Windows.Forms.Timer
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents SongsDirLabel As System.Windows.Forms.TextBox
    Friend WithEvents BrowseBV As System.Windows.Forms.Button
    Friend WithEvents BackgroundVid As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents BrowseBI As System.Windows.Forms.Button
    Friend WithEvents BackgroundPic As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents BrowseCI As System.Windows.Forms.Button
    Friend WithEvents CoverPic As System.Windows.Forms.TextBox
    Friend WithEvents FindImg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents SaveSM As System.Windows.Forms.Button
    Friend WithEvents ClearSM As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents SMOut As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents firstBeat As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents DLab As System.Windows.Forms.Label
    Friend WithEvents ALab As System.Windows.Forms.Label
    Friend WithEvents SLab As System.Windows.Forms.Label
    Friend WithEvents WLab As System.Windows.Forms.Label
    Friend WithEvents SlowB As System.Windows.Forms.Button
    Friend WithEvents FastB As System.Windows.Forms.Button
    Friend WithEvents SongSpeed As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents UltraStarPitchTab As System.Windows.Forms.TabPage
    Friend WithEvents MidiStatus As System.Windows.Forms.Label
    Friend WithEvents PickMIDIButton As System.Windows.Forms.Button
    Friend WithEvents FindMIDI As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TrackList As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PlayTrack As System.Windows.Forms.Button
    Friend WithEvents PlayVocalEvents As System.Windows.Forms.Button
    Friend WithEvents InstrumentList As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents BeginPitchRecording As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents CurrentPitchWord As System.Windows.Forms.Label
    Friend WithEvents SavePitch As System.Windows.Forms.Button
    Friend WithEvents LastNote As System.Windows.Forms.Label
    Friend WithEvents CurrentPlayingPitch As System.Windows.Forms.Label
    Friend WithEvents SMCMarker As System.Windows.Forms.Label
    Friend WithEvents VideoGap As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents LoadStepsButton As System.Windows.Forms.Button
    Friend WithEvents PitchMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents MicPanel As System.Windows.Forms.Panel
    Friend WithEvents PlayMP3 As System.Windows.Forms.CheckBox
    Friend WithEvents RecThresh As System.Windows.Forms.TextBox
    Friend WithEvents RecThreshLabel As System.Windows.Forms.Label
    Friend WithEvents LyricTiming As System.Windows.Forms.CheckBox
    Friend WithEvents KeepDashes As System.Windows.Forms.CheckBox
    Friend WithEvents UseGoldNotes As System.Windows.Forms.CheckBox
    Friend WithEvents SongProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents SongPositionLabel As System.Windows.Forms.Label
    Friend WithEvents OpenExisting As System.Windows.Forms.Button
    Friend WithEvents KaraokeTab As System.Windows.Forms.TabPage
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents KaraokeButton As System.Windows.Forms.Button
    Friend WithEvents StartKaraokeDashboard As System.Windows.Forms.Button
    Friend WithEvents OpenFolder As System.Windows.Forms.Button
    Friend WithEvents Label20 As System.Windows.Forms.Label

#Region " Variables "

    ''' <summary>
    ''' Const, so the text is compiled into every place that reads it.
    ''' </summary>
    Public Const VERSION As String = "SongEasy v4.4"

    ''' <summary>
    ''' These colors are instance fields, not constants, because Color values cannot be Const; that
    ''' also means code can reassign them at run time. NORMAL_COLOR is a fully opaque mid gray, with
    ''' red, green and blue each at 128.
    ''' </summary>
    Public HIGHLIGHT_COLOR As Color = Color.LimeGreen
    Public NORMAL_COLOR As Color = Color.FromArgb(255, 128, 128, 128)

    Public Const BEATS_TO_TAP As Integer = 15


    'Midi
    Public MidiSong As MidiSequence
    Public MidiTempo As Integer

    ' RECORDINGS
    Public _myRecProc As RECORDPROC
    ' recording channel
    Public RecordingChannel As Integer = -1
    ' FFT data buffer
    Public FFT(4095) As Single
    ''' <summary>
    ''' These two bounds describe the vocal range in hertz. Relative to C0_FREQ, 80 Hz is about 27.5
    ''' semitones up and 1100 Hz about 72.8, since a frequency f lies 12·log2(f/16.35157) semitones
    ''' above C0.
    ''' </summary>
    Public Const VOCAL_HIGH_FREQ As Integer = 1100 'hz
    Public Const VOCAL_LOW_FREQ As Integer = 80 'hz

    Private BassVis As New Un4seen.Bass.Misc.Visuals

    ''' <summary>
    ''' At 44100 samples per second the highest frequency a recording can represent is 22050 Hz,
    ''' well above VOCAL_HIGH_FREQ. The FFT buffer declared above holds 4096 Singles, because VB
    ''' array bounds are inclusive.
    ''' </summary>
    Public Const RECORDING_FREQ As Integer = 44100

    ''' <summary>
    ''' Sizes the arrow tables below. AllArrows gets 4001 slots, indices 0 through 4000, and
    ''' EndFreezeArrowBeat gets 4001 by 5. StartArrow has 5 entries, indices 0 through 4.
    ''' </summary>
    Public Const MAX_ARROWS As Integer = 4000
    Public Const MAX_VOCAL_TIMES As Long = 10000

    Public StartArrow(4) As Double
    Public AllArrows(MAX_ARROWS) As String
    Public EndFreezeArrowBeat(MAX_ARROWS, 4) As Integer
    Public Const CORRECTION_TIME As Double = 1.5

    Public Const BEAT_MULTIPLIER_FOR_SM As Integer = 2
    Public Const BEAT_MULTIPLIER_FOR_ULTRASTAR As Integer = 8
    Public Const NEW_PAGE_THRESHOLD_FOR_ULTRASTAR As Double = 0.35 'seconds
    Public Const SPECIAL_NOTE_PER_NOTES_FOR_ULTRASTAR As Integer = 15
    Public Const MAX_PAGE_LENGTH_FOR_ULTRASTAR As Integer = 36

    ''' <summary>
    ''' Confidence is sized from MAX_LYRICS and gets 1025 entries. wordsOnPage is sized from
    ''' MAX_PAGES and gets 129.
    ''' </summary>
    Public Const MAX_LYRICS As Integer = 1024
    Public Const MAX_PAGES As Integer = 128

    Public SongFile As String

    ''' <summary>
    ''' Field initializers run before the constructor body, so these paths, built from the startup
    ''' folder, are already set when InitializeComponent runs.
    ''' </summary>
    Public SEOptions As String = Application.StartupPath & "/options.dat"
    Public midiTrimmedFN As String = Application.StartupPath & "/trimmed.mid"
    Public tempMIDI As String = Application.StartupPath & "/vocal.mid"


    ''' <summary>
    ''' Starts at -1, matching lyricStart and firstLyric, so a value that was never set can be told
    ''' apart from a real time of 0.
    ''' </summary>
    Public SongDuration As Double = -1

    ''' <summary>
    ''' The seed is day of year (1–366) plus millisecond (0–999) plus hour (0–23). That gives a
    ''' value from 1 to 1388, so only that many distinct random sequences are possible.
    ''' </summary>
    Public randNum As New Random(DateTime.Now.DayOfYear + DateTime.Now.Millisecond + DateTime.Now.Hour)

    Public wordsOnPage(MAX_PAGES) As Integer
    Public currentPage As Integer


    'WMP
    Friend WithEvents Player As WindowsMediaPlayer


    'Midi timing
    Public Const MIDI_SPEED_MULTIPLIER As Integer = 10
    ''' <summary>
    ''' With the starting value of 1/1000, 1000 ticks map to 1 second, and 480 ticks to 0.48
    ''' seconds.
    ''' </summary>
    Public MidiTicksToSecondsRatio As Double = 1 / 1000
    Public MidiTimeOffset As Double = 0

    'Directory paths
    Public SongsDirectory As String = Application.StartupPath
    ''' <summary>
    ''' Like SongsDirectory, both folders start at the application folder until something changes
    ''' them.
    ''' </summary>
    Public MIDIDir As String = Application.StartupPath
    Public MP3Dir As String = Application.StartupPath

    Private waitToPlay As Integer = 0
    ''' <summary>
    ''' This value equals 1152/44100 seconds, which is 1152 samples at the same 44100 Hz rate as
    ''' RECORDING_FREQ.
    ''' </summary>
    Private Const MP3_FRAME_LENGTH As Double = 0.026122448979591838

    Private beatHits As Integer
    Private beatStart As Double
    Private lyricStart As Double = -1
    Public firstLyric As Double = -1
    Private lastLyricEnd As Double

    Private Confidence(MAX_LYRICS) As Integer
    Private CurrentRecordingConfidence As Integer


    'CURRENT LYRICS
    Private pageLength As Integer = 0
    Private currentWordPosition As Integer
    Public Lyrics() As String

    'Midi vocals
    ''' <summary>
    ''' The array has twelve entries, indices 0 to 11.
    ''' </summary>
    Private notesGathered(11) As Integer
    Private midiFileName As String
    Private SelectedTrack As Toub.Sound.Midi.MidiTrack
    Private vocalEvents As Toub.Sound.Midi.MidiEventCollection

    ''' <summary>
    ''' MAX_VOCAL_TIMES is a Long, and the bound is inclusive, so this array and NoteAddedTime each
    ''' hold 10001 entries, indices 0 through 10000.
    ''' </summary>
    Private vocalTimes(MAX_VOCAL_TIMES) As Long

    Private vocalChannel As Integer = -1


    'Pitches
    Private Const C0_FREQ As Double = 16.35157

    ''' <summary>
    ''' Twelve semitones is one octave. That doubles the frequency, for example from C0_FREQ at
    ''' 16.35 Hz to about 32.70 Hz.
    ''' </summary>
    Public Const ULTRASTAR_PITCH_OFFSET As Integer = 12

    Private NoteAddedTime(MAX_VOCAL_TIMES) As Double


    'Modify existing UltraStar file
    Public currentPitchLine As Integer

    Public originalPitchLyrics() As String
    Public modifiedPitchLyrics() As String

    Public pitchTXTfile As String

    ''' <summary>
    ''' Holds 4097 entries, indices 0 through 4096, which is one more than the 4096-entry FFT
    ''' buffer.
    ''' </summary>
    Public FrequencyTable(4096) As Integer

    Public wordSavedStartTime As Double
    Public wordSavedEndTime As Double

#End Region

    ''' <summary>
    ''' InitializeComponent creates and lays out the WithEvents controls. It has to run before the
    ''' form is shown or any handler reads a control.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form's disposal runs even if disposing the
        ' component container throws.
        Try
            ' The container is released only on an explicit Dispose, when disposing is True, and
            ' only if it was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
