''' <summary>
''' Technology codes stored as Integer, where NONE is -1 and NO and NO_TECH are distinct values.
''' </summary>
Public Enum TECHS As Integer
    NONE = -1
    NO = 1
    GDI = 2
    PFI = 3
    GDI_GPF = 4
    PFI_TWC = 5
    GDI_LNT = 6
    DOC = 7
    NO_TECH = 8
    DPF = 9
    SCR = 10
    DPF_SCR = 11
    LNT_DPF = 12
    EGR = 13
    DPF_WITH_SWU = 14
End Enum
