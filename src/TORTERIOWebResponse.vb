' Holds one API response: its status code, a body in RawData with MIME type and encoding, and
' keyed maps of cookies, headers and content headers. The byte and string constructors first run
' the status-only constructor and then hand the body to SetContentAsBytes or SetContentAsString.
' Text whose MIME type equals the JSON media type is stored as a JsonString, while other text
' stays a plain String. Byte bodies also get a Content-Disposition content header built from the
' file name.
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports TORTERIO.BLL.WebApiBase.WebFunction
Imports Newtonsoft.Json

'Response to an API call
Public Class TORTERIOWebResponse
    Public Property Status As HttpStatusCode = HttpStatusCode.OK
    Public Property MimeType As String = Nothing
    Public Property ContentEncoding As Encoding = Nothing
    Public Property RawData As Object

    ''' <summary>
    ''' Cookies, Headers and ContentHeaders are filled with Dictionary.Add, so adding a key that is
    ''' already present throws ArgumentException.
    ''' </summary>
    Public Property Cookies As New Dictionary(Of String, TORTERIOWebCookie)
    Public Property Headers As New Dictionary(Of String, String)
    Public Property ContentHeaders As New Dictionary(Of String, String)

    Public Sub New(data As Object, Optional status As HttpStatusCode = HttpStatusCode.OK)
        RawData = data
        Me.Status = status
    End Sub

    Public Sub New(status As HttpStatusCode)
        Me.Status = status
    End Sub

    Public Sub New(mimeType As String, rawBytes As Byte(), fileName As String, Optional inline As Boolean = True, Optional status As HttpStatusCode = HttpStatusCode.OK)
        Me.New(status)
        SetContentAsBytes(rawBytes, mimeType, fileName, inline)
    End Sub

    Public Sub New(mimeType As String, rawString As String, Optional status As HttpStatusCode = HttpStatusCode.OK)
        ' Callers who give no encoding get WebApiConst.UTF8Encoding.
        Me.New(mimeType, WebApiConst.UTF8Encoding, rawString, status)
    End Sub

    Public Sub New(mimeType As String, encoding As Encoding, rawString As String, Optional status As HttpStatusCode = HttpStatusCode.OK)
        Me.New(status)
        SetContentAsString(rawString, mimeType, encoding)
    End Sub

    Public Sub AddCookie(key As String, value As String, host As String, Optional expires As Date? = Nothing)
        Cookies.Add(key, New TORTERIOWebCookie(key, value, host, expires))
    End Sub

    Public Sub AddHeader(key As String, value As String)
        Headers.Add(key, value)
    End Sub

    Public Sub AddContentHeader(key As String, value As String)
        ContentHeaders.Add(key, value)
    End Sub

    Public Sub AddContentDisposition(filename As String, inline As Boolean)
        Dim type As String = If(inline, "inline", "attachment")
        ' For filename "a.pdf" with inline False, the header value is: attachment;
        ' filename="a.pdf".
        AddContentHeader("Content-Disposition", type & "; filename=""" & filename & """")
    End Sub

    Public Sub SetContentAsString(content As String, mimeType As String)
        SetContentAsString(content, mimeType, WebApiConst.UTF8Encoding)
    End Sub

    Public Sub SetContentAsString(content As String, mimeType As String, encoding As Encoding)
        Me.MimeType = mimeType
        Me.ContentEncoding = encoding
        ' A MIME type with parameters, such as a charset suffix, does not equal the bare media
        ' type, so that content is kept as a plain String.
        If mimeType = WebApiConst.JsonContentType.MediaType Then
            ' handle json
            Me.RawData = New WebFunction.JsonString(content)
        Else
            Me.RawData = content
        End If
    End Sub

    ''' <summary>
    ''' ContentEncoding is not touched here, so through the byte constructor it stays Nothing.
    ''' </summary>
    Public Sub SetContentAsBytes(content As Byte(), mimeType As String, fileName As String, inline As Boolean)
        Me.MimeType = mimeType
        Me.RawData = content
        AddContentDisposition(fileName, inline)
    End Sub

End Class
