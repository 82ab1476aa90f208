''' <summary>
''' Holds the string constants that name configuration entries: one key path for the settings
''' location, plus value names for connection settings, online update and proxy options, and
''' customer and user profile fields. CS_ENABLE_CS and CS_DISABLE_CS hold "1" and "0" as the enable
''' and disable flag values. Callers use these strings as lookup names, so changing a constant's
''' text changes which stored entry they address. Several names and their texts differ in spelling,
''' for example CONFIG_CS_GLOBAL_ONLINEUPDATE_CHECK holds "CSGlogOnlineUpdateKey". Match on the text
''' itself, not on the constant's name.
''' </summary>
Module modAocCs
    Public Const CS_AOC_AOCPHONE_SETTINGS_KEY As String = "Software\Lormevan\4902\AOCPhone\Settings"
    Public Const CONFIG_CS_USE_KEY As String = "CSUse"
    Public Const CONFIG_CS_LOGIN_KEY As String = "CSLogin"
    Public Const CONFIG_CS_MBPKEY_KEY As String = "MBPKEY"
    Public Const CONFIG_CS_CHECK_MBPKEY_KEY As String = "RMBKEY"
    Public Const CONFIG_CS_IP_ADDRESS As String = "CSIpAddress"
    Public Const CONFIG_CS_PORT As String = "CSPort"
    Public Const CONFIG_CS_TIMEOUT As String = "CSTimeOut"
    Public Const CONFIG_CS_NOTIF_MAIL_ADDRESS As String = "CSNotifMailAddress"
    Public Const CONFIG_CS_NOTIF_FLAG As String = "CSNotifFlag"
    Public Const CONFIG_CS_ONLINEUPDATE_URL_KEY As String = "CSOnlineUpdateURL"
    Public Const CONFIG_CS_GLOBAL_ONLINEUPDATE_ENABLED_KEY As String = "CSGlobOnlineUpdateEnabled"
    Public Const CONFIG_CS_GLOBAL_ONLINEUPDATE_BYUSER_KEY As String = "CSGlobOnlineUpdateByUser"
    Public Const CONFIG_CS_GLOBAL_VMAIL_NOTIF_OPTION As String = "CSGlobVMailNotificationOption"
    Public Const CONFIG_CS_VOIP_BOARD_ADDRESS As String = "CSVoIPBoardAddress"
    Public Const CONFIG_CS_GLOBAL_ONLINEUPDATE_CHECK As String = "CSGlogOnlineUpdateKey"
    Public Const CONFIG_CS_GLOBAL_ONLINEUPDATE_AUTO As String = "CSGlogOnlineUpdateAuto"
    Public Const CONFIG_CS_USER_ONLINEUPDATE_ENABLED_KEY As String = "CSUserOnlineUpdateEnabled"
    Public Const CONFIG_CS_USER_ONLINEUPDATE_BYUSER_KEY As String = "CSUserOnlineUpdateByUser"
    Public Const CONFIG_CS_USER_ONLINEUPDATE_CHECK_KEY As String = "CSUserOnlineUpdateCheck"
    Public Const CONFIG_CS_USER_ONLINEUPDATE_AUTO_KEY As String = "CSUserOnlineUpdateAuto"
    Public Const CONFIG_CS_USER_ONLINEUPDATE_TOBEUPDATED_KEY As String = "CSUserOnlineUpdateToBeUpdated"
    Public Const CONFIG_ONLINEUPDATE_UPDATEDIR_KEY As String = "OnlineUpdateUpdateDir"
    Public Const CONFIG_ONLINEUPDATE_PROXY_KEY As String = "OnlineUpdateProxyIpAddr"
    Public Const CONFIG_ONLINEUPDATE_PROXY_PORT_KEY As String = "OnlineUpdateProxyPort"
    Public Const CONFIG_ONLINEUPDATE_USEDEFAULTPROXY_KEY As String = "OnlineUpdateUseDefaultProxy"
    Public Const CONFIG_ONLINEUPDATE_PROXY_REMIND_KEY As String = "OnlineUpdateProxyRemind"
    Public Const CONFIG_ONLINEUPDATE_PROXY_USER_KEY As String = "OnlineUpdateProxyUser"
    Public Const CONFIG_ONLINEUPDATE_PROXY_MDP_KEY As String = "OnlineUpdateProxyMPD"
    Public Const CONFIG_ONLINEUPDATE_MOREINFO_KEY As String = "OnlineUpdateMoreInfo"
    Public Const LANG_VALUE_KEY As String = "lang"
    Public Const CURRENT_EDN_VALUE_KEY As String = "CurrentEDN"

    Public Const CONFIG_CS_PBXRELEASE_KEY As String = "CSPBXRelease"
    Public Const CONFIG_CS_CPUID_KEY As String = "CSCPUID"
    Public Const CONFIG_CS_CUSTOMER_NAME_KEY As String = "CSCustomerName"
    Public Const CONFIG_CS_CUSTOMER_ADDRESS As String = "CSCustomerAddress"
    Public Const CONFIG_CS_CUSTOMER_PERSON As String = "CSCustomerPerson"
    Public Const CONFIG_CS_CUSTOMER_PHONE As String = "CSCustomerPhone"
    Public Const CONFIG_CS_CUSTOMER_FAX As String = "CSCustomerFax"
    Public Const CONFIG_CS_USERNAME_KEY As String = "CSUserName"
    Public Const CONFIG_CS_USERFIRSTNAME_KEY As String = "CSUserFirstName"
    Public Const CONFIG_CS_USER_SET_TYPE As String = "CSUserSetType"
    Public Const CONFIG_CS_USER_EMAIL_ADDRESS As String = "CSUserEmailAddress"
    Public Const CONFIG_CS_USER_EMAIL_NOTIF_ADDRESS As String = "CSUserEmailNotifAddress"
    Public Const CONFIG_CS_USER_VMAIL_NOTIF_OPTION As String = "CSUserVmailNotifOption"
    Public Const CONFIG_CS_USER_PIMPHONY_TYPE As String = "CSUserPIMphonyType"
    Public Const CONFIG_CS_USER_PIMPHONY_PROFIL As String = "CSUserPIMphonyProfil"
    Public Const CONFIG_CS_USER_PIMPHONY_TOPOLOGY As String = "CSUserPIMphonyTopology"
    Public Const CONFIG_CS_USER_MAC_ADDRESS As String = "CSUserMacAddress"
    Public Const CONFIG_CS_USER_STATE As String = "CSUserState"
    Public Const CS_ENABLE_CS As String = "1"
    Public Const CS_DISABLE_CS As String = "0"

    Public Const ONLINEUPDATE_STATE_UPDATED As String = "CSOnlineUpdateUpdated"
    'Whether the user wants to register first
    Public Const REGISTERUSERFISRT As String = "RegisterUserFirst"
    Public Const CONFIG_ONLINEUPDATE_LASTUPDATE As String = "OnlineUpdateLastUpdate"
    Public Const CONFIG_ONLINEUPDATE_LASTUPDATEDISPLAY As String = "OnlineUpdateLastUpdateDisplay"

End Module
