' Builds the WebProxy used for outgoing web requests, first from the assembly configuration when
' the object is constructed and later from explicit values passed to SetProxyParameters. Both
' paths write the same m_Proxy field that the Proxy property exposes. Only the explicit path
' raises ProxyChange, so listeners hear about later replacements but not about the initial proxy.
' Failures in either path are logged and returned as False rather than thrown.
Imports System.Net
Imports CSBASE
Imports AocCommon
Namespace Configuration


    '***************************************************************************
    ' Description : Proxy settings
    '***************************************************************************
    ''' <summary>
    ''' Proxy Settings
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ProxySettings

        ''' <summary>
        ''' Raised only by SetProxyParameters after m_Proxy has been replaced, so handlers should
        ''' read Proxy again rather than keep the earlier instance.
        ''' </summary>
        Public Event ProxyChange As EventHandler

        Private m_Proxy As WebProxy


        ''' <summary>
        ''' Last values accepted by SetProxyParameters; login and password are applied as proxy
        ''' credentials only while that method builds a new proxy.
        ''' </summary>
        Private m_strProxyAddress As String = String.Empty
        Private m_iProxyPort As Integer
        Private m_strProxyLogin As String = String.Empty
        Private m_strProxyPassword As String = String.Empty

        Public Sub New()
            Initialise()
        End Sub

        ''' <summary>
        ''' Can be Nothing, because the constructor ignores the Boolean from Initialise. It is
        ''' Nothing when Initialise throws, or when a customized proxy is configured with an empty
        ''' address.
        ''' </summary>
        Public ReadOnly Property Proxy() As WebProxy
            Get
                Proxy = m_Proxy
            End Get
        End Property

        Private Function Initialise() As Boolean

            Try

                ' Read Config File  Proxy
                Dim AssemblySettings As New AssemblySettings
                MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, "Reading config file")
                ' A flag is on only for the exact lowercase text "true"; any other value,
                ' including "True", counts as off.
                Dim bUseDefaultProxy As Boolean = AssemblySettings("usedefaultproxy").Equals("true")
                Dim bBypassProxyForLocalAddr As Boolean = AssemblySettings("bypasslocal").Equals("true")
                Dim bCustomizedProxy As Boolean = AssemblySettings("usecustomizedproxy").Equals("true")
                ' Proxy
                Dim strProxyAddress As String = AssemblySettings.Item("proxyaddress")
                Dim iProxyPort As Integer = 0
                ' Convert port
                If Not (AssemblySettings("proxyport").Length = 0) Then
                    ' A non-numeric port throws here, which skips the rest of the method and
                    ' leaves m_Proxy unassigned.
                    iProxyPort = Convert.ToInt32(AssemblySettings("proxyport"))
                End If
                MyGLog.AddSeparator(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, "ProxySettings.Initialise")
                MyGLog.AddParameter(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, Context.NONE, "", "Use Default Proxy", bUseDefaultProxy.ToString())
                MyGLog.AddParameter(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, Context.NONE, "", "ByPass Local Addr", bBypassProxyForLocalAddr.ToString())
                MyGLog.AddParameter(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, Context.NONE, "", "Customized Proxy", bCustomizedProxy.ToString())
                MyGLog.AddParameter(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, Context.NONE, "", "Proxy Address", strProxyAddress.ToString())
                MyGLog.AddParameter(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, Context.NONE, "", "Proxy Port", iProxyPort.ToString())
                MyGLog.AddSeparatorEnd(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3)


                ' The default proxy takes precedence, so usecustomizedproxy is ignored when
                ' usedefaultproxy is also true. With neither flag set, a WebProxy created without
                ' an address is used.
                If bUseDefaultProxy Then
                    m_Proxy = New WebProxy(WebProxy.GetDefaultProxy.Address, bBypassProxyForLocalAddr)
                ElseIf bCustomizedProxy Then
                    If strProxyAddress.Length <> 0 Then
                        If iProxyPort > 0 Then
                            Dim strProxyURI As String = "http://" & strProxyAddress & ":" & iProxyPort & "/"
                            m_Proxy = New WebProxy(strProxyURI, bBypassProxyForLocalAddr)
                        Else
                            m_Proxy = New WebProxy(strProxyAddress, bBypassProxyForLocalAddr)
                        End If
                    End If
                Else
                    m_Proxy = New WebProxy
                End If
                Return True
            Catch ex As Exception
                MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.ERROR, Category.FUNCTIONAL, "Exception thown initialising proxy configuration:")
                MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.ERROR, Category.FUNCTIONAL, ex.Message)
                Return False
            End Try


        End Function

        ' <summary>
        ' Set Netwok proxy
        ' </summary>
        ' <param name="strIPAddress"></param>
        ' <param name="iPort"></param>
        ' <param name="strLogin"></param>
        ' <param name="strPassword"></param>
        ' <returns></returns>
        ' <remarks>Login and password are kept for future use</remarks>
        Public Function SetProxyParameters(ByVal strIPAddress As String, ByVal iPort As Integer, ByVal strLogin As String, ByVal strPassword As String) As Boolean
            Try
                MyGLog.AddParameter(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, Context.NONE, "strIPAddress", "ip address", strIPAddress)
                MyGLog.AddParameter(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, Context.NONE, "iPort", "port", iPort.ToString)


                ' An empty address is rejected before anything is stored, so the previous settings
                ' and proxy stay in effect.
                If strIPAddress.Length = 0 Then
                    MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.ERROR, Category.INFO_3, "The proxy name is not valid !")
                    Return False
                End If
                ' Keep Connection Settings
                m_strProxyAddress = strIPAddress
                m_iProxyPort = iPort
                m_strProxyLogin = strLogin
                m_strProxyPassword = strPassword

                ' A port of 0 still stores the new values and returns True, but it keeps the
                ' current proxy and raises no ProxyChange.
                If (Not m_strProxyAddress.Length = 0) And (Not m_iProxyPort = 0) Then
                    ' Unlike Initialise, this path gives WebProxy the host and port separately and
                    ' sets no bypass for local addresses.
                    m_Proxy = New WebProxy(m_strProxyAddress, m_iProxyPort)
                    ' Credentials are attached only for a non-empty login; a password given
                    ' without a login is never applied.
                    If (m_strProxyLogin.Length <> 0) Then
                        m_Proxy.Credentials = New NetworkCredential(m_strProxyLogin, m_strProxyPassword)
                    End If
                    RaiseEvent ProxyChange(Me, New EventArgs)
                End If
                Return True
            Catch ex As Exception
                MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.ERROR, Category.FUNCTIONAL, "Exception thown setting proxy configuration:")
                MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.ERROR, Category.FUNCTIONAL, ex.Message)
                Return False
            End Try

        End Function
    End Class


End Namespace
