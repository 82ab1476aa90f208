' Part of the stand-in of the PBX's XML API: the XmlPhone operations, on the state of its lines.
' Each method has the name and parameters of the library's proxy method it answers.
Imports ValtaZa.PhoneService

Partial Public Class PhoneHandler
    Public Const UnknownSession As Integer = 55
    Protected ReadOnly m_pbx As Pbx

    Public Sub New(ByVal pbx As Pbx)
        m_pbx = pbx
    End Sub

    Public Shared Function Status(ByVal code As Integer, ByVal label As String) As AlcStatus
        Dim s As New AlcStatus()
        s.code = code
        s.label = label
        Return s
    End Function

    Private Shared Function SessionUnknown() As AlcStatus
        Return Status(UnknownSession, "Unknown session")
    End Function

    ' The line of a session, or Nothing when the PBX does not know the session.
    Private Function LineOf(ByVal sessionId As String) As User
        Dim session As PbxSession = m_pbx.Session(sessionId)
        Return If(session Is Nothing, Nothing, session.User)
    End Function

    Private Function Known(ByVal sessionId As String) As AlcStatus
        If m_pbx.Session(sessionId) Is Nothing Then Return SessionUnknown()
        Return Status(0, "OK")
    End Function

    Public Function login(ByVal invoke As UserLogin) As AlcLogonResult
        Dim result As New AlcLogonResult()
        Dim user As User = m_pbx.UserByLogin(invoke.loginName)
        If user Is Nothing OrElse user.Password <> invoke.password Then Throw New ArgumentException("Bad login or password")
        result.status = Status(0, "OK")
        result.sessionId = m_pbx.OpenSession(user, "phone").Id
        result.userName = user.Login
        result.name = user.Name
        result.lineNumber = user.Number
        Return result
    End Function

    Public Function logout(ByVal sessionId As String) As AlcStatus
        Dim s As AlcStatus = Known(sessionId)
        m_pbx.CloseSession(sessionId)
        Return s
    End Function

    Public Function subscribe(ByVal invoke As SubscribeInvoke) As AlcStatus
        Dim session As PbxSession = m_pbx.Session(invoke.sessionId)
        If session Is Nothing Then Return SessionUnknown()
        If Not m_pbx.Subscribe(session, invoke.subscribeId) Then Return Status(2, "Unknown subscription")
        Dim state As New PhoneStaticStateEvent2()
        state.sessionId = session.Id
        state.content = New AlcStaticState2()
        state.content.outOfServiceLogic = session.User.OutOfService
        m_pbx.Send(session, SoapCodec.Phone, "e_phoneStaticState2", state)
        Return Status(0, "OK")
    End Function

    Public Function unsubscribe(ByVal sessionId As String) As AlcStatus
        Dim session As PbxSession = m_pbx.Session(sessionId)
        If session Is Nothing Then Return SessionUnknown()
        session.SubscribeId = -1
        Return Status(0, "OK")
    End Function

    Public Function getDeviceStatus(ByVal sessionId As String) As DeviceStatusResult
        Dim result As New DeviceStatusResult()
        result.status = Known(sessionId)
        Return result
    End Function

    Public Function getStaticState(ByVal sessionId As String) As AlcStaticState
        Dim session As PbxSession = m_pbx.Session(sessionId)
        Return If(session Is Nothing, Nothing, session.User.StaticState)
    End Function

    ' The new static state goes to the user's subscribed phone sessions.
    Protected Sub StaticStateChanged(ByVal user As User)
        m_pbx.OnLineChanged(user)
        m_pbx.Notify(user, "phone", SoapCodec.Phone, "e_phoneStaticState", Function(s As PbxSession)
                                                                          Dim e As New PhoneStaticStateEvent()
                                                                          e.sessionId = s.Id
                                                                          e.content = user.StaticState
                                                                          Return e
                                                                      End Function)
    End Sub

    Public Sub setForwardState(ByVal pForwardState As AlcForwardState)
        Dim session As PbxSession = m_pbx.Session(pForwardState.sessionId)
        If session Is Nothing Then Return
        pForwardState.sessionId = Nothing
        session.User.StaticState.forwardState = pForwardState
        StaticStateChanged(session.User)
    End Sub

    Public Sub setDoNotDisturbState(ByVal sessionId As String, ByVal pDoNotDisturbActivated As Boolean)
        Dim session As PbxSession = m_pbx.Session(sessionId)
        If session Is Nothing Then Return
        session.User.StaticState.doNotDisturbActivated = pDoNotDisturbActivated
        StaticStateChanged(session.User)
    End Sub

    ' Nomadic mode: the line's calls go to a home number; the new state goes out as an event.
    Private Function SetNomad(ByVal sessionId As String, ByVal homeNumber As String) As AlcStatus
        Dim session As PbxSession = m_pbx.Session(sessionId)
        If session Is Nothing Then Return SessionUnknown()
        Dim user As User = session.User
        If homeNumber = "" AndAlso user.NomadNumber = "" Then Return Status(3, "Not in nomadic mode")
        If homeNumber = user.Number Then Return Status(4, "Home number is the line itself")
        user.NomadNumber = homeNumber
        m_pbx.OnLineChanged(user)
        m_pbx.Notify(user, "phone", SoapCodec.Phone, "e_nomadeState", Function(s As PbxSession)
                                                                     Dim e As New NomadeStateEvent()
                                                                     e.sessionId = s.Id
                                                                     e.state = If(homeNumber = "", NomadMode.local, NomadMode.privatePhone)
                                                                     e.homeNumber = homeNumber
                                                                     Return e
                                                                 End Function)
        Return Status(0, "OK")
    End Function

    Public Function nomadLogin(ByVal invoke As NomadLogin) As AlcStatus
        If String.IsNullOrEmpty(invoke.homeNumber) Then Return Status(5, "No home number")
        Return SetNomad(invoke.sessionId, invoke.homeNumber)
    End Function

    Public Function nomadLogout(ByVal sessionId As String) As AlcStatus
        Return SetNomad(sessionId, "")
    End Function
End Class
