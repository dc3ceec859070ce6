Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports Microsoft.VisualBasic.CompilerServices

Namespace FenvoZa.Launcher64
''' <summary>
''' Makes the Redemption objects the handlers use (a SafeMailItem for an Outlook item, an RDO
''' session) from the installed Redemption library, found by its ProgId, and hands each one back
''' under the interface the handler declares. The object is reached through that interface by member
''' name, as through the library's dispatch interface; an object it returns comes back under the
''' interface the member declares, and one passed in is handed over as the library's own.
''' </summary>
Public NotInheritable Class RedemptionLoader

    Private Sub New()
    End Sub

    Public Shared Function new_SafeMailItem() As Redemption.SafeMailItem
        Return CType(Create("Redemption.SafeMailItem", GetType(Redemption.SafeMailItem)), Redemption.SafeMailItem)
    End Function

    Public Shared Function new_RDOSession() As Redemption.RDOSession
        Return CType(Create("Redemption.RDOSession", GetType(Redemption.RDOSession)), Redemption.RDOSession)
    End Function

    Private Shared Function Create(progId As String, asInterface As Type) As Object
        Return New DispatchProxy(asInterface, CreateObject(progId)).GetTransparentProxy()
    End Function

    ''' <summary>
    ''' Calls the interface's members on the library object by name.
    ''' </summary>
    Private NotInheritable Class DispatchProxy
        Inherits RealProxy

        Private ReadOnly _target As Object

        Public Sub New(asInterface As Type, target As Object)
            MyBase.New(asInterface)
            _target = target
        End Sub

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim callMessage As IMethodCallMessage = DirectCast(msg, IMethodCallMessage)
            Dim method As MethodInfo = DirectCast(callMessage.MethodBase, MethodInfo)
            Dim args As Object() = callMessage.Args
            For i As Integer = 0 To args.Length - 1
                If args(i) IsNot Nothing AndAlso RemotingServices.IsTransparentProxy(args(i)) Then
                    Dim inner As DispatchProxy = TryCast(RemotingServices.GetRealProxy(args(i)), DispatchProxy)
                    If inner IsNot Nothing Then args(i) = inner._target
                End If
            Next
            Try
                Dim result As Object = Nothing
                If method.DeclaringType Is GetType(Object) Then
                    result = method.Invoke(_target, args)
                ElseIf method.IsSpecialName AndAlso method.Name.StartsWith("set_") Then
                    NewLateBinding.LateSet(_target, Nothing, method.Name.Substring(4), args, Nothing, Nothing)
                ElseIf method.IsSpecialName AndAlso method.Name.StartsWith("get_") Then
                    result = NewLateBinding.LateGet(_target, Nothing, method.Name.Substring(4), args, Nothing, Nothing, Nothing)
                ElseIf method.ReturnType Is GetType(Void) Then
                    NewLateBinding.LateCall(_target, Nothing, method.Name, args, Nothing, Nothing, Nothing, True)
                Else
                    result = NewLateBinding.LateGet(_target, Nothing, method.Name, args, Nothing, Nothing, Nothing)
                End If
                If result IsNot Nothing AndAlso method.ReturnType.IsInterface AndAlso Not method.ReturnType.IsInstanceOfType(result) Then
                    result = New DispatchProxy(method.ReturnType, result).GetTransparentProxy()
                End If
                Return New ReturnMessage(result, Nothing, 0, callMessage.LogicalCallContext, callMessage)
            Catch ex As TargetInvocationException
                Return New ReturnMessage(ex.InnerException, callMessage)
            Catch ex As Exception
                Return New ReturnMessage(ex, callMessage)
            End Try
        End Function
    End Class

End Class
End Namespace
