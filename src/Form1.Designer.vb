<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits Form

    Friend WithEvents txt_SlotIn, txt_SlotInChange, txt_SlotOut, txt_SlotOutChange, txt_SlotPan, txt_SlotVolUp, txt_SlotVolDw,
        txt_SlotFilterFreq, txt_SlotFilterRes, txt_SlotEchoVolume, txt_SlotEchoFbk, txt_OutDevice As New TextBox
    Friend WithEvents txt_ResponseSpeed, txt_Margin, txt_TrigSensitivity,
        txt_MaxSpeedUP, txt_MaxSpeedDW, txt_PlaySpeed, txt_PlaySpeedRandom, txt_PlaySpeedMin As New NumberBox
    Friend WithEvents tk_Position, tk_Pan, tk_VolumeUP, tk_VolumeDW, tk_FilterFreq, tk_FilterRes, tk_FilterDrive,
        tk_EchoVolume, tk_EchoFbk, tk_EchoDelay As New TrackBar
    Friend WithEvents cmb_WaveFiles, cmb_FilterType As New ComboBox
    Friend WithEvents chk_Change, chk_Random, chk_Follow, chk_Looping, chk_Play, chk_Stereo, chk_FilterEnabled, chk_EchoEnabled As New CheckBox
    Friend WithEvents TabControl1, TabControl2 As New TabControl
    ' Input level bar and filter pad
    Friend WithEvents pbox_Level, pbox_Filter As New PictureBox
    Friend WithEvents Timer1 As New Timer

    Private Sub InitializeComponent()
        Dim Scratch As New TabPage("Scratch"), Trig As New TabPage("Trig")
        Dim AudioOut As New TabPage("Audio out"), Filter As New TabPage("Filter"), Echo As New TabPage("Echo")

        For Each tk In {tk_Position, tk_Pan, tk_VolumeUP, tk_VolumeDW, tk_FilterFreq, tk_FilterRes, tk_FilterDrive, tk_EchoVolume, tk_EchoFbk, tk_EchoDelay}
            tk.AutoSize = False : tk.TickStyle = TickStyle.None : tk.Maximum = 100
        Next
        ' Trackbars start where Effects.New starts
        tk_Position.Maximum = 1000
        tk_Pan.Value = 50 : tk_VolumeUP.Value = 100 : tk_VolumeDW.Value = 100
        tk_FilterFreq.Value = 50 : tk_FilterRes.Value = 50 : tk_FilterDrive.Value = 50
        tk_EchoVolume.Value = 100 : tk_EchoFbk.Value = 50 : tk_EchoDelay.Value = 30
        With cmb_WaveFiles
            .DropDownStyle = ComboBoxStyle.DropDownList : .Sorted = True
        End With
        With cmb_FilterType
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange([Enum].GetNames(GetType(Effects.FilterTypes)))
            .SelectedIndex = Effects.FilterTypes.Bandpass
        End With
        txt_ResponseSpeed.Text = "50" : txt_Margin.Text = "2" : txt_MaxSpeedUP.Text = "4" : txt_MaxSpeedDW.Text = "4"
        txt_TrigSensitivity.Text = "100" : txt_PlaySpeed.Text = "1" : txt_PlaySpeedRandom.Text = "0" : txt_PlaySpeedMin.Text = "0.1"
        chk_Follow.Checked = True : chk_Looping.Checked = True
        Timer1.Interval = 20

        Row(Me, "Wave file", cmb_WaveFiles, txt_SlotOutChange)
        Row(Me, "Position", tk_Position, txt_SlotOut)
        Row(Me, "Change", chk_Change, txt_SlotInChange)
        Row(Me, "Random", chk_Random)
        Row(Me, "Input slot", txt_SlotIn)
        Row(Me, "Input level", pbox_Level)
        pbox_Level.Size = New Size(16, 60)

        Row(Scratch, "Response speed %", txt_ResponseSpeed)
        Row(Scratch, "Margin", txt_Margin)
        Row(Scratch, "Max speed up", txt_MaxSpeedUP)
        Row(Scratch, "Max speed down", txt_MaxSpeedDW)
        Row(Scratch, "Follow", chk_Follow)
        Row(Scratch, "Looping", chk_Looping)
        Row(Trig, "Trig sensitivity", txt_TrigSensitivity)
        Row(Trig, "Play speed", txt_PlaySpeed)
        Row(Trig, "Speed random", txt_PlaySpeedRandom)
        Row(Trig, "Speed min", txt_PlaySpeedMin)

        Row(AudioOut, "Device", txt_OutDevice)
        Row(AudioOut, "Play", chk_Play)
        Row(AudioOut, "Stereo", chk_Stereo)
        Row(AudioOut, "Pan", tk_Pan, txt_SlotPan)
        Row(AudioOut, "Volume up", tk_VolumeUP, txt_SlotVolUp)
        Row(AudioOut, "Volume down", tk_VolumeDW, txt_SlotVolDw)
        Row(Filter, "Type", cmb_FilterType)
        Row(Filter, "Enabled", chk_FilterEnabled)
        Row(Filter, "Frequency", tk_FilterFreq, txt_SlotFilterFreq)
        Row(Filter, "Resonance", tk_FilterRes, txt_SlotFilterRes)
        Row(Filter, "Drive", tk_FilterDrive)
        Row(Filter, "Pad", pbox_Filter)
        pbox_Filter.Size = New Size(100, 100) : pbox_Filter.BackColor = Color.AliceBlue
        Row(Echo, "Enabled", chk_EchoEnabled)
        Row(Echo, "Volume", tk_EchoVolume, txt_SlotEchoVolume)
        Row(Echo, "Feedback", tk_EchoFbk, txt_SlotEchoFbk)
        Row(Echo, "Delay", tk_EchoDelay)

        TabControl1.SetBounds(6, 250, 410, 240) : TabControl1.TabPages.AddRange({Scratch, Trig})
        TabControl2.SetBounds(422, 6, 410, 320) : TabControl2.TabPages.AddRange({AudioOut, Filter, Echo})
        Controls.AddRange({TabControl1, TabControl2})
        ClientSize = New Size(838, 496)
    End Sub

    ' Places a label and its control on the next row of p, with a slot box at the right where one is given.
    Private Sub Row(p As Control, text As String, c As Control, Optional slot As TextBox = Nothing)
        Dim y = If(p.Controls.Count = 0, 8, p.Controls(p.Controls.Count - 1).Top + 30)
        p.Controls.Add(New Label With {.Text = text, .Location = New Point(6, y + 3), .AutoSize = True})
        c.SetBounds(120, y, If(TypeOf c Is CheckBox, 24, If(TypeOf c Is TextBox, 80, 180)), 26)
        p.Controls.Add(c)
        If slot Is Nothing Then Exit Sub
        p.Controls.Add(New Label With {.Text = "Slot", .Location = New Point(306, y + 3), .AutoSize = True})
        slot.SetBounds(342, y, 50, 26)
        p.Controls.Add(slot)
    End Sub
End Class
