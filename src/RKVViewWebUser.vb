' Holds one user's account data read from a database row and exposes it through the IUser
' interface. The row constructor fills every property, while the empty constructor leaves them at
' their defaults for callers to set. IsAnonymous compares the user name with a shared
' anonymous-user constant.
Imports Secure.Interface

Public Class RKVViewWebUser
    Implements IUser

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Every named column must exist in the row, or the indexer throws. A Nothing row leaves the
    ''' object empty. Null numeric and Boolean columns get fallbacks (ID -1; RZ, ixFMS, Tip and
    ''' Group 0, which makes the Booleans False). String columns use ToString, so DBNull becomes an
    ''' empty string.
    ''' </summary>
    Public Sub New(ByVal row As Data.DataRow)
        If row IsNot Nothing Then
            ID = If(IsDBNull(row("Id")), -1, row("Id"))
            User = row("User").ToString()
            Name = row("Name").ToString()
            PNR = row("PNR").ToString()
            DSTNRZK = row("DSTNRZK").ToString()
            EMail = row("Email").ToString()
            Organisation = row("Organisation").ToString()
            Benutzerhandbuch = row("Benutzerhandbuch").ToString()
            RZ = If(IsDBNull(row("RZ")), 0, row("RZ"))
            ixFMS = If(IsDBNull(row("ixFMS")), 0, row("ixFMS"))
            Tip = If(IsDBNull(row("Tip")), 0, row("Tip"))
            ' LastLogin is a String property, so a null column stores the current time converted
            ' to text rather than a date value.
            LastLogin = If(IsDBNull(row("LastLogin")), Now, row("LastLogin"))
            Group = If(IsDBNull(row("Group")), 0, row("Group"))
            Page = row("Page").ToString()
            Commands = row("Commands").ToString()
            Password = row("Password").ToString()
            ' Nothing leaves both nullable properties without a value when the column is null,
            ' unlike the sentinel defaults used above.
            MandantId = If(IsDBNull(row("MANDANT_ID")), Nothing, row("MANDANT_ID"))
            PasswordExpireDate = If(IsDBNull(row("PasswordExpireDate")), Nothing, row("PasswordExpireDate"))
        End If
    End Sub

    Public Function IsAnonymous() As Boolean
        Return Me.User = WebApiConst.UsernameAnonymous
    End Function

    Public Property Benutzerhandbuch As String Implements IUser.Benutzerhandbuch

    Public Property Commands As String Implements IUser.Commands

    Public Property DSTNRZK As String Implements IUser.DSTNRZK

    Public Property EMail As String Implements IUser.EMail

    Public Property [Group] As Integer Implements IUser.Group

    Public Property ID As Integer Implements IUser.ID

    Public Property ixFMS As Boolean Implements IUser.ixFMS

    Public Property LastLogin As String Implements IUser.LastLogin

    Public Property Name As String Implements IUser.Name

    Public Property Organisation As String Implements IUser.Organisation

    Public Property Page As String Implements IUser.Page

    Public Property Password As String Implements IUser.Password

    Public Property PNR As String Implements IUser.PNR

    Public Property RZ As Boolean Implements IUser.RZ

    Public Property Tip As Integer Implements IUser.Tip

    Public Property User As String Implements IUser.User

    Public Property MandantId As Integer? Implements IUser.MandantId

    ''' <summary>
    ''' This property is not part of IUser, so code that holds only the interface cannot read it.
    ''' </summary>
    Public Property PasswordExpireDate As Date?
End Class
