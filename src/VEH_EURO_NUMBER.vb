''' <summary>
''' Each EURO_n member has the value n, and CONVENTIONAL takes 0.
''' </summary>
Public Enum VEH_EURO_NUMBER As Short
    CONVENTIONAL = 0
    EURO_1 = 1
    EURO_2 = 2
    EURO_3 = 3
    EURO_4 = 4
    EURO_5 = 5
    EURO_6 = 6
End Enum
