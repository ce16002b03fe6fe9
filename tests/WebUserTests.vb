''' <summary>
''' Checks that RKVViewWebUser reads a user-table row by column name, and what it falls back to on
''' DBNull.
''' </summary>
Public Class WebUserTests

    ''' <summary>
    ''' Builds one row of the 18 untyped user-table columns, with the values in column order.
    ''' </summary>
    Private Shared Function UserRow(ParamArray values As Object()) As Data.DataRow
        Dim table As New Data.DataTable()
        For Each column In "Id,User,Name,PNR,DSTNRZK,Email,Organisation,Benutzerhandbuch,RZ,ixFMS,Tip,LastLogin,Group,Page,Commands,Password,MANDANT_ID,PasswordExpireDate".Split(","c)
            table.Columns.Add(column, GetType(Object))
        Next
        Return table.Rows.Add(values)
    End Function

    <Fact>
    Public Sub New_ReadsEveryColumnOfTheRow()
        ' Sets Tip 2, Group 5, MANDANT_ID 9 and a PasswordExpireDate; the user anna is not
        ' anonymous.
        Dim user As New RKVViewWebUser(UserRow(7, "anna", "Anna", "P1", "D1", "a@example.org", "Org", "hb", True, False, 2, "2026-12-01", 5, "start", "cmd", "pw", 9, #2027-01-31#))

        Assert.Equal(7, user.ID)
        Assert.Equal("anna", user.User)
        Assert.Equal("a@example.org", user.EMail)
        Assert.True(user.RZ)
        Assert.False(user.ixFMS)
        Assert.Equal(2, user.Tip)
        Assert.Equal("2026-12-01", user.LastLogin)
        Assert.Equal(5, user.Group)
        Assert.Equal("pw", user.Password)
        Assert.Equal(9, user.MandantId.Value)
        Assert.Equal(#2027-01-31#, user.PasswordExpireDate.Value)
        Assert.False(user.IsAnonymous())
    End Sub

    <Fact>
    Public Sub New_DBNullGivesTheDocumentedDefaults()
        Dim n = DBNull.Value
        ' Every column is DBNull except User, which holds the anonymous user name.
        Dim user As New RKVViewWebUser(UserRow(n, WebApiConst.UsernameAnonymous, n, n, n, n, n, n, n, n, n, n, n, n, n, n, n, n))

        ' DBNull gives ID -1, an empty Name, RZ False and Group 0. It also gives a non-empty
        ' LastLogin and no MandantId or expiry date.
        Assert.Equal(-1, user.ID)
        Assert.Equal("", user.Name)
        Assert.False(user.RZ)
        Assert.Equal(0, user.Group)
        Assert.NotEmpty(user.LastLogin)
        Assert.Null(user.MandantId)
        Assert.False(user.PasswordExpireDate.HasValue)
        Assert.True(user.IsAnonymous())
        ' A row from a table without the user columns throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() New RKVViewWebUser(New Data.DataTable().NewRow()))
    End Sub

End Class
