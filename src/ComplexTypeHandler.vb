Imports System.Reflection

''' <summary>
''' Everything that is neither simple nor a list: an object of its public instance properties.
''' </summary>
Public Class ComplexTypeHandler

    ''' <summary>
    ''' Gives "{name:type,name:type}" without spaces, the shape that TSExport formats. Each member
    ''' goes through TypeSystem one level deeper, so registered types are referenced by name.
    ''' </summary>
    Public Shared Function GetTypeScriptDefinition(tType As Type, depth As Integer) As String
        Dim tMembers = From p In tType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                       Where p.GetIndexParameters().Length = 0
                       Select p.Name & ":" & TypeSystem.GetTypeScriptDefinition(p.PropertyType, False, depth + 1)

        Return "{" & String.Join(",", tMembers) & "}"
    End Function

    ''' <summary>
    ''' A GET carries its values in the query string, so there the object is sent as JSON.
    ''' </summary>
    Public Shared Function GetRequestPreProcessing(apiParam As ApiMethodParameter, method As WebFunction.RequestTypes) As String
        If method = WebFunction.RequestTypes.GET Then Return "JSON.stringify(" & apiParam.ParamInfo.Name & ")"

        Return apiParam.ParamInfo.Name
    End Function

End Class
