Public Class ShopSecurity
    ''' <summary>
    ''' A security function as WebFunction.SecurityFunction has it: only the user's own group.
    ''' </summary>
    Public Shared Function OwnGroupOnly(user As IUser, security As ISecurityProvider, functionParameters As Dictionary(Of String, Object)) As Boolean
        Return CInt(functionParameters("group")) = user.Group
    End Function
End Class
