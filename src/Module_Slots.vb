Imports System.IO.MemoryMappedFiles

Module Module_Slots

    ' The table of 1000 Single slots, shared with the programs beside this one through a file.
    Private ReadOnly Table As MemoryMappedViewAccessor = MemoryMappedFile.CreateFromFile(
        Path.Combine(Path.GetTempPath(), "Slots"), FileMode.OpenOrCreate, Nothing, 4000).CreateViewAccessor()

    ' A box names a slot when it holds a whole number from 0 to 999; else -1.
    Friend Function SlotNumber(txt As TextBox) As Integer
        Dim n As Integer
        If Integer.TryParse(txt.Text, n) AndAlso n >= 0 AndAlso n < 1000 Then Return n
        Return -1
    End Function

    ' Reads the box's slot into value; a box that names no slot leaves value as it is.
    Friend Function ReadSlot(txt As TextBox, ByRef value As Single) As Boolean
        Dim n = SlotNumber(txt)
        If n >= 0 Then value = Table.ReadSingle(n * 4)
        Return n >= 0
    End Function

    Friend Sub WriteSlot(txt As TextBox, value As Single)
        Dim n = SlotNumber(txt)
        If n >= 0 Then Table.Write(n * 4, value)
    End Sub

    ' A slot value of 0 to 1000 sets the trackbar from its Minimum to its Maximum.
    Friend Sub SlotToTrackbar(txt As TextBox, tk As TrackBar)
        Dim v As Single
        If Not ReadSlot(txt, v) Then Exit Sub
        tk.Value = CInt(Math.Max(tk.Minimum, Math.Min(tk.Maximum, tk.Minimum + v / 1000 * (tk.Maximum - tk.Minimum))))
    End Sub

End Module
