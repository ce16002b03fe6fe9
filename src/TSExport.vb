' Builds the TypeScript client file for the web API from WebApiRegistry. The header comes first,
' then an object named ishwebapi with one sub-object per area (bereich), then the interfaces and
' enums. Each method's exportType decides whether it gets an async request function that calls
' torterioDoRequest_async, a Url_ property filled by torterioGetURL, or both. Typing parameters
' and return values goes through TypeSystem, which fills TypeSystem.WebDataTypesTSDefinitions as a
' side effect. So the function pass must run before GenerateTypesTS, which only writes out what
' has been collected.
Option Strict On
Option Explicit On

Public Class TSExport

    ''' <summary>
    ''' Dateiname der Schnittstellendefinition unter krdoxwebapp
    ''' </summary>
    Public Const RequestsTSFileName As String = "TORTERIOWebApi.ts"

    ''' <summary>
    ''' Pfad zur Schnittstellendefinition unter krdoxwebapp
    ''' </summary>
    Public Const RequestsTSFile As String = "~/Content/core/lib/TORTERIOWebApi.ts"


    ''' <summary>
    ''' Liest alle Funktionen aus der WebApiRegistry und versucht diese für TS zu exportieren.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GenerateWebApiTS() As String
        Dim tSBuilder As New System.Text.StringBuilder()
        tSBuilder.AppendLine("/* Automatisch generierter Code, siehe RKVView_BLL.WebApiBase/TypeHandlers/TSExport.vb */")
        tSBuilder.Append(GenerateWebApiFunctionTS())
        ' Writes only the types collected so far. Entries from earlier runs stay in the shared
        ' dictionary until TypeSystem.ClearTypeCache is called.
        tSBuilder.Append(GenerateTypesTS())

        Return tSBuilder.ToString()
    End Function

    Public Shared Function GenerateWebApiFunctionTS() As String
        Dim tSBuilder As New System.Text.StringBuilder()

        'kopiere Dictionary aus Registry und sortiere
        Dim tSortedFunctions As New SortedDictionary(Of String, SortedDictionary(Of String, ApiMethod))()
        ' Copies the registry into SortedDictionary instances, so areas and the functions inside
        ' them come out in key order, whatever the registry's insertion order.
        For Each bereich In WebApiRegistry.FunctionRoutes
            If Not tSortedFunctions.ContainsKey(bereich.Key) Then tSortedFunctions.Add(bereich.Key, New SortedDictionary(Of String, ApiMethod)())

            For Each func In bereich.Value
                tSortedFunctions(bereich.Key).Add(func.Key, func.Value)
            Next
        Next
        tSBuilder.AppendLine("/** Anfragen an die WebAPI */")
        tSBuilder.AppendLine("var ishwebapi = {")

        'generiere JS "subObject" pro Bereich
        For Each bereich In tSortedFunctions

            ' The name cache is new for each area, so clashes are only detected among the
            ' functions of the same area.
            Dim funcNameCache As New List(Of String)
            tSBuilder.AppendLine(vbTab & "/** Anfragen für den Bereich " & bereich.Key & " */")
            tSBuilder.AppendLine(vbTab & bereich.Key & ": {")
            For Each func In bereich.Value

                Dim apiMethod = func.Value

                ' FUNCANDURL matches both this test and the next one, so such a method gets both a
                ' request function and a URL entry.
                If apiMethod.Attribute.exportType = WebFunction.JSExportType.FUNC OrElse apiMethod.Attribute.exportType = WebFunction.JSExportType.FUNCANDURL Then
                    GenerateAsyncWebApiFunction(bereich.Key, apiMethod, tSBuilder, funcNameCache)
                End If

                If apiMethod.Attribute.exportType = WebFunction.JSExportType.URL OrElse apiMethod.Attribute.exportType = WebFunction.JSExportType.FUNCANDURL Then
                    GenerateWebApiURL(bereich.Key, apiMethod, tSBuilder)
                End If

            Next
            ' Each area object ends with a comma, which a TypeScript object literal allows after
            ' its last property.
            tSBuilder.AppendLine(vbTab & "},")
        Next

        tSBuilder.AppendLine("}")

        Return tSBuilder.ToString
    End Function

    Public Shared Sub GenerateAsyncWebApiFunction(bereich As String, apiMethod As ApiMethod, pTSBuilder As System.Text.StringBuilder, functionNameCache As List(Of String))

        Try

            pTSBuilder.AppendLine(vbTab & vbTab & "/**")
            ' Every security type other than PUBLIC is documented as needing a login.
            If Not apiMethod.Attribute.securityType = WebFunction.WebSecurityType.PUBLIC Then
                pTSBuilder.AppendLine(vbTab & vbTab & " * - Login notwendig")
            End If
            If apiMethod.SecurityFunction IsNot Nothing Then
                pTSBuilder.AppendLine(vbTab & vbTab & " * - Security Funktion: " & apiMethod.SecurityFunction.DeclaringType.FullName & "." & apiMethod.SecurityFunction.Name)
            End If
            pTSBuilder.AppendLine(vbTab & vbTab & " */")

            ' The return type is resolved before the parameters. Both calls can add complex types
            ' to TypeSystem's definition cache.
            Dim returnType As String = TypeSystem.GetTypeScriptReturnType(apiMethod)
            Dim parameterString = ""

            Dim requestFuncName = apiMethod.Attribute.functionName
            If String.IsNullOrWhiteSpace(requestFuncName) Then requestFuncName = apiMethod.Method.Name
            Dim serverFuncName = requestFuncName
            ' On a name clash only the later method gets the request type as a suffix, e.g. a
            ' second "Save" becomes "Save_" plus the requestType name. The first one keeps the
            ' plain name. The suffix names only the client function; the request still sends the
            ' server's name.
            If functionNameCache.Contains(requestFuncName) Then requestFuncName = requestFuncName & "_" & apiMethod.Attribute.requestType.ToString()
            ' The name actually used is stored, so a later method with the same base name is seen
            ' as a clash.
            functionNameCache.Add(requestFuncName)

            'Direkte Parameter auflösen und dabei Abhängigkeiten als Klassen erzeugen
            For Each param In apiMethod.MethodParameters
                ' Default parameters are left out because the server fills them in. For parameters
                ' id and name, the signature becomes "(obj:any,id:<type>,name:<type>)".
                If Not param.IsDefaultParameter Then parameterString &= "," & param.ParamInfo.Name & ":" & TypeSystem.GetTypeScriptDefinition(param)
            Next

            pTSBuilder.AppendLine(vbTab & vbTab & requestFuncName & ": (obj:any" & parameterString & "): Promise<" & returnType & "> => {")

            ' FormData is used as soon as any parameter is exactly StreamContent; otherwise a
            ' plain object literal is sent.
            Dim shouldUseFormData = TypeSystem.GetShouldUseFormData(apiMethod)
            Dim requestObjString As String

            'Wenn FormData, generiere append() code
            If shouldUseFormData Then
                pTSBuilder.AppendLine(vbTab & vbTab & vbTab & "var tFormData = new FormData();")

                For Each param In apiMethod.MethodParameters
                    If Not param.IsDefaultParameter Then
                        Dim paramName = param.ParamInfo.Name
                        ' Adding an empty string turns the value into a string before it goes to
                        ' FormData.append. StreamContent parameters skip this so they stay a Blob.
                        Dim paramExtend = " + """""

                        If param.ParamInfo.ParameterType = GetType(System.Net.Http.StreamContent) Then paramExtend = ""
                        ' The null/undefined guard leaves missing values out of the form instead
                        ' of appending them as text.
                        pTSBuilder.AppendLine(vbTab & vbTab & vbTab & "if (" & paramName & " != null && " & paramName & " != undefined) {tFormData.append('" & paramName & "'," & TypeSystem.GetRequestPreProcessing(param, apiMethod.Attribute.requestType) & paramExtend & ");}")

                    End If
                Next

                requestObjString = "tFormData"
            Else
                'generiere request objekt
                requestObjString = "{"

                For Each param In apiMethod.MethodParameters
                    If Not param.IsDefaultParameter Then
                        Dim paramName = param.ParamInfo.Name

                        requestObjString &= paramName & ":" & TypeSystem.GetRequestPreProcessing(param, apiMethod.Attribute.requestType) & ","
                    End If
                Next

                ' Removes the trailing comma. With no transmitted parameters, the text stays "{"
                ' and becomes "{}".
                If requestObjString.Length > 1 Then requestObjString = requestObjString.Substring(0, requestObjString.Length - 1)

                requestObjString &= "}"
            End If


            ' The server name is sent, not a clash-suffixed client name, so the request still
            ' reaches the right server function. returnsBlob is lower-cased because
            ' Boolean.ToString gives "True" or "False", which are not valid TypeScript literals.
            pTSBuilder.AppendLine(vbTab & vbTab & vbTab & "return torterioDoRequest_async(obj, '" & bereich & "', '" & serverFuncName & "', '" & apiMethod.Attribute.requestType.ToString() & "', " & requestObjString & ", " & apiMethod.Attribute.returnsBlob.ToString().ToLower() & ") as Promise<" & returnType & ">")

            pTSBuilder.AppendLine(vbTab & vbTab & "},")

        Catch ex As Exception
            ' Wraps any failure with ApiMethod.ToString, so the message names the area and
            ' function that could not be generated.
            Throw New AggregateException("Fehler beim generieren der WebFunction " & apiMethod.ToString(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same name rule as the request function's server name, without the clash suffix.
    ''' </summary>
    Public Shared Sub GenerateWebApiURL(bereich As String, apiMethod As ApiMethod, pTSBuilder As System.Text.StringBuilder)
        Dim funcName = apiMethod.Attribute.functionName
        If String.IsNullOrWhiteSpace(funcName) Then funcName = apiMethod.Method.Name

        pTSBuilder.AppendLine(vbTab & vbTab & "/**")
        If Not apiMethod.Attribute.securityType = WebFunction.WebSecurityType.PUBLIC Then
            pTSBuilder.AppendLine(vbTab & vbTab & " * - Login notwendig")
        End If
        If apiMethod.SecurityFunction IsNot Nothing Then
            pTSBuilder.AppendLine(vbTab & vbTab & " * - Security Funktion: " & apiMethod.SecurityFunction.DeclaringType.FullName & "." & apiMethod.SecurityFunction.Name)
        End If
        'Direkte Parameter mit Typen dokumentieren
        For Each param In apiMethod.MethodParameters
            ' Typing the documented parameters also adds their complex types to TypeSystem's
            ' cache, so they appear in the type section even for URL-only methods.
            If Not param.IsDefaultParameter Then pTSBuilder.AppendLine(vbTab & vbTab & " * - Parameter: " & param.ParamInfo.Name & ": " & TypeSystem.GetTypeScriptDefinition(param))
        Next
        pTSBuilder.AppendLine(vbTab & vbTab & " * - Return Type: " & TypeSystem.GetTypeScriptReturnType(apiMethod))
        pTSBuilder.AppendLine(vbTab & vbTab & " */")
        ' The function expression is invoked at once, so Url_<name> holds the value torterioGetURL
        ' returns when the object literal is evaluated, not a function.
        pTSBuilder.AppendLine(vbTab & vbTab & "Url_" & funcName & ": (() => {")
        pTSBuilder.AppendLine(vbTab & vbTab & vbTab & "return torterioGetURL('" & bereich & "','" & funcName & "');")
        pTSBuilder.AppendLine(vbTab & vbTab & "})(),")

    End Sub

    ''' <summary>
    ''' Generiert die Komplexen Requesttypen aus der Komplexen Typregistry
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GenerateTypesTS() As String
        Dim tSBuilder As New System.Text.StringBuilder()

        'kopiere Dictionary aus Registry und sortiere
        Dim tSortedTypes As New SortedDictionary(Of String, Tuple(Of String, Boolean))
        tSBuilder.AppendLine("/* Typescript Interfaces und Enums */")

        ' ClassName must be unique among the collected types, because Add throws on a duplicate
        ' key. Types with the same simple name in different namespaces cannot both be collected.
        For Each complexType In TypeSystem.WebDataTypesTSDefinitions
            tSortedTypes.Add(complexType.Value.ClassName, New Tuple(Of String, Boolean)(complexType.Value.TypescriptDefinition, complexType.Value.IsEnum))
        Next

        For Each complexType In tSortedTypes
            ' A collected enum Color is written as "enum Color {" with its members, and a class as
            ' "interface Name {" with its fields, each with the body reformatted.
            tSBuilder.AppendLine((If(complexType.Value.Item2, "enum", "interface")) & " " & complexType.Key & " " & BeautifyTypeDefinition(complexType.Value.Item1))
        Next

        Return tSBuilder.ToString
    End Function

    ''' <summary>
    ''' Works character by character and does not know TypeScript, so every comma and brace counts
    ''' as structure. Tracing "{a:string,b:{c:number}}" gives "{", then "a:string," and "b:{" each
    ''' on a line with one tab, then "c:number" with two tabs, then "}" with one tab, then "}" at
    ''' the left margin. An empty "{}" stays on one line.
    ''' </summary>
    Private Shared Function BeautifyTypeDefinition(typeDef As String) As String
        ' intend is the current tab depth. It goes up after an opening brace and down before a
        ' closing one.
        Dim intend As Integer = 0
        Dim lastChar As Char

        Dim tStringBuilder As New System.Text.StringBuilder()

        For Each c In typeDef
            ' The previous character is checked before the current one. After a comma a new line
            ' starts at the current depth, and a following "}" gets no extra dedent.
            If lastChar = ","c Then
                tStringBuilder.Append(vbNewLine)
                tStringBuilder.Append(ControlChars.Tab, intend)
            ElseIf lastChar = "{"c Then
                If Not c = "}"c Then
                    intend += 1
                    tStringBuilder.Append(vbNewLine)
                    tStringBuilder.Append(ControlChars.Tab, intend)
                End If
            ElseIf c = "}"c Then
                intend -= 1
                tStringBuilder.Append(vbNewLine)
                tStringBuilder.Append(ControlChars.Tab, intend)
            End If


            tStringBuilder.Append(c)

            lastChar = c
        Next

        Return tStringBuilder.ToString
    End Function

End Class
