' Declares the data source, web user, security provider and infrastructure container an
' implementer supplies.
Imports TORTERIO.XMLStructure
Imports Secure.Interface

Public Interface IDefaultParameterProvider
    Function GetDataSource() As TORTERIODataSource
    Function GetUser() As RKVViewWebUser
    Function GetSecurity() As ISecurityProvider
    Function GetDoxInfrastructureContainer() As IDoxInfrastructureContainer
End Interface
