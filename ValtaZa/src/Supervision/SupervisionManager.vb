Imports AocCommon.Telephony.CTI.XmlSrv
Imports AocCommon.Telephony.CTI
Namespace Supervision

Public Class SupervisionManager

    Private WithEvents m_Sites As SiteCollection
    Private m_CSNetwork As AocCS.CSNetwork
    Private mvarSessionEntryID As String, m_LanralinCS As AocCS.CaocCentralServices, m_Session As Session

    Public Function Connect() As Boolean
        Return Connect(False)
    End Function

    Public Function Connect(ByVal bLocalOnly As Boolean) As Boolean
        ' Without AocCentralServices set, nothing happens and the result is False.
        If Not (m_LanralinCS Is Nothing) Then
            Dim cn As AocCS.CSNode
            ' On a zero result, every non-Nothing node of the network is added to PbxList as a new
            ' Site. A nonzero result returns False before any site is connected.
            If m_LanralinCS.GetNetworkGlobalProperties(bLocalOnly, m_CSNetwork) = 0 Then
                If Not (m_CSNetwork Is Nothing) Then


                    Dim nodes() As AocCS.CSNode = Nothing
                    If m_CSNetwork.getNodes(nodes) = 0 Then
                        If Not (nodes Is Nothing) Then
                            For Each cn In nodes
                                If Not (cn Is Nothing) Then
                                    PbxList.AddSite(New Site(cn, PbxList))
                                End If
                            Next
                        End If
                    End If
                End If
            Else
                Return False
            End If

            ' In local mode, only the first site whose Location is Local is connected, by GUID. If
            ' there is none, nothing is connected and the call still returns True. The True result
            ' never reflects whether individual sites connected.
            If bLocalOnly Then
                ' Look for the local site only
                Dim st As Site
                For Each st In PbxList
                    If Not (st Is Nothing) AndAlso st.Location = SiteLocation.Local Then
                        PbxList.Connect(st.GUID)
                        Exit For
                    End If
                Next
            Else
                PbxList.Connect()
            End If
            Return True
        End If
        Return False
    End Function

    Public Function Connect(ByVal SiteGuid As String) As Boolean
        Return PbxList.Connect(SiteGuid)
    End Function


    ''' <summary>
    ''' The collection is created on first access with this manager as its owner. Every Connect and
    ''' Disconnect overload goes through this property.
    ''' </summary>
    Public ReadOnly Property PbxList() As SiteCollection
        Get
            If m_Sites Is Nothing Then
                m_Sites = New SiteCollection(Me)
            End If
            Return m_Sites
        End Get
    End Property


    Public Function Disconnect() As Boolean
        'instance di classe, ogni classe ha già il proprio metodo "disconnect" 
        'che provvede anche alla deniziazione delle elementi della classe

        PbxList.Disconnect()

        ' Clearing after disconnecting means the next Connect rebuilds the site list from the
        ' network nodes.
        PbxList.ClearSites()
        Return True
    End Function

    Public Function Disconnect(ByVal Site As String) As Boolean
        ' Only the first site whose Name matches is disconnected. The result is True even when no
        ' site matches.
        For Each st As Site In Me.PbxList
            If st.Name = Site Then
                st.Disconnect()
                Exit For
            End If
        Next
        Return True
    End Function

    Public Function Refresh() As Boolean

    End Function

    Public Property SessionEntryID() As String
        Get
            Return mvarSessionEntryID
        End Get
        Set(ByVal Value As String)
            mvarSessionEntryID = Value
        End Set
    End Property

    Public Property AocCentralServices() As AocCS.CaocCentralServices
        Get
            Return m_LanralinCS
        End Get
        Set(ByVal value As AocCS.CaocCentralServices)
            m_LanralinCS = value
        End Set
    End Property

    Public Property Session() As Session
        Get
            Return m_Session
        End Get
        Set(ByVal value As Session)
            m_Session = value
        End Set
    End Property

End Class

End Namespace
