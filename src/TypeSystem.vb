' Maps .NET types of web-function parameters and return values to TypeScript type strings and to
' client-side request preprocessing code, passing the work to SimpleTypeHandler, ListTypeHandler
' and ComplexTypeHandler. While doing so it stores a definition for each enum or type listed in
' WebApiRegistry.WebDataTypes in the Shared WebDataTypesTSDefinitions, which TSExport later writes
' out and ClearTypeCache empties. WebDataTypesRecursionCache holds the names of registered types
' being expanded, so a type that refers to itself resolves to its name instead of recursing
' without end.
Imports System.Security.Cryptography

Imports TORTERIO.XMLStructure
Imports System.Web
Imports Secure.Interface

Imports Newtonsoft.Json
Imports TORTERIO.BLL.WebApiBase.WebFunction
Imports System.Data

Public Class TypeSystem

    ''' <summary>
    ''' Filled only with registered enums and registered complex types. Unregistered types are
    ''' expanded inline at each use.
    ''' </summary>
    Public Shared WebDataTypesTSDefinitions As New Dictionary(Of Type, WebDataTypeTSDef)()
    ''' <summary>
    ''' Stores type names, not types, so two registered types with the same Name in different
    ''' namespaces share one recursion entry.
    ''' </summary>
    Public Shared WebDataTypesRecursionCache As New List(Of String)

    Public Shared Function GetTypeScriptDefinition(apiParam As ApiMethodParameter) As String
        ' HasDefaultValue lets an optional parameter also accept null in the generated signature.
        Return GetTypeScriptDefinition(apiParam.ParamInfo.ParameterType, apiParam.ParamInfo.HasDefaultValue)
    End Function

    Public Shared Function GetTypeScriptReturnType(apiMethod As ApiMethod) As String
        ' DataTable and DataRow results become loosely typed row objects, and DataSet,
        ' TORTERIOWebResponse and JsonString become any. Everything else goes through the general
        ' mapping.
        If apiMethod.Method.ReturnType = GetType(System.Data.DataTable) Then
            Return "{[key:string]:any}[]"

        ElseIf apiMethod.Method.ReturnType = GetType(System.Data.DataRow) Then
            Return "{[key:string]:any}"

        ElseIf apiMethod.Method.ReturnType = GetType(System.Data.DataSet) OrElse apiMethod.Method.ReturnType = GetType(TORTERIOWebResponse) Then
            '######Theoretisch könnte man hier sogar die Spaltentypen exportieren
            Return "any"
        ElseIf apiMethod.Method.ReturnType = GetType(WebFunction.JsonString) Then
            Return "any"

        End If
        ' Passing False means a return type gets "|null" only when it is Nullable(Of T).
        Return TypeSystem.GetTypeScriptDefinition(apiMethod.Method.ReturnType, False)
    End Function
    Public Shared Function GetTypeScriptDefinition(tType As Type, hasDefaultValue As Boolean, Optional depth As Integer = 0) As String
        Dim tTypeDef As String
        'Nullable prüfen und auspacken
        Dim underlyingType As Type = System.Nullable.GetUnderlyingType(tType)
        ' The default-value rule applies only at depth 0, so it marks the parameter itself but not
        ' types nested in it. For example, an Integer? member at any depth still gets "|null".
        Dim isNullable As Boolean = (underlyingType IsNot Nothing) OrElse (depth = 0 AndAlso hasDefaultValue)
        Dim isRegisteredEnum As Boolean = False
        If underlyingType IsNot Nothing Then tType = underlyingType

        If tType.IsEnum Then
            ' A registered enum is emitted once as a TypeScript enum and referenced by name. An
            ' unregistered enum is replaced by its underlying integer type and then follows the
            ' simple-type path.
            If WebApiRegistry.WebDataTypes.Contains(tType) Then
                If Not WebDataTypesTSDefinitions.ContainsKey(tType) Then WebDataTypesTSDefinitions.Add(tType, New WebDataTypeTSDef With {.IsEnum = True, .ClassName = tType.Name, .TypescriptDefinition = GetEnumInTypescript(tType)})
                isRegisteredEnum = True
            Else
                'Wenn Enum nicht in WebDataTypes registriert, speichere als (u)integer
                tType = tType.GetEnumUnderlyingType()
            End If

        End If

        ' The checks run in this order: registered enum, StreamContent as Blob, Void, Object,
        ' simple, list, already-defined type, type being expanded, and only then full complex
        ' expansion.
        If isRegisteredEnum Then
            tTypeDef = tType.Name
        ElseIf tType Is GetType(System.Net.Http.StreamContent) Then
            tTypeDef = "Blob"
        ElseIf tType Is GetType(Void) Then 'void geht auch :-)
            tTypeDef = "void"
        ElseIf tType Is GetType(Object) Then
            tTypeDef = "any"
        ElseIf SimpleTypeHandler.CanHandle(tType) Then 'Systemeigene TypeScript Typen sind string, number, ...
            tTypeDef = SimpleTypeHandler.GetTypeScriptDefinition(tType)

        ElseIf ListTypeHandler.CanHandle(tType) Then 'typeof [] also typeof Object sein ...
            tTypeDef = ListTypeHandler.GetTypeScriptDefinition(tType, depth)

        ElseIf WebDataTypesTSDefinitions.ContainsKey(tType) Then
            tTypeDef = WebDataTypesTSDefinitions(tType).ClassName

        ElseIf WebDataTypesRecursionCache.Contains(tType.Name) Then
            tTypeDef = tType.Name
        Else

            Dim isRegisteredWebType = WebApiRegistry.WebDataTypes.Contains(tType)

            ' Only registered types are guarded and cached. An unregistered complex type is
            ' expanded again wherever it appears.
            If isRegisteredWebType Then WebDataTypesRecursionCache.Add(tType.Name)

            Try
                tTypeDef = ComplexTypeHandler.GetTypeScriptDefinition(tType, depth)
            Finally
                ' Also after a failed expansion, so a later generation does not take the name as defined.
                If isRegisteredWebType Then WebDataTypesRecursionCache.Remove(tType.Name)
            End Try

            ' A registered type's full body is stored once, and every use, including this one,
            ' refers to it by name.
            If isRegisteredWebType Then
                WebDataTypesTSDefinitions.Add(tType, New WebDataTypeTSDef With {.IsEnum = False, .ClassName = tType.Name, .TypescriptDefinition = tTypeDef})
                tTypeDef = tType.Name
            End If
        End If

        ' A nullable registered type Foo yields "Foo|null".
        Return tTypeDef & If(isNullable, "|null", "")
    End Function

    Public Shared Function GetRequestPreProcessing(apiParam As ApiMethodParameter, method As WebFunction.RequestTypes) As String
        Dim tType As Type = apiParam.ParamInfo.ParameterType

        'Nullable prüfen und auspacken
        Dim underlyingType As Type = System.Nullable.GetUnderlyingType(tType)
        If underlyingType IsNot Nothing Then tType = underlyingType
        ' Unwrapping Nullable and enums only chooses the branch. The handlers get the original
        ' ApiMethodParameter, so an Integer? or an enum parameter goes to the simple handler.
        If tType.IsEnum Then tType = tType.GetEnumUnderlyingType()

        If tType Is GetType(System.Net.Http.StreamContent) Then
            ' A StreamContent value is passed through by variable name, so FormData receives the
            ' Blob itself.
            Return apiParam.ParamInfo.Name

        ElseIf SimpleTypeHandler.CanHandle(tType) Then
            Return SimpleTypeHandler.GetRequestPreProcessing(apiParam, method)

        ElseIf ListTypeHandler.CanHandle(tType) Then 'typeof [] also typeof Object sein ...
            Return ListTypeHandler.GetRequestPreProcessing(apiParam, method)

        Else
            Return ComplexTypeHandler.GetRequestPreProcessing(apiParam, method)
        End If
    End Function

    Public Shared Function GetShouldUseFormData(apiMethod As ApiMethod) As Boolean
        Dim isFormData = False

        For Each p In apiMethod.MethodParameters
            ' The type must match exactly, so a Nullable wrapper or a subclass of StreamContent
            ' does not switch the request to FormData.
            If p.ParamInfo.ParameterType Is GetType(System.Net.Http.StreamContent) Then
                isFormData = True
                Exit For
            End If
        Next

        Return isFormData
    End Function

    ''' <summary>
    ''' Clears only the definitions. The recursion cache empties itself through the Finally block
    ''' after each expansion.
    ''' </summary>
    Public Shared Sub ClearTypeCache()
        WebDataTypesTSDefinitions.Clear()
    End Sub

    ''' <summary>
    ''' For enum Color with Red and Green, this gives "{Red=&lt;v&gt;,Green=&lt;v&gt;}", with each
    ''' value as SimpleTypeHandler.Serialize renders it. An enum with no members gives "{}".
    ''' </summary>
    Private Shared Function GetEnumInTypescript(type As Type) As String
        Dim tEnumClassDef = "{"

        Dim enumValues = [Enum].GetValues(type)
        For Each v In enumValues
            tEnumClassDef &= [Enum].GetName(type, v) & "=" & SimpleTypeHandler.Serialize(v) & ","
        Next

        If tEnumClassDef.Length > 1 Then
            tEnumClassDef = tEnumClassDef.Substring(0, tEnumClassDef.Length - 1)
        End If

        tEnumClassDef &= "}"

        Return tEnumClassDef
    End Function

    ''' <summary>
    ''' Counts how often each parameter type occurs across all registered functions, including
    ''' server-resolved default parameters. The result is a Dictionary(Of Type, Integer), although
    ''' the function declares no return type.
    ''' </summary>
    Public Shared Function GetAllRegisteredParamTypes()
        Dim tFunctions = WebApiRegistry.FunctionRoutes 'Function/ApiMethod
        Dim tParamTypes As New Dictionary(Of Type, Integer) 'Typ/Anzahl

        For Each bereich As KeyValuePair(Of String, Dictionary(Of String, ApiMethod)) In tFunctions
            For Each func In bereich.Value
                Dim apiMethod = func.Value
                For Each param In apiMethod.MethodParameters
                    If tParamTypes.ContainsKey(param.ParamInfo.ParameterType) Then
                        tParamTypes(param.ParamInfo.ParameterType) += 1
                    Else
                        tParamTypes.Add(param.ParamInfo.ParameterType, 1)
                    End If
                Next
            Next
        Next

        Return tParamTypes
    End Function

#Region "Classes"
    ''' <summary>
    ''' Holds one collected TypeScript definition. IsEnum decides whether TSExport writes it as an
    ''' enum or an interface.
    ''' </summary>
    Public Class WebDataTypeTSDef
        Public Property IsEnum As Boolean
        Public Property ClassName As String
        Public Property TypescriptDefinition As String
    End Class

#End Region
End Class
