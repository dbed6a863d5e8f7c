''' <summary>
''' Three share categories numbered contiguously from 0 to 2.
''' </summary>
Public Enum SHARE_TYPE As Integer
    URBAN = 0
    RURAL = 1
    HIGHWAY = 2
End Enum
