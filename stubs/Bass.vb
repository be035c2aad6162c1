' Stand-in for the BASS audio library's recording device (Un4seen.Bass): there is no microphone
' here. The "microphone" is the WAV file named by the environment variable SONGEASY_MIC_WAV, read
' through the served NAudio.Core package and heard from BASS_RecordStart on at wall-clock pace;
' it is silent when the variable is unset. The FFT is real (the served MathNet.Numerics).
Imports System.Collections.Generic
Imports MathNet.Numerics
Imports MathNet.Numerics.IntegralTransforms
Imports NAudio.Wave
Imports NAudio.Wave.SampleProviders

Namespace Un4seen.Bass

    Public Delegate Function RECORDPROC(ByVal handle As Integer, ByVal buffer As IntPtr, ByVal length As Integer, ByVal user As IntPtr) As Boolean

    Public Enum BASSData
        BASS_DATA_FFT8192 = &H80000005
    End Enum

    Public Enum BASSFlag
        BASS_DEFAULT = 0
    End Enum

    Public NotInheritable Class Bass
        Private Const FFT_LENGTH As Integer = 8192
        Private Shared ReadOnly clock As New Diagnostics.Stopwatch
        Private Shared ReadOnly hann As Double() = Window.Hann(FFT_LENGTH)
        Private Shared recording As Single()
        Private Shared recordingFreq As Integer
        Private Shared lastHandle As Integer

        Public Shared Function BASS_RecordInit(ByVal device As Integer) As Boolean
            Return True
        End Function

        ''' <summary>Starts hearing the "microphone" as mono samples at freq; gives the recording handle.</summary>
        Public Shared Function BASS_RecordStart(ByVal freq As Integer, ByVal chans As Integer, ByVal flags As BASSFlag, ByVal proc As RECORDPROC, ByVal user As IntPtr) As Integer
            Dim samples As New List(Of Single)
            Dim file As String = Environment.GetEnvironmentVariable("SONGEASY_MIC_WAV")
            If Not String.IsNullOrEmpty(file) Then
                Using reader As New WaveFileReader(file)
                    Dim provider As ISampleProvider = reader.ToSampleProvider()
                    If provider.WaveFormat.SampleRate <> freq Then provider = New WdlResamplingSampleProvider(provider, freq)
                    Dim channels As Integer = provider.WaveFormat.Channels
                    Dim buffer(freq * channels - 1) As Single
                    Dim count As Integer = provider.Read(buffer, 0, buffer.Length)
                    While count > 0
                        For i As Integer = 0 To count - channels Step channels
                            Dim sum As Single = 0
                            For c As Integer = 0 To channels - 1
                                sum += buffer(i + c)
                            Next
                            samples.Add(sum / channels)
                        Next
                        count = provider.Read(buffer, 0, buffer.Length)
                    End While
                End Using
            End If
            recording = samples.ToArray()
            recordingFreq = freq
            clock.Restart()
            lastHandle += 1
            Return lastHandle
        End Function

        Public Shared Function BASS_ChannelStop(ByVal handle As Integer) As Boolean
            If handle <> lastHandle OrElse recording Is Nothing Then Return False
            recording = Nothing
            Return True
        End Function

        ''' <summary>
        ''' Fills buffer with the FFT magnitudes of the latest 8192 samples heard (Hann window), scaled
        ''' so that a sine of amplitude A reads about A at its peak bin.
        ''' </summary>
        Public Shared Function BASS_ChannelGetData(ByVal handle As Integer, ByVal buffer As Single(), ByVal length As Integer) As Integer
            If handle <> lastHandle OrElse recording Is Nothing OrElse length <> BASSData.BASS_DATA_FFT8192 Then Return -1
            Dim heard As Long = CLng(clock.Elapsed.TotalSeconds * recordingFreq)
            Dim data(FFT_LENGTH - 1) As Complex32
            For i As Integer = 0 To FFT_LENGTH - 1
                Dim index As Long = heard - FFT_LENGTH + i
                If index >= 0 AndAlso index < recording.Length Then data(i) = New Complex32(CSng(recording(index) * hann(i)), 0)
            Next
            Fourier.Forward(data, FourierOptions.NoScaling)
            For i As Integer = 0 To Math.Min(buffer.Length, FFT_LENGTH \ 2) - 1
                buffer(i) = data(i).Magnitude * 4 / FFT_LENGTH
            Next
            Return FFT_LENGTH \ 2 * 4
        End Function
    End Class

    Public NotInheritable Class Utils
        Public Shared Function FFTIndex2Frequency(ByVal index As Integer, ByVal length As Integer, ByVal samplerate As Integer) As Integer
            Return CInt(Math.Round(CDbl(index) * samplerate / length))
        End Function
    End Class

End Namespace

Namespace Un4seen.Bass.Misc

    Public Class Visuals
    End Class

End Namespace
