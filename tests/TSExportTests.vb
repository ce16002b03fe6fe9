''' <summary>
''' Checks the generated TypeScript client text for the shop functions, and the TypeScript names
''' that TypeSystem gives to single types.
''' </summary>
Public Class TSExportTests
    Inherits RegisteredShopTests

    <Fact>
    Public Sub GenerateWebApiTS_WritesFunctionsUrlsInterfacesAndEnums()
        ' Carriage returns are dropped so the vbLf-joined fragments match either line ending.
        Dim ts = TSExport.GenerateWebApiTS().Replace(vbCr, "")

        ' Each fragment only has to occur somewhere, in any order. The IUser parameter is left out
        ' of Find's signature. A GET joins a ListSeperator list and JSON-encodes other lists and
        ' objects, while a POST passes them unchanged. An optional Integer becomes number|null, a
        ' StreamContent parameter switches Upload to FormData, and a TORTERIOWebResponse result is
        ' shown as any.
        Dim expected = {
            "shop: {" & vbLf & vbTab & vbTab & "/**" & vbLf & vbTab & vbTab & " */" & vbLf & vbTab & vbTab & "Add: (obj:any,a:number,b:number|null): Promise<number> => {",
            "return torterioDoRequest_async(obj, 'shop', 'Add', 'GET', {a:a,b:b}, false) as Promise<number>",
            "Add_POST: (obj:any,values:number[]): Promise<number> => {" & vbLf & vbTab & vbTab & vbTab & "return torterioDoRequest_async(obj, 'shop', 'Add', 'POST', {values:values}, false) as Promise<number>",
            " * - Login notwendig" & vbLf & vbTab & vbTab & " */" & vbLf & vbTab & vbTab & "Find: (obj:any,ids:number[],tags:string[],kind:ShopKind|null,parent:ShopNode): Promise<ShopNode> => {",
            "'GET', {ids:ids.join(','),tags:JSON.stringify(tags),kind:kind,parent:JSON.stringify(parent)}, false) as Promise<ShopNode>",
            " * - Security Funktion: TORTERIO.BLL.WebApiBase.Tests.ShopFunctions.CanSave",
            "'Save', 'POST', {node:node,tags:tags}, false) as Promise<boolean>",
            " * - Security Funktion: TORTERIO.BLL.WebApiBase.Tests.ShopSecurity.OwnGroupOnly",
            "Total: (obj:any,group:number,factor:number|null): Promise<number> => {",
            "if (file != null && file != undefined) {tFormData.append('file',file);}",
            "if (name != null && name != undefined) {tFormData.append('name',name + """");}",
            "'Upload', 'POST', tFormData, false) as Promise<string>",
            " * - Parameter: year: number" & vbLf & vbTab & vbTab & " * - Return Type: any" & vbLf & vbTab & vbTab & " */" & vbLf & vbTab & vbTab & "Url_Report: (() => {" & vbLf & vbTab & vbTab & vbTab & "return torterioGetURL('shop','Report');",
            " * - Return Type: string" & vbLf & vbTab & vbTab & " */" & vbLf & vbTab & vbTab & "Url_Upload: (() => {",
            "enum ShopKind {" & vbLf & vbTab & "Small=0," & vbLf & vbTab & "Large=1" & vbLf & "}",
            "interface ShopNode {" & vbLf & vbTab & "Name:string," & vbLf & vbTab & "Children:ShopNode[]," & vbLf & vbTab & "Parent:ShopNode," & vbLf & vbTab & "Kind:ShopKind|null" & vbLf & "}"}
        For Each part In expected
            Assert.Contains(part, ts)
        Next
        ' Add's default export writes no URL helper, and the URL-only Report gets no function.
        Assert.DoesNotContain("Url_Add", ts)
        Assert.DoesNotContain("Report: (obj", ts)
    End Sub

    <Fact>
    Public Sub GetTypeScriptDefinition_UnregisteredTypesAndNullableElements()
        ' DayOfWeek is not registered, so it is written as its number; a Guid becomes a string.
        Assert.Equal("number", TypeSystem.GetTypeScriptDefinition(GetType(DayOfWeek), False))
        Assert.Equal("string", TypeSystem.GetTypeScriptDefinition(GetType(Guid), False))
        ' A Nullable type adds |null, and inside a list that union is wrapped in parentheses.
        Assert.Equal("Date|null", TypeSystem.GetTypeScriptDefinition(GetType(Date?), False))
        Assert.Equal("(number|null)[]", TypeSystem.GetTypeScriptDefinition(GetType(List(Of Integer?)), False))
        ' The unregistered KeyValuePair is spelled out as an object, while its registered ShopNode
        ' member is named.
        Assert.Equal("{Key:string,Value:ShopNode}", TypeSystem.GetTypeScriptDefinition(GetType(KeyValuePair(Of String, ShopNode)), False))
        ' This ApiMethod over DataTable.Copy is built outside the registry; its DataTable result
        ' becomes an array of string-keyed records.
        Assert.Equal("{[key:string]:any}[]", TypeSystem.GetTypeScriptReturnType(New ApiMethod(GetType(Data.DataTable).GetMethod("Copy"), New WebFunction("shop"), Nothing)))
    End Sub

End Class
