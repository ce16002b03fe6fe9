''' <summary>
''' Empty attribute whose presence makes WebApiRegistry.RegisterWebType list the type.
''' </summary>
Public Class WebDataType
    Inherits Attribute

End Class
