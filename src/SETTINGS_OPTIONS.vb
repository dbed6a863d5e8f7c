''' <summary>
''' Setting keys as Integer codes, with the value 1 left unassigned.
''' </summary>
Public Enum SETTINGS_OPTIONS As Integer
    MRU_LIST = 0
    LAST_UPDATE_DATE = 2
    PANEL_SIZE = 3
    CHECK_AUTO = 4
    MAIL_PASSWORD = 5
End Enum
