' Which component writes a log line.
Public Enum Assembly
    General = 0
    Dial = 1
    Telephony = 2
    ValtaZa = 3
    ValtaZaServer = 4
    XMLServices = 5
    Supervision = 6
    SITE_SUPERVISION = 7
    sv_dial = 8
    aCregsettings = 9
End Enum

' Log level. Each name stands on one of the four levels of the formatter:
' 0 unspecified (debug, trace), 1 information, 2 warning, 3 error.
Public Enum Severity
    DEBUG = 0
    sv_debug = 0
    Trace = 0
    Information = 1
    Info = 1
    aocInfo = 1
    Sev_INFO = 1
    Informational = 1
    Warning = 2
    Allarme = 2
    [Error] = 3
    aocErr = 3
    BUG = 3
    OSError = 3
    ProgrammingError = 3
    Sev_ERROR = 3
    sv_error = 3
    CRITIC = 3
    Critical = 3
    Errore = 3
    Exeption = 3
End Enum

' Log category.
Public Enum Category
    Unknown = 0
    Init = 1
    Method = 2
    Monitor = 3
    Trace = 4
    Unexpected = 5
    AppError
    AuditTrailErr
    Comments
    debug
    ERR
    Error_Recovery
    errors
    Exception
    ExceptionDump
    Function_i_do
    Function_I_Doubted
    FUNCTIONAL
    INFO_3
    WmcError
    WmcInfo
    Daal
    Exceptions
    External
    Internal
    Memory
    Network
    Remote
    RUNTIME
    SUPERVISION
    TapiUnmanaged
    Telephony
    XmlSrv
End Enum

' Context tag of a logged parameter.
Public Enum Context
    NONE = 0
End Enum

' Keys of the extension items that the library keeps for itself.
Public Enum AocPhoneExtensions
    SupervisionExtension = 1
End Enum
