' Stand-in for the maker's library Secure.Interface: only the members that RKVViewWebUser implements.
Namespace Secure.Interface
    Public Interface IUser
        Property Benutzerhandbuch As String
        Property Commands As String
        Property DSTNRZK As String
        Property EMail As String
        Property [Group] As Integer
        Property ID As Integer
        Property ixFMS As Boolean
        Property LastLogin As String
        Property Name As String
        Property Organisation As String
        Property Page As String
        Property Password As String
        Property PNR As String
        Property RZ As Boolean
        Property Tip As Integer
        Property User As String
        Property MandantId As Integer?
    End Interface
End Namespace
