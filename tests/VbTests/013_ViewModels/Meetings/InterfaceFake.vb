Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' <summary>
''' Test stand-in for an interface the program hands in: a member answers what the test put under
''' its name (a property getter as get_Name). Any other member returns an empty sequence, a fake of
''' the interface it returns, or its type's default.
''' </summary>
Public Class InterfaceFake(Of T As Class)
    Inherits RealProxy

    Private ReadOnly _answers As New Dictionary(Of String, Func(Of Object(), Object))

    Public Sub New()
        MyBase.New(GetType(T))
    End Sub

    Public Function Answer(name As String, value As Func(Of Object(), Object)) As InterfaceFake(Of T)
        _answers(name) = value
        Return Me
    End Function

    Public ReadOnly Property Instance As T
        Get
            Return DirectCast(GetTransparentProxy(), T)
        End Get
    End Property

    Public Overrides Function Invoke(msg As IMessage) As IMessage
        Dim methodCall = DirectCast(msg, IMethodCallMessage)
        Dim returnType = DirectCast(methodCall.MethodBase, MethodInfo).ReturnType
        Dim value As Func(Of Object(), Object) = Nothing
        Dim result As Object = Nothing
        If _answers.TryGetValue(methodCall.MethodName, value) Then
            result = value(methodCall.Args)
        ElseIf returnType.IsGenericType AndAlso returnType.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )) Then
            result = Array.CreateInstance(returnType.GetGenericArguments()(0), 0)
        ElseIf returnType.IsInterface Then
            result = DirectCast(Activator.CreateInstance(GetType(InterfaceFake(Of )).MakeGenericType(returnType)), RealProxy).GetTransparentProxy()
        ElseIf returnType.IsValueType AndAlso returnType IsNot GetType(Void) Then
            result = Activator.CreateInstance(returnType)
        End If
        Return New ReturnMessage(result, Nothing, 0, methodCall.LogicalCallContext, methodCall)
    End Function

End Class
