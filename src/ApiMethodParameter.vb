' Describes one parameter of a web function for request binding and TypeScript export. The
' constructor records whether the type is Nullable(Of T), sorts the parameter into exactly one
' ParameterType, and collects the attribute types of any SecurableID on it. Sorting checks the
' server-resolved types first, then what SimpleTypeHandler accepts, then ListTypeHandler, and
' falls back to ComplexType. The first match wins, so a type that both handlers accept counts as
' simple. The Shared helpers need no instance and are used for the same checks elsewhere.
Imports System.Reflection
Imports TORTERIO.XMLStructure
Imports Secure.Interface

Public Class ApiMethodParameter
    Private m_ParamInfo As ParameterInfo
    Public ReadOnly Property ParamInfo As ParameterInfo
        Get
            Return m_ParamInfo
        End Get
    End Property

    ''' <summary>
    ''' ComplexType has no Is property of its own; it is the case where IsDefaultParameter,
    ''' IsSimpleType and IsListType are all False.
    ''' </summary>
    Private m_ParameterType As ParameterType
    Public ReadOnly Property IsDefaultParameter As Boolean
        Get
            Return m_ParameterType = ParameterType.DefaultParameter
        End Get
    End Property
    Public ReadOnly Property IsSimpleType As Boolean
        Get
            Return m_ParameterType = ParameterType.SimpleType
        End Get
    End Property
    Public ReadOnly Property IsListType As Boolean
        Get
            Return m_ParameterType = ParameterType.ListType
        End Get
    End Property

    Private m_IsNullable As Boolean
    Public ReadOnly Property IsNullable As Boolean
        Get
            Return m_IsNullable
        End Get
    End Property

    ''' <summary>
    ''' Stores attribute types, not instances, so two SecurableID attributes of the same type
    ''' collapse into one entry. The set is empty, never Nothing, when the parameter has none.
    ''' </summary>
    Private m_SecurityParameters As HashSet(Of Type)
    Public ReadOnly Property SecurityParameters As HashSet(Of Type)
        Get
            Return m_SecurityParameters
        End Get
    End Property

    Public Enum ParameterType
        DefaultParameter = 0
        SimpleType = 1
        ListType = 2
        ComplexType = 3
    End Enum

    Public Sub New(ByVal paramInfo As ParameterInfo)
        m_ParamInfo = paramInfo
        
        ' Nullability is computed apart from the category, so an Integer? parameter can be both
        ' nullable and simple.
        m_IsNullable = IsParamNullable(paramInfo)

        ' Default parameters are checked first, so a server-resolved type is never treated as
        ' simple, list or complex, even if a handler could take it.
        If IsParameterDefault(paramInfo) Then
            m_ParameterType = ParameterType.DefaultParameter
        ElseIf SimpleTypeHandler.CanHandle(paramInfo.ParameterType) Then
            m_ParameterType = ParameterType.SimpleType
        ElseIf ListTypeHandler.CanHandle(paramInfo.ParameterType) Then
            m_ParameterType = ParameterType.ListType
        Else
            m_ParameterType = ParameterType.ComplexType
        End If

        m_SecurityParameters = New HashSet(Of Type)()
        ' Also matches attributes derived from SecurableID; each one found adds its own concrete
        ' type to the set.
        Dim tAttr = paramInfo.GetCustomAttributes(GetType(SecurableID), True)
        If tAttr IsNot Nothing AndAlso tAttr.Length > 0 Then
            For Each attr As System.Attribute In tAttr
                m_SecurityParameters.Add(attr.GetType())
            Next
        End If
    End Sub

    ''' <summary>
    ''' Non-transmitted parameters for POSTs and GETs.
    ''' </summary>
    Public Shared Function IsParameterDefault(ByVal paramInfo As ParameterInfo) As Boolean
        'POST/GET ignored parameters (they are resolved server side, not provided by the client)
        If paramInfo.ParameterType Is GetType(TORTERIODataSource) Then Return True
        If paramInfo.ParameterType Is GetType(TORTERIOWebRequest) Then Return True
        ' Matches the interface itself and any type that implements it, so implementations of
        ' IUser are resolved on the server too.
        If IsTypeInterface(Of IUser)(paramInfo.ParameterType) Then Return True
        If IsTypeInterface(Of ISecurityProvider)(paramInfo.ParameterType) Then Return True
        If IsTypeInterface(Of IDoxInfrastructureContainer)(paramInfo.ParameterType) Then Return True

        Return False
    End Function

    Public Shared Function IsParameterComplex(ByVal paramInfo As ParameterInfo) As Boolean
        ' This uses the registry, not the category the constructor stored, so the two can disagree
        ' for the same parameter.
        Return WebApiRegistry.WebDataTypes.Contains(paramInfo.ParameterType)
    End Function

    Public Shared Function IsTypeInterface(Of T)(ByVal checkType As Type) As Boolean
        ' GetInterface searches by simple name, and the result is compared with T by reference.
        ' For a class implementing IUser, GetInterface returns the IUser type and the check is
        ' True. For IUser itself, the first operand is already True.
        Return checkType Is GetType(T) OrElse checkType.GetInterface(GetType(T).Name) Is GetType(T)
    End Function

    Public Shared Function IsParamNullable(ByVal paramInfo As ParameterInfo) As Boolean
        ' GetUnderlyingType returns Nothing for non-Nullable types, so reference types such as
        ' String count as not nullable here.
        Return System.Nullable.GetUnderlyingType(paramInfo.ParameterType) IsNot Nothing
    End Function
End Class
