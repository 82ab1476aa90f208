' Abstract base for listeners that receive supervision events for one site over HTTP/SOAP. It
' keeps connection and disposal flags, host and port strings, a web proxy, and the supervision and
' application service clients. Subclasses supply the subscribe, unsubscribe, snapshot and dispose
' behaviour.
Option Explicit On 

Imports System.Net
Imports System.Web.Services.Protocols
Imports ValtaZa.supervision
Imports ValtaZa.supervisionService
Imports CSBase.XMLServices.XMLCreator
Imports CSBase.XMLServices.XMLSearcher

Imports ValtaZa.AppService
Imports aocCommon.MyGeneralTools
Imports aocCommon

Namespace Supervision.Listeners
    Public MustInherit Class HttpSoapEventListener

#Region "Site internal struct"
        ''' <summary>
        ''' Protected so that subclasses can record whether their subscription is currently active.
        ''' </summary>
        Protected m_bIsConnected As Boolean = False

        Private WithEvents m_SoapEvent As OtsSoapEvent

#End Region

        Private m_site As Site 'to hold details of site we are listening to.

        Protected m_disposed As Boolean = False

        Private m_Hostname As String
        Private m_Port As String

        Private m_WebProxy As IWebProxy

        Private m_SupervisionService As XmlSupervisionService
        Private m_AppService As XmlAppService

#Region "Private Methods"

        ''' <summary>
        ''' Subclasses release their resources here, and can use m_disposed to guard against
        ''' disposing twice.
        ''' </summary>
        Protected MustOverride Sub Dispose(ByVal disposing As Boolean)

#End Region

#Region "Public Methods"

        Public MustOverride Sub Subscribe()

        Public MustOverride Sub UnSubscribe()

        Public MustOverride Sub Snapshot()

#End Region

    End Class
End Namespace
