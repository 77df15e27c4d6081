''' <summary>
''' Draws simple indicators into the bitmap of a PictureBox, creating that bitmap on first use at
''' the control's client size. DisplayPictureBoxMarker moves a cross marker to a point given in 0 to
''' 1 coordinates and remembers its position in X0 and Y0 so the old one can be erased.
''' FillPictureBoxVertical paints a vertical level bar in two colours.
''' </summary>
Module Module_FillBars

    Dim X0 As Single
    Dim Y0 As Single


    Friend Sub InitPictureboxImage(pbox As PictureBox)
        With pbox
            ' A zero height or width would make the Bitmap constructor throw.
            If .ClientSize.Height < 1 OrElse .ClientSize.Width < 1 Then Exit Sub
            .Image = New Bitmap(.ClientSize.Width, .ClientSize.Height)
        End With
    End Sub

    Friend Sub DisplayPictureBoxMarker(pbox As PictureBox, x As Double, y As Double)

        ' The first check creates the bitmap if needed; the second leaves quietly when the control
        ' had no usable size.
        If pbox.Image Is Nothing Then InitPictureboxImage(pbox)
        If pbox.Image Is Nothing Then Exit Sub

        Dim g As Graphics = Graphics.FromImage(pbox.Image)
        ' x and y run from 0 to 1 with y inverted, so y = 1 puts the marker at the top; the 17
        ' pixels taken off keep the 16-pixel cross inside the box.
        Dim xp = CSng(x * (pbox.ClientSize.Width - 16 - 1))
        Dim yp = CSng((1 - y) * (pbox.ClientSize.Height - 16 - 1))
        Dim z = 8
        Dim p As New Pen(Color.Black, 2)

        ' Paints over the previous marker's area, slightly larger than the cross, before drawing
        ' the new one.
        g.FillRectangle(Brushes.AliceBlue, X0, Y0, 18, 18)
        pbox.Invalidate(New Rectangle(CInt(X0), CInt(Y0), 18, 18))

        X0 = xp : Y0 = yp
        g.DrawLine(p, xp + 0, yp + z, xp + 16, yp + z)
        g.DrawLine(p, xp + z, yp + 0, xp + z, yp + 16)
        pbox.Invalidate(New Rectangle(CInt(xp), CInt(yp), 16, 16))
        g.Dispose() : p.Dispose()

    End Sub


    Friend Sub FillPictureBoxVertical(pbox As PictureBox, value As Double, c1 As Color, c2 As Color)
        If pbox.Image Is Nothing Then InitPictureboxImage(pbox)
        If pbox.Image Is Nothing Then Exit Sub

        If value < 0 Then value = 0
        If value > 1 Then value = 1

        ' Example: value 0.25 with height 100 gives y = 75, so c1 fills the top 75 pixels and c2
        ' the bottom 25.
        Dim y As Integer = CInt((1 - value) * pbox.ClientSize.Height)
        Using g = Graphics.FromImage(pbox.Image), b1 As New SolidBrush(c1), b2 As New SolidBrush(c2)
            g.FillRectangle(b1, 0, 0, pbox.ClientSize.Width, y)
            g.FillRectangle(b2, 0, y, pbox.ClientSize.Width, pbox.ClientSize.Height - y)
        End Using

        pbox.Refresh()
    End Sub

End Module
