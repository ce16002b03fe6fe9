''' <summary>
''' The web functions of the example's one area, "demo".
''' </summary>
Public Class ExampleFunctions

    <WebFunction("demo", securityType:=WebFunction.WebSecurityType.PUBLIC)>
    Public Shared Function Add(a As Integer, b As Integer) As Integer
        Return a + b
    End Function

    <WebFunction("demo", securityFuncName:="OwnGroupOnly")>
    Public Shared Function Greet(user As IUser, group As Integer, Optional mood As Mood = Mood.Happy) As Greeting
        Return New Greeting With {.Text = "Hello " & user.Name & ", group " & group, .Mood = mood}
    End Function

    ''' <summary>
    ''' Has the signature of WebFunction.SecurityFunction: a user only reaches the own group.
    ''' </summary>
    Public Shared Function OwnGroupOnly(user As IUser, security As ISecurityProvider, functionParameters As Dictionary(Of String, Object)) As Boolean
        Return CInt(functionParameters("group")) = user.Group
    End Function

    <WebFunction("demo", securityType:=WebFunction.WebSecurityType.PUBLIC, exportType:=WebFunction.JSExportType.URL)>
    Public Shared Function Squares(count As Integer) As TORTERIOWebResponse
        Dim lines = Enumerable.Range(1, count).Select(Function(n) n & ";" & n * n)
        Return New TORTERIOWebResponse("text/csv", "n;square" & vbLf & String.Join(vbLf, lines))
    End Function

End Class
