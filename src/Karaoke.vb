Imports System.Drawing.Drawing2D
Imports SdlDotNet.Graphics.Primitives
Imports SdlDotNet.Graphics

Module Karaoke

    Public SungSong As KaraokeSong

    ''' <summary>
    ''' One sung note, or a page-break marker when EndTime is PAGE_BREAK_FLAG.
    ''' </summary>
    Public Class KNote
        Public NoteRectangleColor As Color
        Public Note As Integer
        Public StartTime As Double
        Public EndTime As Double
        Public Length As Double
        Public ScoreMultiplier As Double
        Public isFreestyle As Boolean
        Public Lyric As String

        Public HitStart As Boolean
        Public HitStop As Boolean

        Public AlreadySung As Boolean

        Public MaxNoteScore As Integer

    End Class

    Public AllNotes As Generic.LinkedList(Of KNote)
    Public AllStaticNotes As Generic.List(Of KNote)
    Public Screen As SdlDotNet.Graphics.Surface
    Public MovieSurface As SdlDotNet.Graphics.Surface
    Public BackgroundImage As SdlDotNet.Graphics.Surface

    Public WithEvents KTimer As Timer = New Timer

    Public Const NOTE_SCORE_PER_SECOND As Integer = 300
    Public NoteStartEndBonus As Integer

    Public NOTE_LYRIC_COLOR As Color = Color.Black
    Public Const PIXEL_PER_SECOND As Integer = 250
    Public PROGRESS_BAR_COLOR As Color = Color.Black

    Public LIFE_BAR_SPEED As Integer = 55
    Public LIFE_BAR_STARTEND_BONUS As Integer = 14


    Public Const MAX_LIFE_BAR As Double = 700
    Public LifeBar As Double = 350

    Public randNum As New Random

    Public LineFeedback() As String = {"Awful ---", "Bad --", "Not Good -", "OK", "Good +", "Great ++", "PERFECT +++", "** MARVELOUS **"}
    Public CurrentFeedback As String
    Public CurrentFeedbackTmr As Integer
    Public CurrentFeedbackClr As Color

    ''' <summary>
    ''' Page breaks live only in AllStaticNotes as KNotes with this EndTime and no lyric. They are
    ''' never added to AllNotes, so timing lookups never see them.
    ''' </summary>
    Public Const PAGE_BREAK_FLAG As Double = -100.0
    Public Const NOTE_WIGGLE_ROOM As Double = 0.25

    Public lastNoteScoreTime As Double

    Public KaraokeScore As Integer
    Public MaxScore As Integer

    Private visFnt As Font

    Private startDisplayLyric As Integer

    Private passedNotes As New Generic.LinkedList(Of KNote)

    Private noteBrush As New Drawing.SolidBrush(Color.White)

    Private lastNoteSung As Integer

    Private ParticlesSystem As New SdlDotNet.Particles.ParticleSystem()
    Private Particles As New SdlDotNet.Particles.Emitters.ParticleCircleEmitter()
    Private lineScore As Integer 'Returns the score of the most recent line

    'Load the information specified by the contents in the NoteChar string
    Public Function AddNote(ByVal noteChar As String, ByVal startBeat As Integer, ByVal beatLength As Integer, ByVal Note As Integer, ByVal Lyric As String) As KNote
        ' Returns Nothing for any marker other than ":", "f" or "*", and the note is then not
        ' stored.
        AddNote = Nothing

        Dim n As New KNote

        Select Case noteChar
            Case ":"
                n.isFreestyle = False
                n.ScoreMultiplier = 1
                n.NoteRectangleColor = Color.FromArgb(192, 92, 24, 112)
            Case "f"
                n.isFreestyle = True
                n.ScoreMultiplier = 1
                n.NoteRectangleColor = Color.FromArgb(192, 92, 24, 112)
            Case "*"
                n.isFreestyle = False
                n.ScoreMultiplier = 2
                n.NoteRectangleColor = Color.FromArgb(192, 238, 221, 0)
            Case Else
                Return Nothing
        End Select

        n.Lyric = Lyric

        ' Shifts the file pitch into 9..20 so the sheet lane (Note - 12 + 3) is 0..11, one per
        ' drawn line. Adding 288 (24 octaves) keeps the Mod operand non-negative for pitches down
        ' to -291. For example, 0 gives (291 Mod 12) + 9 = 12 and lane 3, and -5 gives (286 Mod
        ' 12) + 9 = 19 and lane 10.
        n.Note = ((Note + 3 + 288) Mod 12) + 9

        n.StartTime = MainForm.BeatNumbertoTime(startBeat, MainForm.BEAT_MULTIPLIER_FOR_ULTRASTAR)
        n.Length = MainForm.BeatNumbertoTime(beatLength, MainForm.BEAT_MULTIPLIER_FOR_ULTRASTAR)
        n.EndTime = n.StartTime + n.Length

        n.HitStop = False
        n.HitStart = False

        AllNotes.AddLast(n)
        AllStaticNotes.Add(n)

        ' For example, 0.5 s gives Floor(150) = 150, or 300 on a gold note.
        n.MaxNoteScore = Math.Floor(n.Length * NOTE_SCORE_PER_SECOND) * n.ScoreMultiplier
        MaxScore += n.MaxNoteScore

        Return n
    End Function

    'Clear the screen notes to prepare for new notes (wipe clean!)
    Public Sub LoadNotes(ByVal txtFile As String)
        Dim Lines() As String = IO.File.ReadAllLines(txtFile)

        'Load the BPM and Gap settings (if there)
        Dim relativeSongs As Boolean = MainForm.LoadBPMGapFromLines(Lines)

        Dim curPageTimeOffset As Integer = 0 'the time that must be added at the end of the current line to resync up the rests

        AllNotes.Clear()

        Dim lastNote As KNote

        'read the notes in
        For Each line As String In Lines
            If line.Trim <> "" Then
                ' Tokens are lowercased, so "F" is accepted as a freestyle marker too.
                Dim allWords() As String = line.ToLower.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                If allWords(0).StartsWith("-") Then
                    'if the line begins with a -, it is the next page.
                    If Not lastNote Is Nothing Then
                        lastNote.Lyric += " "   'set the last lyric of the line to have a little space (normally there is not due to trimming)

                        Dim newNote As New KNote
                        newNote.EndTime = PAGE_BREAK_FLAG

                        AllStaticNotes.Add(newNote)

                        If relativeSongs = True Then
                            allWords = line.Replace("-", "").ToLower.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            If allWords.Length > 1 Then
                                ' In a relative song, the second number of a "-" line is added to
                                ' all later start beats. For example, "- 12 20" adds 20.
                                curPageTimeOffset += Val(allWords(1))
                            End If
                        End If
                    End If
                End If
                If allWords.Length > 4 Then

                    If allWords(0) = ":" Or allWords(0) = "f" Or allWords(0) = "*" Then
                        'get the lyric of the word
                        Dim charLengths As Integer = allWords(0).Length + allWords(1).Length + allWords(2).Length + allWords(3).Length + 4
                        Dim Lyric As String = line.Substring(charLengths)

                        If relativeSongs = False Then
                            lastNote = AddNote(allWords(0), allWords(1), allWords(2), allWords(3), Lyric)
                        Else

                            lastNote = AddNote(allWords(0), curPageTimeOffset + Val(allWords(1)), allWords(2), allWords(3), Lyric)
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    Private Function pixelsToTime(ByVal pixelCount As Double, ByVal sheetWidth As Double) As Double
        ' 250 pixels make one second, so 500 px is 2 s.
        Return pixelCount / PIXEL_PER_SECOND
    End Function

    Private Function timeToPixels(ByVal time As Double, ByVal sheetWidth As Double) As Double
        Return time * PIXEL_PER_SECOND
    End Function

    Private Sub drawLine(ByRef s As Surface, ByVal clr As Color, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        Dim l As New Line(CShort(x1), CShort(y1), CShort(x2), CShort(y2))
        s.Draw(l, clr, False)
    End Sub

    Private Sub drawBox(ByRef s As Surface, ByVal clr As Color, ByVal x1 As Single, ByVal y1 As Single, ByVal w As Single, ByVal h As Single, ByVal fill As Boolean)
        Dim b As New Box(CShort(x1), CShort(y1), CShort(x1 + w), CShort(y1 + h))
        s.Draw(b, clr, False, fill)
    End Sub

    'sourceNote = the note the person is singing
    'targetNote = the note that's listed in the song
    Private Function noteDistance(ByVal sourceNote As Integer, ByVal targetNote As Integer) As Integer
        noteDistance = 0

        If sourceNote = targetNote Then
            Return 0
        Else
            ' Pitch classes wrap at the octave, so a gap over 6 is measured the other way round.
            ' For example, 9 and 20 are 11 apart, which becomes |11 - 12| = 1. The result stays in
            ' 0..6 for gaps up to 12.
            Dim distance As Integer = Math.Abs(sourceNote - targetNote)
            If distance > 6 Then
                distance -= 12
            End If

            Return Math.Abs(distance)
        End If

    End Function

    'This function is called every millisecond and is used to calculate how much score, if there is any, should be rewarded this millisecond
    Public Enum SCORE_SPECIAL
        None
        ExactNote
        PerfectStart
        PerfectEnd
        HitGoldNote
    End Enum

    Private Function scoreNote(ByVal volume As Single, ByVal time As Double, ByVal singingNote As Integer, ByVal singStart As Double, ByVal singStop As Double, ByRef outSpecial As SCORE_SPECIAL) As Integer
        'Get the note that the user is singing
        scoreNote = 0
        Dim score As Double = 0
        Dim mult As Double
        Dim distance As Integer
        ' The note due exactly now. actualNote below widens the window by NOTE_WIGGLE_ROOM on each
        ' side for start and end checks.
        Dim curNote As KNote = getSingingNote(time)
        mult = 0
        distance = 9999

        Dim timeDif As Double = time - lastNoteScoreTime
        outSpecial = SCORE_SPECIAL.None

        'If the user is singing a note, update his score variables
        If Not curNote Is Nothing Then
            ' Life drains while a note is due and is paid back below when the pitch is within one
            ' step. Extra life comes from exact or gold hits. At 0.01 s per tick the drain is
            ' 0.825, so an exact normal note nets +0.55.
            LifeBar -= 1.5 * timeDif * LIFE_BAR_SPEED
            mult = curNote.ScoreMultiplier
            distance = noteDistance(singingNote, curNote.Note)
            If curNote.isFreestyle = True Then
                ' Freestyle notes accept any pitch.
                distance = 0
            End If
        End If

        'Get the note that the person is supposed to be singing
        Dim actualNote As KNote = getSingingNote(time, NOTE_WIGGLE_ROOM)

        'See if the user hit the beginning or ending of a note
        If volume > Val(MainForm.RecThresh.Text) / 100 Then
            If distance <= 1 Then
                If singStart > 0 Then
                    If Not actualNote Is Nothing Then
                        If Math.Abs(singStart - actualNote.StartTime) < NOTE_WIGGLE_ROOM AndAlso actualNote.HitStart = False Then
                            score += NoteStartEndBonus
                            outSpecial = SCORE_SPECIAL.PerfectStart
                            actualNote.HitStart = True
                            LifeBar += LIFE_BAR_STARTEND_BONUS
                        End If
                    End If
                End If
                If Not curNote Is Nothing Then
                    'If the user is singing a note, score the note and add to his score
                    'Dont score if the song is paused
                    score += NOTE_SCORE_PER_SECOND * timeDif
                    LifeBar += 1.5 * timeDif * LIFE_BAR_SPEED
                    If distance = 1 Then
                        mult *= 0.8
                    ElseIf curNote.ScoreMultiplier > 1 Then
                        If outSpecial = SCORE_SPECIAL.None Then
                            outSpecial = SCORE_SPECIAL.HitGoldNote
                        End If
                        LifeBar += 1.5 * timeDif * LIFE_BAR_SPEED
                    ElseIf distance = 0 Then
                        If outSpecial = SCORE_SPECIAL.None Then
                            outSpecial = SCORE_SPECIAL.ExactNote
                        End If
                        LifeBar += 1 * timeDif * LIFE_BAR_SPEED
                    End If
                End If
                ' mult stays 0 when no note is due, so this also zeroes a start bonus claimed
                ' inside the wiggle room before the note begins. The life bonus for it is kept. On
                ' a note one step off, the 0.8 factor scales the start bonus as well as the time
                ' score.
                score *= mult
            End If
        Else

            If Not actualNote Is Nothing Then
                ' A note end is only detected once volume drops below the threshold. HitStop
                ' limits the bonus to once per note, as HitStart does for starts.
                If singStop > 0 AndAlso Math.Abs(singStop - actualNote.EndTime) < NOTE_WIGGLE_ROOM AndAlso actualNote.HitStop = False Then
                    score += NoteStartEndBonus
                    outSpecial = SCORE_SPECIAL.PerfectEnd
                    actualNote.HitStop = True
                    LifeBar += LIFE_BAR_STARTEND_BONUS
                End If
            End If

        End If

        ' DrawSheet also reads this to place a note end halfway between the previous tick and this
        ' one.
        lastNoteScoreTime = time
        'Done

        Return Math.Round(score)
    End Function


    Private Function getSingingNote(ByVal time As Double, Optional ByVal wiggleRoom As Double = 0) As KNote
        'Returns the current note that is being sung at the specified time
        getSingingNote = Nothing


        Dim singingNote As KNote = Nothing

        ' Relies on AllNotes being in start-time order, as read from the file. The last
        ' overlapping note wins, and the loop stops at the first note starting past the window.
        For Each checkNote As KNote In AllNotes
            If checkNote.StartTime <= time + wiggleRoom AndAlso checkNote.EndTime >= time - wiggleRoom Then
                singingNote = checkNote
            End If

            If checkNote.StartTime > time + wiggleRoom Then
                Exit For
            End If
        Next

        Return singingNote

    End Function

    'Draws the square in the center of the screen with the lyrics you're currently singing
    Private Sub drawVisuals(ByVal time As Double, ByVal volume As Single, ByVal singingNote As Integer)
        'this is called once every millisecond
        'draws the borders and stuff so it looks all vissionary and stuff (ie not just a uber childish backdrop)

        Dim theNote As KNote = getSingingNote(time)

        'draw the current lyric in the center of the screen and change its color/size to make it work better
        If Not theNote Is Nothing Then
            Dim distance As Integer = noteDistance(theNote.Note, singingNote)

            'Choose color based on closeness of notes (colors mimic the score bar)
            Dim textcolor As Color = Color.Green
            If distance = 1 Then
                textcolor = Color.Orange
            End If
            If distance > 1 OrElse volume < Val(MainForm.RecThresh.Text) / 100 Then
                textcolor = Color.Red
            End If

            'Render the font
            Dim lyricSurface As Surface = visFnt.Render(theNote.Lyric, textcolor, True)
            lyricSurface = lyricSurface.CreateScaledSurface((volume * 3 + 1), (volume * 3 + 1), True)

            'Draw the lyric in the center
            Screen.Blit(lyricSurface, New Point((Screen.Width / 2) - (lyricSurface.Width / 2), (Screen.Height / 2.5) - (lyricSurface.Height / 2)))
        End If

    End Sub

    Public Sub DrawSheet(ByVal time As Double, ByVal total_height As Integer, ByVal total_width As Integer)
        'Draw the sheet music

        Dim sheetTop As Double = total_height * 0.65
        ' The sheet sits 5% in from the left, spans 90% of the width, starts 65% down and is a
        ' quarter of the height tall, split into 12 lanes.
        Dim sheetLeft As Double = total_width * 0.05
        Dim sheetWidth As Double = total_width * 0.9
        Dim sheetHeight As Double = total_height * 0.25

        Dim noteheight As Double = sheetHeight / 12
        Dim lineWidth As Double = noteheight / 2
        Dim meridianx As Double = sheetLeft + sheetWidth * (0.1)

        'make background image or movie
        If Not MovieSurface Is Nothing Then
            Screen.Blit(MovieSurface, New Point(0, 0))
        ElseIf BackgroundImage Is Nothing Then
            drawBox(Screen, Color.White, 0, 0, Screen.Width, Screen.Height, True)
        Else
            Screen.Blit(BackgroundImage, New Point(0, 0))
        End If

        ' Life is clamped to 3..700 each frame, and the drawn bar is LifeBar pixels wide inside a
        ' 720-wide border.
        If LifeBar > MAX_LIFE_BAR Then
            LifeBar = MAX_LIFE_BAR
        End If
        If LifeBar < 3 Then
            LifeBar = 3
        End If

        Dim lbColor As Color
        ' The color bands are fifths of the maximum: below 140 red, then 280, 420 and 560.
        If LifeBar < 7 / 35 * MAX_LIFE_BAR Then
            lbColor = Color.Red
        ElseIf LifeBar < 14 / 35 * MAX_LIFE_BAR Then
            lbColor = Color.Orange
        ElseIf LifeBar < 21 / 35 * MAX_LIFE_BAR Then
            lbColor = Color.Green
        ElseIf LifeBar < 28 / 35 * MAX_LIFE_BAR Then
            lbColor = Color.LimeGreen
        Else
            lbColor = Color.White
        End If

        'draw life bar border
        drawBox(Screen, Color.FromArgb(192, 0, 0, 0), Screen.Width / 2 - 350 - 10, 0, 720, 25, True)

        'draw actual life bar
        drawBox(Screen, lbColor, Screen.Width / 2 - 350, 2, LifeBar, 18, True)

        drawBox(Screen, Color.FromArgb(192, 255, 255, 255), sheetLeft, sheetTop, sheetWidth, Screen.Height - sheetTop - 13, True)
        Dim percent As Double = 100 * MainForm.Player.controls.currentPosition / MainForm.Player.currentMedia.duration

        ' Duration is 0 or unknown before the media loads, which makes the ratio NaN or infinite,
        ' so the percent is not drawn then.
        If Not Double.IsNaN(percent) AndAlso Not Double.IsInfinity(percent) Then
            Screen.Blit(fnt.Render(percent.ToString("0.#") & "%", Color.DarkBlue, True), New Point(sheetLeft, sheetTop + sheetHeight + 2))
        End If

        'draw sheet lines
        For i As Integer = 0 To 11
            drawLine(Screen, Color.DarkGray, sheetLeft, sheetTop + i * noteheight + lineWidth, sheetLeft + sheetWidth, sheetTop + i * noteheight + lineWidth)
        Next

        'draw notes onto line
        For Each checkNote As KNote In AllNotes
            ' At 1280 width the sheet starts at x=64 and is 1152 wide, with the meridian at 179.2.
            ' The screen spans from 0.4608 s before the current time to 4.608 s after that start.
            Dim screenBeginTime As Double = time - pixelsToTime(meridianx - sheetLeft, sheetWidth)
            Dim screenEndTime As Double = screenBeginTime + pixelsToTime(sheetWidth, sheetWidth)

            ' Notes that ended before the left edge are collected and removed after the loop,
            ' because the list can't change while it is enumerated. Once removed, getSingingNote
            ' no longer sees them.
            If checkNote.EndTime < screenBeginTime Then
                passedNotes.AddLast(checkNote)
            ElseIf checkNote.EndTime > screenBeginTime AndAlso checkNote.StartTime < screenEndTime Then
                'draw the note since its on screen
                Dim xBegin As Double = timeToPixels(checkNote.StartTime - time, sheetWidth) + meridianx
                If xBegin < sheetLeft Then
                    xBegin = sheetLeft
                End If

                Dim xEnd As Double = timeToPixels(checkNote.EndTime - time, sheetWidth) + meridianx
                If xEnd > sheetLeft + sheetWidth Then
                    xEnd = sheetLeft + sheetWidth
                End If

                ' Lanes count up from the bottom line, and the box is two lane heights centered on
                ' it.
                Dim yPlacement As Double = sheetTop + sheetHeight - lineWidth - (noteheight * (checkNote.Note - 12 + 3))

                noteBrush.Color = checkNote.NoteRectangleColor
                If checkNote.isFreestyle = False Then
                    drawBox(Screen, checkNote.NoteRectangleColor, xBegin, yPlacement - noteheight, xEnd - xBegin, noteheight * 2, True)
                Else
                    'draws the separators for freestyle notes
                    drawBox(Screen, checkNote.NoteRectangleColor, xBegin, sheetTop + (noteheight / 2), xEnd - xBegin, sheetHeight - noteheight, True)
                End If
                Screen.Blit(smfnt.Render(checkNote.Lyric, NOTE_LYRIC_COLOR, True), New Point(xBegin, yPlacement - (noteheight / 2)))
            Else
                'the note is too far infront of the mark
                Exit For
            End If
        Next

        'get rid of passed notes and reset passed note list
        For Each pnote As KNote In passedNotes
            AllNotes.Remove(pnote)
        Next
        passedNotes.Clear()

        'most visible lyrics section (bottom part of screen)
        Dim showLine As Integer = startDisplayLyric
        Dim lines As Integer = 0
        Dim startX As Integer = meridianx
        Dim startY As Integer = sheetTop + sheetHeight + 2

        Dim curSingNote As KNote = getSingingNote(time)
        Dim totalMaxScore As Integer = 0
        ' Shows at most two lyric lines, counting page breaks.
        Do Until lines > 1
            Dim clr As Drawing.Color = Drawing.Color.Black

            'All notes that are currently being sung are shown in this color
            If showLine >= AllStaticNotes.Count Then
                Exit Do
            End If

            If AllStaticNotes(showLine) Is curSingNote Then
                clr = Color.MediumVioletRed
                AllStaticNotes(showLine).AlreadySung = True
            ElseIf AllStaticNotes(showLine).AlreadySung = True Then
                clr = Drawing.Color.Gray
            End If

            Screen.Blit(fnt.Render(AllStaticNotes(showLine).Lyric, clr, True), New Point(startX, startY))
            startX += fnt.SizeText(AllStaticNotes(showLine).Lyric).Width
            totalMaxScore += AllStaticNotes(showLine).MaxNoteScore

            showLine += 1

            If showLine >= AllStaticNotes.Count Then
                Exit Do
            End If

            If AllStaticNotes(showLine).EndTime = PAGE_BREAK_FLAG Then
                'end of line
                If AllStaticNotes(showLine - 1).AlreadySung Then
                    ' The display only moves to the next line once its last note has been sung and
                    ' the singer has left it.
                    If AllStaticNotes(showLine - 1) IsNot curSingNote Then  'Only go to next line if the singer is off of this line
                        ' Adding 1 skips the page-break entry so the next line starts at its first
                        ' real note.
                        startDisplayLyric = showLine + 1


                        ' Maps this line's gain against its maximum onto feedback indexes 0..7.
                        ' For example, 800 of 1000 gives Floor(0.8 * 7) = 5, "Great ++". The clamp
                        ' catches gains above the maximum from start/end bonuses.
                        Dim midScore As Integer = Math.Floor((KaraokeScore - lineScore) / totalMaxScore * (LineFeedback.Length - 1))
                        If midScore >= LineFeedback.Length Then
                            midScore = LineFeedback.Length - 1
                        End If

                        CurrentFeedback = LineFeedback(midScore)
                        Select Case midScore
                            Case 0
                                CurrentFeedbackClr = Color.Red
                            Case 1
                                CurrentFeedbackClr = Color.OrangeRed
                            Case 2
                                CurrentFeedbackClr = Color.DarkOrange
                            Case 3
                                CurrentFeedbackClr = Color.Gold
                            Case 4
                                CurrentFeedbackClr = Color.GreenYellow
                            Case 5
                                CurrentFeedbackClr = Color.ForestGreen
                            Case 6
                                CurrentFeedbackClr = Color.Purple
                            Case 7
                                CurrentFeedbackClr = Color.White
                        End Select

                        ' Used both as alpha and as lift. Over 255 frames the text fades out and
                        ' rises up to 127 pixels.
                        CurrentFeedbackTmr = 255

                        lineScore = KaraokeScore
                    End If
                End If

                startX = meridianx
                startY += fnt.Height + 2
                showLine += 1
                lines += 1
            End If

        Loop


        If CurrentFeedbackTmr > 0 Then
            Dim fbSurface As Surface = fnt.Render(CurrentFeedback, CurrentFeedbackClr, Color.Black, True).Convert(Screen, False, True)
            fbSurface.Alpha = CurrentFeedbackTmr
            fbSurface.AlphaBlending = True

            Screen.Blit(fbSurface, New Point(meridianx, sheetTop - fnt.Height + (CurrentFeedbackTmr - 255) / 2))

            CurrentFeedbackTmr -= 1
        End If

        'draw the lines through the notes and tracking note
        drawBox(Screen, Drawing.Color.Black, sheetLeft, sheetTop, sheetWidth, sheetHeight, False) 'the line for the WHOLE thing, not just the middle lane

        drawLine(Screen, Drawing.Color.Black, meridianx, sheetTop, meridianx, sheetTop + sheetHeight) 'the line for the moving note

        'draw current note index (data in memory, not visual)
        Dim beginSingingNote As Double = -1
        Dim endSingingNote As Double = -1
        Dim singingNote As Integer
        Dim singVolume As Single
        singingNote = MainForm.findPitch(time, singVolume)

        ' This is the same lane numbering the note boxes use.
        Dim singNotePitch As Integer = singingNote - 12 + 3 'This is the pitch that the user is singing
        If singVolume > Val(MainForm.RecThresh.Text) / 100 Then
            Dim triangles(2) As Drawing.Point
            triangles(0).X = meridianx - sheetWidth * 0.05
            triangles(0).Y = sheetTop + sheetHeight - lineWidth - (singNotePitch * noteheight) - noteheight
            triangles(1).X = meridianx - sheetWidth * 0.05
            triangles(1).Y = sheetTop + sheetHeight - lineWidth - (singNotePitch * noteheight) + noteheight
            triangles(2).X = meridianx
            triangles(2).Y = sheetTop + sheetHeight - lineWidth - (singNotePitch * noteheight)

            Dim shape As New Triangle(triangles(0), triangles(1), triangles(2))
            Dim clr As Color = Drawing.Color.DarkGray

            'Compare the note to the note that is being sung
            If Not curSingNote Is Nothing Then
                Select Case noteDistance(singingNote, curSingNote.Note)
                    Case 0
                        clr = Color.Green
                    Case 1
                        clr = Color.Orange
                End Select
            End If
            Screen.Draw(shape, clr, True, True)

            're-render the circle emittor (particle system on meridian line point) to show he is singing a note (=
            'Check for start of song
            If noteDistance(lastNoteSung, singNotePitch) > 1 OrElse lastNoteSung = -1 Then
                'New note         OrElse the person started singing after not singing
                beginSingingNote = time
            End If
            lastNoteSung = singNotePitch

            Particles.X = triangles(2).X
            Particles.Y = triangles(2).Y
        Else
            'Check for end of song (note ended or pitch -> 0)
            If lastNoteSung <> -1 Then
                endSingingNote = (lastNoteScoreTime + time) / 2
            End If
            lastNoteSung = -1
        End If

        'Score calculations stuff
        Dim score As Integer
        Dim noteScoreSpecial As SCORE_SPECIAL = SCORE_SPECIAL.None
        score = scoreNote(singVolume, time, singingNote, beginSingingNote, endSingingNote, noteScoreSpecial)
        KaraokeScore += score

        drawVisuals(time, singVolume, singingNote) 'middle visual part of karaoke

        'Draw the score on the chart
        Dim smstartX As Integer = sheetLeft + sheetWidth - fnt.SizeText("9999").Width - 1
        ' Shown on a 1000 scale, where 1000 is MaxScore.
        Dim scoreString As String = (1000 * KaraokeScore / MaxScore).ToString("0")
        drawBox(Screen, Drawing.Color.FromArgb(128, 255, 255, 255), smstartX, sheetTop - fnt.Height - 3, sheetLeft + sheetWidth - smstartX - 1, fnt.Height + 3, True)
        Screen.Blit(fnt.Render(scoreString, Color.Black, True), New Point(smstartX, sheetTop - fnt.Height - 2))

        'Draw the score in the top corner
        Dim pscolor As Color = Drawing.Color.Green
        Dim scoreSpecialLevel As Single = 3.0F
        If score > 0 Then
            ' Particle bursts scale with the kind of hit, and start/end hits are the fastest.
            Select Case noteScoreSpecial
                Case SCORE_SPECIAL.ExactNote
                    Particles.Frequency = 1000
                    Particles.DirectionMax = 3.9
                    Particles.DirectionMin = 2.4
                Case SCORE_SPECIAL.None
                    Particles.Frequency = 400
                    Particles.DirectionMax = 3.9
                    Particles.DirectionMin = 2.4
                Case SCORE_SPECIAL.HitGoldNote
                    pscolor = Color.Gold
                    Particles.Frequency = 2000
                    Particles.DirectionMax = 4
                    Particles.DirectionMin = 2.3
                Case SCORE_SPECIAL.PerfectEnd
                    Particles.Frequency = 10000
                    pscolor = Drawing.Color.Red
                    scoreSpecialLevel = 6
                    Particles.DirectionMax = 4.2
                    Particles.DirectionMin = 2.1
                Case SCORE_SPECIAL.PerfectStart
                    Particles.Frequency = 10000
                    pscolor = Drawing.Color.Blue
                    scoreSpecialLevel = 6
                    Particles.DirectionMax = 4.2
                    Particles.DirectionMin = 2.1
            End Select
            Particles.Emitting = True

        Else
            Particles.Emitting = False
        End If

        Particles.SpeedMin = scoreSpecialLevel * 0.8
        Particles.SpeedMax = scoreSpecialLevel * 1.2

        Particles.ColorMax = pscolor
        Particles.ColorMin = pscolor
        ParticlesSystem.Update()
        ParticlesSystem.Render(Screen)

    End Sub

    Public Function StartKaraoke(ByVal songFile As String, ByVal txtFile As String) As Boolean ' as boolean is True if it works and is False if it doesn't
        'Nullify previous stuff (do it here so I dont have to do 2 calculations of screen.width/height)

        'Stop playing in the upper class
        SdlDotNet.Audio.Mixer.Close()

        Dim sw As Integer
        Dim sh As Integer

        If Not IO.File.Exists(songFile) Then
            MsgBox("Song file does not exist!", , "Song Not Found")
            Return False
        ElseIf Not IO.File.Exists(txtFile) Then
            MsgBox("txt file does not exist!", , "Timing/Notes Not Found")
            Return False
        End If

        Dim aspectRatio As Double = My.Computer.Screen.Bounds.Width / My.Computer.Screen.Bounds.Height
        ' Only an exact ratio matches. 1920x1080 yields 16/9 because both divisions round the same
        ' fraction, while 1366x768 falls to 1024x768.
        If aspectRatio = 16 / 9 Then
            sw = 1280
            sh = 720
        ElseIf aspectRatio = 16 / 10 Then
            sw = 1280
            sh = 800
        Else    'standard def
            sw = 1024
            sh = 768
        End If

        Try
            SdlDotNet.Graphics.Video.Initialize()
            Screen = Video.SetVideoMode(sw, sh, 32, False, False, True, False, False)
        Catch ex As Exception
            MsgBox("SDL.NET not found! Please install SDL.NET. The link for this can be found on SongEasy's homepage (http://songeasy.example/)", , "SDL.NET DLLs Not Found")
            MsgBox(ex.Message)
            Return False
        End Try

        'Particles
        Particles.RadiusMin = 3
        Particles.RadiusMax = 6
        Particles.LifeMax = 40
        Particles.LifeMin = 35
        ' A new system each time, so the emitter is registered once however many songs are sung.
        ParticlesSystem = New SdlDotNet.Particles.ParticleSystem()
        ParticlesSystem.Add(Particles)

        'Update the font
        If Not visFnt Is Nothing Then visFnt.Close()
        If Not fnt Is Nothing Then fnt.Close()
        If Not smfnt Is Nothing Then smfnt.Close()
        visFnt = New Font(Application.StartupPath & "/arial.ttf", Screen.Height * 0.06)
        visFnt.Bold = True

        fnt = New Font(Application.StartupPath & "/arial.ttf", Screen.Height * 0.0325)
        fnt.Bold = True
        smfnt = New Font(Application.StartupPath & "/arial.ttf", Screen.Height * 0.02125)
        smfnt.Bold = True

        lastNoteSung = -1
        'Go to the default settings of Karaoke Mode
        startDisplayLyric = 0
        KaraokeScore = 0
        ' MaxScore must be reset before LoadNotes, because AddNote adds to it.
        MaxScore = 0
        lineScore = 0
        CurrentFeedback = ""
        CurrentFeedbackTmr = 0

        'set to the microphone
        MainForm.PitchMethod.SelectedIndex = 1

        LifeBar = 350

        MovieSurface = Nothing

        ' These lists must exist before LoadNotes, because AddNote appends to both.
        AllNotes = New Generic.LinkedList(Of KNote)
        AllStaticNotes = New Generic.List(Of KNote)

        LoadNotes(txtFile)

        If AllStaticNotes.Count > 0 Then
            ' The start/end bonus is added on top of MaxScore, so totals can pass 1000 on the 1000
            ' scale, which the AA to AAAA grades allow for. The count includes page-break entries.
            ' For example, MaxScore 10000 over 100 entries gives 30 per hit.
            NoteStartEndBonus = MaxScore * 0.3 / AllStaticNotes.Count
        Else
            NoteStartEndBonus = 0
        End If


        If IO.File.Exists(MainForm.BackgroundPic.Text) Then
            'copy the file to the app folder for procesing (becausee Surface.Create can only have ASCII filepaths)
            Dim fText As String = Application.StartupPath & "/tempbg" & IO.Path.GetExtension(MainForm.BackgroundPic.Text)
            Try
                IO.File.Copy(MainForm.BackgroundPic.Text, fText, True)
            Catch ex As Exception
                ' Without a fresh copy the picture is read from where it is, not from an old copy.
                fText = MainForm.BackgroundPic.Text
            End Try


            'Create the background image object
            Dim bg As New Surface(fText)
            BackgroundImage = Screen.CreateCompatibleSurface()
            ' The image is stretched to screen size once here, so each frame only needs a plain
            ' blit.
            BackgroundImage.Blit(bg.CreateStretchedSurface(New Rectangle(0, 0, bg.Width, bg.Height), New Rectangle(0, 0, Screen.Width, Screen.Height)), New Point(0, 0))

            bg.Close()
        Else
            BackgroundImage = Nothing
        End If

        SungSong = Nothing

        'Disable the pitch timer so it doesn't interfere with finding the pitch
        MainForm.SETimer.Enabled = False
        MainForm.MidiTimeOffset = 0

        'start the song
        MainForm.Player.URL = songFile
        MainForm.Player.settings.rate = 1
        ' Stopping first makes play start from the beginning.
        MainForm.Player.controls.stop()
        MainForm.Player.controls.play()

        'End stuff
        KTimer.Interval = 10 'try to approximate 100 times a sec
        KTimer.Enabled = True
        KTimer.Start()

        Return True
    End Function

    Private mve As Movie
    Private gls As SurfaceGl

    Private maxframes As Integer
    Private frames As Integer
    Private startedFrames As Double
    Dim fnt As Font
    Dim smfnt As Font

    Private songIsPlaying As Boolean = False


    Private Sub Karaoke_Update() Handles KTimer.Tick
        ' Song time is taken relative to the first-beat setting, matching the note times.
        Dim curPos As Double = MainForm.getSongPos - Val(MainForm.firstBeat.Text)

        If Screen Is Nothing OrElse SdlDotNet.Input.Keyboard.IsKeyPressed(SdlDotNet.Input.Key.Q) = True Then
            stopKaraoke()
        ElseIf SongEasy.MainForm.Player.playState <> WMPLib.WMPPlayState.wmppsPlaying AndAlso songIsPlaying = True Then
            stopKaraoke()
        Else
            If songIsPlaying = False AndAlso SongEasy.MainForm.Player.playState = WMPLib.WMPPlayState.wmppsPlaying Then
                songIsPlaying = True
                If Not mve Is Nothing Then
                    If Not MovieSurface Is Nothing Then
                        mve.Play(False)
                        mve.ScaleXY(MovieSurface.Width, MovieSurface.Height)
                    End If
                End If
            End If

            DrawSheet(curPos, Screen.Height, Screen.Width)
            SdlDotNet.Graphics.Video.Update()

        End If

    End Sub

    Private Sub stopKaraoke()
        'End of loop prep (cleanup)
        KTimer.Stop()
        KTimer.Enabled = False

        'stop the playing video if any
        If Not mve Is Nothing Then
            mve.Stop()
            mve.Close()
            mve = Nothing
        End If

        SdlDotNet.Graphics.Video.Close()

        songIsPlaying = False

        MainForm.PauseSongButton_Click(Nothing, Nothing)

        'start pitch finder again
        MainForm.SETimer.Enabled = True

        'Show score for now
        Dim grade As String
        Dim percent As Integer

        ' With no scored notes the result counts as 1000, grade AA.
        If MaxScore <= 0 Then
            percent = 1000
        Else
            ' 1000 equals MaxScore. The integer assignment rounds the result.
            percent = 1000 * KaraokeScore / MaxScore
        End If

        If percent < 600 Then
            grade = "F"
        ElseIf percent < 700 Then
            grade = "D"
        ElseIf percent < 800 Then
            grade = "C"
        ElseIf percent < 900 Then
            grade = "B"
        ElseIf percent < 1000 Then
            grade = "A"
        ElseIf percent < 1100 Then
            grade = "AA"
        ElseIf percent < 1200 Then
            grade = "AAA"
        Else
            grade = "AAAA"
        End If
        ' Life is shown against the maximum, so the starting 350 is 50%.
        MsgBox("Score: " & percent.ToString("0") & vbNewLine & "Life: " & (100 * LifeBar / MAX_LIFE_BAR).ToString("0") & "%" & vbNewLine & "Grade: " & grade, , "Song Stats")

        KaraokeDashboard.ProcessScore(SungSong, percent)

        'F = 0-599
        'D = 600-699
        'C = 700-799
        'B = 800-899
        'A = 900-999
        'AA = 1000-1099
        'AAA = 1100-1199
        'AAAA = 1200+
    End Sub

End Module
