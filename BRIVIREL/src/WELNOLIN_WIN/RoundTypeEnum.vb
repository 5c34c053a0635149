Namespace WELNOLIN_WIN
''' <summary>
''' Define Rounding Type Enumeration
''' </summary>
Public Enum RoundType
    ''' <summary>
    ''' Round to the nearest 60 minutes
    ''' </summary>
    Hour = 60

    ''' <summary>
    ''' Round to the nearest 30 minutes
    ''' </summary>
    HalfHour = 30

    ''' <summary>
    ''' Round to the nearest 15 minutes
    ''' </summary>
    QuaterHour = 15

End Enum
''' <summary>
''' value of Reg Keys
''' </summary>
Public Enum regKeyType
    ''' <summary>
    ''' Values 0 to 4 are explicit; renumbering them would change which hive any saved or passed
    ''' integer selects.
    ''' </summary>
    HKEY_CLASSES_ROOT = 0
    HKEY_CURRENT_USER = 1
    HKEY_LOCAL_MACHINE = 2
    HKEY_USERS = 3
    HKEY_CURRENT_CONFIG = 4
End Enum
End Namespace
