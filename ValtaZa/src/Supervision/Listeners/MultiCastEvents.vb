' Declares four parameterless Sub delegate types. Their signatures match, yet each is a distinct
' type, so an instance of one cannot be assigned to another without wrapping its target method in
' a new delegate.
#Region "Imports"
Imports System.Net.Sockets
Imports System.Web.Services
Imports System.Web.Services.Protocols

Imports System.Xml.Serialization

Imports AocCommon.Telephony.BusinessBaseComponents
Imports AocCommon.Telephony.BCComponents
Imports AocCommon
Imports PriritecExtentionCommon

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Logging

#End Region

Namespace Supervision.Listeners

#Region "DelegateThreadFinished"
    Public Delegate Sub DelegateThreadFinished()
#End Region

#Region "DelegateSynchronize"
    Public Delegate Sub DelegateSynchronize()
#End Region

#Region "DelegateSupervise"
    Public Delegate Sub DelegateSupervise()
#End Region

#Region "DelegateUnSupervise"
    Public Delegate Sub DelegateUnSupervise()
#End Region

End Namespace
