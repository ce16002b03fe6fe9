''' <summary>
''' A registered enum; the export writes it out with Small=0 and Large=1.
''' </summary>
<WebDataType>
Public Enum ShopKind
    Small
    Large
End Enum
