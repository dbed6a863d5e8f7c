''' <summary>
''' Byte-backed tiers whose values equal their tier numbers; an uninitialised variable holds an
''' unnamed 0.
''' </summary>
Public Enum TIER_TYPE As Byte
    TIER_2 = 2
    TIER_3 = 3
End Enum
