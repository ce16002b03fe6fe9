' Wraps one reflected web-function method with its WebFunction attribute and an optional
' security-check method, and builds one ApiMethodParameter per declared parameter in the
' constructor. Invoke and InvokeSecureFunction both call their target with Nothing as the
' instance, so both methods must be Shared, and each receives the argument array the caller passes
' in.
Option Strict On
Option Explicit On
Imports System.Reflection

Public Class ApiMethod
    Private m_Method As MethodInfo
    Public ReadOnly Property Method As MethodInfo
        Get
            Return m_Method
        End Get
    End Property

    Private m_Attribute As WebFunction
    Public ReadOnly Property Attribute As WebFunction
        Get
            Return m_Attribute
        End Get
    End Property

    Private m_SecurityFunction As MethodInfo
    Public ReadOnly Property SecurityFunction As MethodInfo
        Get
            Return m_SecurityFunction
        End Get
    End Property

    Private m_MethodParameters As List(Of ApiMethodParameter)
    Public ReadOnly Property MethodParameters As List(Of ApiMethodParameter)
        Get
            Return m_MethodParameters
        End Get
    End Property

    Public Sub New(ByVal method As MethodInfo, attribute As WebFunction, securityFunc As MethodInfo)
        m_Method = method
        m_Attribute = attribute
        m_SecurityFunction = securityFunc

        Dim mParams = method.GetParameters()
        ' The list keeps the order of GetParameters, which is declaration order, so entry i
        ' describes the i-th element of the array given to Invoke.
        m_MethodParameters = New List(Of ApiMethodParameter)(mParams.Length)

        For Each param In mParams
            m_MethodParameters.Add(New ApiMethodParameter(param))
        Next
    End Sub

    Public Function Invoke(ByVal params() As Object) As Object
        ' The params array must match the method's parameters in count, order and type, or
        ' reflection throws.
        Return Method.Invoke(Nothing, params)
    End Function

    Public Function InvokeSecureFunction(ByVal params() As Object) As Boolean
        If SecurityFunction IsNot Nothing Then
            ' The security method gets the same kind of argument array, and its result must
            ' convert to Boolean through CBool.
            Return CBool(SecurityFunction.Invoke(Nothing, params))
        End If

        ' With no security function, the check always passes.
        Return True
    End Function

    Public Overrides Function ToString() As String
        ' Yields e.g. "TORTERIO.BLL.WebApiBase.ApiMethod /area/Name", with the method name used
        ' when functionName is blank.
        Return Me.GetType().ToString() & " /" & Attribute.bereich & "/" & If(String.IsNullOrWhiteSpace(Attribute.functionName), Method.Name, Attribute.functionName)
    End Function
End Class
