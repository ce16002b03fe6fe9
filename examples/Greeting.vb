''' <summary>
''' A registered data type: the text and mood that Greet returns.
''' </summary>
<WebDataType>
Public Class Greeting
    Public Property Text As String
    Public Property Mood As Mood
End Class
