''' <summary>
''' Does a web host's part: registers the web functions, hands out the TypeScript client and
''' answers a GET for a URL of the form http://host/area/function?name=value.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: Example ts | Example <url>")
            Return 2
        End If

        WebApiRegistry.RegisterAssembly(GetType(ExampleFunctions).Assembly)

        If args(0) = "ts" Then
            Console.WriteLine(TSExport.GenerateWebApiTS())
        Else
            Dim response = Answer(New Uri(args(0)))
            Console.WriteLine(CInt(response.Status) & " " & response.Status.ToString())
            Console.WriteLine(JsonConvert.SerializeObject(response.RawData))
        End If
        Return 0
    End Function

    Function Answer(url As Uri) As TORTERIOWebResponse
        Dim request As New TORTERIOWebRequest(url, New Specialized.NameValueCollection(), WebFunction.RequestTypes.GET)
        Dim path = url.AbsolutePath.Trim("/"c).Split("/"c)
        If path.Length = 2 Then request.LoadApiMethod(path(0), path(1))
        Dim method = request.ApiMethod
        If method Is Nothing Then Return New TORTERIOWebResponse(HttpStatusCode.NotFound)

        Dim values As New Dictionary(Of String, Object)
        request.AddQueryParamsToDict(values)
        Dim user = LoadUser()

        ' The arguments in the method's order: default parameters are the server's, the others
        ' come from the query text.
        Dim arguments As New List(Of Object)
        For Each param In method.MethodParameters
            Dim info = param.ParamInfo
            If param.IsDefaultParameter Then
                arguments.Add(If(ApiMethodParameter.IsTypeInterface(Of IUser)(info.ParameterType), user, Nothing))
            ElseIf values.ContainsKey(info.Name) Then
                Dim target = If(Nullable.GetUnderlyingType(info.ParameterType), info.ParameterType)
                arguments.Add(If(target.IsEnum, [Enum].Parse(target, values(info.Name), True), Convert.ChangeType(values(info.Name), target)))
            ElseIf info.HasDefaultValue Then
                arguments.Add(info.DefaultValue)
            Else
                Return New TORTERIOWebResponse("missing parameter " & info.Name, HttpStatusCode.BadRequest)
            End If
        Next

        If Not method.InvokeSecureFunction({user, Nothing, values}) Then Return New TORTERIOWebResponse(HttpStatusCode.Forbidden)

        Dim result = method.Invoke(arguments.ToArray())
        Return If(TryCast(result, TORTERIOWebResponse), New TORTERIOWebResponse(result))
    End Function

    ''' <summary>
    ''' The logged-in user, read from the example's own user table as a host reads its database.
    ''' </summary>
    Function LoadUser() As RKVViewWebUser
        Dim users As New Data.DataTable("Users")
        For Each column In "Id,User,Name,PNR,DSTNRZK,Email,Organisation,Benutzerhandbuch,RZ,ixFMS,Tip,LastLogin,Group,Page,Commands,Password,MANDANT_ID,PasswordExpireDate".Split(","c)
            users.Columns.Add(column, GetType(Object))
        Next
        users.Rows.Add(1, "anna", "Anna", "P-1", "", "anna@example.org", "Example", "", False, False, 0, DBNull.Value, 1, "", "", "", DBNull.Value, DBNull.Value)

        Return New RKVViewWebUser(users.Rows(0))
    End Function

End Module
