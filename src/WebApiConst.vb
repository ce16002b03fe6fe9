' Collects constants shared by the web API: key names for connection strings, HttpContext items,
' cookies and the OpenID attempt flag, the anonymous user name, and values for decryption. It also
' holds Shared instances of the JSON and multipart media-type headers, a cryptographic random
' generator and UTF-8 encoding.
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text

Public Class WebApiConst
    Public Const DecryptPW As String = "abcdef"
    Public Const DecrypSalt As String = "zyxwvu"
    Public Const SQLConnection = "SQLConnection"
    Public Const SQLConnectionEncrypted = "SQLConnectionEncrypted"
    Public Const HttpContextUser = "RKVViewWebUser"

    Public Const HttpContextUserCache = "RKVViewWebUserCache" 'Cache
    Public Const HttpContextUserOverride = "RKVViewWebUserOverride" 'SetUser() Methode

    Public Const CookieSession = "session-token"
    Public Const CookieGlobalUserKey = "globalUserKey"

    Public Const OpenIDTriedAlready = "openIDTried"

    ''' <summary>
    ''' These header objects are shared instances, so changing a property on one affects every user
    ''' of the constant.
    ''' </summary>
    Public Shared ReadOnly JsonContentType As New System.Net.Http.Headers.MediaTypeHeaderValue("application/json")
    Public Shared ReadOnly FormDataContentType As New System.Net.Http.Headers.MediaTypeHeaderValue("multipart/form-data")

    Public Const UsernameAnonymous = "%\$AnonymousWeb"

    Public Shared ReadOnly CryptoRNG As New RNGCryptoServiceProvider()

    Public Shared ReadOnly UTF8Encoding As Encoding = Encoding.UTF8

End Class
