''' <summary>
''' Slope codes run from 1 to 7 in rising order, while NONE sits outside that range at -1.
''' </summary>
Public Enum SLOPES As Short
    NONE = -1
    MINUS_6 = 1
    MINUS_4 = 2
    MINUS_2 = 3
    ZERO = 4
    PLUS_2 = 5
    PLUS_4 = 6
    PLUS_6 = 7
End Enum
