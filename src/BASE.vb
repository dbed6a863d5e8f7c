' Loads database tables from a SQL Server Compact connection into shared DataTables, grouped into
' three DataSets, and then builds derived and default-filled tables from them. Callers assign
' sqlce_con before loading. load_name_tables reads the two name tables on their own. load_tables
' reads every A, B and C table; then, only when the connection is open, it splits wide C tables
' into column subsets, seeds default rows from the vehicle table, and tags every table in the
' three DataSets with extended properties. All state lives in Shared fields, so each load replaces
' the tables that other code reads through BASE.
Imports System.Data.SqlServerCe

''' <summary>
''' Every member is Shared, so the tables held here are visible program-wide rather than per
''' instance.
''' </summary>
Friend NotInheritable Class BASE

    ''' <summary>
    ''' Every load method reads from this connection, and so does the CREATE TABLE at the end of
    ''' prepare_dynamic_tables; it must be set, and open for the derived steps, before load_tables
    ''' runs.
    ''' </summary>
    Friend Shared sqlce_con As SqlCeConnection

    ' OTHER
    Friend Shared _0_TABLES, _1_COLUMNS As DataTable

    ' INPUTS
    Friend Shared tA_DATASET As DataSet
    ''' <summary>
    ''' Fields for the A tables; load_tables replaces each of them on every call and adds each one
    ''' to tA_DATASET.
    ''' </summary>
    Friend Shared tA_AC, tA_BLEND, tA_CATEGORY, tA_CONTINENT, tA_COUNTRY As DataTable
    Friend Shared tA_EMISSION, tA_EQUATION, tA_EVAP As DataTable
    Friend Shared tA_FOSSILBIO, tA_FUEL, tA_FUEL_FOSSILBIO As DataTable
    Friend Shared tA_LOAD, tA_EURO, tA_FUEL_LABEL As DataTable
    Friend Shared tA_FUEL_PRIMARY, tA_HOUR, tA_LUBE_CAT, tA_LUBE_SPEC As DataTable
    Friend Shared tA_MILDEG, tA_MODE, tA_MONTH, tA_N2ONH3, tA_NMVOC, tA_POLLUTANT As DataTable
    Friend Shared tA_RANGE, tA_SEGMENT, tA_SLOPE, tA_TECH, tA_YEAR As DataTable
    Friend Shared tA_CRF As DataTable

    'b TABLES
    Friend Shared tB_CO2_CORRECTION_TE, tB_PARAMS_MILDEG_VALUES, tB_VEHICLES, tB_CRF_EXPORT As DataTable
    ''' <summary>
    ''' Fields for the B tables, held in tB_DATASET; tB_VEHICLES drives every generated row in
    ''' prepare_dynamic_tables and gains an INCLUDE column there.
    ''' </summary>
    Friend Shared tB_PARAMS_EVAP_PARK, tB_PARAMS_EVAP_TRIP As DataTable
    Friend Shared tB_NFR_COLS, tB_NFR_KEYS As DataTable
    Friend Shared tB_PARAMS_DEFAULT_FUELBLENDS As DataTable
    Friend Shared tB_DATASET As DataSet

    'c TABLES
    Friend Shared tC_FUEL_ETBE, tC_FUEL_FAME As DataTable
    ''' <summary>
    ''' Fields for the C tables, held in tC_DATASET; the BLENDS, BIFUELS, TECHS, LUBE and EFFICIENCY
    ''' tables receive default rows after loading.
    ''' </summary>
    Friend Shared tC_PARAMS_AC, tC_PARAMS_NMVOC, tC_PARAMS_CH4_COLD, tC_PARAMS_COLD As DataTable
    Friend Shared tC_PARAMS_HOT, tC_PARAMS_LUBE, tC_PARAMS_MILDEG, tC_PARAMS_N2ONH3 As DataTable
    Friend Shared tC_PARAMS_FUEL_EFFECT, tC_PARAMS_FUEL_SPECS, tC_PARAMS_EFFICIENCY As DataTable
    Friend Shared tC_PARAMS_BETA_COR, tC_PARAMS_SCR, tC_PARAMS_LUBE_SPECS As DataTable
    Friend Shared tC_INPUT_VEHICLES, tC_INPUT_TRIP As DataTable
    Friend Shared tC_INPUT_MONTHS, tC_INPUT_YEARS, tC_INPUT_CO2_CORRECTION As DataTable
    Friend Shared tC_INPUT_VEHICLES_BIFUELS, tC_INPUT_VEHICLES_BLENDS, tC_INPUT_VEHICLES_TECHS As DataTable
    Friend Shared tC_DATASET As DataSet

    '' EXTRA
    ' vehicles
    Friend Shared tC_INPUT_VEHICLES_fleet, tC_INPUT_VEHICLES_share As DataTable
    ''' <summary>
    ''' Column subsets set by split_scenario_tables; when their source table is Nothing they keep
    ''' whatever value they had before.
    ''' </summary>
    Friend Shared tC_INPUT_VEHICLES_evap, tC_INPUT_VEHICLES_sloap_load, tC_INPUT_VEHICLES_axles As DataTable
    Friend Shared tC_INPUT_VEHICLES_NO2_NOx, tC_INPUT_VEHICLES_EC_OM_PM, tC_INPUT_VEHICLES_ac As DataTable
    ' months
    Friend Shared tC_INPUT_MONTHS_env, tC_INPUT_MONTHS_rvp As DataTable
    ' fuel specs
    Friend Shared tC_PARAMS_FUEL_SPECS_specs, tC_PARAMS_FUEL_SPECS_consum As DataTable

    Public Shared tableCount As Integer
#Region "PROPERTIES"
    ''' <summary>
    ''' Builds a new array from the current fields on each read, so it reflects the latest
    ''' load_tables call; before the first load its entries are Nothing.
    ''' </summary>
    Friend Shared ReadOnly Property datasets As DataSet()
        Get
            Return {tA_DATASET, tB_DATASET, tC_DATASET}
        End Get
    End Property

    Friend Shared ReadOnly Property MIN_YEAR As Int16
        Get
            ' Compute with an empty filter aggregates over all rows of tA_YEAR; with no rows the
            ' result is DBNull, which Convert.ToInt16 rejects with an InvalidCastException.
            Return Convert.ToInt16(tA_YEAR.Compute("MIN(YEAR_ID)", ""))
        End Get
    End Property

    Friend Shared ReadOnly Property MAX_YEAR As Int16
        Get
            ' Same aggregate as MIN_YEAR but with MAX, so it has the same empty-table behaviour.
            Return Convert.ToInt16(tA_YEAR.Compute("MAX(YEAR_ID)", ""))
        End Get
    End Property
#End Region
#Region "LOADS"
    ''' <summary>
    ''' No DataSet is passed here, so these two tables are not part of datasets and get no extended
    ''' properties from load_tables.
    ''' </summary>
    Friend Shared Sub load_name_tables()
        _0_TABLES = get_datatable("SELECT [0_TABLES].* FROM [0_TABLES]", sqlce_con, "0_TABLES")
        _1_COLUMNS = get_datatable("SELECT [1_COLUMNS].* FROM [1_COLUMNS]", sqlce_con, "1_COLUMNS")
    End Sub

    ''' <summary>
    ''' sqlWhere is appended verbatim to every SELECT, so it must begin with a space and may only
    ''' refer to columns present in every one of these tables; the default empty string loads all
    ''' rows. Each call creates new DataSets and replaces every table field.
    ''' </summary>
    Friend Shared Sub load_tables(Optional sqlWhere As String = "")

        ' The DataSet must exist before the A tables are read, because get_datatable receives it
        ' for each of them.
        tA_DATASET = New DataSet("A_DATASET")
        ' A tables
        tA_AC = get_datatable("SELECT A_AC.* FROM A_AC" & sqlWhere, sqlce_con, "A_AC", tA_DATASET)
        tA_BLEND = get_datatable("SELECT A_BLEND.* FROM A_BLEND" & sqlWhere, sqlce_con, "A_BLEND", tA_DATASET)
        tA_CATEGORY = get_datatable("SELECT A_CATEGORY.* FROM A_CATEGORY" & sqlWhere, sqlce_con, "A_CATEGORY", tA_DATASET)
        tA_CONTINENT = get_datatable("SELECT A_CONTINENT.* FROM A_CONTINENT" & sqlWhere, sqlce_con, "A_CONTINENT", tA_DATASET)
        tA_COUNTRY = get_datatable("SELECT A_COUNTRY.* FROM A_COUNTRY" & sqlWhere, sqlce_con, "A_COUNTRY", tA_DATASET)

        tA_EMISSION = get_datatable("SELECT A_EMISSION.* FROM A_EMISSION" & sqlWhere, sqlce_con, "A_EMISSION", tA_DATASET)
        tA_EQUATION = get_datatable("SELECT A_EQUATION.* FROM A_EQUATION" & sqlWhere, sqlce_con, "A_EQUATION", tA_DATASET)
        tA_EURO = get_datatable("SELECT A_EURO.* FROM A_EURO" & sqlWhere, sqlce_con, "A_EURO", tA_DATASET)
        tA_EVAP = get_datatable("SELECT A_EVAP.* FROM A_EVAP" & sqlWhere, sqlce_con, "A_EVAP", tA_DATASET)
        tA_FUEL = get_datatable("SELECT A_FUEL.* FROM A_FUEL" & sqlWhere, sqlce_con, "A_FUEL", tA_DATASET)
        tA_FUEL_FOSSILBIO = get_datatable("SELECT A_FUEL_FOSSILBIO.* FROM A_FUEL_FOSSILBIO" & sqlWhere, sqlce_con, "A_FUEL_FOSSILBIO", tA_DATASET)
        tA_FOSSILBIO = get_datatable("SELECT A_FOSSILBIO.* FROM A_FOSSILBIO" & sqlWhere, sqlce_con, "A_FOSSILBIO", tA_DATASET)
        tA_FUEL_LABEL = get_datatable("SELECT A_FUEL_LABEL.* FROM A_FUEL_LABEL" & sqlWhere, sqlce_con, "A_FUEL_LABEL", tA_DATASET)
        tA_FUEL_PRIMARY = get_datatable("SELECT A_FUEL_PRIMARY.* FROM A_FUEL_PRIMARY" & sqlWhere, sqlce_con, "A_FUEL_PRIMARY", tA_DATASET)
        tA_HOUR = get_datatable("SELECT A_HOUR.* FROM A_HOUR" & sqlWhere, sqlce_con, "A_HOUR", tA_DATASET)
        tA_LOAD = get_datatable("SELECT A_LOAD.* FROM A_LOAD" & sqlWhere, sqlce_con, "A_LOAD", tA_DATASET)
        tA_LUBE_CAT = get_datatable("SELECT A_LUBE_CAT.* FROM A_LUBE_CAT" & sqlWhere, sqlce_con, "A_LUBE_CAT", tA_DATASET)
        tA_LUBE_SPEC = get_datatable("SELECT A_LUBE_SPEC.* FROM A_LUBE_SPEC" & sqlWhere, sqlce_con, "A_LUBE_SPEC", tA_DATASET)
        tA_MILDEG = get_datatable("SELECT A_MILDEG.* FROM A_MILDEG" & sqlWhere, sqlce_con, "A_MILDEG", tA_DATASET)
        tA_MODE = get_datatable("SELECT A_MODE.* FROM A_MODE" & sqlWhere, sqlce_con, "A_MODE", tA_DATASET)
        tA_MONTH = get_datatable("SELECT A_MONTH.* FROM A_MONTH" & sqlWhere, sqlce_con, "A_MONTH", tA_DATASET)
        tA_N2ONH3 = get_datatable("SELECT A_N2ONH3.* FROM A_N2ONH3" & sqlWhere, sqlce_con, "A_N2ONH3", tA_DATASET)
        tA_NMVOC = get_datatable("SELECT A_NMVOC.* FROM A_NMVOC" & sqlWhere, sqlce_con, "A_NMVOC", tA_DATASET)
        tA_POLLUTANT = get_datatable("SELECT A_POLLUTANT.* FROM A_POLLUTANT" & sqlWhere, sqlce_con, "A_POLLUTANT", tA_DATASET)
        tA_RANGE = get_datatable("SELECT A_RANGE.* FROM A_RANGE" & sqlWhere, sqlce_con, "A_RANGE", tA_DATASET)
        tA_SEGMENT = get_datatable("SELECT A_SEGMENT.* FROM A_SEGMENT" & sqlWhere, sqlce_con, "A_SEGMENT", tA_DATASET)
        tA_SLOPE = get_datatable("SELECT A_SLOPE.* FROM A_SLOPE" & sqlWhere, sqlce_con, "A_SLOPE", tA_DATASET)
        tA_TECH = get_datatable("SELECT A_TECH.* FROM A_TECH" & sqlWhere, sqlce_con, "A_TECH", tA_DATASET)
        tA_YEAR = get_datatable("SELECT A_YEAR.* FROM A_YEAR" & sqlWhere, sqlce_con, "A_YEAR", tA_DATASET)
        tA_CRF = get_datatable("SELECT A_CRF.* FROM A_CRF" & sqlWhere, sqlce_con, "A_CRF", tA_DATASET)

        tB_DATASET = New DataSet("B_DATASET")
        ' B Tables
        tB_NFR_COLS = get_datatable("SELECT B_NFR_COLS.* FROM B_NFR_COLS" & sqlWhere, sqlce_con, "B_NFR_COLS", tB_DATASET)
        tB_NFR_KEYS = get_datatable("SELECT B_NFR_KEYS.* FROM B_NFR_KEYS" & sqlWhere, sqlce_con, "B_NFR_KEYS", tB_DATASET)
        tB_PARAMS_DEFAULT_FUELBLENDS = get_datatable("SELECT B_PARAMS_DEFAULT_FUELBLENDS.* FROM B_PARAMS_DEFAULT_FUELBLENDS" & sqlWhere, sqlce_con, "B_PARAMS_DEFAULT_FUELBLENDS", tB_DATASET)
        tB_PARAMS_EVAP_PARK = get_datatable("SELECT B_PARAMS_EVAP_PARK.* FROM B_PARAMS_EVAP_PARK" & sqlWhere, sqlce_con, "B_PARAMS_EVAP_PARK", tB_DATASET)
        tB_PARAMS_EVAP_TRIP = get_datatable("SELECT B_PARAMS_EVAP_TRIP.* FROM B_PARAMS_EVAP_TRIP" & sqlWhere, sqlce_con, "B_PARAMS_EVAP_TRIP", tB_DATASET)
        tB_PARAMS_MILDEG_VALUES = get_datatable("SELECT B_PARAMS_MILDEG_VALUES.* FROM B_PARAMS_MILDEG_VALUES" & sqlWhere, sqlce_con, "B_PARAMS_MILDEG_VALUES", tB_DATASET)
        tB_VEHICLES = get_datatable("SELECT B_VEHICLES.* FROM B_VEHICLES" & sqlWhere, sqlce_con, "B_VEHICLES", tB_DATASET)
        tB_CRF_EXPORT = get_datatable("SELECT B_CRF_EXPORT.* FROM B_CRF_EXPORT" & sqlWhere, sqlce_con, "B_CRF_EXPORT", tB_DATASET)
        tB_CO2_CORRECTION_TE = get_datatable("SELECT B_CO2_CORRECTION_TE.* FROM B_CO2_CORRECTION_TE" & sqlWhere, sqlce_con, "B_CO2_CORRECTION_TE", tB_DATASET)


        tC_DATASET = New DataSet("C_DATASET")
        ' C Tables
        tC_INPUT_CO2_CORRECTION = get_datatable("SELECT C_INPUT_CO2_CORRECTION.* FROM C_INPUT_CO2_CORRECTION" & sqlWhere, sqlce_con, "C_INPUT_CO2_CORRECTION", tC_DATASET)
        tC_INPUT_MONTHS = get_datatable("SELECT C_INPUT_MONTHS.* FROM C_INPUT_MONTHS" & sqlWhere, sqlce_con, "C_INPUT_MONTHS", tC_DATASET)
        tC_INPUT_TRIP = get_datatable("SELECT C_INPUT_TRIP.* FROM C_INPUT_TRIP" & sqlWhere, sqlce_con, "C_INPUT_TRIP", tC_DATASET)
        tC_INPUT_VEHICLES = get_datatable("SELECT C_INPUT_VEHICLES.* FROM C_INPUT_VEHICLES" & sqlWhere, sqlce_con, "C_INPUT_VEHICLES", tC_DATASET)
        tC_INPUT_VEHICLES_BIFUELS = get_datatable("SELECT C_INPUT_VEHICLES_BIFUELS.* FROM C_INPUT_VEHICLES_BIFUELS" & sqlWhere, sqlce_con, "C_INPUT_VEHICLES_BIFUELS", tC_DATASET)
        tC_INPUT_VEHICLES_BLENDS = get_datatable("SELECT C_INPUT_VEHICLES_BLENDS.* FROM C_INPUT_VEHICLES_BLENDS" & sqlWhere, sqlce_con, "C_INPUT_VEHICLES_BLENDS", tC_DATASET)
        tC_INPUT_VEHICLES_TECHS = get_datatable("SELECT C_INPUT_VEHICLES_TECHS.* FROM C_INPUT_VEHICLES_TECHS" & sqlWhere, sqlce_con, "C_INPUT_VEHICLES_TECHS", tC_DATASET)
        tC_INPUT_YEARS = get_datatable("SELECT C_INPUT_YEARS.* FROM C_INPUT_YEARS" & sqlWhere, sqlce_con, "C_INPUT_YEARS", tC_DATASET)
        tC_PARAMS_AC = get_datatable("SELECT C_PARAMS_AC.* FROM C_PARAMS_AC" & sqlWhere, sqlce_con, "C_PARAMS_AC", tC_DATASET)
        tC_PARAMS_CH4_COLD = get_datatable("SELECT C_PARAMS_CH4_COLD.* FROM C_PARAMS_CH4_COLD" & sqlWhere, sqlce_con, "C_PARAMS_CH4_COLD", tC_DATASET)
        tC_PARAMS_COLD = get_datatable("SELECT C_PARAMS_COLD.* FROM C_PARAMS_COLD" & sqlWhere, sqlce_con, "C_PARAMS_COLD", tC_DATASET)
        tC_PARAMS_EFFICIENCY = get_datatable("SELECT C_PARAMS_EFFICIENCY.* FROM C_PARAMS_EFFICIENCY" & sqlWhere, sqlce_con, "C_PARAMS_EFFICIENCY", tC_DATASET)
        tC_PARAMS_FUEL_EFFECT = get_datatable("SELECT C_PARAMS_FUEL_EFFECT.* FROM C_PARAMS_FUEL_EFFECT" & sqlWhere, sqlce_con, "C_PARAMS_FUEL_EFFECT", tC_DATASET)
        tC_PARAMS_FUEL_SPECS = get_datatable("SELECT C_PARAMS_FUEL_SPECS.* FROM C_PARAMS_FUEL_SPECS" & sqlWhere, sqlce_con, "C_PARAMS_FUEL_SPECS", tC_DATASET)
        tC_PARAMS_HOT = get_datatable("SELECT C_PARAMS_HOT.* FROM C_PARAMS_HOT" & sqlWhere, sqlce_con, "C_PARAMS_HOT", tC_DATASET)
        tC_PARAMS_LUBE = get_datatable("SELECT C_PARAMS_LUBE.* FROM C_PARAMS_LUBE" & sqlWhere, sqlce_con, "C_PARAMS_LUBE", tC_DATASET)
        tC_PARAMS_LUBE_SPECS = get_datatable("SELECT C_PARAMS_LUBE_SPECS.* FROM C_PARAMS_LUBE_SPECS" & sqlWhere, sqlce_con, "C_PARAMS_LUBE_SPECS", tC_DATASET)
        tC_PARAMS_MILDEG = get_datatable("SELECT C_PARAMS_MILDEG.* FROM C_PARAMS_MILDEG" & sqlWhere, sqlce_con, "C_PARAMS_MILDEG", tC_DATASET)
        tC_PARAMS_N2ONH3 = get_datatable("SELECT C_PARAMS_N2ONH3.* FROM C_PARAMS_N2ONH3" & sqlWhere, sqlce_con, "C_PARAMS_N2ONH3", tC_DATASET)
        tC_PARAMS_NMVOC = get_datatable("SELECT C_PARAMS_NMVOC.* FROM C_PARAMS_NMVOC" & sqlWhere, sqlce_con, "C_PARAMS_NMVOC", tC_DATASET)
        tC_PARAMS_BETA_COR = get_datatable("SELECT C_PARAMS_BETA_COR.* FROM C_PARAMS_BETA_COR" & sqlWhere, sqlce_con, "C_PARAMS_BETA_COR", tC_DATASET)
        tC_PARAMS_SCR = get_datatable("SELECT C_PARAMS_SCR.* FROM C_PARAMS_SCR" & sqlWhere, sqlce_con, "C_PARAMS_SCR", tC_DATASET)
        tC_FUEL_ETBE = get_datatable("SELECT C_FUEL_ETBE.* FROM C_FUEL_ETBE" & sqlWhere, sqlce_con, "C_FUEL_ETBE", tC_DATASET)
        tC_FUEL_FAME = get_datatable("SELECT C_FUEL_FAME.* FROM C_FUEL_FAME" & sqlWhere, sqlce_con, "C_FUEL_FAME", tC_DATASET)

        ' The tables above are requested whatever the connection state, but the derived steps
        ' below are skipped unless the connection exists and is open, since prepare_dynamic_tables
        ' ends by running SQL through it.
        If sqlce_con Is Nothing OrElse Not sqlce_con.State.Equals(ConnectionState.Open) Then Return

        ' Splitting and default seeding both finish before the extended-property pass, so the
        ' DYNAMIC flags are already set when each TABLE header is built.
        split_scenario_tables()

        prepare_dynamic_tables()


        ' Wraps every table of the three DataSets in a TABLE and calls add_extened_properties on
        ' it.
        datasets.ToList.ForEach(Sub(ds As DataSet)
                                    ds.Tables.Cast(Of DataTable).ToList.ForEach(Sub(dt As DataTable)
                                                                                    Dim header As New TABLE(dt)
                                                                                    header.add_extened_properties()
                                                                                End Sub)
                                End Sub)

    End Sub

    ''' <summary>
    ''' Each subset is built only when its source table was loaded; each new table is named after
    ''' its source plus a space and a suffix.
    ''' </summary>
    Private Shared Sub split_scenario_tables()


        ' months
        If tC_INPUT_MONTHS IsNot Nothing Then
            tC_INPUT_MONTHS_env = get_columns_from_table(tC_INPUT_MONTHS, "C_INPUT_MONTHS env", {"MIN_TEMP", "MAX_TEMP", "HUMIDITY"})
            tC_INPUT_MONTHS_rvp = get_columns_from_table(tC_INPUT_MONTHS, "C_INPUT_MONTHS rvp", {"RVP"})
        End If
        ' vehicles
        If tC_INPUT_VEHICLES IsNot Nothing Then
            ' The vehicle table yields eight subsets, each taking the listed columns: fleet
            ' activity, per-mode shares and speeds, evaporation, load and slope, two ratio groups,
            ' air conditioning, and axle count.
            tC_INPUT_VEHICLES_fleet = get_columns_from_table(tC_INPUT_VEHICLES, "C_INPUT_VEHICLES fleet", {"POPULATION", "MILEAGE", "FLEET_MILEAGE", "ACTIVITY"})
            tC_INPUT_VEHICLES_share = get_columns_from_table(tC_INPUT_VEHICLES, "C_INPUT_VEHICLES share", {"PK_SHARE", "OP_SHARE", "R_SHARE", "H_SHARE", "PK_SPEED", "OP_SPEED", "R_SPEED", "H_SPEED"})
            tC_INPUT_VEHICLES_evap = get_columns_from_table(tC_INPUT_VEHICLES, "C_INPUT_VEHICLES evap", {"FUEL_TANK_SIZE", "CANISTER_SIZE", "FUEL_INJECTION", "EVAP_CONTROL", "OP_SHARE_EVAP", "PK_SHARE_EVAP", "R_SHARE_EVAP", "H_SHARE_EVAP"})
            tC_INPUT_VEHICLES_sloap_load = get_columns_from_table(tC_INPUT_VEHICLES, "C_INPUT_VEHICLES sloap_load", {"OP_LOAD", "PK_LOAD", "R_LOAD", "H_LOAD", "OP_SLOPE_ID", "PK_SLOPE_ID", "R_SLOPE_ID", "H_SLOPE_ID"})
            tC_INPUT_VEHICLES_NO2_NOx = get_columns_from_table(tC_INPUT_VEHICLES, "C_INPUT_VEHICLES NO2_NOx", {"RATIO_NO2_NOX"})
            tC_INPUT_VEHICLES_EC_OM_PM = get_columns_from_table(tC_INPUT_VEHICLES, "C_INPUT_VEHICLES EC_OM_PM", {"RATIO_EC_PM", "RATIO_OM_EC"})
            tC_INPUT_VEHICLES_ac = get_columns_from_table(tC_INPUT_VEHICLES, "C_INPUT_VEHICLES ac", {"AC_VEHICLES", "AC_VEHICLES_USAGE"})
            tC_INPUT_VEHICLES_axles = get_columns_from_table(tC_INPUT_VEHICLES, "C_INPUT_VEHICLES axles", {"AXLES_NO"})
        End If

        ' fuel specs
        If tC_PARAMS_FUEL_SPECS IsNot Nothing Then
            ' Fuel specs are split into physical and content properties on one side and the single
            ' FUEL_CONSUMPTION column on the other.
            tC_PARAMS_FUEL_SPECS_specs = get_columns_from_table(tC_PARAMS_FUEL_SPECS, "C_PARAMS_FUEL_SPECS specs", {
                                                                "ENERGY_CONTENT", "HC_RATIO", "OC_RATIO", "DENSITY",
                                                                "SULPHUR_CONTENT",
                                                                "LEAD_CONTENT", "CADMIUM_CONTENT", "COPPER_CONTENT", "CHROMIUM_CONTENT", "NICKEL_CONTENT", "SELENIUM_CONTENT", "ZINC_CONTENT", "MERCURY_CONTENT", "ARSENIC_CONTENT"})
            tC_PARAMS_FUEL_SPECS_consum = get_columns_from_table(tC_PARAMS_FUEL_SPECS, "C_PARAMS_FUEL_SPECS consum", {"FUEL_CONSUMPTION"})
        End If


    End Sub

    ''' <summary>
    ''' Fills scenario tables with default rows derived from tB_VEHICLES, then creates
    ''' H_FUEL_BALANCE in the database, with per-year, per-vehicle percentage and mileage columns.
    ''' Each generated table goes through the same sequence: its DYNAMIC flag is set, it is
    ''' committed with AcceptChanges, sorting adds sort columns to it, and it is committed again.
    ''' </summary>
    Private Shared Sub prepare_dynamic_tables()

        ' Without a vehicle table nothing is generated: no rows, no DYNAMIC flags and no
        ' H_FUEL_BALANCE.
        If tB_VEHICLES Is Nothing Then Return

        ' The column is added before the empty check, so even an empty vehicle table gets INCLUDE;
        ' adding it to the same table a second time would throw a DuplicateNameException.
        tB_VEHICLES.Columns.Add("INCLUDE", GetType(Boolean))

        Dim row_B, row_C, row_TYPE As DataRow

        ' With no vehicles the method returns here, leaving out the default rows, the DYNAMIC
        ' flags, the year row and H_FUEL_BALANCE.
        If tB_VEHICLES.Rows.Count = 0 Then Return

        ' Only vehicles whose ids appear in the blend id list get a blend row.
        For Each row_B In tB_VEHICLES.Select("VEH_ID IN(" & PROJECT.blend_funcs.get_ids_string(True) & ")")

            ' Rows.Find needs a primary key on VEH_ID; an existing row is reused with its values
            ' intact, and a row is created only when none is found.
            row_C = tC_INPUT_VEHICLES_BLENDS.Rows.Find({row_B("VEH_ID")})
            If row_C Is Nothing Then row_C = tC_INPUT_VEHICLES_BLENDS.NewRow
            row_C("VEH_ID") = row_B("VEH_ID")
            ' A row from NewRow stays Detached until it is added, which is how new rows are told
            ' apart from found ones.
            If row_C.RowState = DataRowState.Detached Then tC_INPUT_VEHICLES_BLENDS.Rows.Add(row_C)

        Next
        ' This call runs only after every listed blend vehicle has a row in
        ' tC_INPUT_VEHICLES_BLENDS.
        PROJECT.blend_funcs.main_blends()

        ' ExtendedProperties.Add throws if DYNAMIC is already present, so the table must not carry
        ' that key yet.
        tC_INPUT_VEHICLES_BLENDS.ExtendedProperties.Add("DYNAMIC", True)
        ' Committing makes the generated rows Unchanged rather than Added; the second
        ' AcceptChanges after add_sort_cols commits anything that call leaves pending.
        tC_INPUT_VEHICLES_BLENDS.AcceptChanges()

        Dim sort1 = New sorting(tC_INPUT_VEHICLES_BLENDS)
        sort1.add_sort_cols()

        tC_INPUT_VEHICLES_BLENDS.AcceptChanges()

        ' Every vehicle outside the non-bifuel id list gets a row; the three-value Find requires a
        ' primary key of VEH_ID, 1_FUEL_ID and 2_FUEL_ID, in that order.
        For Each row_B In tB_VEHICLES.Select("VEH_ID NOT IN(" & PROJECT.bifuel_funcs.get_ids_string(BIFUEL_TYPE.NO) & ")")

            row_C = tC_INPUT_VEHICLES_BIFUELS.Rows.Find({row_B("VEH_ID"), row_B("1_FUEL_ID"), row_B("2_FUEL_ID")})
            If row_C Is Nothing Then row_C = tC_INPUT_VEHICLES_BIFUELS.NewRow
            row_C("VEH_ID") = row_B("VEH_ID")
            row_C("1_FUEL_ID") = row_B("1_FUEL_ID")
            row_C("2_FUEL_ID") = row_B("2_FUEL_ID")

            ' The percentages are rewritten even on a found row. Example: a vehicle whose second
            ' fuel is FUELS.ELECTRIC gets 0.75 on its first fuel and 0.25 on its second, while any
            ' other pair gets 1 and 0, so both cases add up to 1.
            If row_B("2_FUEL_ID") = FUELS.ELECTRIC Then
                row_C("1_BIFUEL_PERC") = 0.75
                row_C("2_BIFUEL_PERC") = 0.25
            Else
                row_C("1_BIFUEL_PERC") = 1
                row_C("2_BIFUEL_PERC") = 0

            End If

            ' Only new rows are added here; found rows were already updated in place.
            If row_C.RowState = DataRowState.Detached Then tC_INPUT_VEHICLES_BIFUELS.Rows.Add(row_C)

        Next

        tC_INPUT_VEHICLES_BIFUELS.ExtendedProperties.Add("DYNAMIC", True)
        tC_INPUT_VEHICLES_BIFUELS.AcceptChanges()

        Dim sort2 = New sorting(tC_INPUT_VEHICLES_BIFUELS)
        sort2.add_sort_cols()

        tC_INPUT_VEHICLES_BIFUELS.AcceptChanges()


        ' Vehicles in the tech id list get shares written into a found or new row, and in every
        ' branch below the shares that are written add up to 1.
        For Each row_B In tB_VEHICLES.Select("VEH_ID IN(" & PROJECT.tech_funcs.get_ids_string(True) & ")")

            row_C = tC_INPUT_VEHICLES_TECHS.Rows.Find({row_B("VEH_ID")})
            If row_C Is Nothing Then row_C = tC_INPUT_VEHICLES_TECHS.NewRow
            row_C("VEH_ID") = row_B("VEH_ID")

            ' Branch order matters: a vehicle with neither a second nor a third technology takes
            ' the full share here, before any category rule is checked.
            If row_B("3_TECH_ID") Is DBNull.Value AndAlso row_B("2_TECH_ID") Is DBNull.Value Then
                ' Only 1_TECH_PERC is written here, so the other share columns keep their current
                ' or default values.
                row_C("1_TECH_PERC") = 1

            ElseIf ((row_B("CATEGORY_ID") = VEH_CATS.PC Or row_B("CATEGORY_ID") = VEH_CATS.LCV) And row_B("FUEL_LABEL_ID") = FUELS_LABELS.DIESEL) And
               (row_B("SEGMENT_ID") = SEGEMENTS.MINI Or row_B("SEGMENT_ID") = SEGEMENTS.SMALL Or row_B("SEGMENT_ID") = SEGEMENTS.MEDIUM Or row_B("SEGMENT_ID") = SEGEMENTS.LARGE_SUV_EXECUTIVE Or row_B("SEGMENT_ID") = SEGEMENTS.N1_I Or row_B("SEGMENT_ID") = SEGEMENTS.N1_II) And row_B("EURO_ID") = EURO.EURO5 Then
                ' VEH_CATS.PC or LCV vehicles labelled DIESEL, at EURO5 and in the listed
                ' segments, split 0.7 and 0.3; 3_TECH_PERC is not written.
                row_C("1_TECH_PERC") = 0.7
                row_C("2_TECH_PERC") = 0.3

            ElseIf (row_B("CATEGORY_ID") = VEH_CATS.HD OrElse row_B("CATEGORY_ID") = VEH_CATS.BUS) And
                row_B("1_TECH_ID") = TECHS.EGR AndAlso row_B("2_TECH_ID") = TECHS.SCR Then
                ' HD or BUS vehicles whose first technology is EGR and whose second is SCR split
                ' 0.238 and 0.762, which adds up to 1.
                row_C("1_TECH_PERC") = 0.238
                row_C("2_TECH_PERC") = 0.762

            Else
                ' The remaining vehicles are split by whether a third technology is listed.
                If row_B("3_TECH_ID") Is DBNull.Value Then

                    If row_B("CATEGORY_ID") = VEH_CATS.LCV And (row_B("EURO_ID") = EURO.EURO3 Or row_B("EURO_ID") = EURO.EURO4 Or row_B("EURO_ID") = EURO.EURO5) Then
                        ' An LCV at EURO3, EURO4 or EURO5 keeps the whole share on the first
                        ' technology, even though a second one is listed.
                        row_C("1_TECH_PERC") = 1

                    Else
                        ' Any other vehicle with two technologies splits evenly.
                        row_C("1_TECH_PERC") = 0.5
                        row_C("2_TECH_PERC") = 0.5
                    End If

                Else
                    ' Three technologies: 0.4 + 0.4 + 0.2 = 1.
                    row_C("1_TECH_PERC") = 0.4
                    row_C("2_TECH_PERC") = 0.4
                    row_C("3_TECH_PERC") = 0.2
                End If
            End If

            If row_C.RowState = DataRowState.Detached Then tC_INPUT_VEHICLES_TECHS.Rows.Add(row_C)

        Next

        tC_INPUT_VEHICLES_TECHS.ExtendedProperties.Add("DYNAMIC", True)
        tC_INPUT_VEHICLES_TECHS.AcceptChanges()

        Dim sort3 = New sorting(tC_INPUT_VEHICLES_TECHS)
        sort3.add_sort_cols()

        tC_INPUT_VEHICLES_TECHS.AcceptChanges()

        ' tC_PARAMS_LUBE

        For Each row_B In tB_VEHICLES.Rows
            ' Unlike the tables above, lube rows are always added, never looked up. LUBE_OLD and
            ' LUBE_NEW come from the A_LUBE_CAT row whose key matches LUBE_CAT_ID, or are DBNull
            ' when no row matches.
            row_C = tC_PARAMS_LUBE.NewRow
            row_C("VEH_ID") = row_B("VEH_ID")
            row_TYPE = tA_LUBE_CAT.Rows.Find({row_B("LUBE_CAT_ID")})
            row_C("LUBE_OLD") = If(row_TYPE Is Nothing, DBNull.Value, row_TYPE("OLD_VAL"))
            row_C("LUBE_NEW") = If(row_TYPE Is Nothing, DBNull.Value, row_TYPE("NEW_VAL"))
            tC_PARAMS_LUBE.Rows.Add(row_C)
        Next

        tC_PARAMS_LUBE.ExtendedProperties.Add("DYNAMIC", True)
        tC_PARAMS_LUBE.AcceptChanges()

        Dim sort4 = New sorting(tC_PARAMS_LUBE)
        sort4.add_sort_cols()

        tC_PARAMS_LUBE.AcceptChanges()

        ' tC_PARAMS_EFFICIENCY

        For Each row_B In tB_VEHICLES.Rows
            ' Every POLLUTANTS_HOT value except NH3 and N2O gets a row per vehicle, with FC
            ' ordered first; OrderBy is stable, so the others keep their enum order. Example: 10
            ' vehicles and an enum of 8 values give 10 × 6 = 60 rows, each with EFF_IMPROV set to
            ' 1.
            For Each pol As POLLUTANTS_HOT In [Enum].GetValues(GetType(POLLUTANTS_HOT)).Cast(Of POLLUTANTS_HOT).Where(Function(x) x <> POLLUTANTS_HOT.NH3 AndAlso x <> POLLUTANTS_HOT.N2O).OrderBy(Function(v) IIf(v = POLLUTANTS_HOT.FC, 0, 1))
                row_C = tC_PARAMS_EFFICIENCY.NewRow
                row_C("VEH_ID") = row_B("VEH_ID")
                row_C("POLLUTANT_ID") = pol
                row_C("EFF_IMPROV") = 1
                tC_PARAMS_EFFICIENCY.Rows.Add(row_C)
            Next
        Next

        tC_PARAMS_EFFICIENCY.ExtendedProperties.Add("DYNAMIC", True)
        tC_PARAMS_EFFICIENCY.AcceptChanges()

        Dim sort5 = New sorting(tC_PARAMS_EFFICIENCY)
        sort5.add_sort_cols()

        tC_PARAMS_EFFICIENCY.AcceptChanges()

        'input years
        tC_INPUT_YEARS.Rows.Add()

        ' The row added just above holds only column defaults; committing it leaves one more
        ' Unchanged row in tC_INPUT_YEARS, which, unlike the other generated tables, is neither
        ' flagged DYNAMIC nor sorted.
        tC_INPUT_YEARS.AcceptChanges()


        'H_FUEL_BALANCE

        exec_sql("
        CREATE TABLE [H_FUEL_BALANCE] (
            [YEAR] smallint NULL
            , [VEH_ID] smallint NOT NULL
            , [1_BLEND_PERC_FB] float NULL
            , [2_BLEND_PERC_FB] float NULL
            , [1_FOSSILBIO_PERC_FB] float NULL
            , [2_FOSSILBIO_PERC_FB] float NULL
            , [1_BIFUEL_PERC_FB] float NULL
            , [2_BIFUEL_PERC_FB] float NULL
            , [MILEAGE_FB] float NULL
            , [FLEET_MILEAGE_FB] float NULL
            , [ACTIVITY_FB] float NULL
        )
        ", sqlce_con)


    End Sub

#End Region

End Class
