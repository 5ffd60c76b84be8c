''' <summary>
''' Contract for a print row with an integer index, value and vector number.
''' </summary>
Public Interface IPrintRow

    Property Index() As Integer
    Property Value() As Integer
    Property VectorNumber() As Integer

End Interface
