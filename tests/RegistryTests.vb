''' <summary>
''' Checks what RegisterAssembly builds from ShopFunctions. It covers the areas and data types, the
''' lookup by area, web name and verb, how each parameter is classified, and the per-type parameter
''' counts.
''' </summary>
Public Class RegistryTests
    Inherits RegisteredShopTests

    <Fact>
    Public Sub RegisterAssembly_FindsFunctionByAreaNameAndVerb()
        ' The area is declared as "Shop" but is listed once, in lower case, for all of its
        ' functions.
        Assert.Equal({"shop"}, WebApiRegistry.Bereiche)
        ' Sorted by name so the check does not rest on registration order; only the two
        ' WebDataType types appear.
        Assert.Equal({GetType(ShopKind), GetType(ShopNode)}, WebApiRegistry.WebDataTypes.OrderBy(Function(t) t.Name))

        ' The area matches regardless of case, and the web name "Total" stands for the method
        ' GroupTotal.
        Dim total = WebApiRegistry.GetWebFunction("SHOP", "total", WebFunction.RequestTypes.GET)
        Assert.Equal("GroupTotal", total.Method.Name)
        Assert.Equal("OwnGroupOnly", total.SecurityFunction.Name)
        ' CanSave has no securityFuncType, so it is found on the declaring class ShopFunctions.
        Assert.Equal("CanSave", WebApiRegistry.GetWebFunction("shop", "save", WebFunction.RequestTypes.POST).SecurityFunction.Name)
        ' Add is PUBLIC and names no security function.
        Assert.Null(WebApiRegistry.GetWebFunction("shop", "add", WebFunction.RequestTypes.GET).SecurityFunction)

        ' Total is registered under GET only, the default verb.
        Assert.Null(WebApiRegistry.GetWebFunction("shop", "total", WebFunction.RequestTypes.POST))
        ' GroupTotal is not a web name, since functionName replaces it; an unknown area also gives
        ' Nothing rather than throwing.
        Assert.Null(WebApiRegistry.GetWebFunction("shop", "GroupTotal", WebFunction.RequestTypes.GET))
        Assert.Null(WebApiRegistry.GetWebFunction("other", "add", WebFunction.RequestTypes.GET))
    End Sub

    <Fact>
    Public Sub RegisterWebFunctions_SameNameAndVerbInOneArea_Throws()
        ' The constructor already registered ShopFunctions, so a second pass finds each area, name
        ' and verb taken; Add under both GET and POST is not a clash by itself.
        Assert.Throws(Of ArgumentException)(Sub() WebApiRegistry.RegisterWebFunctions(GetType(ShopFunctions)))
    End Sub

    <Fact>
    Public Sub ApiMethodParameter_ClassifiesEachParameter()
        ' Find's parameters, in order: the server fills the IUser, the array and the List(Of
        ' String) are lists, ShopKind? is a nullable simple type because enums count as simple,
        ' and ShopNode falls under none of these, so it is complex.
        Dim find = WebApiRegistry.GetWebFunction("shop", "find", WebFunction.RequestTypes.GET).MethodParameters
        Assert.True(find(0).IsDefaultParameter)
        Assert.True(find(1).IsListType)
        Assert.True(find(2).IsListType)
        Assert.True(find(3).IsSimpleType AndAlso find(3).IsNullable)
        Assert.False(find(4).IsDefaultParameter OrElse find(4).IsSimpleType OrElse find(4).IsListType)
        Assert.True(ApiMethodParameter.IsParameterComplex(find(4).ParamInfo))
        Assert.False(ApiMethodParameter.IsParameterComplex(find(3).ParamInfo))

        ' Upload's StreamContent is not a default parameter, and its String name is simple.
        Dim upload = WebApiRegistry.GetWebFunction("shop", "upload", WebFunction.RequestTypes.POST).MethodParameters
        Assert.True(upload(1).IsSimpleType)
        Assert.False(upload(0).IsDefaultParameter)

        Dim total = WebApiRegistry.GetWebFunction("shop", "total", WebFunction.RequestTypes.GET).MethodParameters
        ' The group parameter carries SecurableRkvID, so that attribute type is listed; factor has
        ' no such attribute.
        Assert.Equal({GetType(SecurableRkvID)}, total(1).SecurityParameters)
        Assert.Empty(total(2).SecurityParameters)
        ' RKVViewWebUser implements IUser, and String does not.
        Assert.True(ApiMethodParameter.IsTypeInterface(Of IUser)(GetType(RKVViewWebUser)))
        Assert.False(ApiMethodParameter.IsTypeInterface(Of IUser)(GetType(String)))
    End Sub

    <Fact>
    Public Sub GetAllRegisteredParamTypes_CountsEachDeclaredType()
        ' Only web-function parameters are counted, not return types. IUser in Find, GroupTotal
        ' and Save gives 3, because CanSave is no web function. Integer in Add, twice in
        ' GroupTotal and in Report gives 4. Save's Boolean result is absent.
        Dim counts As Dictionary(Of Type, Integer) = TypeSystem.GetAllRegisteredParamTypes()

        Assert.Equal(3, counts(GetType(IUser)))
        Assert.Equal(4, counts(GetType(Integer)))
        Assert.Equal(1, counts(GetType(Integer?)))
        Assert.Equal(2, counts(GetType(List(Of String))))
        Assert.False(counts.ContainsKey(GetType(Boolean)))
    End Sub

End Class
