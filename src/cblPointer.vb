''' <summary>
''' Holds a position, a color and a current flag, set together at construction but writable
''' afterwards.
''' </summary>
Friend Class cblPointer
    Public Sub New(ByVal pt As Single, ByVal c As Color, ByVal IsCurr As Boolean)
        pPos = pt
        pColor = c
        pIsCurr = IsCurr
    End Sub

    Property pPos() As Single
    Property pColor() As Color
    Property pIsCurr() As Boolean
End Class
