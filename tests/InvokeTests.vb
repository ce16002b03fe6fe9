''' <summary>
''' Calls registered methods directly: InvokeSecureFunction runs only the security function, with
''' the user, a security provider and the query values, while Invoke calls the method itself with
''' positional arguments.
''' </summary>
Public Class InvokeTests
    Inherits RegisteredShopTests

    <Fact>
    Public Sub InvokeSecureFunction_GuardsTheCall()
        Dim total = WebApiRegistry.GetWebFunction("shop", "total", WebFunction.RequestTypes.GET)
        Dim user As New RKVViewWebUser() With {.Group = 3}

        ' OwnGroupOnly compares CInt("3") with Group 3, which gives true; "4" gives false.
        Assert.True(total.InvokeSecureFunction({user, Nothing, New Dictionary(Of String, Object) From {{"group", "3"}}}))
        Assert.False(total.InvokeSecureFunction({user, Nothing, New Dictionary(Of String, Object) From {{"group", "4"}}}))
        ' GroupTotal(user, 3, 4) gives 3 * 4 = 12.
        Assert.Equal(12, total.Invoke({user, 3, 4}))
        ' ToString keeps the casing of the declared area and web name, "Shop" and "Total".
        Assert.Equal("TORTERIO.BLL.WebApiBase.ApiMethod /Shop/Total", total.ToString())
    End Sub

    <Fact>
    Public Sub InvokeSecureFunction_WithoutSecurityFunction_Allows()
        Dim add = WebApiRegistry.GetWebFunction("shop", "add", WebFunction.RequestTypes.GET)

        ' Add has no security function, so even a Nothing user passes.
        Assert.True(add.InvokeSecureFunction({Nothing, Nothing, New Dictionary(Of String, Object)}))
        Assert.Equal(5, add.Invoke({2, 3}))
        Assert.Equal("TORTERIO.BLL.WebApiBase.ApiMethod /Shop/Add", add.ToString())
    End Sub

End Class
