''' <summary>
''' Defines an abstract attribute base and nine empty subclasses of it. None adds members or data,
''' so they differ only by type, for example in which subclass decorates a member.
''' </summary>
Public MustInherit Class SecurableID
    Inherits Attribute

End Class

Public Class SecurableRkvID
    Inherits SecurableID

End Class

Public Class SecurableBereichID
    Inherits SecurableID

End Class

Public Class SecurableLiegID
    Inherits SecurableID

End Class

Public Class SecurableAuftragID
    Inherits SecurableID

End Class

Public Class SecurableHID
    Inherits SecurableID

End Class

Public Class SecurableBuchID
    Inherits SecurableID

End Class


Public Class SecurableProjectID
    Inherits SecurableID

End Class

Public Class SecurableTypeUID
    Inherits SecurableID

End Class

Public Class SecurableTicketUID
    Inherits SecurableID

End Class
