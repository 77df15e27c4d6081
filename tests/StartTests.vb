''' <summary>
''' Checks that settings saved on close come back on the next start, and that LimitFormPosition
''' returns a far-off form to a screen.
''' </summary>
Public Class StartTests
    Inherits FormTest

    <Fact>
    Sub Settings_ComeBackAfterCloseAndStart()
        Assert.Equal(AppTitleAndVersion(), F.Text)
        With F
            .txt_SlotIn.Text = "12"
            ' NumberBox reads the comma as a decimal separator, giving 1.5.
            .txt_PlaySpeed.Text = "1,5"
            .tk_Pan.Value = 20
            ' Form1_Load sets Fraction from this trackbar after Load_INI has reselected b.wav, so
            ' the restart yields 400 / 1000 = 0.4 rather than the load's 0.
            .tk_Position.Value = 400
            .cmb_WaveFiles.SelectedIndex = 1
            .cmb_FilterType.SelectedIndex = 0
            .chk_Random.Checked = True
            .TabControl1.SelectedIndex = 1
        End With
        Assert.Equal(1.5, F.txt_PlaySpeed.NumericValue)
        ' A text that no item has leaves the selection
        Combo_SetIndex_FromString(F.cmb_FilterType, "None")
        Assert.Equal(0, F.cmb_FilterType.SelectedIndex)
        F.Close()
        ' Close ran Save_INI; Open then gets a fresh default instance whose Load reads the file
        ' back.
        Open()
        With F
            Assert.Equal("12", .txt_SlotIn.Text)
            Assert.Equal(1.5, .txt_PlaySpeed.NumericValue)
            Assert.Equal(20, .tk_Pan.Value)
            Assert.Equal("b.wav", .cmb_WaveFiles.Text)
            Assert.Equal("Lowpass", .cmb_FilterType.Text)
            Assert.True(.chk_Random.Checked)
            Assert.Equal(1, .TabControl1.SelectedIndex)
            ' The sound stands where the saved position says
            Assert.Equal(0.4, .Player.Fraction, 6)
        End With
    End Sub

    <Fact>
    Sub LimitFormPosition_BringsAFarFormBackIntoView()
        Using g As New Form With {.StartPosition = FormStartPosition.Manual, .Left = 50000, .Top = -50000}
            LimitFormPosition(g)
            Assert.Contains(Screen.AllScreens, Function(s) s.WorkingArea.IntersectsWith(g.Bounds))
        End Using
    End Sub

End Class
