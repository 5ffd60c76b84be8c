''' <summary>
''' Each value has the same number as its CommCommandExceptionMeaning; ERRM1 pairs with ERR_TIMEOUT.
''' </summary>
Public Enum CommCommandExceptionType
    ERRM1 = -1
    ERR00 = 0
    ERR01 = 1
    ERR02 = 2
    ERR03 = 3
    ERR04 = 4
    ERR05 = 5
    ERR06 = 6
    ERR07 = 7
End Enum

Public Enum CommCommandExceptionMeaning
    ERR_TIMEOUT = -1
    OK = 0
    ERR_WRONG = 1
    ERR_DATAWRONG = 2
    ERR_NOT_ALLOWED = 3
    ERR_UNKNOWN = 4
    ERR_SERIAL = 5
    ERR_CHECKSUM = 6
    ERR_PASSWORD = 7
End Enum
