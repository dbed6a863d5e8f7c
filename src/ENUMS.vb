''' <summary>
''' Named numeric codes shared across the program, grouped by topic: fuels, pollutants, emission
''' types, modes, export formats, events and progress steps. Several enums are subsets or variants
''' of a larger one and reuse its numbers, so one value can be converted between them by casting.
''' Enums with no `As` clause are Integer; the others are Short or Byte. Where an enum has no member
''' equal to 0, a variable that is never assigned holds 0, a value with no name.
''' </summary>
Public Enum ACS As Short
    ANY = 0
    i20 = 1
    i50 = 2
    i80 = 3
End Enum

Public Enum AFTER_SAVE
    NONE = 0
    CLOSE_PROJECT = 1
    CLOSE_APP = 2
End Enum

Public Enum AFTER_UNPROTECT
    NONE = 0
    LOAD = 1
    LOAD_OTHERS = 2
End Enum

Public Enum AGGREGATES
    SUM = 0
    AVG = 1
    MIN = 2
    MAX = 3
    COUNT = 4
    STDEV = 5
    VAR = 6
End Enum

Public Enum ALIGN
    NEAR = 0
    FAR = 1
    CENTER = 2
End Enum

''' <summary>
''' Starts at 1, so the default value 0 of an unassigned variable matches no member.
''' </summary>
Public Enum BIFUEL_TYPE As Short
    NO = 1
    PRIMARY = 2
    SECONDARY = 3
End Enum

''' <summary>
''' The values 12 and 13 equal KINDS.BIO_ETH and KINDS.BIO_DSL, so casting between the two enums
''' keeps the name.
''' </summary>
Public Enum BIO_TYPE As Short
    BIO_ETH = 12
    BIO_DSL = 13
End Enum

Public Enum CANCALABLE
    NO = 0
    YES = 1
End Enum

Public Enum CHANGE_TYPE As Byte
    NONE = 0
    BLEND_PERC = 1
    BLEND_TYPE = 2
    MILEAGE = 3
End Enum

Public Enum COL_PART As Short
    COL_NAME = 1
    BAND_NAME = 2
End Enum

Public Enum COL_TYTPES
    UNKNOWN = 0
    EMPTY = 1
    TEXT = 2
    NUMERIC = 3
    DATETIME = 4
    BOOL = 5
End Enum

Public Enum COPERT_EVENTS
    SCENARIO_LOAD = 0
    SCENARIO_SAVED = 1
    SCENARIO_CLOSED = 2
    ''' <summary>
    ''' Listed out of numeric order; the numbers 0 to 15 are each used once. The value decides the
    ''' member, not its position in the list.
    ''' </summary>
    RERUN_LABELS_STATUS = 9
    MENU_ITEM_CLICKED = 3
    CANCEL_CHANGES = 4
    SCENARIO_CREATED = 5
    EDIT_TABLES_CHANGED = 6
    APP_END = 7
    APP_START = 8
    SCENARIO_RESULTS = 10
    REVIEW_MENU = 11
    RUN_BTN_PRESSED = 12
    DATABASE_MUST_CLOSE = 13
    DATABASE_MUST_OPEN = 14
    BATCH_RUN = 15
End Enum

Public Enum DIRECTIONS As Byte
    NONE = 0
    INCREASE = 1
    DECREASE = 2
End Enum

Public Enum EMISSIONS As Short
    ''' <summary>
    ''' NONE is -1, outside the positive range. The values 4 and 6 to 12 are not named.
    ''' </summary>
    NONE = -1
    HOT = 1
    COLD = 2
    EVAP = 3
    AC = 5
    SCR = 13
    LUBE = 14
    TYRE = 15
    BRAKE_WEAR = 16
    ROAD_ABRASION = 17
End Enum

''' <summary>
''' YES is 1 and NO is 2, so a zero-initialised variable is neither.
''' </summary>
Public Enum EMPTY_DB As Short
    YES = 1
    NO = 2
End Enum

Public Enum EURO As Short
    EURO3 = 11
    EURO4 = 12
    EURO5 = 13
End Enum

Public Enum EVAPS As Short
    diurnal = 1
    warm_soak_carb = 2
    hot_soak_carb = 3
    hot_soak_fi = 4
    warm_running_losses_carb = 5
    hot_running_losses_carb = 6
    hot_running_losses_fi = 7
End Enum

Public Enum EVAPS_2W As Short
    ''' <summary>
    ''' Numbered from 1007, so no value here equals a value in EVAPS (1 to 7), although the names
    ''' overlap and come in a different order.
    ''' </summary>
    diurnal = 1007
    hot_running_losses_carb = 1008
    hot_running_losses_fi = 1009
    hot_soak_carb = 1010
    hot_soak_fi = 1011
End Enum

Public Enum EXECUTION_RESULT
    NORMAL = 0
    CANCELED = 1
    ERRORED = 2
End Enum

Public Enum EXPIMP_TYPE As Short
    NONE = 0
    XLSX = 1
    ''' <summary>
    ''' The value 2 is skipped.
    ''' </summary>
    JSON = 3
End Enum

Public Enum EXPORT_COL_TYPE As Byte
    HEADER = 0
    DATA = 1
    DATA_YEAR = 2
End Enum

Public Enum EXPORT_PIVOT_TYPE As Short
    EXCEL_2010_PIVOT_TABLE = 1
    EXCEL_2010_PIVOT = 2
    EXCEL_2010_DATA = 3
    EXCEL_2003_PIVOT = 4
    EXCEL_2003_DATA = 5
    CSV_PIVOT = 6
    CSV_DATA = 7
End Enum

Public Enum EXPORT_TABLE_TYPE As Short
    EXCEL_2010 = 0
    EXCEL_2003 = 1
    CSV = 2
End Enum

Public Enum EXPORT_TYPE As Short
    INPUT = 1
    FACTORS = 2
    EMISSIONS = 3
    ENERGY_BREAKDOWN = 4
End Enum

Public Enum FIXED
    NONE = 0
    LEFT = 1
    RIGHT = 2
End Enum

Public Enum FOSSILBIO As Short
    FOSSIL = 1
    BIO = 2
    LUBE = 3
    SCR = 4
    ELECTRICITY = 5
End Enum

''' <summary>
''' Every member has the same name and value as a member of FUELS_FOSSILBIO, so a cast from FUELS to
''' FUELS_FOSSILBIO keeps the fuel.
''' </summary>
Public Enum FUELS As Short
    PETROL = 2
    DIESEL = 3
    LPG = 4
    CNG = 6
    H2 = 9
    ELECTRIC = 10
End Enum

Public Enum FUELS_FOSSILBIO As Short
    PETROL = 2
    DIESEL = 3
    LPG = 4
    CNG = 6
    H2 = 9
    ELECTRIC = 10
    BIODIESEL = 11
    BIOETHANOL = 12
    ETBE = 13
    FAME = 14
    LUBE = 15
    SCR = 16
End Enum

''' <summary>
''' These numbers differ from FUELS. For example, FUELS.PETROL is 2, and cast to FUELS_LABELS it
''' becomes 2, which has no name here.
''' </summary>
Public Enum FUELS_LABELS As Short
    PETROL = 1
    DIESEL = 3
    LPG = 8
    CNGBIFUEL = 9
    CNG = 11
End Enum

Public Enum FUEL_YEARS As Short
    ''' <summary>
    ''' The underscore is needed because an identifier cannot start with a digit; each value equals
    ''' the year in its name.
    ''' </summary>
    _1996 = 1996
    _2000 = 2000
    _2005 = 2005
    _2009 = 2009
End Enum

Public Enum GRID_MODE
    AUTO_WIDTH = 0
    FILL_GRID = 1
End Enum

Public Enum KINDS As Short
    EFFICIENCY = 1
    NEW_REGS = 2
    SURV_PERC = 3
    SH_AGE = 4
    D_STOCK = 5
    MILEAGE = 6
    MIL_AGE = 7
    SPEED_CONV = 8
    SPEED_NEW = 9
    SHARE_CONV = 10
    CNG_LPG = 11
    BIO_ETH = 12
    BIO_DSL = 13
    ELE = 14
    SHARE_NEW = 15
    APPROVAL = 16
    TECH_MX = 17
End Enum

Public Enum LOADS As Short
    NONE = -1
    LOAD_0 = 1
    LOAD_50 = 2
    LOAD_100 = 3
End Enum

Public Enum LOG_TYPE As Byte
    NORMAL = 1
    ERRORED = 2
    SUCCESS = 3
    HISTORY = 4
End Enum

Public Enum LUBE_SPECS As Short
    LIGHT_DUTY = 1
    HEAVY_DUTY = 2
End Enum

Public Enum MILDEG_EFFECT As Short
    NO_EFFECT = 1
    WITHOUT_IM_EEFECT = 2
    WITH_IM_EFFECT = 3
    USER_VALUES = 4
End Enum

Public Enum MODES As Short
    NONE = -1
    OFF_PEAK = 2
    ''' <summary>
    ''' PEAK is 1 but is listed after OFF_PEAK, which is 2.
    ''' </summary>
    PEAK = 1
    RURAL = 3
    HIGHWAY = 4
End Enum

Public Enum MONTHS As Short
    January = 1
    February = 2
    March = 3
    April = 4
    May = 5
    June = 6
    July = 7
    August = 8
    September = 9
    October = 10
    November = 11
    December = 12
End Enum

Public Enum N2ONH3_MODES As Short
    HOT = 1
    COLD = 2
End Enum

Public Enum NMVOC_CATS As Short
    ALKINES = 1
    PAH_POP = 2
    FURANS = 3
End Enum

Public Enum NUM_FORMAT
    STRN = 0
    DECM = 1
    ''' <summary>
    ''' The value 2 is skipped.
    ''' </summary>
    SCNT = 3
    PERC = 4
End Enum

Public Enum PERCISION
    _0 = 0
    _1 = 1
    _2 = 2
    _3 = 3
    _4 = 4
    _5 = 5
    _6 = 6
    _7 = 7
    _8 = 8
    _9 = 9
    ''' <summary>
    ''' ALL is 30, so the values 10 to 29 are not named.
    ''' </summary>
    ALL = 30
End Enum

Public Enum POLLUTANTS As Short
    ''' <summary>
    ''' EC is 5, the same value as FC in POLLUTANTS_COLD and POLLUTANTS_HOT, so casting their FC to
    ''' POLLUTANTS gives EC. The value 9 is unused.
    ''' </summary>
    EC = 5
    CO = 1
    NOx = 2
    VOC = 3
    PM = 4
    CH4 = 6
    NH3 = 7
    N2O = 8
    NMVOC = 10
    CO2 = 11
    SO2 = 12
    Pb = 13
    Cadmium = 14
    Copper = 15
    Chromium = 16
    Nickel = 17
    Selenium = 18
    Zinc = 19
    NO = 20
    NO2 = 21
    PM25 = 22
    PM10 = 23
    BC = 24
    OM = 25
    Mercury = 26
    Arsenic = 27
    LC = 28
    TSP = 29
End Enum

Public Enum POLLUTANTS_COLD As Short
    FC = 5
    CO = 1
    NOx = 2
    VOC = 3
    PM = 4
End Enum

Public Enum POLLUTANTS_FC As Short
    ''' <summary>
    ''' Each member keeps the value of the pollutant with the same name in POLLUTANTS.
    ''' </summary>
    CO2 = 11
    SO2 = 12
    Pb = 13
    Cadmium = 14
    Copper = 15
    Chromium = 16
    Nickel = 17
    Selenium = 18
    Zinc = 19
    Mercury = 26
    Arsenic = 27
End Enum

Public Enum POLLUTANTS_FUEL_EFFECT As Short
    CO = 1
    NOx = 2
    VOC = 3
    PM = 4
End Enum

Public Enum POLLUTANTS_HEAVY As Short
    Cadmium = 14
    Copper = 15
    Chromium = 16
    Nickel = 17
    Selenium = 18
    Zinc = 19
    Mercury = 26
    Arsenic = 27
End Enum

Public Enum POLLUTANTS_HOT As Short
    FC = 5
    CO = 1
    NOx = 2
    VOC = 3
    PM = 4
    CH4 = 6
    NH3 = 7
    N2O = 8
End Enum

Public Enum POLLUTANTS_LC As Short
    Pb = 13
    Cadmium = 14
    Copper = 15
    Chromium = 16
    Nickel = 17
    Selenium = 18
    Zinc = 19
    Mercury = 26
    Arsenic = 27
    ''' <summary>
    ''' SO2 comes last but keeps its POLLUTANTS value of 12.
    ''' </summary>
    SO2 = 12
End Enum

Public Enum POLLUTANTS_LUBE As Short
    CO2 = 11
    LC = 28
End Enum

Public Enum POLLUTANTS_NON_EXHAUST As Short
    Pb = 13
    Cadmium = 14
    Copper = 15
    Chromium = 16
    Nickel = 17
    Selenium = 18
    Zinc = 19
    Arsenic = 27
    BC = 24
End Enum

''' <summary>
''' This enum has no `As Short`, so it is Integer, unlike the other pollutant enums. Moving its
''' values into a Short-based enum needs an explicit conversion.
''' </summary>
Public Enum POLLUTANT_NON_EXHAUST_PM
    PM25 = 22
    PM10 = 23
    TSP = 29
End Enum

''' <summary>
''' The values are not sequential and are not listed in order; compare by member, not by position.
''' </summary>
Public Enum PROGRES_TYPE As Short
    NONE = 0
    VEHICLE_SELECT = 2
    YEAR_ADD = 11
    YEAR_SELECT = 12
    YEAR_CLOSE = 13
    YEAR_REMOVE = 14
    YEAR_RESELECT = 40
    YEAR_CHANGE_FLAGS = 66
    PROJECT_CREATE = 21
    PROJECT_OPEN = 22
    PROJECT_SAVE = 23
    PROJECT_CALC = 24
    PROJECT_CALC_FUEL_BALANCE = 34
    PROJECT_CLOSE = 25
    EXPORT_TABLE = 31
    EXPORT_TABLE_YEARS_INPUT = 37
    EXPORT_TABLE_YEARS_RESUTLS = 38
    IMPORT_TABLE = 32
    IMPORT_TABLE_YEARS = 41
    EXPORT_PIVOT = 33
    ENTITY_ADD = 58
    ENTITY_REMOVE = 59
    IMPORT_COPERT_4 = 36
    EXPORT_NFR = 42
    EXPORT_CRF = 43
End Enum

Public Enum PROTECTION
    PROTECT = 1
    UNPROTECT = 2
End Enum

Public Enum RANGES As Short
    NONE = -1
    RANGE_1 = 1
    RANGE_2 = 2
    RANGE_3 = 3
End Enum

Public Enum RUN_MODE As Byte
    YEAR = 1
    ENTITY = 2
End Enum

Public Enum RUN_STATUS
    FROM_CREATE = 0
    FROM_RUN = 1
    FROM_CONVERT = 2
    FROM_LOAD = 3
    FROM_SAVE = 4
End Enum

Public Enum R_TYPE As Short
    STOCK = 1
    SCRAPPED = 2
    ACTIVITY = 3
    ENERGY = 4
    GHG = 5
    EMISSIONS = 6
    FUEL_BARREL = 7
    INDICATORS = 8
End Enum

Public Enum SCEN_APPROVALS
    REAL = 0
    USER = 1
End Enum

Public Enum SCEN_BALANCES
    ACTIVITY = 0
    FLEET = 1
    NONE = 2
End Enum
