Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Threading
Imports Toub.Sound.Midi
Imports SdlDotNet.Graphics
Imports SdlDotNet.Graphics.Sprites
Imports SdlDotNet.Core
Imports SdlDotNet.Input
Imports System.Runtime.InteropServices.Marshal
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.SetSongDirButton = New System.Windows.Forms.Button
        Me.PickSongButton = New System.Windows.Forms.Button
        Me.SLabel = New System.Windows.Forms.Label
        Me.FindFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.FindFile = New System.Windows.Forms.OpenFileDialog
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.BasicTab = New System.Windows.Forms.TabPage
        Me.OpenFolder = New System.Windows.Forms.Button
        Me.Label20 = New System.Windows.Forms.Label
        Me.OpenExisting = New System.Windows.Forms.Button
        Me.VideoGap = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.firstBeat = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.BrowseCI = New System.Windows.Forms.Button
        Me.CoverPic = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.BrowseBV = New System.Windows.Forms.Button
        Me.BackgroundVid = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.BrowseBI = New System.Windows.Forms.Button
        Me.BackgroundPic = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.ResetBPM = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.BPM = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.UltraStarTab = New System.Windows.Forms.TabPage
        Me.KeepDashes = New System.Windows.Forms.CheckBox
        Me.UseGoldNotes = New System.Windows.Forms.CheckBox
        Me.ClearButton = New System.Windows.Forms.Button
        Me.SaveUSButton = New System.Windows.Forms.Button
        Me.OutputBox = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.CurrentWord = New System.Windows.Forms.Label
        Me.LoadedWords = New System.Windows.Forms.Label
        Me.LoadLyricsButton = New System.Windows.Forms.Button
        Me.UltraStarPitchTab = New System.Windows.Forms.TabPage
        Me.MicPanel = New System.Windows.Forms.Panel
        Me.PlayMP3 = New System.Windows.Forms.CheckBox
        Me.RecThresh = New System.Windows.Forms.TextBox
        Me.RecThreshLabel = New System.Windows.Forms.Label
        Me.LyricTiming = New System.Windows.Forms.CheckBox
        Me.PitchMethod = New System.Windows.Forms.ComboBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.CurrentPlayingPitch = New System.Windows.Forms.Label
        Me.LastNote = New System.Windows.Forms.Label
        Me.SavePitch = New System.Windows.Forms.Button
        Me.CurrentPitchWord = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.BeginPitchRecording = New System.Windows.Forms.Button
        Me.PlayVocalEvents = New System.Windows.Forms.Button
        Me.InstrumentList = New System.Windows.Forms.ComboBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.PlayTrack = New System.Windows.Forms.Button
        Me.TrackList = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.MidiStatus = New System.Windows.Forms.Label
        Me.PickMIDIButton = New System.Windows.Forms.Button
        Me.StepManiaTab = New System.Windows.Forms.TabPage
        Me.SaveSM = New System.Windows.Forms.Button
        Me.ClearSM = New System.Windows.Forms.Button
        Me.LoadStepsButton = New System.Windows.Forms.Button
        Me.SMCMarker = New System.Windows.Forms.Label
        Me.DLab = New System.Windows.Forms.Label
        Me.ALab = New System.Windows.Forms.Label
        Me.SLab = New System.Windows.Forms.Label
        Me.WLab = New System.Windows.Forms.Label
        Me.SMOut = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.KaraokeTab = New System.Windows.Forms.TabPage
        Me.StartKaraokeDashboard = New System.Windows.Forms.Button
        Me.Label19 = New System.Windows.Forms.Label
        Me.KaraokeButton = New System.Windows.Forms.Button
        Me.PlayButton = New System.Windows.Forms.Button
        Me.SpeedLabel = New System.Windows.Forms.Label
        Me.PauseSongButton = New System.Windows.Forms.Button
        Me.SETimer = New System.Windows.Forms.Timer(Me.components)
        Me.SongsDirLabel = New System.Windows.Forms.TextBox
        Me.FindImg = New System.Windows.Forms.OpenFileDialog
        Me.SlowB = New System.Windows.Forms.Button
        Me.FastB = New System.Windows.Forms.Button
        Me.SongSpeed = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.FindMIDI = New System.Windows.Forms.OpenFileDialog
        Me.SongProgress = New System.Windows.Forms.ProgressBar
        Me.SongPositionLabel = New System.Windows.Forms.Label
        Me.TabControl1.SuspendLayout()
        Me.BasicTab.SuspendLayout()
        Me.UltraStarTab.SuspendLayout()
        Me.UltraStarPitchTab.SuspendLayout()
        Me.MicPanel.SuspendLayout()
        Me.StepManiaTab.SuspendLayout()
        Me.KaraokeTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'SetSongDirButton
        '
        Me.SetSongDirButton.Location = New System.Drawing.Point(6, 5)
        Me.SetSongDirButton.Name = "SetSongDirButton"
        Me.SetSongDirButton.Size = New System.Drawing.Size(60, 48)
        Me.SetSongDirButton.TabIndex = 0
        Me.SetSongDirButton.Text = "Set ""Songs"" Directory"
        Me.SetSongDirButton.UseVisualStyleBackColor = True
        '
        'PickSongButton
        '
        Me.PickSongButton.Enabled = False
        Me.PickSongButton.Location = New System.Drawing.Point(69, 5)
        Me.PickSongButton.Name = "PickSongButton"
        Me.PickSongButton.Size = New System.Drawing.Size(55, 48)
        Me.PickSongButton.TabIndex = 1
        Me.PickSongButton.Text = "Pick Song"
        Me.PickSongButton.UseVisualStyleBackColor = True
        '
        'SLabel
        '
        Me.SLabel.Location = New System.Drawing.Point(126, 35)
        Me.SLabel.Name = "SLabel"
        Me.SLabel.Size = New System.Drawing.Size(144, 18)
        Me.SLabel.TabIndex = 3
        Me.SLabel.Text = "Unknown Song"
        '
        'FindFolder
        '
        Me.FindFolder.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'FindFile
        '
        Me.FindFile.Filter = "MP3 files|*.mp3|OGG files|*.ogg|WAV files|*.wav"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.BasicTab)
        Me.TabControl1.Controls.Add(Me.UltraStarTab)
        Me.TabControl1.Controls.Add(Me.UltraStarPitchTab)
        Me.TabControl1.Controls.Add(Me.StepManiaTab)
        Me.TabControl1.Controls.Add(Me.KaraokeTab)
        Me.TabControl1.Location = New System.Drawing.Point(6, 59)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(263, 232)
        Me.TabControl1.TabIndex = 2
        '
        'BasicTab
        '
        Me.BasicTab.Controls.Add(Me.OpenFolder)
        Me.BasicTab.Controls.Add(Me.Label20)
        Me.BasicTab.Controls.Add(Me.OpenExisting)
        Me.BasicTab.Controls.Add(Me.VideoGap)
        Me.BasicTab.Controls.Add(Me.Label17)
        Me.BasicTab.Controls.Add(Me.Label13)
        Me.BasicTab.Controls.Add(Me.firstBeat)
        Me.BasicTab.Controls.Add(Me.Label12)
        Me.BasicTab.Controls.Add(Me.BrowseCI)
        Me.BasicTab.Controls.Add(Me.CoverPic)
        Me.BasicTab.Controls.Add(Me.Label7)
        Me.BasicTab.Controls.Add(Me.BrowseBV)
        Me.BasicTab.Controls.Add(Me.BackgroundVid)
        Me.BasicTab.Controls.Add(Me.Label6)
        Me.BasicTab.Controls.Add(Me.BrowseBI)
        Me.BasicTab.Controls.Add(Me.BackgroundPic)
        Me.BasicTab.Controls.Add(Me.Label5)
        Me.BasicTab.Controls.Add(Me.ResetBPM)
        Me.BasicTab.Controls.Add(Me.Label4)
        Me.BasicTab.Controls.Add(Me.BPM)
        Me.BasicTab.Controls.Add(Me.Label3)
        Me.BasicTab.Location = New System.Drawing.Point(4, 22)
        Me.BasicTab.Name = "BasicTab"
        Me.BasicTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BasicTab.Size = New System.Drawing.Size(255, 206)
        Me.BasicTab.TabIndex = 0
        Me.BasicTab.Text = "Basic"
        Me.BasicTab.UseVisualStyleBackColor = True
        '
        'OpenFolder
        '
        Me.OpenFolder.Location = New System.Drawing.Point(91, 167)
        Me.OpenFolder.Name = "OpenFolder"
        Me.OpenFolder.Size = New System.Drawing.Size(75, 33)
        Me.OpenFolder.TabIndex = 19
        Me.OpenFolder.Text = "Show Folder"
        Me.OpenFolder.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(2, 177)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(82, 13)
        Me.Label20.TabIndex = 18
        Me.Label20.Text = "Existing Project:"
        '
        'OpenExisting
        '
        Me.OpenExisting.Location = New System.Drawing.Point(170, 167)
        Me.OpenExisting.Name = "OpenExisting"
        Me.OpenExisting.Size = New System.Drawing.Size(77, 33)
        Me.OpenExisting.TabIndex = 17
        Me.OpenExisting.Text = "in Text Editor"
        Me.OpenExisting.UseVisualStyleBackColor = True
        '
        'VideoGap
        '
        Me.VideoGap.Location = New System.Drawing.Point(68, 141)
        Me.VideoGap.Name = "VideoGap"
        Me.VideoGap.Size = New System.Drawing.Size(118, 20)
        Me.VideoGap.TabIndex = 12
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(2, 144)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(60, 13)
        Me.Label17.TabIndex = 16
        Me.Label17.Text = "Video Gap:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(116, 37)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(114, 13)
        Me.Label13.TabIndex = 15
        Me.Label13.Text = "(Tap F to set manually)"
        '
        'firstBeat
        '
        Me.firstBeat.Location = New System.Drawing.Point(59, 34)
        Me.firstBeat.Name = "firstBeat"
        Me.firstBeat.Size = New System.Drawing.Size(55, 20)
        Me.firstBeat.TabIndex = 5
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(2, 37)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(54, 13)
        Me.Label12.TabIndex = 13
        Me.Label12.Text = "First Beat:"
        '
        'BrowseCI
        '
        Me.BrowseCI.Location = New System.Drawing.Point(191, 83)
        Me.BrowseCI.Name = "BrowseCI"
        Me.BrowseCI.Size = New System.Drawing.Size(56, 23)
        Me.BrowseCI.TabIndex = 9
        Me.BrowseCI.Text = "Browse.."
        Me.BrowseCI.UseVisualStyleBackColor = True
        '
        'CoverPic
        '
        Me.CoverPic.Location = New System.Drawing.Point(78, 85)
        Me.CoverPic.Name = "CoverPic"
        Me.CoverPic.Size = New System.Drawing.Size(108, 20)
        Me.CoverPic.TabIndex = 8
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(2, 88)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(70, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Cover Image:"
        '
        'BrowseBV
        '
        Me.BrowseBV.Location = New System.Drawing.Point(191, 110)
        Me.BrowseBV.Name = "BrowseBV"
        Me.BrowseBV.Size = New System.Drawing.Size(56, 24)
        Me.BrowseBV.TabIndex = 11
        Me.BrowseBV.Text = "Browse.."
        Me.BrowseBV.UseVisualStyleBackColor = True
        '
        'BackgroundVid
        '
        Me.BackgroundVid.Location = New System.Drawing.Point(100, 113)
        Me.BackgroundVid.Name = "BackgroundVid"
        Me.BackgroundVid.Size = New System.Drawing.Size(86, 20)
        Me.BackgroundVid.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(2, 116)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(98, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Background Video:"
        '
        'BrowseBI
        '
        Me.BrowseBI.Location = New System.Drawing.Point(191, 57)
        Me.BrowseBI.Name = "BrowseBI"
        Me.BrowseBI.Size = New System.Drawing.Size(56, 23)
        Me.BrowseBI.TabIndex = 7
        Me.BrowseBI.Text = "Browse.."
        Me.BrowseBI.UseVisualStyleBackColor = True
        '
        'BackgroundPic
        '
        Me.BackgroundPic.Location = New System.Drawing.Point(100, 59)
        Me.BackgroundPic.Name = "BackgroundPic"
        Me.BackgroundPic.Size = New System.Drawing.Size(86, 20)
        Me.BackgroundPic.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(2, 62)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Background Image:"
        '
        'ResetBPM
        '
        Me.ResetBPM.Location = New System.Drawing.Point(191, 6)
        Me.ResetBPM.Name = "ResetBPM"
        Me.ResetBPM.Size = New System.Drawing.Size(56, 23)
        Me.ResetBPM.TabIndex = 4
        Me.ResetBPM.Text = "Reset"
        Me.ResetBPM.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(116, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "(Tap B to set)"
        '
        'BPM
        '
        Me.BPM.Location = New System.Drawing.Point(59, 8)
        Me.BPM.Name = "BPM"
        Me.BPM.Size = New System.Drawing.Size(55, 20)
        Me.BPM.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "BPM (x2):"
        '
        'UltraStarTab
        '
        Me.UltraStarTab.Controls.Add(Me.KeepDashes)
        Me.UltraStarTab.Controls.Add(Me.UseGoldNotes)
        Me.UltraStarTab.Controls.Add(Me.ClearButton)
        Me.UltraStarTab.Controls.Add(Me.SaveUSButton)
        Me.UltraStarTab.Controls.Add(Me.OutputBox)
        Me.UltraStarTab.Controls.Add(Me.Label10)
        Me.UltraStarTab.Controls.Add(Me.CurrentWord)
        Me.UltraStarTab.Controls.Add(Me.LoadedWords)
        Me.UltraStarTab.Controls.Add(Me.LoadLyricsButton)
        Me.UltraStarTab.Location = New System.Drawing.Point(4, 22)
        Me.UltraStarTab.Name = "UltraStarTab"
        Me.UltraStarTab.Padding = New System.Windows.Forms.Padding(3)
        Me.UltraStarTab.Size = New System.Drawing.Size(255, 206)
        Me.UltraStarTab.TabIndex = 1
        Me.UltraStarTab.Text = "Lyrics"
        Me.UltraStarTab.UseVisualStyleBackColor = True
        '
        'KeepDashes
        '
        Me.KeepDashes.AutoSize = True
        Me.KeepDashes.Location = New System.Drawing.Point(126, 39)
        Me.KeepDashes.Name = "KeepDashes"
        Me.KeepDashes.Size = New System.Drawing.Size(125, 17)
        Me.KeepDashes.TabIndex = 21
        Me.KeepDashes.Text = "Keep syllable dashes"
        Me.KeepDashes.UseVisualStyleBackColor = True
        '
        'UseGoldNotes
        '
        Me.UseGoldNotes.AutoSize = True
        Me.UseGoldNotes.Checked = True
        Me.UseGoldNotes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseGoldNotes.Location = New System.Drawing.Point(6, 39)
        Me.UseGoldNotes.Name = "UseGoldNotes"
        Me.UseGoldNotes.Size = New System.Drawing.Size(118, 17)
        Me.UseGoldNotes.TabIndex = 20
        Me.UseGoldNotes.Text = "Random gold notes"
        Me.UseGoldNotes.UseVisualStyleBackColor = True
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(172, 102)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(74, 25)
        Me.ClearButton.TabIndex = 17
        Me.ClearButton.Text = "Clear Notes"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'SaveUSButton
        '
        Me.SaveUSButton.Location = New System.Drawing.Point(172, 127)
        Me.SaveUSButton.Name = "SaveUSButton"
        Me.SaveUSButton.Size = New System.Drawing.Size(74, 73)
        Me.SaveUSButton.TabIndex = 18
        Me.SaveUSButton.Text = "Save UltraStar Song"
        Me.SaveUSButton.UseVisualStyleBackColor = True
        '
        'OutputBox
        '
        Me.OutputBox.Location = New System.Drawing.Point(6, 101)
        Me.OutputBox.Multiline = True
        Me.OutputBox.Name = "OutputBox"
        Me.OutputBox.ReadOnly = True
        Me.OutputBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.OutputBox.Size = New System.Drawing.Size(156, 99)
        Me.OutputBox.TabIndex = 1
        Me.OutputBox.TabStop = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 82)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(238, 13)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Hold L to add current word, X to correct."
        '
        'CurrentWord
        '
        Me.CurrentWord.BackColor = System.Drawing.Color.Black
        Me.CurrentWord.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CurrentWord.ForeColor = System.Drawing.Color.Gray
        Me.CurrentWord.Location = New System.Drawing.Point(6, 62)
        Me.CurrentWord.Name = "CurrentWord"
        Me.CurrentWord.Size = New System.Drawing.Size(240, 16)
        Me.CurrentWord.TabIndex = 2
        Me.CurrentWord.Text = "No words to update."
        '
        'LoadedWords
        '
        Me.LoadedWords.AutoSize = True
        Me.LoadedWords.Location = New System.Drawing.Point(147, 11)
        Me.LoadedWords.Name = "LoadedWords"
        Me.LoadedWords.Size = New System.Drawing.Size(90, 13)
        Me.LoadedWords.TabIndex = 1
        Me.LoadedWords.Text = "No words loaded."
        '
        'LoadLyricsButton
        '
        Me.LoadLyricsButton.Location = New System.Drawing.Point(6, 6)
        Me.LoadLyricsButton.Name = "LoadLyricsButton"
        Me.LoadLyricsButton.Size = New System.Drawing.Size(139, 23)
        Me.LoadLyricsButton.TabIndex = 16
        Me.LoadLyricsButton.Text = "Load Lyrics from Clipboard"
        Me.LoadLyricsButton.UseVisualStyleBackColor = True
        '
        'UltraStarPitchTab
        '
        Me.UltraStarPitchTab.Controls.Add(Me.MicPanel)
        Me.UltraStarPitchTab.Controls.Add(Me.PitchMethod)
        Me.UltraStarPitchTab.Controls.Add(Me.Label18)
        Me.UltraStarPitchTab.Controls.Add(Me.CurrentPlayingPitch)
        Me.UltraStarPitchTab.Controls.Add(Me.LastNote)
        Me.UltraStarPitchTab.Controls.Add(Me.SavePitch)
        Me.UltraStarPitchTab.Controls.Add(Me.CurrentPitchWord)
        Me.UltraStarPitchTab.Controls.Add(Me.Label16)
        Me.UltraStarPitchTab.Controls.Add(Me.Label15)
        Me.UltraStarPitchTab.Controls.Add(Me.BeginPitchRecording)
        Me.UltraStarPitchTab.Controls.Add(Me.PlayVocalEvents)
        Me.UltraStarPitchTab.Controls.Add(Me.InstrumentList)
        Me.UltraStarPitchTab.Controls.Add(Me.Label14)
        Me.UltraStarPitchTab.Controls.Add(Me.PlayTrack)
        Me.UltraStarPitchTab.Controls.Add(Me.TrackList)
        Me.UltraStarPitchTab.Controls.Add(Me.Label2)
        Me.UltraStarPitchTab.Controls.Add(Me.MidiStatus)
        Me.UltraStarPitchTab.Controls.Add(Me.PickMIDIButton)
        Me.UltraStarPitchTab.Location = New System.Drawing.Point(4, 22)
        Me.UltraStarPitchTab.Name = "UltraStarPitchTab"
        Me.UltraStarPitchTab.Size = New System.Drawing.Size(255, 206)
        Me.UltraStarPitchTab.TabIndex = 3
        Me.UltraStarPitchTab.Text = "Pitch"
        Me.UltraStarPitchTab.UseVisualStyleBackColor = True
        '
        'MicPanel
        '
        Me.MicPanel.Controls.Add(Me.PlayMP3)
        Me.MicPanel.Controls.Add(Me.RecThresh)
        Me.MicPanel.Controls.Add(Me.RecThreshLabel)
        Me.MicPanel.Controls.Add(Me.LyricTiming)
        Me.MicPanel.Location = New System.Drawing.Point(4, 30)
        Me.MicPanel.Name = "MicPanel"
        Me.MicPanel.Size = New System.Drawing.Size(247, 84)
        Me.MicPanel.TabIndex = 28
        Me.MicPanel.Visible = False
        '
        'PlayMP3
        '
        Me.PlayMP3.AutoSize = True
        Me.PlayMP3.Checked = True
        Me.PlayMP3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.PlayMP3.Location = New System.Drawing.Point(20, 59)
        Me.PlayMP3.Name = "PlayMP3"
        Me.PlayMP3.Size = New System.Drawing.Size(179, 17)
        Me.PlayMP3.TabIndex = 35
        Me.PlayMP3.Text = "Play MP3 when clicking ""Begin"""
        Me.PlayMP3.UseVisualStyleBackColor = True
        '
        'RecThresh
        '
        Me.RecThresh.Location = New System.Drawing.Point(151, 32)
        Me.RecThresh.Name = "RecThresh"
        Me.RecThresh.Size = New System.Drawing.Size(42, 20)
        Me.RecThresh.TabIndex = 34
        Me.RecThresh.Text = "5"
        '
        'RecThreshLabel
        '
        Me.RecThreshLabel.AutoSize = True
        Me.RecThreshLabel.Location = New System.Drawing.Point(17, 35)
        Me.RecThreshLabel.Name = "RecThreshLabel"
        Me.RecThreshLabel.Size = New System.Drawing.Size(120, 13)
        Me.RecThreshLabel.TabIndex = 33
        Me.RecThreshLabel.Text = "Recording Threshold %:"
        '
        'LyricTiming
        '
        Me.LyricTiming.AutoSize = True
        Me.LyricTiming.Checked = True
        Me.LyricTiming.CheckState = System.Windows.Forms.CheckState.Checked
        Me.LyricTiming.Location = New System.Drawing.Point(20, 8)
        Me.LyricTiming.Name = "LyricTiming"
        Me.LyricTiming.Size = New System.Drawing.Size(202, 17)
        Me.LyricTiming.TabIndex = 32
        Me.LyricTiming.Text = "Use Saved Lyric Timing instead of 'N'"
        Me.LyricTiming.UseVisualStyleBackColor = True
        '
        'PitchMethod
        '
        Me.PitchMethod.FormattingEnabled = True
        Me.PitchMethod.Items.AddRange(New Object() {"MIDI", "Microphone/Line-in"})
        Me.PitchMethod.Location = New System.Drawing.Point(97, 7)
        Me.PitchMethod.Name = "PitchMethod"
        Me.PitchMethod.Size = New System.Drawing.Size(153, 21)
        Me.PitchMethod.TabIndex = 19
        Me.PitchMethod.Text = "MIDI"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(3, 10)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(73, 13)
        Me.Label18.TabIndex = 27
        Me.Label18.Text = "Pitch Method:"
        '
        'CurrentPlayingPitch
        '
        Me.CurrentPlayingPitch.AutoSize = True
        Me.CurrentPlayingPitch.Location = New System.Drawing.Point(3, 189)
        Me.CurrentPlayingPitch.Name = "CurrentPlayingPitch"
        Me.CurrentPlayingPitch.Size = New System.Drawing.Size(87, 13)
        Me.CurrentPlayingPitch.TabIndex = 16
        Me.CurrentPlayingPitch.Text = "Current Pitch: #--"
        '
        'LastNote
        '
        Me.LastNote.AutoSize = True
        Me.LastNote.Location = New System.Drawing.Point(3, 175)
        Me.LastNote.Name = "LastNote"
        Me.LastNote.Size = New System.Drawing.Size(107, 13)
        Me.LastNote.TabIndex = 15
        Me.LastNote.Text = "Last Pitch Added: #--"
        '
        'SavePitch
        '
        Me.SavePitch.Location = New System.Drawing.Point(144, 174)
        Me.SavePitch.Name = "SavePitch"
        Me.SavePitch.Size = New System.Drawing.Size(106, 28)
        Me.SavePitch.TabIndex = 26
        Me.SavePitch.Text = "Save Pitch"
        Me.SavePitch.UseVisualStyleBackColor = True
        '
        'CurrentPitchWord
        '
        Me.CurrentPitchWord.BackColor = System.Drawing.Color.Black
        Me.CurrentPitchWord.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CurrentPitchWord.ForeColor = System.Drawing.Color.Gray
        Me.CurrentPitchWord.Location = New System.Drawing.Point(6, 153)
        Me.CurrentPitchWord.Name = "CurrentPitchWord"
        Me.CurrentPitchWord.Size = New System.Drawing.Size(244, 15)
        Me.CurrentPitchWord.TabIndex = 13
        Me.CurrentPitchWord.Text = "No words loaded."
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(77, 133)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(162, 13)
        Me.Label16.TabIndex = 12
        Me.Label16.Text = "Tap R to make corrections."
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(77, 116)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(173, 17)
        Me.Label15.TabIndex = 11
        Me.Label15.Text = "Tap / Hold N to match note."
        '
        'BeginPitchRecording
        '
        Me.BeginPitchRecording.Location = New System.Drawing.Point(6, 116)
        Me.BeginPitchRecording.Name = "BeginPitchRecording"
        Me.BeginPitchRecording.Size = New System.Drawing.Size(65, 30)
        Me.BeginPitchRecording.TabIndex = 25
        Me.BeginPitchRecording.Text = "Begin"
        Me.BeginPitchRecording.UseVisualStyleBackColor = True
        '
        'PlayVocalEvents
        '
        Me.PlayVocalEvents.Location = New System.Drawing.Point(213, 87)
        Me.PlayVocalEvents.Name = "PlayVocalEvents"
        Me.PlayVocalEvents.Size = New System.Drawing.Size(37, 23)
        Me.PlayVocalEvents.TabIndex = 24
        Me.PlayVocalEvents.Text = "Play"
        Me.PlayVocalEvents.UseVisualStyleBackColor = True
        '
        'InstrumentList
        '
        Me.InstrumentList.FormattingEnabled = True
        Me.InstrumentList.Location = New System.Drawing.Point(97, 88)
        Me.InstrumentList.Name = "InstrumentList"
        Me.InstrumentList.Size = New System.Drawing.Size(114, 21)
        Me.InstrumentList.TabIndex = 23
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(1, 91)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(89, 13)
        Me.Label14.TabIndex = 7
        Me.Label14.Text = "Vocal Instrument:"
        '
        'PlayTrack
        '
        Me.PlayTrack.Location = New System.Drawing.Point(213, 60)
        Me.PlayTrack.Name = "PlayTrack"
        Me.PlayTrack.Size = New System.Drawing.Size(37, 24)
        Me.PlayTrack.TabIndex = 22
        Me.PlayTrack.Text = "Play"
        Me.PlayTrack.UseVisualStyleBackColor = True
        '
        'TrackList
        '
        Me.TrackList.FormattingEnabled = True
        Me.TrackList.Location = New System.Drawing.Point(97, 61)
        Me.TrackList.Name = "TrackList"
        Me.TrackList.Size = New System.Drawing.Size(114, 21)
        Me.TrackList.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(1, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Find ""Vocal"" track:"
        '
        'MidiStatus
        '
        Me.MidiStatus.AutoSize = True
        Me.MidiStatus.Location = New System.Drawing.Point(91, 38)
        Me.MidiStatus.Name = "MidiStatus"
        Me.MidiStatus.Size = New System.Drawing.Size(85, 13)
        Me.MidiStatus.TabIndex = 3
        Me.MidiStatus.Text = "No MIDI loaded."
        '
        'PickMIDIButton
        '
        Me.PickMIDIButton.Location = New System.Drawing.Point(6, 32)
        Me.PickMIDIButton.Name = "PickMIDIButton"
        Me.PickMIDIButton.Size = New System.Drawing.Size(79, 24)
        Me.PickMIDIButton.TabIndex = 20
        Me.PickMIDIButton.Text = "Pick MIDI"
        Me.PickMIDIButton.UseVisualStyleBackColor = True
        '
        'StepManiaTab
        '
        Me.StepManiaTab.Controls.Add(Me.SaveSM)
        Me.StepManiaTab.Controls.Add(Me.ClearSM)
        Me.StepManiaTab.Controls.Add(Me.LoadStepsButton)
        Me.StepManiaTab.Controls.Add(Me.SMCMarker)
        Me.StepManiaTab.Controls.Add(Me.DLab)
        Me.StepManiaTab.Controls.Add(Me.ALab)
        Me.StepManiaTab.Controls.Add(Me.SLab)
        Me.StepManiaTab.Controls.Add(Me.WLab)
        Me.StepManiaTab.Controls.Add(Me.SMOut)
        Me.StepManiaTab.Controls.Add(Me.Label11)
        Me.StepManiaTab.Controls.Add(Me.Label9)
        Me.StepManiaTab.Controls.Add(Me.Label8)
        Me.StepManiaTab.Location = New System.Drawing.Point(4, 22)
        Me.StepManiaTab.Name = "StepManiaTab"
        Me.StepManiaTab.Size = New System.Drawing.Size(255, 206)
        Me.StepManiaTab.TabIndex = 2
        Me.StepManiaTab.Text = "StepMania"
        Me.StepManiaTab.UseVisualStyleBackColor = True
        '
        'SaveSM
        '
        Me.SaveSM.Location = New System.Drawing.Point(149, 138)
        Me.SaveSM.Name = "SaveSM"
        Me.SaveSM.Size = New System.Drawing.Size(99, 62)
        Me.SaveSM.TabIndex = 30
        Me.SaveSM.Text = "Save StepMania SM"
        Me.SaveSM.UseVisualStyleBackColor = True
        '
        'ClearSM
        '
        Me.ClearSM.Location = New System.Drawing.Point(149, 102)
        Me.ClearSM.Name = "ClearSM"
        Me.ClearSM.Size = New System.Drawing.Size(99, 33)
        Me.ClearSM.TabIndex = 29
        Me.ClearSM.Text = "Clear Steps"
        Me.ClearSM.UseVisualStyleBackColor = True
        '
        'LoadStepsButton
        '
        Me.LoadStepsButton.Location = New System.Drawing.Point(149, 73)
        Me.LoadStepsButton.Name = "LoadStepsButton"
        Me.LoadStepsButton.Size = New System.Drawing.Size(99, 27)
        Me.LoadStepsButton.TabIndex = 28
        Me.LoadStepsButton.Text = "Load SM File"
        Me.LoadStepsButton.UseVisualStyleBackColor = True
        '
        'SMCMarker
        '
        Me.SMCMarker.AutoSize = True
        Me.SMCMarker.Location = New System.Drawing.Point(146, 54)
        Me.SMCMarker.Name = "SMCMarker"
        Me.SMCMarker.Size = New System.Drawing.Size(89, 13)
        Me.SMCMarker.TabIndex = 11
        Me.SMCMarker.Text = "Current Marker: 0"
        '
        'DLab
        '
        Me.DLab.AutoSize = True
        Me.DLab.BackColor = System.Drawing.Color.Black
        Me.DLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DLab.ForeColor = System.Drawing.Color.Gray
        Me.DLab.Location = New System.Drawing.Point(107, 54)
        Me.DLab.Name = "DLab"
        Me.DLab.Size = New System.Drawing.Size(16, 13)
        Me.DLab.TabIndex = 10
        Me.DLab.Text = "D"
        '
        'ALab
        '
        Me.ALab.AutoSize = True
        Me.ALab.BackColor = System.Drawing.Color.Black
        Me.ALab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ALab.ForeColor = System.Drawing.Color.Gray
        Me.ALab.Location = New System.Drawing.Point(24, 54)
        Me.ALab.Name = "ALab"
        Me.ALab.Size = New System.Drawing.Size(15, 13)
        Me.ALab.TabIndex = 9
        Me.ALab.Text = "A"
        '
        'SLab
        '
        Me.SLab.AutoSize = True
        Me.SLab.BackColor = System.Drawing.Color.Black
        Me.SLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SLab.ForeColor = System.Drawing.Color.Gray
        Me.SLab.Location = New System.Drawing.Point(53, 54)
        Me.SLab.Name = "SLab"
        Me.SLab.Size = New System.Drawing.Size(15, 13)
        Me.SLab.TabIndex = 8
        Me.SLab.Text = "S"
        '
        'WLab
        '
        Me.WLab.AutoSize = True
        Me.WLab.BackColor = System.Drawing.Color.Black
        Me.WLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WLab.ForeColor = System.Drawing.Color.Gray
        Me.WLab.Location = New System.Drawing.Point(77, 54)
        Me.WLab.Name = "WLab"
        Me.WLab.Size = New System.Drawing.Size(19, 13)
        Me.WLab.TabIndex = 7
        Me.WLab.Text = "W"
        '
        'SMOut
        '
        Me.SMOut.Location = New System.Drawing.Point(2, 73)
        Me.SMOut.Multiline = True
        Me.SMOut.Name = "SMOut"
        Me.SMOut.ReadOnly = True
        Me.SMOut.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.SMOut.Size = New System.Drawing.Size(143, 127)
        Me.SMOut.TabIndex = 6
        Me.SMOut.TabStop = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(74, 30)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(98, 13)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "Hit C to correct."
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(28, 17)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(184, 13)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "SHIFT + W/S/A/D leave mines"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(3, 2)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(243, 13)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Press (or hold) W/S/A/D to place arrows."
        '
        'KaraokeTab
        '
        Me.KaraokeTab.Controls.Add(Me.StartKaraokeDashboard)
        Me.KaraokeTab.Controls.Add(Me.Label19)
        Me.KaraokeTab.Controls.Add(Me.KaraokeButton)
        Me.KaraokeTab.Location = New System.Drawing.Point(4, 22)
        Me.KaraokeTab.Name = "KaraokeTab"
        Me.KaraokeTab.Size = New System.Drawing.Size(255, 206)
        Me.KaraokeTab.TabIndex = 4
        Me.KaraokeTab.Text = "Karaoke"
        Me.KaraokeTab.UseVisualStyleBackColor = True
        '
        'StartKaraokeDashboard
        '
        Me.StartKaraokeDashboard.Location = New System.Drawing.Point(32, 42)
        Me.StartKaraokeDashboard.Name = "StartKaraokeDashboard"
        Me.StartKaraokeDashboard.Size = New System.Drawing.Size(190, 52)
        Me.StartKaraokeDashboard.TabIndex = 22
        Me.StartKaraokeDashboard.Text = "Start Karaoke Dashboard"
        Me.StartKaraokeDashboard.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(1, 11)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(251, 13)
        Me.Label19.TabIndex = 21
        Me.Label19.Text = "Microphone sensitivity: Pitch -> Microphone Method"
        '
        'KaraokeButton
        '
        Me.KaraokeButton.Location = New System.Drawing.Point(32, 121)
        Me.KaraokeButton.Name = "KaraokeButton"
        Me.KaraokeButton.Size = New System.Drawing.Size(190, 56)
        Me.KaraokeButton.TabIndex = 20
        Me.KaraokeButton.Text = "Play Current Song"
        Me.KaraokeButton.UseVisualStyleBackColor = True
        '
        'PlayButton
        '
        Me.PlayButton.Enabled = False
        Me.PlayButton.Location = New System.Drawing.Point(7, 297)
        Me.PlayButton.Name = "PlayButton"
        Me.PlayButton.Size = New System.Drawing.Size(64, 27)
        Me.PlayButton.TabIndex = 12
        Me.PlayButton.Text = "Play Song"
        Me.PlayButton.UseVisualStyleBackColor = True
        '
        'SpeedLabel
        '
        Me.SpeedLabel.AutoSize = True
        Me.SpeedLabel.Location = New System.Drawing.Point(75, 304)
        Me.SpeedLabel.Name = "SpeedLabel"
        Me.SpeedLabel.Size = New System.Drawing.Size(41, 13)
        Me.SpeedLabel.TabIndex = 6
        Me.SpeedLabel.Text = "Speed:"
        '
        'PauseSongButton
        '
        Me.PauseSongButton.Location = New System.Drawing.Point(202, 297)
        Me.PauseSongButton.Name = "PauseSongButton"
        Me.PauseSongButton.Size = New System.Drawing.Size(68, 27)
        Me.PauseSongButton.TabIndex = 15
        Me.PauseSongButton.Text = "Stop Song"
        Me.PauseSongButton.UseVisualStyleBackColor = True
        '
        'SETimer
        '
        Me.SETimer.Enabled = True
        Me.SETimer.Interval = 20
        '
        'SongsDirLabel
        '
        Me.SongsDirLabel.Location = New System.Drawing.Point(126, 8)
        Me.SongsDirLabel.Name = "SongsDirLabel"
        Me.SongsDirLabel.ReadOnly = True
        Me.SongsDirLabel.Size = New System.Drawing.Size(144, 20)
        Me.SongsDirLabel.TabIndex = 12
        Me.SongsDirLabel.TabStop = False
        Me.SongsDirLabel.Text = "Songs Directory Not Set"
        '
        'FindImg
        '
        Me.FindImg.Filter = "PNG Files|*.png|JPG Files|*.jpg|AVI Files|*.avi|MPG Files|*.mpg|MOV files|*.mov"
        '
        'SlowB
        '
        Me.SlowB.Location = New System.Drawing.Point(154, 297)
        Me.SlowB.Name = "SlowB"
        Me.SlowB.Size = New System.Drawing.Size(23, 27)
        Me.SlowB.TabIndex = 13
        Me.SlowB.Text = "<"
        Me.SlowB.UseVisualStyleBackColor = True
        '
        'FastB
        '
        Me.FastB.Location = New System.Drawing.Point(176, 297)
        Me.FastB.Name = "FastB"
        Me.FastB.Size = New System.Drawing.Size(23, 27)
        Me.FastB.TabIndex = 14
        Me.FastB.Text = ">"
        Me.FastB.UseVisualStyleBackColor = True
        '
        'SongSpeed
        '
        Me.SongSpeed.AutoSize = True
        Me.SongSpeed.Location = New System.Drawing.Point(113, 304)
        Me.SongSpeed.Name = "SongSpeed"
        Me.SongSpeed.Size = New System.Drawing.Size(19, 13)
        Me.SongSpeed.TabIndex = 15
        Me.SongSpeed.Text = "80"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(136, 304)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "%"
        '
        'FindMIDI
        '
        Me.FindMIDI.DefaultExt = "mid"
        Me.FindMIDI.Filter = "MIDI Files|*.mid"
        '
        'SongProgress
        '
        Me.SongProgress.Location = New System.Drawing.Point(6, 327)
        Me.SongProgress.Name = "SongProgress"
        Me.SongProgress.Size = New System.Drawing.Size(193, 15)
        Me.SongProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.SongProgress.TabIndex = 17
        '
        'SongPositionLabel
        '
        Me.SongPositionLabel.AutoSize = True
        Me.SongPositionLabel.Location = New System.Drawing.Point(199, 327)
        Me.SongPositionLabel.Name = "SongPositionLabel"
        Me.SongPositionLabel.Size = New System.Drawing.Size(13, 13)
        Me.SongPositionLabel.TabIndex = 18
        Me.SongPositionLabel.Text = "--"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(276, 346)
        Me.Controls.Add(Me.SongPositionLabel)
        Me.Controls.Add(Me.SongProgress)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SongSpeed)
        Me.Controls.Add(Me.FastB)
        Me.Controls.Add(Me.SlowB)
        Me.Controls.Add(Me.SongsDirLabel)
        Me.Controls.Add(Me.PauseSongButton)
        Me.Controls.Add(Me.SpeedLabel)
        Me.Controls.Add(Me.PlayButton)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.SLabel)
        Me.Controls.Add(Me.PickSongButton)
        Me.Controls.Add(Me.SetSongDirButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.Text = "SongEasy"
        Me.TabControl1.ResumeLayout(False)
        Me.BasicTab.ResumeLayout(False)
        Me.BasicTab.PerformLayout()
        Me.UltraStarTab.ResumeLayout(False)
        Me.UltraStarTab.PerformLayout()
        Me.UltraStarPitchTab.ResumeLayout(False)
        Me.UltraStarPitchTab.PerformLayout()
        Me.MicPanel.ResumeLayout(False)
        Me.MicPanel.PerformLayout()
        Me.StepManiaTab.ResumeLayout(False)
        Me.StepManiaTab.PerformLayout()
        Me.KaraokeTab.ResumeLayout(False)
        Me.KaraokeTab.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
