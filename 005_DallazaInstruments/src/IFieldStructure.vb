''' <summary>
''' Contract for a field structure that exposes a readable and writable integer size.
''' </summary>
Public Interface IFieldStructure
    Property FieldSize() As Integer


End Interface
