''' <summary>
''' Plain holder of cookie data, with no validation of its values.
''' </summary>
Public Class TORTERIOWebCookie
    ''' <summary>
    ''' Name der Session Variable
    ''' </summary>
    ''' <returns></returns>
    Public Property [Name] As String
    ''' <summary>
    ''' Wert
    ''' </summary>
    ''' <returns></returns>
    Public Property Value As String

    ''' <summary>
    ''' Domänengültigkeit
    ''' </summary>
    ''' <returns></returns>
    Public Property Domain As String

    ''' <summary>
    ''' Zeitpunkt bis wann der Cookie gültig ist
    ''' </summary>
    ''' <returns></returns>
    Public Property Expires As DateTime?

    ''' <summary>
    ''' host is stored as Domain. Leaving expires out keeps Expires at Nothing.
    ''' </summary>
    Public Sub New([key] As String, value As String, host As String, Optional expires As DateTime? = Nothing)
        Name = [key]
        Me.Value = value
        Domain = host
        Me.Expires = expires
    End Sub

    ''' <summary>
    ''' Returns Value unchanged.
    ''' </summary>
    Public Function GetValue() As String
        Return Value
    End Function

End Class
