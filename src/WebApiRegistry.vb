''' <summary>
''' Keeps shared, process-wide tables of web API functions and web data types found by reflection.
''' RegisterAssembly passes each exported type to RegisterWebFunctions and to RegisterWebType.
''' RegisterWebFunctions files every method carrying WebFunction under its lowercased area and the
''' key lowercased name, underscore, request type: method Load with bereich "Plan" and GET becomes
''' FunctionRoutes("plan")("load_GET"). RegisterWebType lists types marked WebDataType.
''' GetWebFunction rebuilds that key, so area and name match regardless of case, and returns Nothing
''' on no match. Registering a key twice makes Dictionary.Add throw, so Clean, which also clears the
''' TypeSystem cache, must run before registering again.
''' </summary>
Public Class WebApiRegistry


    Private Shared m_functionRoutes As New Dictionary(Of String, Dictionary(Of String, ApiMethod))
    Private Shared m_registeredTypes As New List(Of Type)

    Public Shared Property HasRegistered As Boolean = False


    Public Shared ReadOnly Property FunctionRoutes As Dictionary(Of String, Dictionary(Of String, ApiMethod))
        Get
            Return m_functionRoutes
        End Get
    End Property

    Public Shared ReadOnly Property Bereiche As List(Of String)
        Get
            Return FunctionRoutes.Keys.ToList()
        End Get
    End Property

    Public Shared ReadOnly Property WebDataTypes As List(Of Type)
        Get
            Return m_registeredTypes
        End Get
    End Property

    Public Shared Sub RegisterAssembly(tAssembly As Reflection.Assembly)
        For Each rootType As Type In tAssembly.GetExportedTypes
            RegisterWebFunctions(rootType)
            RegisterWebType(rootType)
        Next

    End Sub

    ''' <summary>
    ''' Liest alle WebFunktionen (WebFunction Attribute) aus.
    ''' </summary>
    ''' <param name="rootType"></param>
    Public Shared Sub RegisterWebFunctions(rootType As Type)

        ' GetMethods returns public instance and shared methods; of a base class only the instance
        ' ones, so a base's Shared web function is registered with the base alone.
        For Each mMember As Reflection.MethodInfo In rootType.GetMethods()
            Dim mAttr As WebFunction = Attribute.GetCustomAttribute(mMember, GetType(WebFunction))

            If mAttr IsNot Nothing Then
                If FunctionRoutes.ContainsKey(mAttr.bereich.ToLower()) = False Then
                    FunctionRoutes.Add(mAttr.bereich.ToLower, New Dictionary(Of String, ApiMethod))
                End If
                Dim webFname = mAttr.functionName.ToLower()
                If String.IsNullOrWhiteSpace(webFname) Then
                    webFname = mMember.Name.ToLower()
                End If
                FunctionRoutes(mAttr.bereich.ToLower()).Add(webFname + "_" + mAttr.requestType.ToString(), New ApiMethod(mMember, mAttr, mAttr.GetSecurityFunction(rootType)))
            End If
        Next
    End Sub

    Public Shared Sub RegisterWebType(rootType As Type)
        Dim tAttr As WebDataType = Attribute.GetCustomAttribute(rootType, GetType(WebDataType))
        If tAttr IsNot Nothing Then
            m_registeredTypes.Add(rootType)
        End If
    End Sub


    Public Shared Function GetWebFunction(webbereich As String, webfunction As String, requestType As WebFunction.RequestTypes) As ApiMethod
        If FunctionRoutes.ContainsKey(webbereich.ToLower()) Then
            Dim mFuncDict = FunctionRoutes(webbereich.ToLower())
            Dim webFunctionParameterTyp = System.[Enum].GetName(GetType(WebFunction.RequestTypes), requestType)

            Dim webFuncIdentification = webfunction.ToLower() + "_" + webFunctionParameterTyp
            If mFuncDict.ContainsKey(webFuncIdentification) Then
                Return mFuncDict(webFuncIdentification)
            End If

        End If
        Return Nothing
    End Function

    Public Shared Sub Clean()
        m_functionRoutes.Clear()
        m_registeredTypes.Clear()
        TypeSystem.ClearTypeCache()
    End Sub

End Class
