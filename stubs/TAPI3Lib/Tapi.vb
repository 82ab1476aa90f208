' Stand-in for Windows TAPI 3 (tapi3.dll), the host's telephony service: the TAPI object with
' one address that translates canonical numbers by the current dialing location, the dialing
' locations, and the collection they come in. Members the client calls only.

Public Interface TAPI
    Sub Initialize()
    Sub Shutdown()
    ReadOnly Property Addresses() As Object
End Interface

Public Class TAPIClass
    Implements TAPI

    Private m_addresses As New ArrayList

    ' The stand-in has a single address
    Public Sub Initialize() Implements TAPI.Initialize
        m_addresses = New ArrayList(New Object() {New TapiAddress})
    End Sub

    Public Sub Shutdown() Implements TAPI.Shutdown
        m_addresses = New ArrayList
    End Sub

    Public ReadOnly Property Addresses() As Object Implements TAPI.Addresses
        Get
            Return New TapiCollection(m_addresses)
        End Get
    End Property

End Class

Public Interface ITCollection
    Inherits IEnumerable
    Default ReadOnly Property Item(ByVal index As Integer) As Object
End Interface

Public Interface ITAddressTranslation
    Function TranslateAddress(ByVal pAddressToTranslate As String, ByVal lCard As Integer, ByVal lTranslateOptions As Integer) As ITAddressTranslationInfo
    Sub TranslateDialog(ByVal hwndOwner As Integer, ByVal pAddressIn As String)
    ReadOnly Property Locations() As Object
End Interface

Public Interface ITLocationInfo
    ReadOnly Property PermanentLocationID() As Integer
    ReadOnly Property LocalAccessCode() As String
    ReadOnly Property LongDistanceAccessCode() As String
    ReadOnly Property CountryCode() As Integer
    ReadOnly Property CityCode() As String
    ReadOnly Property CountryID() As Integer
End Interface

Public Interface ITAddressTranslationInfo
    ReadOnly Property DialableString() As String
    ReadOnly Property TranslationResults() As Integer
End Interface

''' <summary>
''' A 1-based collection, as COM collections are.
''' </summary>
Friend Class TapiCollection
    Implements ITCollection

    Private m_items As ArrayList

    Friend Sub New(ByVal items As ArrayList)
        m_items = items
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Object Implements ITCollection.Item
        Get
            Return m_items(index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_items.GetEnumerator()
    End Function

End Class

Friend Class TapiAddress
    Implements ITAddressTranslation

    ' The card is not used: the stand-in has no calling cards
    Public Function TranslateAddress(ByVal pAddressToTranslate As String, ByVal lCard As Integer, ByVal lTranslateOptions As Integer) As ITAddressTranslationInfo Implements ITAddressTranslation.TranslateAddress
        Dim results As Integer
        Dim dialable As String = DialingRules.CurrentLocation().Translate(pAddressToTranslate, lTranslateOptions, results)
        Return New TranslationInfo(dialable, results)
    End Function

    ' No user interface in the stand-in: the dialing locations are set in the registry
    Public Sub TranslateDialog(ByVal hwndOwner As Integer, ByVal pAddressIn As String) Implements ITAddressTranslation.TranslateDialog
    End Sub

    Public ReadOnly Property Locations() As Object Implements ITAddressTranslation.Locations
        Get
            Return New TapiCollection(DialingRules.ReadLocations())
        End Get
    End Property

End Class

Friend Class TranslationInfo
    Implements ITAddressTranslationInfo

    Private m_dialable As String
    Private m_results As Integer

    Friend Sub New(ByVal dialable As String, ByVal results As Integer)
        m_dialable = dialable
        m_results = results
    End Sub

    Public ReadOnly Property DialableString() As String Implements ITAddressTranslationInfo.DialableString
        Get
            Return m_dialable
        End Get
    End Property

    Public ReadOnly Property TranslationResults() As Integer Implements ITAddressTranslationInfo.TranslationResults
        Get
            Return m_results
        End Get
    End Property

End Class
