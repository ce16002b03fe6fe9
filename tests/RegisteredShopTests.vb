<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the tests that need the registry: it is process-wide, so each test cleans it and
''' registers this assembly's web functions and data types anew, as a host does at its start.
''' </summary>
Public MustInherit Class RegisteredShopTests
    Protected Sub New()
        WebApiRegistry.Clean()
        WebApiRegistry.RegisterAssembly(GetType(ShopFunctions).Assembly)
    End Sub
End Class
