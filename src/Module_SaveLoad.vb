' Saves the main form's position and control settings to a text file named after the assembly in
' the startup folder, and restores them. Save_INI writes grouped "Name=value" lines through
' TabString, which pads names so values line up. Load_INI reads each line, splits it with
' ExtractParamName and matches the name to a control, so lines are found by name rather than by
' position, and header or unknown lines match nothing. After loading, LimitFormPosition clamps the
' form inside the union of all screen working areas. AppTitleAndVersion builds a window title from
' the assembly name and version.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Math
Imports System.Drawing.Imaging
Imports System.IO

Module Module_SaveLoad

    Friend EventsAreEnabled As Boolean


#Region " Title "
    '=======================================================================================
    '   AppTitleAndVersion
    '=======================================================================================
    Friend Function AppTitleAndVersion(Optional ByVal Title As String = "") As String
        Dim S() As String

        ' The assembly name is used only when no title is passed, with underscores turned into
        ' spaces, so Audio_Tool becomes "Audio Tool".
        If Title = "" Then
            Title = Replace(My.Application.Info.AssemblyName, "_", " ")
        End If
        S = Split(My.Application.Info.Version.ToString, ".")

        AppTitleAndVersion = Title & " - V" & S(0) & "." & S(1)

    End Function
#End Region


#Region " Form Limit Position "
    '=======================================================================================
    '   LimitFormPosition
    '=======================================================================================
    Private SB As Rectangle
    ''' <summary>
    ''' Only a window in the normal state is moved or resized; a maximized or minimized form is left
    ''' as it is.
    ''' </summary>
    Friend Sub LimitFormPosition(f As Form)
        If f.WindowState <> FormWindowState.Normal Then Exit Sub

        GetMaxScreenBounds()
        EnsureFormVisible(f)
    End Sub
    '-----------------------------------------------------------------
    ' Initial setup to get the maximum screen bounds
    '----------------------------------------------------------------- 
    Private Sub GetMaxScreenBounds()
        ' SB grows to the bounding rectangle of every screen's working area, so the form may be
        ' placed on any monitor of a multi-monitor setup.
        For Each s As Screen In Screen.AllScreens
            SB = Rectangle.Union(SB, s.WorkingArea)
        Next s
    End Sub

    Private Sub EnsureFormVisible(frm As Form)
        With frm
            ' The size is clamped before the position, so the left-edge rule below works with the
            ' final width.
            .Width = Min(.Width, SB.Width) ' ensure form width is less than screen width
            .Height = Min(.Height, SB.Height) ' ensure form height is less than screen height
            .Width = Max(.Width, 32) ' ensure form has a minimum width
            .Height = Max(.Height, 24) ' ensure form has a minimum height
            ' Example: with SB.Right = 1920 a form whose Left is 3000 moves to 1870, leaving 50
            ' pixels on screen.
            .Left = Min(.Left, SB.Right - 50) ' ensure position right is within screen minus 50 pixels
            .Top = Min(.Top, SB.Bottom - 100) ' ensure position bottom is within screen minus 100 pixels
            ' Example: with SB.Left = 0 and Width = 400, a Left of -1000 becomes -300, so the
            ' right 100 pixels stay visible.
            .Left = Max(.Left, SB.Left + 100 - .Width) ' ensure at least 100 pixels of the form stay visible on the left
            .Top = Max(.Top, SB.Top - 10) ' ensure position top is within screen plus 10 pixel
        End With
    End Sub
    '=======================================================================================
    '   GetFormRectangle
    '=======================================================================================
    Friend Function GetFormRectangle(frm As Form) As Rectangle
        ' RestoreBounds gives the normal-state bounds of a maximized or minimized window, so the
        ' saved position is where the form returns when restored.
        If frm.WindowState = FormWindowState.Normal Then
            Return (frm.Bounds)
        Else
            Return (frm.RestoreBounds)
        End If
    End Function

#End Region


#Region "Read and Write Config Text of INI file"
    '=======================================================================================
    '   Tab string
    '=======================================================================================
    Private Function TabString(Name As String, _
                               Optional ByVal Value As Double = Double.NaN, _
                               Optional ByVal fmt As String = "") As String

        ' Names are padded so every value starts in the same column: "Pan" gets 19 spaces after
        ' the "=". Names of 22 or more characters get no padding.
        Dim Tab As Integer = Math.Max(0, 22 - Name.Length)

        ' With the NaN default this overload returns the bare name with no "=". Load_INI reads
        ' such a line as a name with an empty value.
        If Double.IsNaN(Value) Then Return (Name)
        ' An empty fmt gives the default number format of the current culture, so a decimal may be
        ' written with a comma; Val_Double accepts that on reading.
        Return (Name & "=" & StrDup(Tab, " ") & Value.ToString(fmt))

    End Function
    Private Function TabString(Name As String, _
                               Value As Boolean) As String

        Dim Tab As Integer = Math.Max(0, 22 - Name.Length)
        ' Booleans are written as "True" or "False", the exact text Load_INI compares against
        ' "True".
        Return (Name & "=" & StrDup(Tab, " ") & Value.ToString)

    End Function
    Private Function TabString(Name As String, _
                               Value As String) As String

        Dim Tab As Integer = Math.Max(0, 22 - Name.Length)
        Return (Name & "=" & StrDup(Tab, " ") & Value)

    End Function

    '=======================================================================================
    '   Val_
    '=======================================================================================
    Friend Function Val_Double(l As String) As Double
        ' Val only accepts a period as the decimal separator, so commas are changed first: "1,5"
        ' becomes "1.5" and reads as 1.5.
        Return (Val(l.Replace(",", ".")))
    End Function
    Private Function Val_Int(l As String) As Integer
        ' Val reads only the leading numeric part, so "12 dB" gives 12 and an empty string gives
        ' 0. CInt then rounds to the nearest integer, with halves going to the even one, so 2.5
        ' becomes 2.
        Return CInt(Val(l))
    End Function
    '=======================================================================================
    '   Extract Param Name
    '=======================================================================================
    Private Function ExtractParamName(ByRef s As String) As String
        ' Splits at the first "=", returns the trimmed name and leaves the trimmed value in s:
        ' "Pan=   50" returns "Pan" and leaves "50". A header line with no "=" becomes the name
        ' with an empty value. A line of "=" signs gives an empty name.
        Dim p As Integer = InStr(s, "=")
        If p > 0 Then
            ExtractParamName = Trim(Left(s, p - 1))
            s = Trim(Mid(s, p + 1))
        Else
            ExtractParamName = Trim(s)
            s = ""
        End If
    End Function

    Private Function AssemblyName() As String
        ' Gives the assembly's short name, which builds the settings file name here and in
        ' Load_INI, so both routines use the same file.
        Return Reflection.Assembly.GetExecutingAssembly.GetName.Name
    End Function
#End Region


#Region "Save INI"
    '=======================================================================================
    '   Save INI
    '=======================================================================================
    Friend Sub Save_INI()

        ' The file sits next to the executable and is overwritten on each save.
        Dim FileOut As String = Application.StartupPath & "\" & AssemblyName() & "_INI.txt"
        ' If CreateText fails, sw stays Nothing; the Close call then throws inside its own Try and
        ' is ignored.
        Dim sw As StreamWriter = Nothing

        Try
            sw = File.CreateText(FileOut)

            sw.WriteLine(" Program Params")
            sw.WriteLine("===========================================")
            ' Only Top, Left and WindowState are saved, not the size, so Load_INI restores the
            ' position and the state only.
            Dim r As Rectangle = GetFormRectangle(Form1)
            sw.WriteLine(TabString("Form1_Top", r.Top))
            sw.WriteLine(TabString("Form1_Left", r.Left))
            ' WindowState is an enum, so it goes through the Double overload and is written as its
            ' number, which Val reads back in Load_INI.
            sw.WriteLine(TabString("Form1_WindowState", Form1.WindowState))
            sw.WriteLine("")
            sw.WriteLine(" InOut")
            sw.WriteLine("===========================================")
            With Form1
                sw.WriteLine(TabString("SlotIn", .txt_SlotIn.Text))
                sw.WriteLine(TabString("SlotInChange", .txt_SlotInChange.Text))
                sw.WriteLine(TabString("SlotOut", .txt_SlotOut.Text))
                sw.WriteLine(TabString("SlotOutChange", .txt_SlotOutChange.Text))
                sw.WriteLine(TabString("SlotPan", .txt_SlotPan.Text))
                sw.WriteLine(TabString("SlotVolUp", .txt_SlotVolUp.Text))
                sw.WriteLine(TabString("SlotVolDw", .txt_SlotVolDw.Text))
                sw.WriteLine(TabString("SlotFilterFreq", .txt_SlotFilterFreq.Text))
                sw.WriteLine(TabString("SlotFilterRes", .txt_SlotFilterRes.Text))
                sw.WriteLine(TabString("SlotEchoVolume", .txt_SlotEchoVolume.Text))
                sw.WriteLine(TabString("SlotEchoFbk", .txt_SlotEchoFbk.Text))
                sw.WriteLine("")
                sw.WriteLine(" Position")
                sw.WriteLine("===========================================")
                ' From here on each value is already text and goes through the String overload.
                ' Numbers keep the formatting of their own ToString, and any comma is turned into
                ' a period when Val_Double reads them back.
                sw.WriteLine(TabString("Position", .tk_Position.Value.ToString))
                sw.WriteLine("")
                sw.WriteLine(" Audio file")
                sw.WriteLine("===========================================")
                ' The combo box's text is saved rather than its index; Load_INI passes it back to
                ' Combo_SetIndex_FromString.
                sw.WriteLine(TabString("WaveFileName", .cmb_WaveFiles.Text))
                sw.WriteLine(TabString("Change", .chk_Change.Checked.ToString))
                sw.WriteLine(TabString("Random", .chk_Random.Checked.ToString))
                sw.WriteLine("")
                sw.WriteLine(" Trigger-Mode TabIndex")
                sw.WriteLine("===========================================")
                sw.WriteLine(TabString("TriggerMode", .TabControl1.SelectedIndex.ToString))
                sw.WriteLine("")
                sw.WriteLine(" Scratch Controls")
                sw.WriteLine("===========================================")
                sw.WriteLine(TabString("ResponseSpeed", .txt_ResponseSpeed.NumericValueInteger.ToString))
                sw.WriteLine(TabString("Margin", .txt_Margin.NumericValueInteger.ToString))
                sw.WriteLine(TabString("MaxSpeedUP", .txt_MaxSpeedUP.NumericValue.ToString))
                sw.WriteLine(TabString("MaxSpeedDW", .txt_MaxSpeedDW.NumericValue.ToString))
                sw.WriteLine(TabString("Follow", .chk_Follow.Checked.ToString))
                sw.WriteLine(TabString("Looping", .chk_Looping.Checked.ToString))
                sw.WriteLine("")
                sw.WriteLine(" Trig Controls")
                sw.WriteLine("===========================================")
                sw.WriteLine(TabString("TrigSensitivity", .txt_TrigSensitivity.NumericValueInteger.ToString))
                sw.WriteLine(TabString("PlaySpeed", .txt_PlaySpeed.NumericValue.ToString))
                sw.WriteLine(TabString("PlaySpeedRandom", .txt_PlaySpeedRandom.NumericValue.ToString))
                sw.WriteLine(TabString("PlaySpeedMin", .txt_PlaySpeedMin.NumericValue.ToString))
                sw.WriteLine("")
                sw.WriteLine(" OutTab TabIndex")
                sw.WriteLine("===========================================")
                sw.WriteLine(TabString("OutTabIndex", .TabControl2.SelectedIndex.ToString))
                sw.WriteLine("")
                sw.WriteLine(" Audio out")
                sw.WriteLine("===========================================")
                sw.WriteLine(TabString("OutDevice", .txt_OutDevice.Text))
                sw.WriteLine(TabString("Playing", .chk_Play.Checked.ToString))
                sw.WriteLine(TabString("Stereo", .chk_Stereo.Checked.ToString))
                sw.WriteLine(TabString("Pan", .tk_Pan.Value.ToString))
                sw.WriteLine(TabString("VolumeUP", .tk_VolumeUP.Value.ToString))
                sw.WriteLine(TabString("VolumeDW", .tk_VolumeDW.Value.ToString))
                sw.WriteLine("")
                sw.WriteLine(" Filter")
                sw.WriteLine("===========================================")
                sw.WriteLine(TabString("FilterType", .cmb_FilterType.Text))
                sw.WriteLine(TabString("FilterEnabled", .chk_FilterEnabled.Checked.ToString))
                sw.WriteLine(TabString("FilterFreq", .tk_FilterFreq.Value.ToString))
                sw.WriteLine(TabString("FilterRes", .tk_FilterRes.Value.ToString))
                sw.WriteLine(TabString("FilterDrive", .tk_FilterDrive.Value.ToString))
                sw.WriteLine("")
                sw.WriteLine(" Echo")
                sw.WriteLine("===========================================")
                sw.WriteLine(TabString("EchoEnabled", .chk_EchoEnabled.Checked.ToString))
                sw.WriteLine(TabString("EchoVolume", .tk_EchoVolume.Value.ToString))
                sw.WriteLine(TabString("EchoFbk", .tk_EchoFbk.Value.ToString))
                sw.WriteLine(TabString("EchoDelay", .tk_EchoDelay.Value.ToString))
            End With

        Catch : End Try
        Try : sw.Close() : Catch : End Try

    End Sub

#End Region


#Region "Load INI"
    '=======================================================================================
    '   Load INI
    '=======================================================================================
    Friend Sub Load_INI()

        ' Any failing statement is skipped and the next one runs. A bad value, such as a TrackBar
        ' Value outside its Minimum and Maximum, leaves that control unchanged and loading goes
        ' on.
        On Error Resume Next

        Dim FileIn As String = Application.StartupPath & "\" & AssemblyName() & "_INI.txt"

        ' When the file doesn't exist, the controls keep their design-time values, but the form is
        ' still clamped to the screens below.
        If My.Computer.FileSystem.FileExists(FileIn) Then
            Dim s, P As String
            Dim sr As StreamReader = File.OpenText(FileIn)
            Do While Not sr.EndOfStream
                s = sr.ReadLine()
                ' After this call P holds the name and s only the value text.
                P = ExtractParamName(s)
                ' Names must match exactly as Save_INI writes them. Header lines, separator lines
                ' and blank lines match no Case and are ignored.
                Select Case P
                    '---------------------------------------------------------------
                    Case "Form1_Top" : Form1.Top = Val(s)
                    Case "Form1_Left" : Form1.Left = Val(s)
                    ' The state comes back from the number written by Save_INI.
                    Case "Form1_WindowState" : Form1.WindowState = Val(s)
                    Case "SlotIn" : Form1.txt_SlotIn.Text = s
                    Case "SlotInChange" : Form1.txt_SlotInChange.Text = s
                    Case "SlotOut" : Form1.txt_SlotOut.Text = s
                    Case "SlotOutChange" : Form1.txt_SlotOutChange.Text = s
                    Case "SlotPan" : Form1.txt_SlotPan.Text = s
                    Case "SlotVolUp" : Form1.txt_SlotVolUp.Text = s
                    Case "SlotVolDw" : Form1.txt_SlotVolDw.Text = s
                    Case "SlotFilterFreq" : Form1.txt_SlotFilterFreq.Text = s
                    Case "SlotFilterRes" : Form1.txt_SlotFilterRes.Text = s
                    Case "SlotEchoVolume" : Form1.txt_SlotEchoVolume.Text = s
                    Case "SlotEchoFbk" : Form1.txt_SlotEchoFbk.Text = s
                    ' Position is given through Val. With the error handling above, a value
                    ' outside the TrackBar's range is simply not applied.
                    Case "Position" : Form1.tk_Position.Value = Val(s)

                    ' The saved text goes to Combo_SetIndex_FromString rather than being set
                    ' directly as the combo box's Text.
                    Case "WaveFileName" : Combo_SetIndex_FromString(Form1.cmb_WaveFiles, s)
                    ' Any text other than exactly "True", including an empty value, clears the
                    ' check box.
                    Case "Change" : Form1.chk_Change.Checked = (s = "True")
                    Case "Random" : Form1.chk_Random.Checked = (s = "True")
                    ' The saved tab index is applied as a number. Like every other line, it is
                    ' skipped if setting it fails.
                    Case "TriggerMode" : Form1.TabControl1.SelectedIndex = Val_Int(s)
                    Case "ResponseSpeed" : Form1.txt_ResponseSpeed.NumericValueInteger = Val_Int(s)
                    Case "Margin" : Form1.txt_Margin.NumericValueInteger = Val_Int(s)
                    Case "MaxSpeedUP" : Form1.txt_MaxSpeedUP.NumericValue = Val_Double(s)
                    Case "MaxSpeedDW" : Form1.txt_MaxSpeedDW.NumericValue = Val_Double(s)
                    Case "Follow" : Form1.chk_Follow.Checked = (s = "True")
                    Case "Looping" : Form1.chk_Looping.Checked = (s = "True")
                    Case "TrigSensitivity" : Form1.txt_TrigSensitivity.NumericValueInteger = Val_Int(s)
                    Case "PlaySpeed" : Form1.txt_PlaySpeed.NumericValue = Val_Double(s)
                    Case "PlaySpeedRandom" : Form1.txt_PlaySpeedRandom.NumericValue = Val_Double(s)
                    Case "PlaySpeedMin" : Form1.txt_PlaySpeedMin.NumericValue = Val_Double(s)
                    Case "OutTabIndex" : Form1.TabControl2.SelectedIndex = Val_Int(s)
                    Case "OutDevice" : Form1.txt_OutDevice.Text = s
                    Case "Playing" : Form1.chk_Play.Checked = (s = "True")
                    Case "Stereo" : Form1.chk_Stereo.Checked = (s = "True")
                    ' TrackBar values are read as integers. A value out of range throws, which
                    ' skips this assignment only.
                    Case "Pan" : Form1.tk_Pan.Value = Val_Int(s)
                    Case "VolumeUP" : Form1.tk_VolumeUP.Value = Val_Int(s)
                    Case "VolumeDW" : Form1.tk_VolumeDW.Value = Val_Int(s)
                    Case "FilterType" : Combo_SetIndex_FromString(Form1.cmb_FilterType, s)
                    Case "FilterEnabled" : Form1.chk_FilterEnabled.Checked = (s = "True")
                    Case "FilterFreq" : Form1.tk_FilterFreq.Value = Val_Int(s)
                    Case "FilterRes" : Form1.tk_FilterRes.Value = Val_Int(s)
                    Case "FilterDrive" : Form1.tk_FilterDrive.Value = Val_Int(s)
                    Case "EchoEnabled" : Form1.chk_EchoEnabled.Checked = (s = "True")
                    Case "EchoVolume" : Form1.tk_EchoVolume.Value = Val_Int(s)
                    Case "EchoFbk" : Form1.tk_EchoFbk.Value = Val_Int(s)
                    Case "EchoDelay" : Form1.tk_EchoDelay.Value = Val_Int(s)
                End Select
            Loop
            ' After the loop, the form is passed to LimitFormPosition even if no file existed, so
            ' a saved position from a monitor that is no longer attached is pulled back into view.
            sr.Close()

        End If

        '------------------------------------------------------------------------------
        '   Make sure that form is on a visible screen
        '------------------------------------------------------------------------------
        LimitFormPosition(Form1)

    End Sub

#End Region


End Module
