<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens Form1 as the program does, with a.wav (a ramp) and b.wav (an impulse) in Sounds, and closes it after the test.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Friend Shared ReadOnly Sounds As String = Path.Combine(Application.StartupPath, "Sounds")
    ' 8820 samples from start to end
    Friend Shared ReadOnly Ramp As Single() = Enumerable.Range(0, 8821).Select(Function(i) i / 10000.0F).ToArray
    Friend F As Form1

    Sub New()
        Directory.CreateDirectory(Sounds)
        Dim impulse(8820) As Single
        impulse(0) = 1
        For Each w In {("a.wav", Ramp), ("b.wav", impulse)}
            Using wr As New WaveFileWriter(Path.Combine(Sounds, w.Item1), WaveFormat.CreateIeeeFloatWaveFormat(44100, 1))
                wr.WriteSamples(w.Item2, 0, w.Item2.Length)
            End Using
        Next
        Open()
    End Sub

    ' The timer is stopped so that the tests tick it themselves.
    Friend Sub Open()
        F = FenneTix.My.Forms.Form1
        F.Show()
        F.Timer1.Stop()
    End Sub

    ' Reads n samples from the player as the sound device does.
    Friend Function Play(n As Integer) As Single()
        Dim buf(n - 1) As Single
        F.Player.Read(buf, 0, n)
        Return buf
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        F.Close()
        File.Delete(Path.Combine(Application.StartupPath, "FenneTix_INI.txt"))
        Directory.Delete(Sounds, True)
    End Sub

End Class
