''' <summary>
''' Vehicle categories stored as Short, where ALL is 0, the default for any unset variable.
''' </summary>
Public Enum VEH_CATS As Short
    ALL = 0
    PC = 1
    LCV = 2
    HD = 3
    BUS = 4
    L_CATEGORY = 5
End Enum
