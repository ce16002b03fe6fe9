' Copies the parts of an incoming HTTP request that the API uses (URL, user agent, method,
' headers, cookies, query string) into dictionaries. The rest of the code can then treat
' System.Web requests, HttpRequestMessage requests and a bare URI with headers the same way. After
' construction, LoadApiMethod finds the matching registered function through WebApiRegistry using
' the stored request type. AddQueryParamsToDict merges query values into a parameter dictionary.
' The lookup methods return Nothing for absent keys instead of throwing.
Imports System.Net.Http
Imports System.Web

Public Class TORTERIOWebRequest

    Dim m_RequestType As WebFunction.RequestTypes

    Dim m_Headers As New Dictionary(Of String, List(Of String))
    Dim m_QueryString As New Dictionary(Of String, String)
    Dim m_Cookies As New Dictionary(Of String, String)
    Dim m_UserAgent As String

    Dim m_URI As Uri

    Dim m_ApiMethod As ApiMethod = Nothing
    Public ReadOnly Property ApiMethod As ApiMethod
        Get
            Return m_ApiMethod
        End Get
    End Property


    Public ReadOnly Property RequestType As WebFunction.RequestTypes
        Get
            Return m_RequestType
        End Get
    End Property


    Public Sub New(request As System.Web.HttpRequest)

        If request Is Nothing Then
            Throw New ArgumentNullException("request", "Nothing ist im TORTERIOWebRequest nicht erlaubt!")
        End If

        m_URI = request.Url

        m_UserAgent = request.UserAgent
        ' Every method other than GET, such as PUT or DELETE, is treated as POST, because
        ' RequestTypes has only these two values.
        m_RequestType = If(request.RequestType = "GET", WebFunction.RequestTypes.GET, WebFunction.RequestTypes.POST)

        For Each sKey As String In request.Headers
            ' Header names are unique in the collection, and all values of a repeated header are
            ' kept together in one list.
            m_Headers.Add(sKey, request.Headers.GetValues(sKey).ToList)
        Next

        'Cookies
        For Each key As String In request.Cookies.AllKeys
            Dim mCookie = request.Cookies(key)
            ' Only the first cookie of a given name is kept; later duplicates are skipped.
            If Not m_Cookies.ContainsKey(mCookie.Name) Then
                m_Cookies.Add(mCookie.Name, mCookie.Value)
            End If
        Next

        'QueryString
        For Each ik As String In request.QueryString
            ' In VB a Nothing key compares equal to String.Empty, so keyless parts such as a bare
            ' "?flag" are skipped along with empty names. A key repeated in the URL appears once,
            ' with its values joined by commas.
            If ik <> String.Empty Then
                m_QueryString.Add(ik, request.QueryString(ik))
            End If
        Next

    End Sub

    Public Sub New(request As Net.Http.HttpRequestMessage)
        If request Is Nothing Then
            Throw New ArgumentNullException("request", "Nothing ist im TORTERIOWebRequest nicht erlaubt!")
        End If

        m_URI = request.RequestUri

        m_UserAgent = request.Headers.UserAgent.ToString()
        ' Here too, any verb other than GET maps to POST.
        m_RequestType = If(request.Method = Net.Http.HttpMethod.Get, WebFunction.RequestTypes.GET, WebFunction.RequestTypes.POST)

        For Each mHeader In request.Headers
            ' Only request headers are copied. Content headers such as Content-Type belong to
            ' request.Content.Headers and are not included.
            m_Headers.Add(mHeader.Key, mHeader.Value.ToList())
        Next
        ' GetCookies parses the Cookie headers into cookie sets; each set can hold several named
        ' cookies, and the first of a name wins.
        For Each mCookie In request.Headers.GetCookies()
            For Each mC In mCookie.Cookies
                If Not m_Cookies.ContainsKey(mC.Name) Then
                    m_Cookies.Add(mC.Name, mC.Value)
                End If
            Next
        Next

        'QueryString
        Dim muriQuery = request.RequestUri.ParseQueryString()
        For Each uriK As String In muriQuery
            If uriK <> String.Empty Then
                m_QueryString.Add(uriK, muriQuery(uriK))
            End If
        Next

    End Sub


    ''' <summary>
    ''' Builds a request without a live HTTP object. Cookies are not parsed here, so GetCookie
    ''' returns Nothing for every key.
    ''' </summary>
    Public Sub New(uri As Uri, headers As Specialized.NameValueCollection, method As WebFunction.RequestTypes)

        m_URI = uri
        ' NameValueCollection.Get joins the values of a repeated User-Agent header with commas.
        m_UserAgent = headers.Get("User-Agent")
        m_RequestType = method

        For Each sKey As String In headers
            m_Headers.Add(sKey, headers.GetValues(sKey).ToList)
        Next

        Dim muriQuery = m_URI.ParseQueryString()
        For Each uriK As String In muriQuery
            If uriK <> String.Empty Then
                m_QueryString.Add(uriK, muriQuery(uriK))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns only the first stored value, or Nothing when the header is absent or its list is
    ''' empty.
    ''' </summary>
    Public Function GetHeaderValue(headerName As String) As String
        Dim valueList = GetHeaderValues(headerName)
        If valueList IsNot Nothing AndAlso valueList.Count > 0 Then
            Return valueList(0)
        End If
        Return Nothing
    End Function

    Public Function GetHeaderValues(headerName As String) As List(Of String)
        ' The dictionary uses the default comparer, so header names match case-sensitively here.
        If m_Headers.ContainsKey(headerName) Then
            Return m_Headers(headerName)
        End If
        Return Nothing
    End Function

    Public Function GetHost() As String
        Return m_URI.Host
    End Function

    Public Function GetUserAgent() As String
        Return m_UserAgent
    End Function

    Public Function GetCookie(key As String) As String
        If (m_Cookies.ContainsKey(key)) Then
            Return m_Cookies(key)
        End If
        Return Nothing
    End Function

    Public Function GetQueryValue(key As String) As String
        If m_QueryString.ContainsKey(key) Then
            Return m_QueryString(key)
        End If
        Return Nothing
    End Function

    Public Function GetURL() As Uri
        Return m_URI
    End Function

    ''' <summary>
    ''' ApiMethod stays Nothing until this runs, and also when no function matches the area, the
    ''' name and this request's method. For example, a GET request cannot reach a function
    ''' registered as POST.
    ''' </summary>
    Public Sub LoadApiMethod(bereich As String, webfunction As String)
        m_ApiMethod = WebApiRegistry.GetWebFunction(bereich, webfunction, m_RequestType)
    End Sub

    ''' <summary>
    ''' Existing entries win: a query value is added only for keys not already in paramDict, so the
    ''' call order decides precedence.
    ''' </summary>
    Public Sub AddQueryParamsToDict(paramDict As Dictionary(Of String, Object))
        For Each mParams In m_QueryString
            If Not paramDict.ContainsKey(mParams.Key) Then
                paramDict.Add(mParams.Key, mParams.Value)
            End If
        Next
    End Sub

End Class

''' <summary>
''' Declares an empty class with no members.
''' </summary>
Public Class WebApiUtils
End Class
