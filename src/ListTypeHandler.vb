''' <summary>
''' Arrays and generic collections (IEnumerable(Of T)), never String. In TypeScript they are arrays
''' of their element type.
''' </summary>
Public Class ListTypeHandler

    Public Shared Function CanHandle(tType As Type) As Boolean
        Return GetElementType(tType) IsNot Nothing
    End Function

    ''' <summary>
    ''' The element goes through TypeSystem one level deeper, so a registered element type is named.
    ''' </summary>
    Public Shared Function GetTypeScriptDefinition(tType As Type, depth As Integer) As String
        Dim tElementDef = TypeSystem.GetTypeScriptDefinition(GetElementType(tType), False, depth + 1)
        ' "number|null" needs parentheses to stay one element type.
        If tElementDef.Contains("|") Then tElementDef = "(" & tElementDef & ")"

        Return tElementDef & "[]"
    End Function

    ''' <summary>
    ''' A GET carries its values in the query string: there the list is joined with the separator
    ''' of its ListSeperator attribute. Otherwise it goes as a complex value does.
    ''' </summary>
    Public Shared Function GetRequestPreProcessing(apiParam As ApiMethodParameter, method As WebFunction.RequestTypes) As String
        Dim tSeperator As WebFunction.ListSeperator = Attribute.GetCustomAttribute(apiParam.ParamInfo, GetType(WebFunction.ListSeperator))
        If method = WebFunction.RequestTypes.GET AndAlso tSeperator IsNot Nothing Then Return apiParam.ParamInfo.Name & ".join('" & tSeperator.getSeperator() & "')"

        Return ComplexTypeHandler.GetRequestPreProcessing(apiParam, method)
    End Function

    ''' <summary>
    ''' Nothing for String and for types that are not arrays or generic collections.
    ''' </summary>
    Private Shared Function GetElementType(tType As Type) As Type
        If tType.IsArray Then Return tType.GetElementType()
        If tType Is GetType(String) Then Return Nothing

        Dim tEnumerable = tType.GetInterfaces().Concat({tType}).FirstOrDefault(Function(t) t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )))
        Return tEnumerable?.GetGenericArguments()(0)
    End Function

End Class
