' Part of the stand-in of the PBX's XML API: its users, read from a small data file, their
' sessions, their state, and the event channels that carry the state changes to the sessions
' subscribed to them.
Imports System.Net
Imports System.Text
Imports System.Xml
Imports ValtaZa.PhoneService

Partial Public Class User
    Public Login As String
    Public Password As String
    Public Number As String
    Public Name As String
    Public VoiceMailNumber As String
    Public VoiceMailPassword As String
    Public StaticState As New AlcStaticState()
    Public NomadNumber As String = ""
    ' The service state the line reports when a session subscribes.
    Public OutOfService As Boolean
    ' The user's side of each call on the line.
    Public Calls As New List(Of PbxCall)

    ' A new line has no forward.
    Public Sub New()
        StaticState.forwardState = New AlcForwardState()
        StaticState.forwardState.type = AlcForwardType.NO_FORWARD
        StaticState.forwardState.targetType = AlcForwardTargetType.NONE
    End Sub
End Class

' One side of a call: the PBX's callRef, the other party's number, and the state on this side.
Public Class PbxCall
    Public Ref As Long
    Public Party As String
    Public State As CallState
    Public Incoming As Boolean
    Public Internal As Boolean
End Class

' A session opened by a login; SubscribeId is the event channel it is attached to, or -1.
Public Class PbxSession
    Public Id As String
    Public User As User
    Public Kind As String
    Public SubscribeId As Long = -1
End Class

' One open startSubscribeApp response: each event is a SOAP envelope ended by STX.
Public Class EventChannel
    Public ReadOnly Id As Long
    Private ReadOnly m_response As HttpListenerResponse
    Public Closed As Boolean

    Public Sub New(ByVal id As Long, ByVal response As HttpListenerResponse)
        Me.Id = id
        m_response = response
        m_response.ContentType = "text/xml; charset=utf-8"
        m_response.SendChunked = True
    End Sub

    Public Sub Send(ByVal message As String)
        SyncLock Me
            If Closed Then Return
            Try
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(message & ChrW(2))
                m_response.OutputStream.Write(bytes, 0, bytes.Length)
                m_response.OutputStream.Flush()
            Catch ex As Exception
                Closed = True
            End Try
        End SyncLock
    End Sub

    Public Sub Close()
        SyncLock Me
            If Closed Then Return
            Closed = True
            Try
                m_response.Close()
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
End Class

Partial Public Class Pbx
    Public ReadOnly Users As New List(Of User)
    ' Raised after any change of a line's state (forward, DND, nomadic mode, calls).
    Public Event LineChanged(ByVal user As User)
    Private ReadOnly m_sessions As New Dictionary(Of String, PbxSession)
    Private ReadOnly m_channels As New Dictionary(Of Long, EventChannel)
    Private m_lastId As Long

    Public Sub New(ByVal dataFile As String)
        Dim doc As New XmlDocument()
        doc.Load(dataFile)
        For Each node As XmlElement In doc.SelectNodes("/users/user")
            Dim u As New User()
            u.Login = node.GetAttribute("login")
            u.Password = node.GetAttribute("password")
            u.Number = node.GetAttribute("number")
            u.Name = node.GetAttribute("name")
            u.VoiceMailNumber = node.GetAttribute("vmNumber")
            u.VoiceMailPassword = node.GetAttribute("vmPassword")
            Users.Add(u)
        Next
    End Sub

    Public Sub OnLineChanged(ByVal user As User)
        RaiseEvent LineChanged(user)
    End Sub

    Public Function NextId() As Long
        m_lastId += 1
        Return m_lastId
    End Function

    Public Function UserByLogin(ByVal login As String) As User
        Return Users.Find(Function(u) u.Login = login)
    End Function

    Public Function UserByNumber(ByVal number As String) As User
        Return Users.Find(Function(u) u.Number = number)
    End Function

    ' A new session of the given kind ("phone" or "mail") for the user.
    Public Function OpenSession(ByVal user As User, ByVal kind As String) As PbxSession
        Dim s As New PbxSession()
        s.Id = kind & NextId()
        s.User = user
        s.Kind = kind
        m_sessions(s.Id) = s
        Return s
    End Function

    ' The session of that id, or Nothing when the PBX does not know it.
    Public Function Session(ByVal id As String) As PbxSession
        Dim s As PbxSession = Nothing
        If id IsNot Nothing Then m_sessions.TryGetValue(id, s)
        Return s
    End Function

    Public Sub CloseSession(ByVal id As String)
        m_sessions.Remove(id)
    End Sub

    ' Opens an event channel on this response and sends the startSubscribeApp answer on it.
    Public Sub OpenEventChannel(ByVal response As HttpListenerResponse)
        Dim channel As EventChannel
        SyncLock Me
            channel = New EventChannel(NextId(), response)
            m_channels(channel.Id) = channel
        End SyncLock
        Dim result As New ValtaZa.AppService.StartSubscribeResult()
        result.status = New ValtaZa.AppService.AlcStatus()
        result.status.label = "OK"
        result.subscribeId = channel.Id
        channel.Send(SoapCodec.App.EventMessage("startSubscribeApp", result))
    End Sub

    ' Attaches a session to an open event channel; False when there is no such channel.
    Public Function Subscribe(ByVal s As PbxSession, ByVal subscribeId As Long) As Boolean
        SyncLock Me
            If Not m_channels.ContainsKey(subscribeId) OrElse m_channels(subscribeId).Closed Then Return False
        End SyncLock
        s.SubscribeId = subscribeId
        Return True
    End Function

    Public Function StopSubscribe(ByVal subscribeId As Long) As Boolean
        Dim channel As EventChannel = Nothing
        SyncLock Me
            If Not m_channels.TryGetValue(subscribeId, channel) Then Return False
            m_channels.Remove(subscribeId)
        End SyncLock
        channel.Close()
        Return True
    End Function

    ' Sends an event of the service of that codec to a session on its event channel, when it is
    ' subscribed.
    Public Sub Send(ByVal s As PbxSession, ByVal codec As SoapCodec, ByVal name As String, ByVal value As Object)
        Dim channel As EventChannel = Nothing
        SyncLock Me
            m_channels.TryGetValue(s.SubscribeId, channel)
        End SyncLock
        If channel IsNot Nothing Then channel.Send(codec.EventMessage(name, value))
    End Sub

    ' Sends an event, built for each session, to every session of that kind of the user.
    Public Sub Notify(ByVal user As User, ByVal kind As String, ByVal codec As SoapCodec, ByVal name As String, ByVal build As Func(Of PbxSession, Object))
        For Each s As PbxSession In New List(Of PbxSession)(m_sessions.Values)
            If s.User Is user AndAlso s.Kind = kind AndAlso s.SubscribeId <> -1 Then Send(s, codec, name, build(s))
        Next
    End Sub

    ' Ends every event stream, as a PBX does when the link drops.
    Public Sub DropEventChannels()
        Dim channels As List(Of EventChannel)
        SyncLock Me
            channels = New List(Of EventChannel)(m_channels.Values)
            m_channels.Clear()
        End SyncLock
        For Each channel As EventChannel In channels
            channel.Close()
        Next
    End Sub
End Class
