Imports Newtonsoft.Json

''' <summary>
''' Types that TypeScript has its own name for: text, numbers, booleans and dates. Nullable(Of T)
''' and enums count as simple, since enums travel as their underlying integer.
''' </summary>
Public Class SimpleTypeHandler

    Public Shared Function CanHandle(tType As Type) As Boolean
        Return GetTypeScriptDefinition(If(System.Nullable.GetUnderlyingType(tType), tType)) IsNot Nothing
    End Function

    ''' <summary>
    ''' Nothing for a type that is not simple. An enum gives "number", as its underlying integer.
    ''' </summary>
    Public Shared Function GetTypeScriptDefinition(tType As Type) As String
        If tType Is GetType(Guid) Then Return "string"

        Select Case Type.GetTypeCode(tType)
            Case TypeCode.String, TypeCode.Char
                Return "string"
            Case TypeCode.Boolean
                Return "boolean"
            Case TypeCode.DateTime
                Return "Date"
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                Return "number"
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' A simple value is sent as it is, in a GET as in a POST.
    ''' </summary>
    Public Shared Function GetRequestPreProcessing(apiParam As ApiMethodParameter, method As WebFunction.RequestTypes) As String
        Return apiParam.ParamInfo.Name
    End Function

    ''' <summary>
    ''' The value's JSON text; an enum member gives its number.
    ''' </summary>
    Public Shared Function Serialize(value As Object) As String
        Return JsonConvert.SerializeObject(value)
    End Function

End Class
