''' <summary>
''' The web functions that the tests register, as a host's assembly declares them.
''' </summary>
Public Class ShopFunctions

    ''' <summary>
    ''' Registered for GET, the default verb; a Nothing b adds 0.
    ''' </summary>
    <WebFunction("Shop", securityType:=WebFunction.WebSecurityType.PUBLIC)>
    Public Shared Function Add(a As Integer, b As Integer?) As Integer
        Return a + b.GetValueOrDefault()
    End Function

    ''' <summary>
    ''' Shares the web name Add with the GET function; the TypeScript export calls it Add_POST.
    ''' </summary>
    <WebFunction("Shop", functionName:="Add", requestType:=WebFunction.RequestTypes.POST, securityType:=WebFunction.WebSecurityType.PUBLIC)>
    Public Shared Function AddAll(values As List(Of Integer)) As Integer
        Return values.Sum()
    End Function

    ''' <summary>
    ''' Has no security type or function, so the export marks it as needing a login.
    ''' </summary>
    <WebFunction("Shop")>
    Public Shared Function Find(user As IUser, <WebFunction.ListSeperator(",")> ids As Integer(), tags As List(Of String), kind As ShopKind?, parent As ShopNode) As ShopNode
        Return parent
    End Function

    ''' <summary>
    ''' Its web name is Total, and its security function comes from ShopSecurity, not from this
    ''' class.
    ''' </summary>
    <WebFunction("Shop", functionName:="Total", securityFuncName:="OwnGroupOnly", securityFuncType:=GetType(ShopSecurity))>
    Public Shared Function GroupTotal(user As IUser, <SecurableRkvID> group As Integer, Optional factor As Integer = 2) As Integer
        Return group * factor
    End Function

    ''' <summary>
    ''' CanSave is named without a type, so it is looked up on this class.
    ''' </summary>
    <WebFunction("Shop", requestType:=WebFunction.RequestTypes.POST, securityFuncName:="CanSave")>
    Public Shared Function Save(user As IUser, node As ShopNode, tags As List(Of String)) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Allows every call.
    ''' </summary>
    Public Shared Function CanSave(user As IUser, security As ISecurityProvider, functionParameters As Dictionary(Of String, Object)) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Exported both as a function that sends FormData and as Url_Upload.
    ''' </summary>
    <WebFunction("Shop", requestType:=WebFunction.RequestTypes.POST, exportType:=WebFunction.JSExportType.FUNCANDURL)>
    Public Shared Function Upload(file As Net.Http.StreamContent, name As String) As String
        Return name
    End Function

    ''' <summary>
    ''' URL only: the export writes Url_Report and no Report function.
    ''' </summary>
    <WebFunction("Shop", exportType:=WebFunction.JSExportType.URL)>
    Public Shared Function Report(year As Integer) As TORTERIOWebResponse
        Return New TORTERIOWebResponse("text/csv", "year;" & year)
    End Function

End Class
