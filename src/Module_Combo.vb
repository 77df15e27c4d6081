Module Module_Combo

    ' Selects the item whose text is s; a text that no item has leaves the selection as it is.
    Friend Sub Combo_SetIndex_FromString(cmb As ComboBox, s As String)
        Dim i = cmb.Items.IndexOf(s)
        If i >= 0 Then cmb.SelectedIndex = i
    End Sub

End Module
