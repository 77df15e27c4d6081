''' <summary>
''' Drives Form1 through the shared slot table as the programs beside it would: values go straight
''' into the temp file, the timer is ticked by hand, and trackbars, player speed and position, the
''' level picture and output slots are checked. Each test first names its slots in the form's boxes.
''' </summary>
Public Class SlotTests
    Inherits FormTest

    ' The slot table as the programs beside this one see it
    Private ReadOnly Table As String = Path.Combine(Path.GetTempPath(), "Slots")

    ''' <summary>
    ''' FileShare.ReadWrite is needed because the form's memory map holds the file open; the Single
    ''' goes at n * 4, where ReadSlot reads it.
    ''' </summary>
    Private Sub SetSlot(n As Integer, v As Single)
        Using fs As New FileStream(Table, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
            fs.Position = n * 4
            fs.Write(BitConverter.GetBytes(v), 0, 4)
        End Using
    End Sub

    Private Function GetSlot(n As Integer) As Single
        Return BitConverter.ToSingle(File.ReadAllBytes(Table), n * 4)
    End Function

    Private Sub Tick()
        F.Timer1_Tick(Nothing, Nothing)
    End Sub

    <Fact>
    Sub Slots_MoveTrackbarsAndGetThePosition()
        With F
            .cmb_WaveFiles.SelectedIndex = 0
            .tk_VolumeUP.Value = 10 : .tk_VolumeDW.Value = 30
            .txt_SlotPan.Text = "900" : SetSlot(900, 250)
            .txt_SlotVolUp.Text = "901" : SetSlot(901, 5000)
            .txt_SlotOut.Text = "902"
            ' Dragging the position
            .tk_Position.Value = 250
            ' Setting Value raises no Scroll event, so the protected OnScroll is invoked to make
            ' the form set Fraction to 250 / 1000.
            GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(.tk_Position, {EventArgs.Empty})
            Assert.Equal(0.25, .Player.Fraction)
            .Player.Fraction = 0.75
            Tick()
            Assert.Equal(25, .tk_Pan.Value)
            ' Slot 5000 lies past 1000, so SlotToTrackbar clamps the up volume to its Maximum.
            Assert.Equal(100, .tk_VolumeUP.Value)
            ' No slot is named for the down volume, so its trackbar keeps the 30 set above.
            Assert.Equal(30, .tk_VolumeDW.Value)
            Assert.Equal(750, .tk_Position.Value)
            Assert.Equal(750, GetSlot(902), 3)
        End With
    End Sub

    <Fact>
    Sub Input_ShowsItsLevelAndScratchesTheSpeed()
        With F
            .cmb_WaveFiles.SelectedIndex = 0
            .txt_SlotIn.Text = "903"
            .txt_ResponseSpeed.Text = "100" : .txt_Margin.Text = "5" : .txt_MaxSpeedUP.Text = "2" : .txt_MaxSpeedDW.Text = "3"
            ' A move of dv crosses dv / 1000 of the 8820 samples within 20 ms
            For Each s In {(500, 2), (510, 0.1), (490, -0.2), (1000, 2), (0, -3), (3, 1)}
                SetSlot(903, s.Item1)
                Tick()
                ' With response 100 each wish is taken at once: 510 after 500 asks 10 × 8820 /
                ' (44100 × 20) = 0.1, larger jumps are cut to 2 or -3, and a move of 3 lies within
                ' the margin, so the checked Follow box asks 1.
                Assert.Equal(s.Item2, .Player.Speed, 6)
            Next
            .chk_Follow.Checked = False
            Tick()
            ' Unchecked Follow and an unmoved input ask 0.
            Assert.Equal(0, .Player.Speed)
            .chk_Follow.Checked = True : .txt_ResponseSpeed.Text = "50"
            Tick()
            Assert.Equal(0.5, .Player.Speed)
            SetSlot(903, 1000)
            Tick()
            Assert.Equal(Color.LimeGreen.ToArgb, CType(.pbox_Level.Image, Bitmap).GetPixel(8, 1).ToArgb)
        End With
    End Sub

    <Fact>
    Sub Trig_AJumpStartsTheSoundFromItsBeginning()
        With F
            .cmb_WaveFiles.SelectedIndex = 0
            .TabControl1.SelectedIndex = 1
            .txt_SlotIn.Text = "903"
            .txt_TrigSensitivity.Text = "100" : .txt_PlaySpeed.Text = "1" : .txt_PlaySpeedRandom.Text = "0.5" : .txt_PlaySpeedMin.Text = "0.8"
            SetSlot(903, 0) : Tick()
            .Player.Fraction = 0.5 : .Player.Speed = 0
            SetSlot(903, 50) : Tick()
            Assert.Equal(0.5, .Player.Fraction)
            Assert.Equal(0, .Player.Speed)
            SetSlot(903, 300) : Tick()
            Assert.Equal(0, .Player.Position)
            ' A rise of 250 passes the sensitivity of 100, while the earlier 50 did not; the speed
            ' is 1 ± 0.5 at random, raised to at least 0.8.
            Assert.InRange(.Player.Speed, 0.8, 1.5)
            .txt_PlaySpeed.Text = "0.1" : .txt_PlaySpeedRandom.Text = "0"
            SetSlot(903, 0) : Tick()
            SetSlot(903, 500) : Tick()
            ' 0.1 with no spread lies below PlaySpeedMin, so 0.8 is taken.
            Assert.Equal(0.8, .Player.Speed)
        End With
    End Sub

    <Fact>
    Sub Change_ARisingSlotChoosesTheNextFile()
        With F
            .cmb_WaveFiles.SelectedIndex = 0
            .txt_SlotInChange.Text = "904" : .txt_SlotOutChange.Text = "905"
            ' A low tick then a high one makes the slot cross 500 upwards, which is what a change
            ' needs.
            Dim rise = Sub()
                           SetSlot(904, 0) : Tick()
                           SetSlot(904, 600) : Tick()
                       End Sub
            rise()
            Assert.Equal(0, .cmb_WaveFiles.SelectedIndex)
            .chk_Change.Checked = True
            rise()
            Assert.Equal(1, .cmb_WaveFiles.SelectedIndex)
            Assert.Equal(1, GetSlot(905))
            Assert.Equal(1, .Player.Samples(0))
            ' Held high: no change; after the last file the first
            Tick()
            Assert.Equal(1, .cmb_WaveFiles.SelectedIndex)
            rise()
            Assert.Equal(0, .cmb_WaveFiles.SelectedIndex)
            ' Random: another file than the one chosen
            .chk_Random.Checked = True
            rise()
            ' With two files the random offset Int(Rnd() × 1) is always 0, so the choice still
            ' moves from 0 to 1.
            Assert.Equal(1, .cmb_WaveFiles.SelectedIndex)
        End With
    End Sub

End Class
