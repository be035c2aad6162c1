' Stand-in for SDL.NET (SdlDotNet), a renderer: surfaces are System.Drawing bitmaps, the video
' mode is a plain window showing the screen surface, and the keyboard is that window's keys.
' The sound mixer, the particles and movies keep their settings and draw nothing.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms

Namespace SdlDotNet.Graphics

    Public Class Surface
        Friend ReadOnly Bitmap As Bitmap

        Public Sub New(ByVal fileName As String)
            Using image As Image = image.FromFile(fileName)
                Bitmap = New Bitmap(image)
            End Using
        End Sub

        Friend Sub New(ByVal width As Integer, ByVal height As Integer)
            Bitmap = New Bitmap(Math.Max(1, width), Math.Max(1, height))
        End Sub

        Public ReadOnly Property Width As Integer
            Get
                Return Bitmap.Width
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return Bitmap.Height
            End Get
        End Property

        Public Property Alpha As Byte = 255
        Public Property AlphaBlending As Boolean

        Friend Function Canvas(ByVal antiAlias As Boolean) As Drawing.Graphics
            Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(Bitmap)
            If antiAlias Then g.SmoothingMode = SmoothingMode.AntiAlias
            Return g
        End Function

        Public Sub Blit(ByVal source As Surface, ByVal destination As Point)
            Using g As Drawing.Graphics = Canvas(False)
                If source.AlphaBlending AndAlso source.Alpha < 255 Then
                    Dim fade As New Imaging.ColorMatrix With {.Matrix33 = source.Alpha / 255.0F}
                    Dim attributes As New Imaging.ImageAttributes
                    attributes.SetColorMatrix(fade)
                    g.DrawImage(source.Bitmap, New Rectangle(destination, source.Bitmap.Size), 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, attributes)
                Else
                    g.DrawImageUnscaled(source.Bitmap, destination)
                End If
            End Using
        End Sub

        Public Sub Draw(ByVal line As Primitives.Line, ByVal color As Color, ByVal antiAlias As Boolean)
            Using g As Drawing.Graphics = Canvas(antiAlias), pen As New Pen(color)
                g.DrawLine(pen, line.Start, line.End)
            End Using
        End Sub

        Public Sub Draw(ByVal box As Primitives.Box, ByVal color As Color, ByVal antiAlias As Boolean, ByVal fill As Boolean)
            Dim area As Rectangle = Rectangle.FromLTRB(box.Start.X, box.Start.Y, box.End.X, box.End.Y)
            Using g As Drawing.Graphics = Canvas(antiAlias)
                If fill Then g.FillRectangle(New SolidBrush(color), area) Else g.DrawRectangle(New Pen(color), area)
            End Using
        End Sub

        Public Sub Draw(ByVal triangle As Primitives.Triangle, ByVal color As Color, ByVal antiAlias As Boolean, ByVal fill As Boolean)
            Using g As Drawing.Graphics = Canvas(antiAlias)
                If fill Then g.FillPolygon(New SolidBrush(color), triangle.Points) Else g.DrawPolygon(New Pen(color), triangle.Points)
            End Using
        End Sub

        ''' <summary>
        ''' The antiAlias argument is ignored here. SDL.NET passes it on to SDL_gfx as the smoothing
        ''' switch for the zoom.
        ''' </summary>
        Public Function CreateScaledSurface(ByVal zoomX As Double, ByVal zoomY As Double, ByVal antiAlias As Boolean) As Surface
            Return CreateStretchedSurface(New Rectangle(0, 0, Width, Height), New Rectangle(0, 0, CInt(Width * zoomX), CInt(Height * zoomY)))
        End Function

        Public Function CreateStretchedSurface(ByVal source As Rectangle, ByVal destination As Rectangle) As Surface
            Dim result As New Surface(destination.Width, destination.Height)
            Using g As Drawing.Graphics = result.Canvas(True)
                g.DrawImage(Bitmap, New Rectangle(Point.Empty, destination.Size), source, GraphicsUnit.Pixel)
            End Using
            Return result
        End Function

        Public Function CreateCompatibleSurface() As Surface
            Return New Surface(Width, Height)
        End Function

        ''' <summary>
        ''' The target surface and both flags are ignored here, and the result is a plain copy of
        ''' this surface. SDL.NET converts to the pixel format of the surface it is given.
        ''' </summary>
        Public Function Convert(ByVal surface As Surface, ByVal hardwareSurface As Boolean, ByVal alpha As Boolean) As Surface
            Dim result As New Surface(Width, Height)
            result.Blit(Me, Point.Empty)
            Return result
        End Function

        Public Sub Close()
            Bitmap.Dispose()
        End Sub
    End Class

    Public Class Font
        Private ReadOnly family As String
        Private ReadOnly size As Integer
        Private made As Drawing.Font

        ''' <summary>
        ''' Reads the family name from the .ttf file. The face itself is taken from the installed
        ''' fonts by that name: libgdiplus cannot draw with a private font collection's families.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal pointSize As Integer)
            Using fonts As New PrivateFontCollection
                fonts.AddFontFile(fileName)
                family = fonts.Families(0).Name
            End Using
            size = Math.Max(1, pointSize)
        End Sub

        Public Property Bold As Boolean

        ''' <summary>The face, made once and again only when Bold changes.</summary>
        Private Function Face() As Drawing.Font
            If made Is Nothing OrElse made.Bold <> Bold Then made = New Drawing.Font(family, size, If(Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Pixel)
            Return made
        End Function

        Public ReadOnly Property Height As Integer
            Get
                Return CInt(Math.Ceiling(Face().GetHeight()))
            End Get
        End Property

        ''' <summary>Trailing spaces count, as in the renderer, so words drawn one after another stand apart.</summary>
        Private Shared ReadOnly measure As Drawing.Graphics = Drawing.Graphics.FromImage(New Bitmap(1, 1))
        Private Shared ReadOnly trailing As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)

        Public Function SizeText(ByVal text As String) As Size
            Return Drawing.Size.Ceiling(measure.MeasureString(If(text, ""), Face(), PointF.Empty, trailing))
        End Function

        Public Sub Close()
            If made IsNot Nothing Then made.Dispose()
        End Sub

        Public Function Render(ByVal text As String, ByVal color As Color, ByVal antiAlias As Boolean) As Surface
            Return Render(text, color, Color.Transparent, antiAlias)
        End Function

        Public Function Render(ByVal text As String, ByVal textColor As Color, ByVal backgroundColor As Color, ByVal antiAlias As Boolean) As Surface
            Dim area As Size = SizeText(text)
            Dim result As New Surface(area.Width, Height)
            Using g As Drawing.Graphics = result.Canvas(antiAlias)
                g.Clear(backgroundColor)
                g.TextRenderingHint = If(antiAlias, TextRenderingHint.AntiAlias, TextRenderingHint.SingleBitPerPixel)
                g.DrawString(If(text, ""), Face(), New SolidBrush(textColor), 0, 0)
            End Using
            Return result
        End Function
    End Class

    Public NotInheritable Class Video
        Private Shared window As Form
        Private Shared screen As Surface

        ''' <summary>
        ''' This does nothing here. SDL.NET's Video.Initialize starts SDL's video subsystem.
        ''' </summary>
        Public Shared Sub Initialize()
        End Sub

        ''' <summary>Opens a window of that size showing the screen surface it gives.</summary>
        Public Shared Function SetVideoMode(ByVal width As Integer, ByVal height As Integer, ByVal bitsPerPixel As Integer, ByVal resizable As Boolean, ByVal openGL As Boolean, ByVal fullScreen As Boolean, ByVal hardwareSurface As Boolean, ByVal frame As Boolean) As Surface
            ' The bits-per-pixel, resizable, OpenGL, full-screen, hardware-surface and frame
            ' arguments are ignored here, so the result is always an ordinary window. SDL.NET
            ' passes them to SDL as the flags of the video mode.
            Close()
            screen = New Surface(width, height)
            window = New Form With {.Text = "SongEasy Karaoke", .ClientSize = New Size(width, height), .KeyPreview = True}
            AddHandler window.Paint, Sub(sender, e) e.Graphics.DrawImageUnscaled(screen.Bitmap, 0, 0)
            AddHandler window.KeyDown, Sub(sender, e) Input.Keyboard.Pressed.Add(e.KeyCode)
            AddHandler window.KeyUp, Sub(sender, e) Input.Keyboard.Pressed.Remove(e.KeyCode)
            window.Show()
            Return screen
        End Function

        Public Shared Sub Update()
            If window IsNot Nothing Then window.Refresh()
        End Sub

        Public Shared Sub Close()
            If window IsNot Nothing Then window.Close()
            window = Nothing
            Input.Keyboard.Pressed.Clear()
        End Sub
    End Class

    ''' <summary>Only declared by SongEasy, never created.</summary>
    Public Class Movie
        Public Sub Play(ByVal loops As Boolean)
        End Sub

        Public Sub ScaleXY(ByVal width As Integer, ByVal height As Integer)
        End Sub

        Public Sub [Stop]()
        End Sub

        Public Sub Close()
        End Sub
    End Class

    ''' <summary>Only declared by SongEasy, never created.</summary>
    Public Class SurfaceGl
    End Class

End Namespace

Namespace SdlDotNet.Graphics.Primitives

    Public Class Line
        Friend ReadOnly Start, [End] As Point

        Public Sub New(ByVal x1 As Short, ByVal y1 As Short, ByVal x2 As Short, ByVal y2 As Short)
            Start = New Point(x1, y1)
            [End] = New Point(x2, y2)
        End Sub
    End Class

    Public Class Box
        Inherits Line

        Public Sub New(ByVal x1 As Short, ByVal y1 As Short, ByVal x2 As Short, ByVal y2 As Short)
            MyBase.New(x1, y1, x2, y2)
        End Sub
    End Class

    Public Class Triangle
        Friend ReadOnly Points() As Point

        Public Sub New(ByVal a As Point, ByVal b As Point, ByVal c As Point)
            Points = {a, b, c}
        End Sub
    End Class

End Namespace

Namespace SdlDotNet.Input

    Public Enum Key
        Q = Keys.Q
    End Enum

    Public NotInheritable Class Keyboard
        Friend Shared ReadOnly Pressed As New HashSet(Of Keys)

        ''' <summary>True while the key is held in the video window.</summary>
        Public Shared Function IsKeyPressed(ByVal key As Key) As Boolean
            ' Keys are read from what the video window's KeyDown and KeyUp handlers recorded.
            ' SDL.NET instead asks SDL for the keyboard state.
            Return Pressed.Contains(CType(key, Keys))
        End Function
    End Class

End Namespace

Namespace SdlDotNet.Audio

    Public NotInheritable Class Mixer
        ''' <summary>
        ''' This is empty here. SDL.NET's Mixer.Close shuts the audio device down.
        ''' </summary>
        Public Shared Sub Close()
        End Sub
    End Class

End Namespace

Namespace SdlDotNet.Particles

    Public Class ParticleSystem
        Private ReadOnly emitters As New List(Of Emitters.ParticleCircleEmitter)

        Public Sub Add(ByVal emitter As Emitters.ParticleCircleEmitter)
            emitters.Add(emitter)
        End Sub

        ''' <summary>
        ''' Update and Render do nothing here, so emitters are kept but no particle ever moves or
        ''' appears. SDL.NET's particle system advances its particles and draws them.
        ''' </summary>
        Public Sub Update()
        End Sub

        Public Sub Render(ByVal destination As Graphics.Surface)
        End Sub
    End Class

End Namespace

Namespace SdlDotNet.Particles.Emitters

    Public Class ParticleCircleEmitter
        Public Property X As Single
        Public Property Y As Single
        Public Property RadiusMin As Integer
        Public Property RadiusMax As Integer
        Public Property LifeMin As Integer
        Public Property LifeMax As Integer
        Public Property Frequency As Single
        Public Property DirectionMin As Single
        Public Property DirectionMax As Single
        Public Property SpeedMin As Single
        Public Property SpeedMax As Single
        Public Property ColorMin As Drawing.Color
        Public Property ColorMax As Drawing.Color
        Public Property Emitting As Boolean
    End Class

End Namespace
