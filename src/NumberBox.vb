''' <summary>
''' A TextBox whose Text is a number; "," or "." may separate the decimals.
''' </summary>
Friend Class NumberBox
    Inherits TextBox

    Friend Property NumericValue As Double
        Get
            Return Val_Double(Text)
        End Get
        Set(value As Double)
            Text = value.ToString
        End Set
    End Property

    Friend Property NumericValueInteger As Integer
        Get
            Return CInt(NumericValue)
        End Get
        Set(value As Integer)
            Text = value.ToString
        End Set
    End Property

End Class
