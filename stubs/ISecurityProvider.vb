' Stand-in for the maker's library Secure.Interface: the library only tests parameters for this type.
Namespace Secure.Interface
    Public Interface ISecurityProvider
    End Interface
End Namespace
