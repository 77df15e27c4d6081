''' <summary>
''' Reads samples straight from the player as the sound device would, from the ramp a.wav and the
''' impulse b.wav, and checks volume, direction, pan, the end of the sound, the filter, the echo and
''' the device's file.
''' </summary>
Public Class SoundTests
    Inherits FormTest

    <Fact>
    Sub Player_PlaysForwardsBackwardsAndPanned()
        With F
            .cmb_WaveFiles.SelectedIndex = 0
            .tk_VolumeUP.Value = 50 : .tk_VolumeDW.Value = 25
            Dim fw = Play(100)
            ' Fraction 1 puts the position on the last sample, 8820, and speed -1 reads backwards
            ' at VolumeDw.
            .Player.Fraction = 1 : .Player.Speed = -1
            Dim bw = Play(100)
            ' Pan 0 gives the left gain Min(1, 2) = 1 and the right Min(1, 0) = 0.
            .chk_Stereo.Checked = True : .tk_Pan.Value = 0
            .Player.Position = 0 : .Player.Speed = 1
            Dim st = Play(200)
            For i = 0 To 99
                Assert.Equal(Ramp(i) * 0.5, fw(i), 5)
                Assert.Equal(Ramp(8820 - i) * 0.25, bw(i), 5)
                Assert.Equal(fw(i), st(2 * i), 5)
                Assert.Equal(0, st(2 * i + 1))
            Next
        End With
    End Sub

    <Fact>
    Sub Player_StopsAtTheEndWithoutLoopingAndWrapsRoundWithIt()
        With F
            .cmb_WaveFiles.SelectedIndex = 0
            .chk_Looping.Checked = False
            ' From 8818 the third sample steps past 8820, so without Looping the position stays at
            ' 8820 and Speed drops to 0.
            .Player.Position = 8818
            Play(10)
            Assert.Equal(0, .Player.Speed)
            Assert.Equal(1, .Player.Fraction)
            .chk_Looping.Checked = True
            .Player.Speed = 1
            Play(10)
            Assert.Equal(1, .Player.Speed)
            ' With Looping the first step to 8821 wraps to 1, and nine more samples take it to 10.
            Assert.InRange(.Player.Position, 0, 10)
        End With
    End Sub

    <Fact>
    Sub Filter_LowpassAndHighpassPartASlowAndAFastSine()
        With F
            .chk_FilterEnabled.Checked = True
            .tk_FilterFreq.Value = 30
            .cmb_FilterType.SelectedIndex = Effects.FilterTypes.Lowpass
            Assert.True(Level(100) > 10 * Level(15000))
            .cmb_FilterType.SelectedIndex = Effects.FilterTypes.Highpass
            Assert.True(Level(15000) > 10 * Level(100))
            ' The pad's cross: frequency 0.3 across, resonance 0.5 up
            Assert.Equal(Color.Black.ToArgb, CType(.pbox_Filter.Image, Bitmap).GetPixel(CInt(0.3 * 83) + 8, CInt(0.5 * 83) + 8).ToArgb)
            ' A pad of no height and no image yet, as in a minimized window, is left undrawn
            .pbox_Filter.Image = Nothing : .pbox_Filter.Height = 0
            .tk_FilterFreq.Value = 40
            Assert.Null(.pbox_Filter.Image)
        End With
    End Sub

    ' Peak of a sine of freq Hz through the form's effects, once the filter has settled
    Private Function Level(freq As Double) As Single
        Dim buf(8819) As Single
        For i = 0 To buf.Length - 1 : buf(i) = CSng(Math.Sin(2 * Math.PI * freq * i / 44100)) : Next
        F.Fx.Synthesize(buf, False)
        ' 8820 samples are 0.2 s at 44100 Hz; the peak is taken over the last half only.
        Return buf.Skip(4410).Max
    End Function

    <Fact>
    Sub Echo_GivesAnImpulseBackAfterItsOffset()
        With F
            .cmb_WaveFiles.SelectedIndex = 1
            .chk_EchoEnabled.Checked = True : .tk_EchoFbk.Value = 0
            ' Delay 30: offsets 5899 on the left and 4720 on the right
            Dim m = Play(6000)
            Assert.Equal(1, m(5899), 5)
            ' Feedback 0 leaves a single echo, and the sample before it is still silent.
            Assert.Equal(0, m(5898), 5)
            .chk_Stereo.Checked = True
            .Player.Position = 0
            Dim st = Play(12000)
            Assert.Equal(1, st(2 * 5899), 5)
            Assert.Equal(1, st(2 * 4720 + 1), 5)
            ' The left echo comes later, at 5899, so the left sample at the right's offset is
            ' silent.
            Assert.Equal(0, st(2 * 4720), 5)
        End With
    End Sub

    <Fact>
    Sub Play_WritesTheLoadedSoundToTheDevice()
        Dim wav = Path.Combine(Path.GetTempPath(), "FenneTixTest.wav")
        With F
            .cmb_WaveFiles.SelectedIndex = 0
            .txt_OutDevice.Text = "FenneTixTest"
            .chk_Play.Checked = True
            Threading.Thread.Sleep(300)
            ' Unchecking closes the device, which joins its thread and disposes the writer, so the
            ' file is complete before it is read.
            .chk_Play.Checked = False
        End With
        Using r As New WaveFileReader(wav)
            Dim s(999) As Single
            Assert.Equal(1000, r.ToSampleProvider.Read(s, 0, 1000))
            For i = 0 To 999 : Assert.Equal(Ramp(i), s(i), 5) : Next
        End Using
        File.Delete(wav)
    End Sub

End Class
