''' <summary>
''' A registered enum; Program parses its member names from a query, ignoring case.
''' </summary>
<WebDataType>
Public Enum Mood
    Happy
    Grumpy
End Enum
