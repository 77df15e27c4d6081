' Stand-in for the sound card, which this machine lacks: it plays the source in real time into "<device name>.wav" in the temp folder.
Imports NAudio.Wave

Friend Class SoundDevice

    Private ReadOnly Source As ISampleProvider
    Private ReadOnly Writer As WaveFileWriter
    Private ReadOnly Pump As Threading.Thread
    Private Running As Boolean = True

    Friend Sub New(name As String, source As ISampleProvider)
        Me.Source = source
        Writer = New WaveFileWriter(Path.Combine(Path.GetTempPath(), If(name = "", "Default", name) & ".wav"), source.WaveFormat)
        Pump = New Threading.Thread(AddressOf Play) With {.IsBackground = True}
        Pump.Start()
    End Sub

    ' Pulls 5 ms of sound at a time, as fast as a sound card would play it.
    Private Sub Play()
        Dim f = Writer.WaveFormat, clock = Stopwatch.StartNew(), played As Long = 0
        Dim buf(f.SampleRate \ 200 * f.Channels - 1) As Single
        Do While Running
            Do While played < clock.ElapsedMilliseconds * f.SampleRate \ 1000
                Source.Read(buf, 0, buf.Length)
                Writer.WriteSamples(buf, 0, buf.Length)
                played += f.SampleRate \ 200
            Loop
            Threading.Thread.Sleep(2)
        Loop
    End Sub

    Friend Sub Close()
        Running = False
        Pump.Join()
        Writer.Dispose()
    End Sub

End Class
