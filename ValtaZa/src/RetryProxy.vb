''' <summary>
''' Proxy that retries a call once after a keep-alive failure.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class RetryProxy
    Inherits System.Runtime.Remoting.Proxies.RealProxy

    Private m_target As MarshalByRefObject

    Public Sub New(ByVal target As MarshalByRefObject)
        ' Associates a proxy with the specified type.
        MyBase.New(target.GetType)
        ' Save target
        m_target = target
    End Sub

    ''' <summary>
    ''' ExecuteMessage puts a failure into the return message instead of throwing it, so
    ''' msg.Exception has to be inspected. Only a WebException with status KeepAliveFailure leads to
    ''' a second attempt. The result of that retry is returned as it is, success or not, so a call
    ''' runs at most twice.
    ''' </summary>
    Public Overrides Function Invoke(ByVal message As System.Runtime.Remoting.Messaging.IMessage) As System.Runtime.Remoting.Messaging.IMessage
        ' Create the message sink and forward to message
        Dim msg As System.Runtime.Remoting.Messaging.IMethodReturnMessage = System.Runtime.Remoting.RemotingServices.ExecuteMessage(m_target, CType(message, System.Runtime.Remoting.Messaging.IMethodCallMessage))

        ' Check KeepAlive activity
        If Not msg.Exception Is Nothing AndAlso TypeOf (msg.Exception) Is System.Net.WebException Then
            Dim ex As System.Net.WebException = DirectCast(msg.Exception, System.Net.WebException)
            ' Check type of the exception
            If (ex.Status = System.Net.WebExceptionStatus.KeepAliveFailure) Then
                Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Warning, AocCommon.Category.Network, "KeepAliveFailure occured, retrying...")
                ' The same call message is sent again to the same target, with the original
                ' arguments.
                msg = System.Runtime.Remoting.RemotingServices.ExecuteMessage(m_target, CType(message, System.Runtime.Remoting.Messaging.IMethodCallMessage))
            End If
        End If

        ' Return return message
        Return msg
    End Function

    ''' <summary>
    ''' IsSubclassOf is strict, so passing MarshalByRefObject itself is rejected.
    ''' Activator.CreateInstance needs a public parameterless constructor on targetType.
    ''' </summary>
    Public Shared Function CreateProxy(ByVal targetType As Type) As Object

        If targetType.IsSubclassOf(GetType(System.MarshalByRefObject)) Then
            Dim target As MarshalByRefObject = CType(System.Activator.CreateInstance(targetType), MarshalByRefObject)
            Dim proxy As New RetryProxy(target)
            Return (proxy.GetTransparentProxy)
        End If
        Throw New ArgumentException("The type must be a derived from MarshalByRefObject")
    End Function
End Class
