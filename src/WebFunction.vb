' Attribute that marks a method as a web API function. WebApiRegistry reads its area (bereich),
' name, HTTP method, security and export settings, and builds route keys from them. Nested types
' supply the enums these settings use, a list of area constants, a delegate shape for permission
' checks, a wrapper for raw JSON text and a separator attribute. GetSecurityFunction resolves the
' optional permission-check method by name through reflection.
Imports Secure.Interface

Public Class WebFunction
    Inherits Attribute

    Public Property bereich As String
    ''' <summary>
    ''' When this is empty or whitespace, the registry falls back to the decorated method's own name
    ''' for the route.
    ''' </summary>
    Public Property functionName As String = ""
    ''' <summary>
    ''' The request type forms the route key together with the name, so one name can be registered
    ''' once per request type.
    ''' </summary>
    Public Property requestType As RequestTypes = RequestTypes.GET
    Public Property securityType As WebSecurityType = WebSecurityType.LOGIN
    Public Property extendsSession As Boolean = True
    Public Property exportType As JSExportType = JSExportType.FUNC

    Public Property securityFuncName As String = ""
    ''' <summary>
    ''' When this is Nothing, GetSecurityFunction searches the type passed to it, which the registry
    ''' sets to the type being scanned.
    ''' </summary>
    Public Property securityFuncType As Type = Nothing



    Public Sub New(bereich As String)
        Me.bereich = bereich
    End Sub

    Public Property sessionWrite As Boolean = False

    Public Property allowPlainTextPost As Boolean = False

    Public Property returnsBlob As Boolean = False

    Public Enum RequestTypes
        POST
        [GET]
    End Enum
    Public Enum WebSecurityType
        [PUBLIC]
        LOGIN
        LOGIN_WITH_REDIRECT
    End Enum
    Public Enum JSExportType
        NONE
        FUNC
        URL
        FUNCANDURL
    End Enum

    ''' <summary>
    ''' Wraps already serialized JSON so that ToString returns it unchanged.
    ''' </summary>
    Public Class JsonString
        Private m_Content As String
        Public Sub New(content As String)
            m_Content = content
        End Sub


        Public Overrides Function ToString() As String
            Return m_Content
        End Function

    End Class

    'serverseitige method
    Public Function GetSecurityFunction(defaultType As Type) As System.Reflection.MethodInfo
        ' Example: securityFuncName "CanEdit" with no securityFuncType looks up a public method
        ' CanEdit on defaultType. GetMethod returns Nothing when no such public method exists and
        ' throws AmbiguousMatchException when overloads share the name.
        If String.IsNullOrWhiteSpace(securityFuncName) = False Then

            Dim fType As Type = defaultType
            If securityFuncType IsNot Nothing Then
                fType = securityFuncType
            End If

            Return fType.GetMethod(securityFuncName)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Area names used as bereich values. The registry lowercases both registration and lookup
    ''' keys, so mixed-case entries such as digitaleBaustelle still match.
    ''' </summary>
    Public Class Bereiche
        Public Const Auftrag As String = "auftrag"
        Public Const AR As String = "ar"
        Public Const Arbeitsplatz As String = "arbeitsplatz"
        Public Const Baudoku As String = "baudoku"
        Public Const Buch As String = "buch"
        Public Const Cloud As String = "cloud"
        Public Const Comments As String = "comments"
        Public Const Dokumentationen As String = "dokumentationen"
        Public Const Dokumente As String = "dokumente"
        Public Const DOX As String = "dox"
        Public Const Firmen As String = "firmen"
        Public Const Lieferscheine As String = "lieferscheine"
        Public Const Plan As String = "plan"
        Public Const DigitaleBaustelle As String = "digitaleBaustelle"
        Public Const Services As String = "services"
        Public Const Ticket As String = "ticket"
        Public Const Web As String = "web"
        Public Const Energie As String = "energie"
        Public Const ProzessDokumente As String = "prozessdokumente"
        Public Const Liegenschaftsuebersicht As String = "liegenschaftsuebersicht"
        Public Const PersonalZuweisung As String = "personalZuweisung"
        Public Const WebSync As String = "websync"
        Public Const Statistik = "statistik"
        Public Const DoxInv = "doxInv"
        Public Const DoxWI = "doxWI"
        Public Const Liegenschaftsmanagement As String = "liegenschaftsmanagement"
        Public Const Flaechenmanagement As String = "flaechenmanagement"
        Public Const Kostenstellen As String = "Kostenstellen"
        Public Const Reinigungsmanagement As String = "reinigung"
        Public Const Version As String = "version"
        Public Const Projektmanagement As String = "projektmanagement"
        Public Const Tesla As String = "tesla"

    End Class

    ''' <summary>
    ''' Signature for permission checks: it receives the user, the security provider and the call's
    ''' parameters by name, and returns a Boolean verdict.
    ''' </summary>
    Public Delegate Function SecurityFunction(user As IUser, security As ISecurityProvider, functionParameters As Dictionary(Of String, Object)) As Boolean


    Public Class ListSeperator
        Inherits Attribute

        ''' <summary>
        ''' This untyped field starts as a semicolon, but the only constructor always overwrites it
        ''' with its argument.
        ''' </summary>
        Private seperator = ";"
        Public Sub New(seperator As String)
            Me.seperator = seperator
        End Sub

        Public Function getSeperator() As String
            Return Me.seperator
        End Function
    End Class

End Class
