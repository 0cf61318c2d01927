''' <summary>
''' Pairs a string value with text that describes it, as a value type.
''' </summary>
Public Structure DefValue
    Dim Value As String
    Dim Description As String
End Structure
