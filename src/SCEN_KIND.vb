''' <summary>
''' Scenario kinds stored as Short codes, listed out of numeric order.
''' </summary>
Public Enum SCEN_KINDS As Short
    POPULATION = 5
    NEW_REGS = 2
    MILEAGE = 6
    EFFICIENCY = 1
End Enum

Public Enum SCEN_TYPES As Integer
    STOCK = 0
    FULL_TtW = 1
    FULL_WtW = 2
End Enum
