''' <summary>
''' A registered data type that refers to itself.
''' </summary>
<WebDataType>
Public Class ShopNode
    Public Property Name As String
    Public Property Children As List(Of ShopNode)
    Public Property Parent As ShopNode
    Public Property Kind As ShopKind?
End Class
