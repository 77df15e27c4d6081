Imports NAudio.Wave

''' <summary>
''' Plays the loaded wave file at Speed, through Effects, as a 44100 Hz source for the sound device.
''' </summary>
Friend Class Player
    Implements ISampleProvider

    Friend Fx As Effects
    ' The loaded sound mixed down to mono, and its sample rate
    Friend Samples As Single() = {}
    Friend Rate As Integer = 44100
    ' Position in samples; Speed 1 plays at the file's own pitch, a negative Speed backwards
    Friend Position As Double
    Friend Speed As Double = 1
    Friend Stereo, Looping As Boolean
    Friend Pan As Single = 0.5F
    Friend VolumeUp As Single = 1, VolumeDw As Single = 1

    Public ReadOnly Property WaveFormat As WaveFormat Implements ISampleProvider.WaveFormat
        Get
            Return NAudio.Wave.WaveFormat.CreateIeeeFloatWaveFormat(44100, If(Stereo, 2, 1))
        End Get
    End Property

    ' Play position from 0 (start) to 1 (end)
    Friend Property Fraction As Double
        Get
            Return If(Samples.Length > 1, Position / (Samples.Length - 1), 0)
        End Get
        Set(value As Double)
            Position = value * Math.Max(0, Samples.Length - 1)
        End Set
    End Property

    Friend Sub Load(fileName As String)
        Using r As New WaveFileReader(fileName)
            Dim ch = r.WaveFormat.Channels
            Dim all(CInt(r.SampleCount) * ch - 1) As Single
            Dim n = r.ToSampleProvider.Read(all, 0, all.Length)
            Dim mono(n \ ch - 1) As Single
            For i = 0 To mono.Length - 1
                For c = 0 To ch - 1 : mono(i) += all(i * ch + c) / ch : Next
            Next
            SyncLock Me
                Samples = mono : Rate = r.WaveFormat.SampleRate : Position = 0
            End SyncLock
        End Using
    End Sub

    Public Function Read(buffer() As Single, offset As Integer, count As Integer) As Integer Implements ISampleProvider.Read
        Dim two = Stereo, ch = If(two, 2, 1)
        Dim buf(count - 1) As Single
        SyncLock Me
            Dim s = Samples, last = s.Length - 1
            For i = 0 To If(last < 0, -1, count - ch) Step ch
                Dim k = CInt(Math.Floor(Position)), f = CSng(Position - k)
                Dim v = (s(k) * (1 - f) + s(Math.Min(k + 1, last)) * f) * If(Speed < 0, VolumeDw, VolumeUp)
                If two Then
                    buf(i) = v * Math.Min(1, 2 - 2 * Pan) : buf(i + 1) = v * Math.Min(1, 2 * Pan)
                Else
                    buf(i) = v
                End If
                Position += Speed * Rate / 44100
                ' At either end the position wraps round with Looping, else it stays there and the sound stops
                If Position < 0 OrElse Position > last Then
                    If Looping AndAlso last > 0 Then
                        Position -= Math.Floor(Position / last) * last
                    Else
                        Position = Math.Max(0, Math.Min(last, Position)) : Speed = 0
                    End If
                End If
            Next
        End SyncLock
        Fx.Synthesize(buf, two)
        Array.Copy(buf, 0, buffer, offset, count)
        Return count
    End Function

End Class
