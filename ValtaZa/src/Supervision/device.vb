' Tracks one supervised telephone device: its owner's name and first name, its number and site, a
' call-state flag set, a forward-state flag set, and the forward and nomad destinations. Service
' data enters through UpdateDevice. It rebuilds the call flags from the dynamic and static parts
' of a supervision record, then rebuilds the forward flags from nomad mode and the static forward
' block, and writes each result back through the public properties. The four change-tracking
' properties raise ChangeEvent only when their value differs, so listeners see changes rather than
' every update. State is written before the forward part is computed and ForwardState is written
' last, so destination events raised during an update report the previous forward flags.
Option Strict Off
Option Explicit On
Imports werror = AocCommon.WError

Imports ValtaZa.SupervisionService
Imports AocCommon

Namespace Supervision

Public Class Device
    Private m_Name As String
    Private m_Firstname As String
    ''' <summary>
    ''' The flag sets start as Idle and None. The constructor does not touch them, so a new device
    ''' raises no event until its first differing assignment.
    ''' </summary>
    Private m_State As DeviceStates = DeviceStates.Idle
    Private m_ForwardState As DeviceForwardStates = DeviceForwardStates.None
    Private m_Destination As String
    Private m_NomadDestination As String

    Private m_Site As Site

    Private m_Number As String

    ''' <summary>Call this event when supervision event with device information has occured </summary>
    ''' <remarks></remarks>
    Public Event ChangeEvent(ByVal sender As Object, ByVal e As ChangeEventArgs)

    ''' <summary>Initialisation of a new device</summary>
    ''' <param name="name">Name of the device</param>
    ''' <param name="firstname">Firstname of user</param>
    ''' <param name="number">Phone number </param>
    ''' <param name="deviceSite">Site where is the device attached</param>    
    ''' <remarks></remarks>
    Public Sub New(ByVal name As String, ByVal firstname As String, ByVal number As String, ByVal deviceSite As Site)
        ' Fields are assigned directly rather than through the properties, so constructing a
        ' device raises no ChangeEvent. Both destinations start as empty strings, which gives the
        ' setters' comparisons a defined starting value.
        m_Site = deviceSite
        m_Name = name
        m_Firstname = firstname
        m_Number = number
        m_Destination = String.Empty
        m_NomadDestination = String.Empty
    End Sub

    ''' <summary>Name of the user attached to this device </summary>    
    Public Property Name() As String
        Get
            Name = m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    ''' <summary>Firstname of the user attached to this device</summary>    
    Public Property Firstname() As String
        Get
            Firstname = m_Firstname
        End Get
        Set(ByVal Value As String)
            m_Firstname = Value
        End Set
    End Property

    ''' <summary>State of a device</summary> 
    Public Property State() As DeviceStates
        Get
            State = m_State
        End Get
        Set(ByVal Value As DeviceStates)
            ' Assigning the current value writes nothing and raises nothing, so repeated identical
            ' updates stay silent.
            If m_State <> Value Then
                m_State = Value
                ' The arguments are built after the field is written, so they carry the new State
                ' together with the unchanged ForwardState.
                Dim e As ChangeEventArgs = New ChangeEventArgs
                e.ForwardState = m_ForwardState
                e.State = m_State
                RaiseEvent ChangeEvent(Me, e)
            End If
        End Set
    End Property

    ''' <summary>Forward State of a device </summary>
    Public Property ForwardState() As DeviceForwardStates
        Get
            ForwardState = m_ForwardState
        End Get
        Set(ByVal Value As DeviceForwardStates)
            ' Uses the same change test as State. The arguments again carry both flag sets, here
            ' the new ForwardState with the current State.
            If m_ForwardState <> Value Then
                m_ForwardState = Value
                Dim e As ChangeEventArgs = New ChangeEventArgs
                e.ForwardState = m_ForwardState
                e.State = m_State
                RaiseEvent ChangeEvent(Me, e)
            End If
        End Set
    End Property

    ''' <summary>Destination if device forward is enabled.</summary> 
    Public Property Destination() As String
        Get
            Destination = m_Destination
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so assigning
            ' Nothing while the destination is empty raises nothing and leaves the field empty.
            ' Only State and ForwardState go into the arguments, so a listener must read
            ' Destination from the sender to see what changed.
            If m_Destination <> Value Then
                m_Destination = Value
                Dim e As ChangeEventArgs = New ChangeEventArgs
                e.ForwardState = m_ForwardState
                e.State = m_State
                RaiseEvent ChangeEvent(Me, e)
            End If
        End Set
    End Property

    ''' <summary>Destination if device is in nomadic mode.</summary> 
    Public Property NomadDestination() As String
        Get
            Return m_NomadDestination
        End Get
        Set(ByVal Value As String)
            ' Follows the same rule as Destination: the arguments carry no destination, only the
            ' current flag sets.
            If m_NomadDestination <> Value Then
                m_NomadDestination = Value
                Dim e As ChangeEventArgs = New ChangeEventArgs
                e.ForwardState = m_ForwardState
                e.State = m_State
                RaiseEvent ChangeEvent(Me, e)
            End If
        End Set
    End Property

    ''' <summary>Site where is attached the device.</summary> 
    Public Property Site() As Site
        Get
            Site = m_Site
        End Get
        Set(ByVal Value As Site)
            m_Site = Value
        End Set
    End Property

    ''' <summary>Sumamrize the state of the device as conference, busy or idle</summary> 
    Public Function Refresh() As Boolean
    End Function

    ''' <summary>Phone number</summary>    
    Public Property Number() As String
        Get
            Number = m_Number
        End Get
        Set(ByVal Value As String)
            m_Number = Value
        End Set
    End Property

    ''' <summary>Subroutine to manage if we need to change device informations. </summary> 
    Public Function UpdateDevice(ByVal supervision As ValtaZa.SupervisionService.Supervision) As Boolean
        ' StateNew starts from the current State, so bits the record does not mention carry over
        ' from the last update. For example, the direction bits survive when callState is unknown.
        Dim StateNew As DeviceStates
        Dim ForwardNew As DeviceForwardStates
        StateNew = State
        ' supervision must not be Nothing, because it is dereferenced here without a check.
        ' Without dynamicState, the whole call picture is replaced by Idle. With dynamicState but
        ' no callState, StateNew keeps the current flags and only the Held and static steps below
        ' change it.
        If Not supervision.dynamicState Is Nothing Then
            If supervision.dynamicState.callStateSpecified Then
                Select Case supervision.dynamicState.callState
                    Case SupervisionService.CallState.init, SupervisionService.CallState.dialing, _
                         SupervisionService.CallState.active, SupervisionService.CallState.held, _
                         SupervisionService.CallState.conferenced, SupervisionService.CallState.recording, _
                         SupervisionService.CallState.waiting, SupervisionService.CallState.releasing
                        ' In-call states drop Alerted, Idle and Held and add Busy, leaving the
                        ' direction bits alone. Example: Alerted|Incoming|Internal followed by
                        ' callState active gives Busy|Incoming|Internal.
                        StateNew = (StateNew And Not DeviceStates.Alerted _
                        And Not DeviceStates.Idle _
                        And Not DeviceStates.Held) Or DeviceStates.Busy
                        'Put held state, but perhaps we should internaly code that state
                        'see also what do we detect for a deflect call, init, active then after deleted from user?
                    Case SupervisionService.CallState.ringingIncoming
                        ' An incoming ring sets Alerted and clears Idle, Held and Busy. The next
                        ' line then fixes the direction to Incoming.
                        StateNew = ((StateNew Or DeviceStates.Alerted) And Not DeviceStates.Idle _
                        And Not DeviceStates.Held _
                        And Not DeviceStates.Busy)
                        StateNew = (StateNew Or DeviceStates.Incoming) And Not DeviceStates.Outgoing
                    Case SupervisionService.CallState.ringingOutgoing
                        ' An outgoing ring is recorded as Busy, not Alerted, and the next line
                        ' sets the direction to Outgoing.
                        StateNew = ((StateNew Or DeviceStates.Busy) And Not DeviceStates.Idle _
                        And Not DeviceStates.Held _
                        And Not DeviceStates.Alerted)
                        StateNew = (StateNew Or DeviceStates.Outgoing) And Not DeviceStates.Incoming
                    ' unknown leaves StateNew as the current flags.
                    Case SupervisionService.CallState.unknown
                End Select
                ' And binds tighter than Or, so this tests (StateNew And Alerted) Or (StateNew And
                ' Busy). With Option Strict Off, a nonzero flag value converts to True. Any
                ' ringing or active device defaults to Internal here, and callType.external may
                ' override that below. Because unknown keeps the old bits, a device that was
                ' already Busy is also reset to Internal.
                If StateNew And DeviceStates.Alerted Or StateNew And DeviceStates.Busy Then
                    StateNew = StateNew And Not DeviceStates.External
                    StateNew = StateNew Or DeviceStates.Internal
                End If
                If Not (supervision.dynamicState.callType Is Nothing) Then
                    If supervision.dynamicState.callType.answeredSpecified Then
                        ' answered overrides the switch above: True forces Busy, and False forces
                        ' Idle and clears Busy. Alerted set by a ring is left alone, so a ringing
                        ' unanswered call ends with both Alerted and Idle.
                        If supervision.dynamicState.callType.answered Then
                            StateNew = StateNew Or DeviceStates.Busy
                            StateNew = StateNew And Not DeviceStates.Idle
                        Else
                            StateNew = StateNew And Not DeviceStates.Busy
                            StateNew = StateNew Or DeviceStates.Idle
                        End If
                    End If
                    ' An absent external flag counts as internal, so the External bit survives
                    ' only while the record keeps saying external is True.
                    If supervision.dynamicState.callType.externalSpecified Then
                        If supervision.dynamicState.callType.external Then
                            StateNew = StateNew Or DeviceStates.External
                            StateNew = StateNew And Not DeviceStates.Internal
                        Else
                            StateNew = StateNew And Not DeviceStates.External
                            StateNew = StateNew Or DeviceStates.Internal
                        End If
                    Else
                        StateNew = StateNew And Not DeviceStates.External
                        StateNew = StateNew Or DeviceStates.Internal
                    End If
                    ' An absent incoming flag counts as outgoing. This overrides the Incoming bit
                    ' set by a ringingIncoming state above.
                    If supervision.dynamicState.callType.incomingSpecified Then
                        If supervision.dynamicState.callType.incoming Then
                            StateNew = StateNew Or DeviceStates.Incoming
                            StateNew = StateNew And Not DeviceStates.Outgoing
                        Else
                            StateNew = StateNew And Not DeviceStates.Incoming
                            StateNew = StateNew Or DeviceStates.Outgoing
                        End If
                    Else
                        StateNew = StateNew And Not DeviceStates.Incoming
                        StateNew = StateNew Or DeviceStates.Outgoing
                    End If
                    If supervision.dynamicState.callType.redirectedSpecified Then
                    End If
                Else
                    ' Without a callType, only init, dialing and an incoming ring keep their
                    ' direction bits. Every other state is forced to Internal|Outgoing.
                    Select Case supervision.dynamicState.callState
                        Case SupervisionService.CallState.init, SupervisionService.CallState.dialing, _
                             SupervisionService.CallState.ringingIncoming
                        Case Else
                            StateNew = StateNew And Not DeviceStates.External
                            StateNew = StateNew Or DeviceStates.Internal
                            StateNew = StateNew And Not DeviceStates.Incoming
                            StateNew = StateNew Or DeviceStates.Outgoing
                    End Select
                End If
            End If
        Else
            ' Replaces every bit, including the direction bits and OutOfService. The static block
            ' below can add OutOfService back.
            StateNew = DeviceStates.Idle
        End If
        ' No path in this method sets Held, and it is cleared here after every branch, so
        ' UpdateDevice never leaves Held set.
        StateNew = StateNew And Not DeviceStates.Held
        ' With no staticState, the OutOfService bit is not touched. It carries over from the
        ' current State unless the Idle replacement above removed it.
        If Not (supervision.staticState Is Nothing) Then
            ' Either out-of-service flag, present and set, replaces Idle, Busy and Alerted with
            ' OutOfService. A flag present clears an OutOfService left from an earlier update first.
            If supervision.staticState.outOfServiceLogicSpecified OrElse supervision.staticState.outOfServicePhysicSpecified Then
                StateNew = StateNew And Not DeviceStates.OutOfService
            End If
            If supervision.staticState.outOfServiceLogicSpecified AndAlso supervision.staticState.outOfServiceLogic Then
                StateNew = StateNew Or DeviceStates.OutOfService
                StateNew = StateNew And Not DeviceStates.Idle
                StateNew = StateNew And Not DeviceStates.Busy
                StateNew = StateNew And Not DeviceStates.Alerted
            End If
            If supervision.staticState.outOfServicePhysicSpecified AndAlso supervision.staticState.outOfServicePhysic Then
                StateNew = StateNew Or DeviceStates.OutOfService
                StateNew = StateNew And Not DeviceStates.Idle
                StateNew = StateNew And Not DeviceStates.Busy
                StateNew = StateNew And Not DeviceStates.Alerted
            End If
        End If
        ' State is written before the forward part is computed, so the ChangeEvent raised here
        ' carries the old ForwardState. A forward change raises its own event at the end.
        State = StateNew

        ' Starts from the current forward flags, so bits the record does not mention carry over.
        ' For example, the target bits survive when no target type is given.
        ForwardNew = ForwardState
        If supervision.nomadModeSpecified Then
            ' Cleared first unless a new nomad destination follows, so the same destination coming
            ' back raises no event.
            If supervision.nomadMode <> XmlNomadMode.activated OrElse supervision.Ext1 Is Nothing Then
                NomadDestination = String.Empty
            End If
            Select Case supervision.nomadMode
                Case XmlNomadMode.activated
                    ' Ext1 is the nomad destination when present. When Ext1 is absent the Nomad
                    ' flag is still set, but the destination stays empty.
                    ForwardNew = ForwardNew Or DeviceForwardStates.Nomad
                    If Not (supervision.Ext1 Is Nothing) Then
                        NomadDestination = supervision.Ext1
                    End If
                Case Else
                    ForwardNew = ForwardNew And Not DeviceForwardStates.Nomad
            End Select
        Else
            ' No nomad information at all means nomad is off, so both the bit and the destination
            ' are cleared.
            ForwardNew = ForwardNew And Not DeviceForwardStates.Nomad
            NomadDestination = String.Empty
        End If

        If Not (supervision.staticState Is Nothing) Then
            'No associate in Synchro
            If Not supervision.staticState.associate Is Nothing Then
            End If
            'no Campon
            If supervision.staticState.campOnActivatedSpecified Then
            End If
            ' Do-not-disturb, present and set, clears every forward type, every target bit and the
            ' destination; present and not set, it clears DoNotDisturb only. A forwardState block
            ' below clears DoNotDisturb again, so the flag survives only when forwardState is Nothing.
            If supervision.staticState.doNotDisturbActivatedSpecified AndAlso supervision.staticState.doNotDisturbActivated Then
                ForwardNew = ForwardNew Or DeviceForwardStates.DoNotDisturb
                ForwardNew = ForwardNew And Not DeviceForwardStates.Immediate
                ForwardNew = ForwardNew And Not DeviceForwardStates.OnBusy
                ForwardNew = ForwardNew And Not DeviceForwardStates.OnDelay
                ForwardNew = ForwardNew And Not DeviceForwardStates.VoiceMail
                ForwardNew = ForwardNew And Not DeviceForwardStates.Text
                ForwardNew = ForwardNew And Not DeviceForwardStates.HomeNumber
                ForwardNew = ForwardNew And Not DeviceForwardStates.MobileNumber
                ForwardNew = ForwardNew And Not DeviceForwardStates.Office2Number
                ForwardNew = ForwardNew And Not DeviceForwardStates.OtherNumber
                ' Assigned through the property, so an event may fire now, before ForwardState is
                ' written, carrying the old forward flags. A targetNumber in the forwardState
                ' block below can overwrite this empty value in the same update.
                Destination = String.Empty
            ElseIf supervision.staticState.doNotDisturbActivatedSpecified Then
                ForwardNew = ForwardNew And Not DeviceForwardStates.DoNotDisturb
            End If
            If Not (supervision.staticState.forwardState Is Nothing) Then
                If supervision.staticState.forwardState.durationSpecified Then
                End If
                If supervision.staticState.forwardState.targetTypeSpecified Then
                    ' All target bits are cleared first, so at most one remains. NONE, NUMBER and
                    ' any unlisted value leave none set.
                    ForwardNew = ForwardNew And Not DeviceForwardStates.VoiceMail
                    ForwardNew = ForwardNew And Not DeviceForwardStates.Text
                    ForwardNew = ForwardNew And Not DeviceForwardStates.HomeNumber
                    ForwardNew = ForwardNew And Not DeviceForwardStates.MobileNumber
                    ForwardNew = ForwardNew And Not DeviceForwardStates.Office2Number
                    ForwardNew = ForwardNew And Not DeviceForwardStates.OtherNumber
                    Select Case supervision.staticState.forwardState.targetType
                        Case SupervisionService.AlcForwardTargetType.NONE
                        Case SupervisionService.AlcForwardTargetType.NUMBER
                        Case SupervisionService.AlcForwardTargetType.TEXT_MESSAGE
                            ForwardNew = ForwardNew Or DeviceForwardStates.Text
                        Case SupervisionService.AlcForwardTargetType.VOICE_MAIL
                            ForwardNew = ForwardNew Or DeviceForwardStates.VoiceMail
                        Case SupervisionService.AlcForwardTargetType.OFFICE_NUMBER
                            ForwardNew = ForwardNew Or DeviceForwardStates.Office2Number
                        Case SupervisionService.AlcForwardTargetType.HOME_NUMBER
                            ForwardNew = ForwardNew Or DeviceForwardStates.HomeNumber
                        Case SupervisionService.AlcForwardTargetType.MOBILE_NUMBER
                            ForwardNew = ForwardNew Or DeviceForwardStates.MobileNumber
                        Case SupervisionService.AlcForwardTargetType.OTHER_NUMBER
                            ForwardNew = ForwardNew Or DeviceForwardStates.OtherNumber
                    End Select
                End If
                ' Each listed type clears DoNotDisturb and leaves at most one of Immediate, OnBusy
                ' and OnDelay. Example: with do-not-disturb set above and then type ON_BUSY, the
                ' result has OnBusy alone among these bits, plus any target bit from targetType.
                If supervision.staticState.forwardState.typeSpecified Then
                    Select Case supervision.staticState.forwardState.type
                        Case SupervisionService.AlcForwardType.IMMEDIATE
                            ForwardNew = ForwardNew And Not DeviceForwardStates.DoNotDisturb
                            ForwardNew = ForwardNew Or DeviceForwardStates.Immediate
                            ForwardNew = ForwardNew And Not DeviceForwardStates.OnBusy
                            ForwardNew = ForwardNew And Not DeviceForwardStates.OnDelay
                        Case SupervisionService.AlcForwardType.NO_FORWARD
                            ForwardNew = ForwardNew And Not DeviceForwardStates.DoNotDisturb
                            ForwardNew = ForwardNew And Not DeviceForwardStates.Immediate
                            ForwardNew = ForwardNew And Not DeviceForwardStates.OnBusy
                            ForwardNew = ForwardNew And Not DeviceForwardStates.OnDelay
                        Case SupervisionService.AlcForwardType.ON_BUSY
                            ForwardNew = ForwardNew And Not DeviceForwardStates.DoNotDisturb
                            ForwardNew = ForwardNew And Not DeviceForwardStates.Immediate
                            ForwardNew = ForwardNew Or DeviceForwardStates.OnBusy
                            ForwardNew = ForwardNew And Not DeviceForwardStates.OnDelay
                        Case SupervisionService.AlcForwardType.ON_NO_ANSWER
                            ForwardNew = ForwardNew And Not DeviceForwardStates.DoNotDisturb
                            ForwardNew = ForwardNew And Not DeviceForwardStates.Immediate
                            ForwardNew = ForwardNew And Not DeviceForwardStates.OnBusy
                            ForwardNew = ForwardNew Or DeviceForwardStates.OnDelay
                    End Select
                Else
                    ' Without a type, the four forward-type bits are cleared. The target bits stay
                    ' as set above or as carried over.
                    ForwardNew = ForwardNew And Not DeviceForwardStates.DoNotDisturb
                    ForwardNew = ForwardNew And Not DeviceForwardStates.Immediate
                    ForwardNew = ForwardNew And Not DeviceForwardStates.OnBusy
                    ForwardNew = ForwardNew And Not DeviceForwardStates.OnDelay
                End If
                If Not supervision.staticState.forwardState.firstName Is Nothing Then
                End If
                If Not supervision.staticState.forwardState.name Is Nothing Then
                End If
                If Not supervision.staticState.forwardState.targetNumber Is Nothing Then
                    ' Trailing spaces are trimmed before the comparison in the setter, so a padded
                    ' number equal to the current destination raises no event. Without
                    ' targetNumber, the destination keeps its previous value.
                    Destination = supervision.staticState.forwardState.targetNumber.TrimEnd(" "c)
                End If
                If supervision.staticState.forwardState.durationSpecified Then
                End If
            End If
            If supervision.staticState.lockedSpecified Then
            End If
            If supervision.staticState.overflowTypeSpecified Then
            End If
        Else
            ' No static block means no forwarding: every forward and target bit is cleared and the
            ' destination is emptied, leaving only Nomad as decided above.
            ForwardNew = ForwardNew And Not DeviceForwardStates.DoNotDisturb
            ForwardNew = ForwardNew And Not DeviceForwardStates.Immediate
            ForwardNew = ForwardNew And Not DeviceForwardStates.OnBusy
            ForwardNew = ForwardNew And Not DeviceForwardStates.OnDelay
            ForwardNew = ForwardNew And Not DeviceForwardStates.VoiceMail
            ForwardNew = ForwardNew And Not DeviceForwardStates.Text
            ForwardNew = ForwardNew And Not DeviceForwardStates.HomeNumber
            ForwardNew = ForwardNew And Not DeviceForwardStates.MobileNumber
            ForwardNew = ForwardNew And Not DeviceForwardStates.Office2Number
            ForwardNew = ForwardNew And Not DeviceForwardStates.OtherNumber
            Destination = String.Empty
        End If
        ' A single assignment, so all forward changes in this update raise at most one event.
        ForwardState = ForwardNew
    End Function


End Class


End Namespace
