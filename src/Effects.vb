' Applies an optional resonant filter, then an optional echo, to a buffer of float samples in
' place. In stereo the samples are interleaved left and right. The setters clamp 0..1 control
' values and reshape them into the coefficients that Synthesize reads, and the constructor sets
' its defaults through them. Filter stage outputs, delay lines and the read index persist between
' calls, so consecutive buffers of one stream should be passed in order. Mono processing uses only
' the left-channel state.
Imports System.Drawing.Imaging

Public Class Effects

    ' Filter parameters
    Dim FilterEnabled As Boolean
    Friend Enum FilterTypes
        Lowpass = 0
        Highpass = 1
        Bandpass = 2
        Notch = 3
    End Enum
    Dim FilterType As FilterTypes = FilterTypes.Bandpass
    Dim FilterFrequency As Single
    Dim FilterResonance As Single
    Dim FilterDrive As Single

    ' Filter variables
    Dim outLeft1 As Single = 0
    Dim outLeft2 As Single = 0
    Dim outRight1 As Single = 0
    Dim outRight2 As Single = 0

    ' Echo parameters
    Dim EchoEnabled As Boolean
    Dim EchoVolume As Single
    Dim EchoFeedback As Single
    Dim EchoDelayLeft As Single
    Dim EchoDelayRight As Single
    Dim EchoDelayOffsetLeft As Integer
    Dim EchoDelayOffsetRight As Integer

    ''' <summary>
    ''' The delay length is a power of two, so And with the mask wraps any index into 0..65535.
    ''' </summary>
    Private Const DelayLineMask As Integer = &HFFFF
    Private Const DelayLineLength As Integer = &H10000

    ' Echo variables
    Dim leftDelayLine(DelayLineLength - 1) As Single
    Dim rightDelayLine(DelayLineLength - 1) As Single
    Dim index As Integer


    Friend Sub SetFilterEnable(ByVal enable As Boolean)
        FilterEnabled = enable
    End Sub
    Friend Sub SetFilterType(ByVal _FilterType As Integer)
        FilterType = CType(_FilterType, FilterTypes)
    End Sub
    Friend Sub SetFilterFrequency(ByVal freq As Single)
        If freq > 1 Then freq = 1
        If freq < 0 Then freq = 0
        ' Squaring gives finer control at low settings: 0.5 gives 0.001 + 0.25 * 0.9 = 0.226. The
        ' result stays within 0.001..0.901, so 1 - FilterFrequency in Synthesize never reaches
        ' zero.
        FilterFrequency = 0.001F + (freq * freq) * 0.9F
    End Sub
    Friend Sub SetFilterResonance(ByVal res As Single)
        If res > 1 Then res = 1
        If res < 0 Then res = 0
        ' The fifth root raises resonance quickly: 0.5 becomes about 0.87.
        FilterResonance = CSng(Math.Pow(res, 0.2))
    End Sub
    Friend Sub SetFilterDrive(ByVal drv As Single)
        ' Drive is not clamped; the default 0.5 gives 1.1.
        FilterDrive = 0.1F + 2.0F * drv
    End Sub

    Friend Sub SetEchoEnable(ByVal enable As Boolean)
        EchoEnabled = enable
    End Sub
    Friend Sub SetEchoVolume(ByVal vol As Single)
        If vol > 1 Then vol = 1
        If vol < 0 Then vol = 0
        EchoVolume = vol
    End Sub
    Friend Sub SetEchoFeedback(ByVal fbk As Single)
        If fbk > 1 Then fbk = 1
        If fbk < 0 Then fbk = 0
        EchoFeedback = fbk
    End Sub
    Friend Sub SetEchoDelay(ByVal d As Single)
        If d > 1 Then d = 1
        If d < 0 Then d = 0
        ' Squaring the delay gives finer control over short delays.
        d = d * d
        If Math.Abs(d - EchoDelayLeft) > 0.00001 Then
            EchoDelayLeft = d
            ' The right delay is 80% of the left, so the two channels echo at different times.
            EchoDelayRight = d * 0.8F
            ' Offsets are sample distances from the read index to the write slot. For 0.3: 0.09 *
            ' 65536 rounds to 5898, plus 1 gives 5899 on the left, and 4720 on the right.
            EchoDelayOffsetLeft = CInt(DelayLineLength * EchoDelayLeft) + 1
            EchoDelayOffsetRight = CInt(DelayLineLength * EchoDelayRight) + 1
            ' A delay of 1 would give 65537, which wraps onto the read slot, so the offset is
            ' capped at 65535.
            If EchoDelayOffsetLeft >= DelayLineLength Then EchoDelayOffsetLeft = DelayLineMask
            If EchoDelayOffsetRight >= DelayLineLength Then EchoDelayOffsetRight = DelayLineMask
        End If
    End Sub

    Friend Sub New()
        FilterEnabled = False
        FilterType = Effects.FilterTypes.Bandpass
        SetFilterFrequency(0.5F)
        SetFilterResonance(0.5F)
        SetFilterDrive(0.5F)
        EchoEnabled = False
        SetEchoVolume(1)
        SetEchoDelay(0.3F)
        SetEchoFeedback(0.5F)
    End Sub

    Friend Sub Synthesize(ByRef Buffer() As Single, ByVal stereo As Boolean)
        ' With both effects off, the buffer is untouched and no filter or delay state advances.
        If (Not FilterEnabled) And (Not EchoEnabled) Then Exit Sub

        ' Feedback rises with both resonance and frequency. At the defaults, 0.999 * (0.87 + 0.87
        ' / 0.774) is about 1.99.
        Dim f As Single = 0.999F * (FilterResonance + FilterResonance / (1 - FilterFrequency))
        ' Input is scaled down as resonance rises, to offset the filter's resonant gain. The
        ' defaults give 1.1 / (1 + 2 * 0.757), about 0.44.
        Dim sat As Single = FilterDrive / (1.0F + 2 * FilterResonance * FilterResonance)

        ' Write positions advance in step with index, so the distance from read to write stays
        ' fixed for the whole buffer.
        Dim echoOffsetLeft As Integer = (index + EchoDelayOffsetLeft) And DelayLineMask
        Dim echoOffsetRight As Integer = (index + EchoDelayOffsetRight) And DelayLineMask

        Dim inLeft As Single
        Dim inRight As Single
        Dim i As Integer
        Dim tmp As Single

        If stereo Then

            ' Filter (stereo)
            If FilterEnabled Then

                ' Samples are taken as pairs (i, i+1), so the buffer length is expected to be
                ' even.
                For i = 0 To Buffer.Length - 1 Step 2

                    inLeft = Buffer(i) * sat
                    inRight = Buffer(i + 1) * sat

                    ' Two chained one-pole stages; the first is fed back by the difference between
                    ' the stages, which creates the resonance.
                    outLeft1 = outLeft1 + FilterFrequency * (inLeft - outLeft1 + f * (outLeft1 - outLeft2))
                    outLeft2 = outLeft2 + FilterFrequency * (outLeft1 - outLeft2)

                    outRight1 = outRight1 + FilterFrequency * (inRight - outRight1 + f * (outRight1 - outRight2))
                    outRight2 = outRight2 + FilterFrequency * (outRight1 - outRight2)

                    ' Highpass and notch subtract from the drive-scaled input. Any value outside
                    ' the four cases outputs that scaled input unchanged.
                    Select Case FilterType
                        Case FilterTypes.Lowpass
                            inLeft = outLeft2
                            inRight = outRight2
                        Case FilterTypes.Highpass
                            inLeft = inLeft - outLeft2
                            inRight = inRight - outRight2
                        Case FilterTypes.Bandpass
                            inLeft = outLeft1 - outLeft2
                            inRight = outRight1 - outRight2
                        Case FilterTypes.Notch
                            inLeft = inLeft - (outLeft1 - outLeft2)
                            inRight = inRight - (outRight1 - outRight2)
                    End Select

                    Buffer(i) = inLeft
                    Buffer(i + 1) = inRight

                Next i

            End If

            ' Echo (stereo)
            If EchoEnabled Then

                For i = 0 To Buffer.Length - 1 Step 2

                    inLeft = Buffer(i)
                    inRight = Buffer(i + 1)

                    ' Each write holds the input plus the delayed sample times feedback, so every
                    ' repeat decays by EchoFeedback. Reading at index returns what was written one
                    ' offset earlier.
                    leftDelayLine(echoOffsetLeft) = inLeft + leftDelayLine(index) * EchoFeedback
                    rightDelayLine(echoOffsetRight) = inRight + rightDelayLine(index) * EchoFeedback
                    ' The dry sample is mixed with the delayed sample at EchoVolume.
                    inLeft = inLeft + leftDelayLine(index) * EchoVolume
                    inRight = inRight + rightDelayLine(index) * EchoVolume

                    ' Only index persists between calls; the write positions are recomputed from
                    ' it on the next call.
                    index = (index + 1) And DelayLineMask
                    echoOffsetLeft = (echoOffsetLeft + 1) And DelayLineMask
                    echoOffsetRight = (echoOffsetRight + 1) And DelayLineMask

                    Buffer(i) = inLeft
                    Buffer(i + 1) = inRight

                Next i

            End If

        Else

            ' Filter (mono)
            If FilterEnabled Then

                ' The update is the same as in stereo, but only the left stage outputs are used.
                For i = 0 To Buffer.Length - 1

                    inLeft = Buffer(i) * sat

                    outLeft1 = outLeft1 + FilterFrequency * (inLeft - outLeft1 + f * (outLeft1 - outLeft2))
                    outLeft2 = outLeft2 + FilterFrequency * (outLeft1 - outLeft2)

                    Select Case FilterType
                        Case FilterTypes.Lowpass
                            inLeft = outLeft2
                        Case FilterTypes.Highpass
                            inLeft = inLeft - outLeft2
                        Case FilterTypes.Bandpass
                            inLeft = outLeft1 - outLeft2
                        Case FilterTypes.Notch
                            inLeft = inLeft - (outLeft1 - outLeft2)
                    End Select

                    Buffer(i) = inLeft

                Next i

            End If

            ' Echo (mono)
            If EchoEnabled Then

                ' Mono echo uses only the left delay line and left delay offset.
                For i = 0 To Buffer.Length - 1

                    tmp = Buffer(i)

                    leftDelayLine(echoOffsetLeft) = tmp + leftDelayLine(index) * EchoFeedback
                    tmp = tmp + leftDelayLine(index) * EchoVolume

                    index = (index + 1) And DelayLineMask
                    echoOffsetLeft = (echoOffsetLeft + 1) And DelayLineMask

                    Buffer(i) = tmp

                Next i

            End If

        End If

    End Sub

End Class
