Public Class Form1

    ' The player with its effects, and the sound device that plays it
    Friend Fx As New Effects
    Friend Player As New Player With {.Fx = Fx}
    Friend Device As SoundDevice
    ' Slot values of the last tick
    Private LastIn, LastChange As Single
    ' The wave files' folder beside the program
    Private ReadOnly Sounds As String = Application.StartupPath & "\Sounds"

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = AppTitleAndVersion()
        If Directory.Exists(Sounds) Then
            For Each f In Directory.GetFiles(Sounds, "*.wav") : cmb_WaveFiles.Items.Add(Path.GetFileName(f)) : Next
        End If
        Load_INI()
        EventsAreEnabled = True
        Player.Fraction = tk_Position.Value / 1000
        ReadSlot(txt_SlotIn, LastIn)
        ReadSlot(txt_SlotInChange, LastChange)
        Controls_Changed(Nothing, Nothing)
        chk_Play_CheckedChanged(Nothing, Nothing)
        Timer1.Start()
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        EventsAreEnabled = False
        Timer1.Stop()
        If Device IsNot Nothing Then Device.Close()
        Save_INI()
    End Sub

    Private Sub cmb_WaveFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_WaveFiles.SelectedIndexChanged
        Player.Load(Sounds & "\" & cmb_WaveFiles.Text)
    End Sub

    ' Hands the filter, echo and sound controls on to Effects and the player
    Private Sub Controls_Changed(sender As Object, e As EventArgs) Handles cmb_FilterType.SelectedIndexChanged,
            chk_FilterEnabled.CheckedChanged, tk_FilterFreq.ValueChanged, tk_FilterRes.ValueChanged, tk_FilterDrive.ValueChanged,
            chk_EchoEnabled.CheckedChanged, tk_EchoVolume.ValueChanged, tk_EchoFbk.ValueChanged, tk_EchoDelay.ValueChanged,
            tk_Pan.ValueChanged, tk_VolumeUP.ValueChanged, tk_VolumeDW.ValueChanged, chk_Looping.CheckedChanged
        If Not EventsAreEnabled Then Exit Sub
        With Fx
            .SetFilterType(cmb_FilterType.SelectedIndex)
            .SetFilterEnable(chk_FilterEnabled.Checked)
            .SetFilterFrequency(tk_FilterFreq.Value / 100)
            .SetFilterResonance(tk_FilterRes.Value / 100)
            .SetFilterDrive(tk_FilterDrive.Value / 100)
            .SetEchoEnable(chk_EchoEnabled.Checked)
            .SetEchoVolume(tk_EchoVolume.Value / 100)
            .SetEchoFeedback(tk_EchoFbk.Value / 100)
            .SetEchoDelay(tk_EchoDelay.Value / 100)
        End With
        With Player
            .Pan = tk_Pan.Value / 100
            .VolumeUp = tk_VolumeUP.Value / 100
            .VolumeDw = tk_VolumeDW.Value / 100
            .Looping = chk_Looping.Checked
        End With
        DisplayPictureBoxMarker(pbox_Filter, tk_FilterFreq.Value / 100, tk_FilterRes.Value / 100)
    End Sub

    ' Opens the sound device with the player, or closes it; a change of Stereo opens it again
    Private Sub chk_Play_CheckedChanged(sender As Object, e As EventArgs) Handles chk_Play.CheckedChanged, chk_Stereo.CheckedChanged
        If Not EventsAreEnabled Then Exit Sub
        If Device IsNot Nothing Then Device.Close()
        Device = Nothing
        Player.Stereo = chk_Stereo.Checked
        If chk_Play.Checked Then Device = New SoundDevice(txt_OutDevice.Text, Player)
    End Sub

    Private Sub tk_Position_Scroll(sender As Object, e As EventArgs) Handles tk_Position.Scroll
        Player.Fraction = tk_Position.Value / 1000
    End Sub

    Friend Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        SlotToTrackbar(txt_SlotPan, tk_Pan)
        SlotToTrackbar(txt_SlotVolUp, tk_VolumeUP)
        SlotToTrackbar(txt_SlotVolDw, tk_VolumeDW)
        SlotToTrackbar(txt_SlotFilterFreq, tk_FilterFreq)
        SlotToTrackbar(txt_SlotFilterRes, tk_FilterRes)
        SlotToTrackbar(txt_SlotEchoVolume, tk_EchoVolume)
        SlotToTrackbar(txt_SlotEchoFbk, tk_EchoFbk)

        ' Input level; a box that names no slot leaves the input at rest
        Dim v = LastIn
        ReadSlot(txt_SlotIn, v)
        FillPictureBoxVertical(pbox_Level, v / 1000, Color.White, Color.LimeGreen)
        Dim dv = v - LastIn
        LastIn = v

        With Player
            If TabControl1.SelectedIndex = 0 Then
                ' Scratch: a move of dv crosses dv / 1000 of the file within one tick
                Dim want As Double = If(chk_Follow.Checked, 1, 0)
                If Math.Abs(dv) > txt_Margin.NumericValue Then want = dv * (.Samples.Length - 1) / (.Rate * Timer1.Interval)
                .Speed += (want - .Speed) * txt_ResponseSpeed.NumericValue / 100
                .Speed = Math.Max(-txt_MaxSpeedDW.NumericValue, Math.Min(txt_MaxSpeedUP.NumericValue, .Speed))
            ElseIf dv > txt_TrigSensitivity.NumericValue Then
                ' Trig: a jump starts the sound from its beginning
                .Position = 0
                .Speed = Math.Max(txt_PlaySpeedMin.NumericValue, txt_PlaySpeed.NumericValue + txt_PlaySpeedRandom.NumericValue * (2 * Rnd() - 1))
            End If
            tk_Position.Value = CInt(.Fraction * 1000)
            WriteSlot(txt_SlotOut, CSng(.Fraction * 1000))
        End With

        ' File change: a rising change slot picks the next file, or a random other one
        Dim c = LastChange
        ReadSlot(txt_SlotInChange, c)
        With cmb_WaveFiles
            If chk_Change.Checked AndAlso c >= 500 AndAlso LastChange < 500 AndAlso .Items.Count > 0 Then
                .SelectedIndex = (.SelectedIndex + 1 + If(chk_Random.Checked, CInt(Int(Rnd() * (.Items.Count - 1))), 0)) Mod .Items.Count
            End If
            WriteSlot(txt_SlotOutChange, .SelectedIndex)
        End With
        LastChange = c
    End Sub

End Class
