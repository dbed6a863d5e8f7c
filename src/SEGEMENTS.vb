''' <summary>
''' Segment codes stored as Short, with numbering that jumps from 7 straight to 33.
''' </summary>
Public Enum SEGEMENTS As Short
    MINI = 1
    SMALL = 2
    MEDIUM = 3
    LARGE_SUV_EXECUTIVE = 4

    N1_I = 5
    N1_II = 6
    N1_III = 7

    ''' <summary>
    ''' Codes 33 to 41 form a second contiguous run after the gap.
    ''' </summary>
    MOPEDS_2_STROKE_50 = 33
    MOPEDS_4_STROKE_50 = 34

    MOTORCYCLES_2_STROKE_50 = 35
    MOTORCYCLES_4_STROKE_SMALLER_250 = 36
    MOTORCYCLES_4_STROKE_250_750 = 37
    MOTORCYCLES_4_STROKE_BIGGER_750 = 38

    ATV_QUAD = 39

    MICRO_CAR = 40

    PC_2_STROKE = 41
End Enum
