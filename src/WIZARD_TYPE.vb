''' <summary>
''' Wizard kinds stored as Integer, where NONE is 0, the default for unset variables.
''' </summary>
Public Enum WIZARD_TYPE As Integer
    NONE = 0
    TECH_REPLACE = 1
    SCRAPPAGE = 2
    STOCK = 3
    ACTIVITY = 4
End Enum
