''' <summary>
''' Contract for a record that holds a string value at an integer index.
''' </summary>
Public Interface IRecord
    Property Value() As String
    Property Index() As Integer

End Interface
