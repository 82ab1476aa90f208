Option Strict Off
Option Explicit On

Imports AocCommon
Imports AocCommon.Telephony
Imports System.Runtime.InteropServices
Imports tapi3lib
Imports acttllib

''' <summary>
''' Holds one telephone number in raw, canonical and dialable forms, with contact names and origin
''' flags; assigning Number runs the translation.
''' </summary>
<ComClass(Address.ClassId, Address.InterfaceId, Address.EventsId)> _
<System.Runtime.InteropServices.ComVisible(True)> Public  Class Address

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Friend Const ClassId As String = "591A76BB-36DA-422f-866F-F195C30F8207"
    Friend Const InterfaceId As String = "EACF83B4-1FBF-47f4-86C9-C3DD1CFA068F"
    Friend Const EventsId As String = "C557E607-7342-4980-A8CE-4A07945EC056"
#End Region

    Private mvarDialableNumber As String ' : Numéro à composer
    Private mvarName As String ' : Nom du contact associé au numéro composé
    Private mvarFirstName As String ' : Prénom du contact associé au numéro composé
    Private mvarNameAndFirstName As String ' : Nom et Prénom du contact associé au numéro composé
    Private mvarCanonicalNumber As String ' : Partie publique du numéro à composer
    Private m_Origin As Integer ' : see enum lanralinAddressCallOrigin
    Private mvarNumber As String ' : stockage numéro brut
    Private mvarInputNumber As String ' : Memo Numéro en entrée
    Private mvarInputOrigin As lanralinAddressCallOrigin ' : Memo Origine Numéro en entrée
    ' Minimum address size to be considered as an external number
    Dim m_MinExternalAddressSize As Long = -1

    ''' <summary>
    ''' Values match the TAPI LINETRANSLATEOPTION_ flags passed to
    ''' ITAddressTranslation.TranslateAddress.
    ''' </summary>
    <Flags()> _
    Private  Enum LINETRANSLATEOPTION
        CARDOVERRIDE = &H1
        CANCELCALLWAITING = &H2
        FORCELOCAL = &H4
        FORCELD = &H8
    End Enum

    ''' <summary>
    ''' Values match the TAPI LINETRANSLATERESULT_ flags; only CANONICAL is tested, against
    ''' TranslationResults.
    ''' </summary>
    <Flags()> _
    Private  Enum LINETRANSLATERESULT
        CANONICAL = &H1 'Prefix-less local or tollcall pulbic complete number
        INTERNATIONAL = &H2
        LONGDISTANCE = &H4
        LOCAL = &H8
        INTOLLLIST = &H10
        NOTINTOLLLIST = &H20
        DIALBILLING = &H40
        DIALQUIET = &H80
        DIALDIALTONE = &H100
        DIALPROMPT = &H200
        VOICEDETECT = &H400
        NOTRANSLATION = &H800
    End Enum

        Dim m_TranslateOption As Long
        Public  Enum lanralinAddressField
            DialableNumberField
            CanonicalNumberField
            NameField
            FirstNameField
            NameAndFirstNameField
        End Enum

        '  5 digits min for local telephone numbers
        Private Const MIN_ADDRESS_SIZE As Integer = 5

        ''' <summary>
        ''' Bit flags combined in m_Origin; each translation step that sets Internal or External
        ''' clears the other.
        ''' </summary>
        Public Enum lanralinAddressCallOrigin
            OriginOutbound = &H1
            OriginInternal = &H2
            OriginExternal = &H4
            OriginInbound = &H80
            OriginUser = &H40
            OriginMakeCall = &H20
            OriginApi = &H8 ' a number handed in through the API
        End Enum

#Region "Properties"

        <DispId(1)> _
        Public Property DialableNumber() As String
            Get
                If mvarDialableNumber Is Nothing Then mvarDialableNumber = ""
                ' The getter writes the stripped value back to the field, keeping only 0-9, #, *
                ' and A-D. So the "T" that TranslateAddress prepends never shows here: a stored "T
                ' 01 23" is read as "0123" and stays that way.
                If mvarDialableNumber.Length Then ExtractSignificantDigits(mvarDialableNumber)
                Return mvarDialableNumber
            End Get
            Set(ByVal Value As String)
                mvarDialableNumber = Value
            End Set
        End Property

        <DispId(2)> _
        Public Property Name() As String
            Get
                If mvarName Is Nothing Then mvarName = ""
                Return mvarName
            End Get
            Set(ByVal Value As String)
                mvarName = Value
            End Set
        End Property

        <DispId(3)> _
        Public Property FirstName() As String
            Get
                If mvarFirstName Is Nothing Then mvarFirstName = ""
                Return mvarFirstName
            End Get
            Set(ByVal Value As String)
                mvarFirstName = Value
            End Set
        End Property

        <DispId(4)> _
        Public Property NameAndFirstName() As String
            Get
                If mvarNameAndFirstName Is Nothing Then mvarNameAndFirstName = ""
                Return mvarNameAndFirstName
            End Get
            Set(ByVal Value As String)
                mvarNameAndFirstName = Value
            End Set
        End Property

        <DispId(5)> _
        Public Property CanonicalNumber() As String
            Get
                If mvarCanonicalNumber Is Nothing Then mvarCanonicalNumber = ""
                Return mvarCanonicalNumber
            End Get
            Set(ByVal Value As String)
                mvarCanonicalNumber = Value
            End Set
        End Property

        'Return the network number i.e.: without the outside line access
        <DispId(12)> _
        Public ReadOnly Property NetworkNumber() As String
            Get
                Dim cs As String
                cs = DialableNumber
                If (Origin And lanralinAddressCallOrigin.OriginExternal) Then
                    Dim csAccess As String
                    csAccess = TapiSingleton.TelephonyOutsideAccess
                    ' The prefix is removed only for External origins and only when it leads the
                    ' stripped dialable number.
                    If cs.StartsWith(csAccess) Then cs = cs.Remove(0, csAccess.Length)
                End If
                Return cs
            End Get
        End Property

        <DispId(6)> _
        Public ReadOnly Property Origin() As Integer
            Get
                Return m_Origin
            End Get
        End Property

        Public ReadOnly Property Number() As String
            Get
                If mvarNumber Is Nothing Then mvarNumber = ""
                Return mvarNumber
            End Get
        End Property

        Public WriteOnly Property Number(ByVal iOrigin As lanralinAddressCallOrigin) As String
            Set(ByVal Value As String)
                ' VB string comparison treats Nothing as "", so on a fresh instance assigning ""
                ' with origin 0 skips translation. Only a change in number or origin runs
                ' TranslateAddress again.
                If (mvarInputNumber <> Value) Or (mvarInputOrigin <> iOrigin) Then
                    mvarInputNumber = Value
                    mvarInputOrigin = iOrigin
                    mvarNumber = Value
                    m_Origin = iOrigin
                    ' TranslateAddress needs the User and MakeCall bits while it runs; they are
                    ' cleared only after it returns, so Origin never reports them after an
                    ' assignment.
                    TranslateAddress()
                    ' User and MakeCall bits are reserved for the last translations
                    m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginUser
                    m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginMakeCall
                End If
            End Set
        End Property

        '   Set Number
        <ComVisibleAttribute(False)> _
        Public Sub SetNumber(ByVal iOrigin As lanralinAddressCallOrigin, ByVal Value As String)
            ' Same steps as the Number setter, for callers outside COM; keep both in step.
            If (mvarInputNumber <> Value) Or (mvarInputOrigin <> iOrigin) Then
                mvarInputNumber = Value
                mvarInputOrigin = iOrigin
                mvarNumber = Value
                m_Origin = iOrigin
                TranslateAddress()
                ' User and MakeCall bits are reserved for the last translations
                m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginUser
                m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginMakeCall
            End If
        End Sub

        ' Minimum size over which the outside access prefix is added
        Private ReadOnly Property MinExternalAddressSize() As Long
            Get
                ' -1 means not read yet; Empty sets it back to -1 so the next read goes to the
                ' registry again. A missing setting gives "0", and a non-numeric value makes CLng
                ' throw.
                If m_MinExternalAddressSize = -1 Then
                    Dim sRegSetting As aocutils.CRegSettings = New aocutils.CRegSettings

                    ' Get company name and set the class properties
                    sRegSetting.Company = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location()).CompanyName

                    sRegSetting.AppName = "4902\ValtaZa"
                    Dim cValue As String
                    cValue = sRegSetting.GetSetting("Settings", "AddOutsidePrefixOverNDigits", "0")
                    If cValue.Length Then
                        m_MinExternalAddressSize = CLng(cValue)
                    Else
                        m_MinExternalAddressSize = 0
                    End If
                End If
                Return m_MinExternalAddressSize
            End Get
        End Property

        ' Translation options for the call destination
        Private ReadOnly Property TranslateOption()
            Get
                ' The registry is read once per instance, and again after Empty clears
                ' m_ForceLDLoad. Only the FORCELD bit is changed; the other bits of
                ' m_TranslateOption are kept.
                If m_ForceLDLoad = False Then

                    Dim sRegSetting As aocutils.CRegSettings = New aocutils.CRegSettings

                    ' Get company name and set the class properties
                    sRegSetting.Company = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location()).CompanyName

                    sRegSetting.AppName = "4902\ValtaZa"
                    ' Get FORCELD from registry
                    Dim cValue As String

                    cValue = sRegSetting.GetSetting("Settings", "FORCELD", "0")
                    If cValue.Length Then
                        If cValue = "1" Then
                            m_TranslateOption = m_TranslateOption Or LINETRANSLATEOPTION.FORCELD
                        Else
                            m_TranslateOption = m_TranslateOption And Not LINETRANSLATEOPTION.FORCELD
                        End If
                    Else
                        m_TranslateOption = m_TranslateOption And Not LINETRANSLATEOPTION.FORCELD
                    End If
                    m_ForceLDLoad = True

                End If
                Return m_TranslateOption
            End Get
        End Property

#End Region


#Region "Methods"
        Dim m_ForceLDLoad As Boolean = False
        '   Empty
        <DispId(9)> _
        Public Function Empty()
            CanonicalNumber = ""
            DialableNumber = ""
            Name = ""
            FirstName = ""
            NameAndFirstName = ""

            mvarNumber = ""
            ' Clearing the input memo lets the next non-empty Number assignment translate again.
            mvarInputNumber = ""
            mvarInputOrigin = 0

            ' Translation options go back to CARDOVERRIDE alone, and FORCELD is read again from the
            ' registry on the next translation; m_Origin is kept.
            m_TranslateOption = LINETRANSLATEOPTION.CARDOVERRIDE
            m_ForceLDLoad = False
            m_MinExternalAddressSize = -1

        End Function

        '   TranslateAddress
        <DispId(10)> _
        Public Function TranslateAddress() As Boolean
            Dim bError As Boolean = False
            Dim oTranslationInfo As ITAddressTranslationInfo
            Dim nCountryCode As Integer
            Dim rgxBrackets, rgxNoKeyboardChar As System.Text.RegularExpressions.Regex

            ' Nothing and empty input clear all three number fields and return False; m_Origin is
            ' left unchanged.
            If Number Is Nothing Then
                mvarNumber = ""
                mvarCanonicalNumber = ""
                mvarDialableNumber = ""
                Return False
            End If
            If Number.Length = 0 Then
                mvarNumber = ""
                mvarCanonicalNumber = ""
                mvarDialableNumber = ""
                Return False
            End If

            nCountryCode = 0
            mvarDialableNumber = Number

            rgxBrackets = New System.Text.RegularExpressions.Regex("(^\[(?<number>.*)\]$)|(^\((?<number>.*)\)$)", System.Text.RegularExpressions.RegexOptions.Compiled)
            ' Strips one pair of brackets or parentheses only when it wraps the whole string:
            ' "[0123]" and "(0123)" give "0123", while "(01) 23" is kept as is.
            If rgxBrackets.IsMatch(mvarNumber) Then mvarNumber = rgxBrackets.Match(mvarNumber).Result("${number}")

            ' Drops every character outside the dialable and separator set; separators left here
            ' are removed later by ExtractSignificantDigits.
            rgxNoKeyboardChar = New System.Text.RegularExpressions.Regex("([^0-9#*A-DTP\[\]\(\)\/ +-:.\x0a\x0c])", System.Text.RegularExpressions.RegexOptions.Compiled)

            Dim sNumber As String = rgxNoKeyboardChar.Replace(mvarNumber, "")

            ' find out if the number contains characters which can't be translated?
            Dim numberMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(sNumber, "")

            If Not numberMatch.Success Then
                mvarNumber = ""
                mvarCanonicalNumber = ""
                mvarDialableNumber = ""
                Return False
            End If
            mvarNumber = sNumber
            mvarCanonicalNumber = sNumber
            mvarDialableNumber = sNumber

            ' Adress has to be formated before telephonic translation
            Dim bTranslateRes As Boolean
            Dim rgxExceptFirstChar As System.Text.RegularExpressions.Regex

            If (mvarNumber.Length <> 0) AndAlso ((mvarNumber.Chars(0) = "T"c) Or (mvarNumber.Chars(0) = "P"c)) Then

                ' Remove Telium first character since it is a telium number
                rgxExceptFirstChar = New System.Text.RegularExpressions.Regex("([^0-9#*A-D])", System.Text.RegularExpressions.RegexOptions.Compiled)
                ' IsMatch starts at index 1, so the leading T or P is dropped only when the rest
                ' still holds a character outside 0-9 # * A-D. Example: "T01 23" becomes "01 23",
                ' while "T0123" keeps its T.
                If rgxExceptFirstChar.IsMatch(mvarNumber, 1) Then
                    mvarNumber = mvarNumber.Remove(0, 1)
                    mvarCanonicalNumber = mvarNumber
                    mvarDialableNumber = mvarNumber
                End If
            End If

            ' check phone numbers depending on prime characters constraint :
            ' The number have to begin by first char : 
            ' - Telium:P or T

            If (mvarNumber.Length <> 0) Then

                ' For a number still led by T or P, only the canonical copy loses that letter and
                ' any outside-access prefix that follows it; sNumber then follows the canonical
                ' copy.
                If (((m_Origin And lanralinAddressCallOrigin.OriginInternal) = 0) And ((mvarNumber.Chars(0) = "T"c) Or (mvarNumber.Chars(0) = "P"c))) Then

                    ' Remove possible Prime char conditions    
                    mvarCanonicalNumber = mvarCanonicalNumber.Remove(0, 1)
                    ' Remove trigramm phone prime code
                    If TapiSingleton.TelephonyOutsideAccess.Length AndAlso Not mvarCanonicalNumber.Length = 0 Then
                        If Left(mvarCanonicalNumber, TapiSingleton.TelephonyOutsideAccess.Length) = TapiSingleton.TelephonyOutsideAccess Then mvarCanonicalNumber = mvarCanonicalNumber.Remove(0, TapiSingleton.TelephonyOutsideAccess.Length)
                    End If
                    sNumber = mvarCanonicalNumber

                End If
            Else
                ' Input made only of dropped characters ends here with all three number fields
                ' empty.
                Return False
            End If

            ' Retrieve CountryCode
            If nCountryCode = 0 Then

                nCountryCode = TapiSingleton.GetCountryCode
                ' We do not know the country where we live
                If (nCountryCode = -1) Then
                    ' -1 means TAPI gave no country, so the French rules are used.
                    nCountryCode = 33
                End If
            End If

            ' Translate according to Country Specifications
            ' Manage areacode specificities

            If (nCountryCode = 33) Then
                bTranslateRes = CanonicalTranslationInFRA()
            Else
                bTranslateRes = CanonicalTranslationInOtherCountries(nCountryCode)
            End If

            If (bTranslateRes) Then

                ' number has successfully been translated and can be owned by default
                ' or is an external number
                m_Origin = m_Origin Or lanralinAddressCallOrigin.OriginExternal
                ' Remove internal flag
                m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginInternal

            Else

                ' The number cannot be completely translated, the call can only be routed as is
                If Not ((mvarNumber.Chars(0) = "T"c) Or (mvarNumber.Chars(0) = "P"c)) Then

                    ' Example with outside access "0", canonical "1234" and an External origin
                    ' without User or MakeCall: if MinExternalAddressSize is 0 the dialable number
                    ' becomes "T01234" and the canonical "01234"; otherwise the dialable number is
                    ' "T01234" and the canonical stays "1234".
                    mvarDialableNumber = mvarCanonicalNumber

                    ' do we keep the access digits when routing the number to TELIUM
                    If (m_Origin And lanralinAddressCallOrigin.OriginExternal) Then

                        If MinExternalAddressSize = 0 Then           '   North American Numbering Plan
                            If ((m_Origin And (lanralinAddressCallOrigin.OriginUser Or lanralinAddressCallOrigin.OriginMakeCall)) = 0) And (Not (TapiSingleton.TelephonyOutsideAccess.Length = 0)) Then
                                mvarDialableNumber = TapiSingleton.TelephonyOutsideAccess & mvarDialableNumber
                            End If
                            mvarCanonicalNumber = mvarDialableNumber
                        Else
                            If (Not (TapiSingleton.TelephonyOutsideAccess.Length = 0)) Then
                                mvarDialableNumber = TapiSingleton.TelephonyOutsideAccess & mvarDialableNumber
                            End If
                        End If
                    End If

                    ' check if the phone numbers are filtered with a Prime code
                    ' 20040811 telium prefix code has to be added 	

                    ' This condition comes from TP family model implementation: 2400 service and less

                    mvarDialableNumber = "T" & mvarDialableNumber

                End If
                ' False is returned even though the dialable and canonical fields were rewritten
                ' above.
                Return False
            End If
            ' the call can be routed to TELIUM through TAPI if necessary

            If (mvarCanonicalNumber.Length = 0) Then
                nCountryCode = -1
            Else
                ' A dialable number led by T or P never goes to TAPI.
                If ((mvarDialableNumber.Chars(0) = "T"c) Or (mvarDialableNumber.Chars(0) = "P"c)) Then
                    Return False
                End If
            End If

            Dim oTapi As TAPI3Lib.TAPI

            oTapi = TapiSingleton.GetTapiInstance

            Dim oAddressTranslation As ITAddressTranslation

            Try
                'Insert a space between countrycode and national access
                ' Only for the number canonical part 
                If mvarCanonicalNumber.Chars(0) = "+"c Then
                    Dim ncc As Integer
                    ncc = ExtractCountryCode(mvarCanonicalNumber.Remove(0, 1)) ' Remove the +
                    If mvarCanonicalNumber.Length > ncc.ToString.Length + 1 AndAlso mvarCanonicalNumber.Chars(ncc.ToString.Length + 1) <> " "c Then 'Insert a space unless there is already one or nothing follows
                        mvarCanonicalNumber = mvarCanonicalNumber.Insert(ncc.ToString.Length + 1, " ")
                    End If
                End If

                Try
                    ' TAPI collections are 1-based, so this is the first address TAPI reports.
                    oAddressTranslation = CType(oTapi.Addresses(1), ITAddressTranslation)

                    ' Compare tapi digit translation
                    oTranslationInfo = oAddressTranslation.TranslateAddress(mvarCanonicalNumber, Nothing, TranslateOption)

                    '   return the dialable number
                    mvarDialableNumber = oTranslationInfo.DialableString

                Catch ex As Exception
                    ' Any failure in this block, including a missing first address, switches to
                    ' the ExtensionItem fallback below instead of ending the translation.
                    Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Error, Category.Telephony, "TranslateAddress - TAPI Error")
                    bError = True
                End Try

                If bError Then
                    Try
                        Dim oExtensionItem As acttllib.ExtensionItem
                        oExtensionItem = New acttllib.ExtensionItemClass
                        If Not oExtensionItem Is Nothing Then
                            With oExtensionItem
                                ' If the fallback also throws, the failure is only logged and the
                                ' dialable number keeps the value it had before the TAPI step.
                                .TranslateCanonicalNumber(mvarCanonicalNumber, mvarDialableNumber, mvarCanonicalNumber, TranslateOption)
                                mvarDialableNumber = .DialableString
                            End With
                        End If
                    Catch ex As Exception
                        Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Error, Category.Telephony, "TranslateAddress - mvarCExtensionItem NOK")
                    End Try
                Else

                    '    mandatory for NA  / EUrope canonical translations

                    If (bTranslateRes = False) Or ((oTranslationInfo.TranslationResults And LINETRANSLATERESULT.CANONICAL) = 0) Then
                        ' the canonical number has been changed and the dialing prefix added
                        ' therefore, correct the canonical number
                        mvarCanonicalNumber = mvarNumber
                    End If
                End If
            Catch ex As COMException
                ' Only COM errors raised outside the inner Try reach this handler, because the
                ' inner Catch takes every exception from the TAPI translation itself. In both
                ' cases the canonical number falls back to the cleaned input, the dialable number
                ' is emptied and the result is False.
                If ex.ErrorCode = &H80040013 Then
                    Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Error, Category.Telephony, "Invalid country code")
                Else
                    Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Error, Category.Telephony, "TAPI Error: " + ex.Message())
                End If
                mvarCanonicalNumber = mvarNumber
                mvarDialableNumber = ""
                TranslateAddress = False
                Exit Function

            End Try

            ' the number can be converted to canonical
            TranslateAddress = True
        End Function

        Private Function CanonicalTranslationInUSA() As Boolean
            CanonicalTranslationInUSA = CanonicalTranslationInOtherCountries(1)
        End Function


        '   CanonicalTranslationInFRA
        Private Function CanonicalTranslationInFRA() As Boolean
            ' Applies French rules and returns True only when the canonical number ends in "+cc
            ' ..." form. A False result may still set the Internal or External bit.
            Dim strTmp, strResult As String
            Dim code As Integer
            Dim size As Integer = 0
            'Arrange number into: significant digits and access digits
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Information, Category.Trace, "CanonicalTranslationInFRA Number: <" & mvarNumber & ">")

            If (Not (mvarCanonicalNumber.Length = 0)) Then
                    If (mvarCanonicalNumber.Chars(0).Equals("+"c)) Then
                        Return True
                    End If
            End If
            ' Leaves the canonical number with only 0-9, #, * and A-D, and size equal to its
            ' length, so the Substring calls below stay in range.
            size = ExtractSignificantDigits(mvarCanonicalNumber)

            strTmp = mvarCanonicalNumber
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Information, Category.Trace, "CanonicalTranslationInFRA Temp: <" & strTmp & ">, size=" & size)

            ' Manage "invalid" country code
            ' e.g: Expert Callback (ie InMarsat, external quasi GSM)
            If (size < 1) Then
                mvarCanonicalNumber = ""
                Return False
            End If

            ' Possible cases:
            ' Numero issu de TAPI ou CLI ou Service Access

            If ((Not ((m_Origin And lanralinAddressCallOrigin.OriginUser) = 0) Or Not ((m_Origin And lanralinAddressCallOrigin.OriginMakeCall) = 0)) And ((size = 10 + TapiSingleton.TelephonyOutsideAccess.Length) Or (size = 4 + TapiSingleton.TelephonyOutsideAccess.Length))) Then

                If TapiSingleton.TelephonyOutsideAccess.Length Then
                    If Left(strTmp, TapiSingleton.TelephonyOutsideAccess.Length) = TapiSingleton.TelephonyOutsideAccess Then
                        strTmp = strTmp.Remove(0, TapiSingleton.TelephonyOutsideAccess.Length)
                        ' Possible for E1 Fusion
                        size = size - TapiSingleton.TelephonyOutsideAccess.Length
                    End If
                End If

            End If

            '  numeros recus par TAPI + CLI = 11 &  10 chiffres significatifs
            If (size >= 8) Then

                If (Left(strTmp, TapiSingleton.TelephonyOutsideAccess.Length + 2) = (TapiSingleton.TelephonyOutsideAccess + "00")) Then

                    ' Only in Case of Voice Service ?
                    If (Not ((m_Origin And lanralinAddressCallOrigin.OriginUser) = 0) Or Not ((m_Origin And lanralinAddressCallOrigin.OriginMakeCall) = 0)) AndAlso TapiSingleton.TelephonyOutsideAccess.Length Then
                        If Left(strTmp, TapiSingleton.TelephonyOutsideAccess.Length) = TapiSingleton.TelephonyOutsideAccess And strTmp.Chars(TapiSingleton.TelephonyOutsideAccess.Length + 1).Equals("0"c) Then
                            strTmp = strTmp.Remove(0, TapiSingleton.TelephonyOutsideAccess.Length)
                            ' Possible for E1 Fusion
                            size = size - TapiSingleton.TelephonyOutsideAccess.Length
                        End If
                    End If

                End If

                ' strip off the international number access
                If (Left(strTmp, 2) = "00") Then
                    'Drop the 00 prefix from the current dial string
                    strTmp = strTmp.Remove(0, 2)
                    'get the country code digits
                    code = ExtractCountryCode(strTmp)
                    Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Information, Category.Trace, "CanonicalTranslationInFRA Canonical: " & strTmp & ", size: " & size)
                    'Now strTmp is the desired complete canonical number, Canonicalize it.
                    If code Then
                        strResult = String.Format("+{0} ", code.ToString)
                        ' strResult is "+cc ", so its length minus 2 is the count of country-code
                        ' digits. Example: "441234567890" with code 44 gives "+44 1234567890"; the
                        ' rest must keep at least MIN_ADDRESS_SIZE digits.
                        strTmp = strTmp.Remove(0, strResult.Length - 2)
                        ' no need to check DDI for international call
                        If strTmp.Length < MIN_ADDRESS_SIZE Then
                            ' External number below lanralinAddressMinimumLength digits have not dial without prefix
                            Return False
                        End If
                        ' the number is international, remove the prefix & replace it with
                        ' the country code official number, for a French number the country code is +33
                        mvarCanonicalNumber = strResult & strTmp
                        Return True
                    Else
                        ' no such international number international prefix
                        Return False
                    End If

                End If

            End If

            ' numeros recus par TAPI WITHOUT CLI  code = 10 - 0 = 09
            If (size = 9) Or (size = 10) Then
                'the number is lacking it's 0 prefix or is supported by a trunk
                If (size = 10) Then
                    ' A 10-digit number loses its first digit, the national 0: "0123456789"
                    ' becomes "+33 123456789". A 9-digit one keeps all its digits unless it starts
                    ' with the outside access.
                    strTmp = strTmp.Remove(0, 1)
                ElseIf TapiSingleton.TelephonyOutsideAccess.Length Then ' Population is [lanralinAddressMinimumLength .. 9 or 10]
                    If Left(strTmp, TapiSingleton.TelephonyOutsideAccess.Length) = TapiSingleton.TelephonyOutsideAccess Then
                        ' telium has already removed the 0
                        Return False
                    End If
                End If

                mvarCanonicalNumber = "+33 " & strTmp

                Return True
            Else
                ' internal number
                ' No treatment if not a valid module extension for Hotline
                If (size = 4) Then
                    'is it an authorized extension ?
                    If m_Origin And lanralinAddressCallOrigin.OriginOutbound Then
                        ' With size 4, strTmp holds exactly four characters, so Substring(0, 2) is
                        ' in range. An outbound "36xx" number is marked External, but the method
                        ' still returns False, so TranslateAddress routes it untranslated. The
                        ' outside access is put before it here for a number the user dialled only:
                        ' TranslateAddress puts it before the others.
                        If (strTmp.Substring(0, 2) = "36") Then
                            mvarCanonicalNumber = strTmp

                            If _
                                MinExternalAddressSize = 0 And _
                                Not ((m_Origin And (lanralinAddressCallOrigin.OriginUser Or lanralinAddressCallOrigin.OriginMakeCall)) = 0) And _
                                Not (TapiSingleton.TelephonyOutsideAccess.Length = 0) Then
                                mvarCanonicalNumber = TapiSingleton.TelephonyOutsideAccess & mvarCanonicalNumber
                            End If
                            m_Origin = m_Origin Or lanralinAddressCallOrigin.OriginExternal
                            m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginInternal
                        End If
                    End If
                Else
                    ' internal number
                    m_Origin = m_Origin Or lanralinAddressCallOrigin.OriginInternal
                    ' Any size other than 4, 9 or 10 that did not return above is marked Internal,
                    ' e.g. a 3-digit number or an 11-digit one without "00". A size of 4 that is
                    ' not an outbound "36xx" leaves the flags unchanged.
                    m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginExternal
                End If
            End If
            Return False
        End Function

        '   CanonicalTranslationInOtherCountries
        Private Function CanonicalTranslationInOtherCountries(ByVal _CountryCode As Integer) As Boolean
            ' Only an "00" international prefix, or a number already led by "+" or "(", gives
            ' True; otherwise the length decides between Internal and External.
            Dim csTel As String
            Dim strTmp As String
            Dim code As Integer
            Dim size As Integer = 0
            Dim nMinAdrSize As Integer

            'Arrange number into: significant digits and access digits
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Information, Category.Trace, "CanonicalTranslationInOtherCountries Number: <" & mvarNumber & ">")

            If (Not (mvarCanonicalNumber.Length = 0)) Then
                If (mvarCanonicalNumber.Chars(0).Equals("+"c)) Then
                    Return True
                End If
            End If

            ' has it been canonicalised out side this function
            If (Not (mvarCanonicalNumber.Length = 0)) Then
                If (mvarCanonicalNumber.Chars(0).Equals("("c)) Then

                    csTel = String.Format("+{0} ", _CountryCode.ToString)
                    Dim rgx As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("([\s])", System.Text.RegularExpressions.RegexOptions.Compiled)
                    ' Only whitespace is removed: "(212) 555-1234" with country 1 becomes "+1
                    ' (212)555-1234".
                    mvarCanonicalNumber = rgx.Replace(mvarCanonicalNumber, "")
                    mvarCanonicalNumber = csTel & mvarCanonicalNumber
                    Return True

                End If
            End If

            size = ExtractSignificantDigits(mvarCanonicalNumber)

            strTmp = mvarCanonicalNumber
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Information, Category.Trace, " CanonicalTranslationInOtherCountries csTemp: <" & strTmp & ">, size: " & size)

            ' Manage "invalid" country code
            ' e.g: Expert Callback (ie InMarsat, external quasi GSM)
            If (size < 1) Then
                mvarCanonicalNumber = ""
                Return False
            End If

            If MinExternalAddressSize = 0 Then
                ' A value of 0 means no setting, so 5 digits becomes the internal/external limit.
                nMinAdrSize = MIN_ADDRESS_SIZE
            Else
                nMinAdrSize = CInt(MinExternalAddressSize)
            End If

            ' check for the +nn if there is one address
            If ((size >= (3 + nMinAdrSize)) And _
                ((m_Origin And lanralinAddressCallOrigin.OriginUser) = 0) And _
                ((m_Origin And lanralinAddressCallOrigin.OriginMakeCall) = 0)) Then

                ' Reached only when size is at least 3 plus the limit and the origin has neither
                ' User nor MakeCall, so three characters exist. "000" is not taken as an
                ' international prefix.
                If ((strTmp.Substring(0, 2) = "00") And (Not strTmp.Chars(2).Equals("0"c))) Then

                    ' strip off the international number access
                    '     remove "00"
                    strTmp = strTmp.Remove(0, 2)
                    code = ExtractCountryCode(strTmp)
                    Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, Severity.Information, Category.Trace, "CanonicalTranslationInOtherCountries Canonical: " & mvarCanonicalNumber & ", size: " & size)
                    'at this point code contains the country code
                    If (code) Then

                        csTel = String.Format("+{0} ", code.ToString)
                        strTmp = strTmp.Remove(0, csTel.Length - 2)
                        ' Unlike the French rule, the rest must be strictly longer than the limit.
                        ' Example with limit 5: "0044123456" gives "+44 123456".
                        If strTmp.Length <= nMinAdrSize Then
                            Return False
                        End If

                        mvarCanonicalNumber = csTel & strTmp

                        Return True

                    Else
                        ' no such international number international prefix
                        Return False
                    End If

                End If
            End If

            ' Example with limit 5: "12345" is Internal, "123456" External. In both cases the
            ' canonical number is left digits-only and False is returned.
            If size > nMinAdrSize Then

                ' external call
                m_Origin = m_Origin Or lanralinAddressCallOrigin.OriginExternal
                m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginInternal

            Else
                ' internal call
                m_Origin = m_Origin Or lanralinAddressCallOrigin.OriginInternal
                m_Origin = m_Origin And Not lanralinAddressCallOrigin.OriginExternal
            End If
            ' the canonical number has not been changed
            mvarCanonicalNumber = strTmp
            Return False

        End Function

        '   ExtractCountryCode
        Private Function ExtractCountryCode(ByVal csDialString As String) As Integer
            ' if the string is empty, then stop
            Dim cc As Integer
            ' Tries the 4-, 3-, 2- and 1-digit prefixes in that order and returns the first one
            ' TapiSingleton.IsCountryCode accepts, so longer codes win. Empty input or a leading 0
            ' gives 0, which callers treat as no country code.
            If csDialString.Length Then
                If csDialString.Chars(0).Equals("0"c) Then Return 0
            Else
                Return 0
            End If

            Dim nSize As Integer = csDialString.Length
            ' check for 4 first digits
            If (nSize >= 4) Then
                cc = CInt(Val(csDialString.Substring(0, 4)))
                If TapiSingleton.IsCountryCode(cc) Then
                    Return cc
                End If
            End If

            ' check for 3 first digits
            If (nSize >= 3) Then
                cc = CInt(Val(csDialString.Substring(0, 3)))

                If TapiSingleton.IsCountryCode(cc) Then
                    Return cc
                End If
            End If

            ' check for 2 first digits
            If (nSize >= 2) Then
                cc = CInt(Val(csDialString.Substring(0, 2)))
                If TapiSingleton.IsCountryCode(cc) Then
                    Return cc
                End If
            End If

            ' Check for 1st digit
            If (nSize >= 1) Then
                cc = CInt(Val(csDialString.Substring(0, 1)))
                If TapiSingleton.IsCountryCode(cc) Then
                    Return cc
                End If
            End If

            Return 0
        End Function


        ' ExtractSignificantDigits
        Private Shared Function ExtractSignificantDigits(ByRef csString As String) As Integer
            ' Shared and ByRef: the argument is overwritten with only 0-9, #, * and A-D, and the
            ' new length is returned. Example: "T01-23 45" becomes "012345", 6. "+" is removed
            ' too, so callers test for "+" before calling.
            Dim rgxDelAdrChars As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("([^0-9#*A-D])", System.Text.RegularExpressions.RegexOptions.Compiled)

            csString = rgxDelAdrChars.Replace(csString, "")

            Return csString.Length
        End Function

        '   Assign
        <DispId(11)> _
        Public Sub Assign(ByRef src As Address)
            ' Reads through the getters of src, which normalise src itself (Nothing becomes "" and
            ' the dialable number is stripped). The input memo and m_ForceLDLoad are not copied.
            CanonicalNumber = src.CanonicalNumber
            mvarDialableNumber = src.DialableNumber
            mvarName = src.Name
            mvarFirstName = src.FirstName
            mvarNameAndFirstName = src.NameAndFirstName
            mvarNumber = src.Number
            m_Origin = src.Origin
            m_TranslateOption = src.m_TranslateOption
            m_MinExternalAddressSize = src.m_MinExternalAddressSize
        End Sub

        <ComVisibleAttribute(False)> _
        Public Overrides Function ToString() As String
            ' Reads the fields directly, so unlike DialableNumber the dialable part can still show
            ' a leading "T" or separators.
            Return String.Format("Canonical {0}, Dialable {1}", mvarCanonicalNumber, mvarDialableNumber)
        End Function

#End Region

    End Class
