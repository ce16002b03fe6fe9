' Stand-in for the maker's library TORTERIO.XMLStructure: the library only tests parameters for this type.
Namespace TORTERIO.XMLStructure
    Public Class TORTERIODataSource
    End Class
End Namespace
