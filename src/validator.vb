' Validates values entered into the program's input and parameter DataTables, choosing its rules
' by which shared table instance the validator was built for. validate_cell checks one incoming
' value before it is stored. It converts percent text, converts the type through check_col_val,
' then applies null, sign, fraction and table-specific range rules, and returns either the
' converted value or an Exception object instead of throwing. validate_row and validate_all_rows
' check rules that span several columns of a stored row, such as shares summing to 100%, and
' record the outcome in the row's RowError through set_row_error. The column-name arrays are
' lookup lists that decide which table and column pairs each rule covers.
Imports System.Globalization

Public Class validator
    ''' <summary>
    ''' The table being validated. Every rule below picks its case by comparing this reference with
    ''' the shared tables using Is, so a copy of a table with the same schema matches no case.
    ''' </summary>
    Dim data_table As DataTable

    ''' <summary>
    ''' Columns where negative numbers are allowed, each list paired with one table in the negative
    ''' check of validate_cell.
    ''' </summary>
    Private month_neagtive_cols() As String = {"MIN_TEMP", "MAX_TEMP"}
    Private hot_neagtive_cols() As String = {"ALPHA", "BETA", "GAMMA", "DELTA", "EPSILON", "ZITA", "HTA", "THITA"}
    Private cold_neagtive_cols() As String = {"ALPHA", "BETA", "GAMMA", "MIN_TEMP", "MAX_TEMP"}
    Private AC_neagtive_cols() As String = {"A_PARAM", "B_PARAM", "C_PARAM", "D_PARAM"}
    Private mildeg_neagtive_cols() As String = {"KM19_AM", "KM19_BM", "KM63_AM", "KM63_BM"}
    Private hot_params_neagtive_cols() As String = {"RF", "RF_BIO"}
    Private no2nh3_params_neagtive_cols() As String = {"ALPHA", "BETA"}
    ''' <summary>
    ''' Columns that may be left empty in their table. Any other empty cell is rejected with "Null
    ''' values are not allowed."
    ''' </summary>
    Private tech_nullable_cols() As String = {"1_TECH_PERC", "2_TECH_PERC", "3_TECH_PERC"}
    Private blend_nullable_cols() As String = {"2_FOSSILBIO_PERC", "2_BLEND_PERC"}
    Private CO2_nullable_cols() As String = {"SHARE_REG", "CAPACITY", "MASS", "CO2_TA"}
    ''' <summary>
    ''' Columns stored as fractions. A value above 1 is rejected for its table, so 100% is entered
    ''' as 1 or as "100%".
    ''' </summary>
    Private env_perc_cols() As String = {"HUMIDITY"}
    Private ff_perc_cols() As String = {"GAS_E100", "GAS_150", "GAS_AROMATICS", "GAS_OLEFINS", "DSL_PCA"}
    Private share_perc_cols() As String = {"OP_SHARE", "PK_SHARE", "R_SHARE", "H_SHARE"}
    Private evap_perc_cols() As String = {"FUEL_INJECTION", "EVAP_CONTROL", "OP_SHARE_EVAP", "PK_SHARE_EVAP", "R_SHARE_EVAP", "H_SHARE_EVAP"}
    Private CO2_perc_cols() As String = {"SHARE_REG"}
    Private LOAD_perc_cols() As String = {"OP_LOAD", "PK_LOAD", "R_LOAD", "H_LOAD"}
    Private AC_perc_cols() As String = {"AC_VEHICLES", "AC_VEHICLES_USAGE"}
    Private tech_perc_cols() As String = {"1_TECH_PERC", "2_TECH_PERC", "3_TECH_PERC"}
    Private blend_perc_cols() As String = {"1_BLEND_PERC", "2_BLEND_PERC"}
    Private bifuel_perc_cols() As String = {"1_BIFUEL_PERC", "2_BIFUEL_PERC"}
    Private NO2_NOx_perc_cols() As String = {"RATIO_NO2_NOX"}
    Private REDUC_COLD_perc_cols() As String = {"REDUC"}
    Private etbe_perc_cols() As String = {"ETBE"}

    ''' <summary>
    ''' Columns of the hot parameters table that are limited to the range -10 to 10.
    ''' </summary>
    Private hot_params_reduc_cols() As String = {"RF", "RF_BIO"}

    ''' <summary>
    ''' Columns averaged by validate_row for the monthly temperature check.
    ''' </summary>
    Private share_avg_cols() As String = {"MIN_TEMP", "MAX_TEMP"}
    ''' <summary>
    ''' Groups of columns that validate_row sums per row. Each sum must come to exactly 0 or 1 after
    ''' rounding.
    ''' </summary>
    Private share_sum_cols() As String = {"OP_SHARE", "PK_SHARE", "R_SHARE", "H_SHARE"}
    Private evap_sum_cols() As String = {"OP_SHARE_EVAP", "PK_SHARE_EVAP", "R_SHARE_EVAP", "H_SHARE_EVAP"}
    Private tech_sum_cols() As String = {"1_TECH_PERC", "2_TECH_PERC", "3_TECH_PERC"}
    Private blend_sum_cols() As String = {"1_BLEND_PERC", "2_BLEND_PERC"}
    Private bifuel_sum_cols() As String = {"1_BIFUEL_PERC", "2_BIFUEL_PERC"}
    Private blend_not_equal_cols() As String = {"1_BLEND_ID", "2_BLEND_ID"}

    ''' <summary>
    ''' Keeps the caller's table reference. The identity checks depend on it being the shared
    ''' instance and not a copy.
    ''' </summary>
    Public Sub New(ByRef data_table As DataTable)
        Me.data_table = data_table
    End Sub

    ''' <summary>
    ''' Returns the value converted to the column's type, DBNull for an allowed empty cell, Nothing
    ''' when the column is missing or a boolean column gets boolean text, or an Exception whose
    ''' message is meant for the user. Callers must test the result with TypeOf before storing it.
    ''' Checks run in order, and the first failure returns. num_val starts at 0 and is only set for
    ''' non-ID, non-empty input, so empty and ID cells pass the numeric checks as 0.
    ''' </summary>
    Friend Function validate_cell(ByRef data_row_base As DataRow, val_obj As Object, col_name As String) As Object
        Dim val_str As String = ""
        If Not IsNothing(val_obj) Then
            val_str = val_obj.ToString
        End If

        ' A column that does not exist is skipped, not reported.
        If Not data_table.Columns.Contains(col_name) Then Return Nothing
        ' The second constructor argument is passed as False.
        Dim col As New COLUMN(data_table.Columns(col_name), False)

        ' Boolean columns skip the numeric checks only when the text parses as a boolean. Other
        ' text continues through the number checks below.
        If col.IS_BOOL Then
            Dim val As Boolean
            If Boolean.TryParse(val_obj, val) Then Return Nothing
        End If

        Dim num_val As Double
        ' Both DBNull and empty text become DBNull, so the value the caller stores is DBNull and
        ' never an empty string.
        If val_obj Is DBNull.Value OrElse String.IsNullOrEmpty(val_str) Then
            val_obj = DBNull.Value
            ' An empty cell is allowed only for the blend, CO2 correction and technology columns
            ' listed in the nullable arrays. Any other empty cell fails here.
            If Not (data_table Is tC_INPUT_VEHICLES_BLENDS AndAlso blend_nullable_cols.Contains(col.ColumnName)) AndAlso Not (data_table Is tC_INPUT_CO2_CORRECTION AndAlso CO2_nullable_cols.Contains(col.ColumnName)) AndAlso Not (data_table Is tC_INPUT_VEHICLES_TECHS AndAlso tech_nullable_cols.Contains(col.ColumnName)) Then Return New Exception("Null values are not allowed.")
        Else
            ' ID columns keep their raw value and skip conversion, so num_val stays 0 for them.
            If Not col.IS_ID Then
                ' Percent input uses the current culture's percent symbol. For example, "45 %"
                ' becomes the text "45", then the number 45, then 0.45.
                If TypeOf val_obj Is String AndAlso val_str.Contains(NumberFormatInfo.CurrentInfo.PercentSymbol) Then

                    ' Only the text before the first percent symbol is parsed. Anything after it
                    ' is ignored.
                    If Not Double.TryParse(val_str.Substring(0, val_str.IndexOf(NumberFormatInfo.CurrentInfo.PercentSymbol)).Trim, num_val) Then Return New Exception("Invalid percentage format.")

                    num_val /= 100
                    val_obj = num_val
                    ' val_str is rebuilt from the fraction so the Double.TryParse below reads 0.45
                    ' and not the original "45 %".
                    val_str = val_obj.ToString

                End If
                ' Converts the text or number to the column's DataType. A failed conversion comes
                ' back as an Exception, which is passed on as it is.
                val_obj = Validator.check_col_val(val_obj, data_table.Columns(col.ColumnName).DataType)
                If TypeOf val_obj Is Exception Then Return val_obj

                ' Every non-ID value must also parse as a Double, even in non-numeric columns, so
                ' that num_val holds it for the range rules below.
                If Not Double.TryParse(val_str, num_val) Then Return New Exception("Invalid input format.")
            End If
        End If

        ' Negatives are rejected unless the table and column pair appears in one of the negative
        ' lists. For example, -5 is accepted for MIN_TEMP in the monthly environment table but
        ' rejected for HUMIDITY.
        If num_val < 0 AndAlso
            Not (data_table Is tC_INPUT_MONTHS_env AndAlso month_neagtive_cols.Contains(col.ColumnName)) AndAlso
            Not (data_table Is tC_PARAMS_HOT AndAlso hot_neagtive_cols.Contains(col.ColumnName)) AndAlso
            Not (data_table Is tC_PARAMS_COLD AndAlso cold_neagtive_cols.Contains(col.ColumnName)) AndAlso
            Not (data_table Is tC_PARAMS_AC AndAlso AC_neagtive_cols.Contains(col.ColumnName)) AndAlso
            Not (data_table Is tC_PARAMS_MILDEG AndAlso mildeg_neagtive_cols.Contains(col.ColumnName)) AndAlso
            Not (data_table Is tC_PARAMS_HOT AndAlso hot_params_neagtive_cols.Contains(col.ColumnName)) AndAlso
            Not (data_table Is tC_PARAMS_N2ONH3 AndAlso no2nh3_params_neagtive_cols.Contains(col.ColumnName)) Then
            Return New Exception("Negative numbers are not allowed.")
        End If

        ' Applies only to RF and RF_BIO in the hot parameters table. Negatives there already
        ' passed the check above, so this sets the only limit. For example, "1500%" becomes 15 and
        ' fails.
        If (num_val < -10 OrElse num_val > 10) AndAlso (data_table Is tC_PARAMS_HOT AndAlso hot_params_reduc_cols.Contains(col.ColumnName)) Then Return New Exception("Please insert values between -10 and 10 (-1000% and 1000%).")

        ' Upper limit for fraction columns. Together with the negative check, these columns end up
        ' in the range 0 to 1. For example, "150%" becomes 1.5 and fails.
        If num_val > 1 AndAlso
            ((data_table Is tC_INPUT_MONTHS_env AndAlso env_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_PARAMS_FUEL_EFFECT AndAlso ff_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_VEHICLES_share AndAlso share_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_VEHICLES_evap AndAlso evap_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_CO2_CORRECTION AndAlso CO2_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_VEHICLES_sloap_load AndAlso LOAD_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_VEHICLES_ac AndAlso AC_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_VEHICLES_TECHS AndAlso tech_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_VEHICLES_BLENDS AndAlso blend_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_VEHICLES_BIFUELS AndAlso bifuel_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_INPUT_VEHICLES_NO2_NOx AndAlso NO2_NOx_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_PARAMS_COLD AndAlso REDUC_COLD_perc_cols.Contains(col.ColumnName)) OrElse
            (data_table Is tC_FUEL_ETBE AndAlso etbe_perc_cols.Contains(col.ColumnName))) Then
            Return New Exception("Please insert values between 0 and 1 (0% and 100%).")
        End If

        ' Only the first case whose table matches runs. Tables listed with an empty body have no
        ' extra rules beyond the checks above.
        Select Case True
            Case data_table Is tC_INPUT_YEARS
                If col.ColumnName.Equals("FUEL_YEAR") Then
                    If num_val < 1996 OrElse num_val > 2050 Then Return New Exception("Fuel year is invalid.")
                    ' After the range check, the year must also be a defined member of FUEL_YEARS.
                    ' A year inside 1996 to 2050 that is not a member is still rejected.
                    Dim fuel_year As FUEL_YEARS = [Enum].ToObject(GetType(FUEL_YEARS), CInt(num_val))
                    If Not [Enum].IsDefined(GetType(FUEL_YEARS), fuel_year) Then Return New Exception("Fuel year is invalid.")
                ElseIf col.ColumnName.Equals("FUEL_BALANCE") Then
                End If
            Case data_table Is tC_INPUT_MONTHS_env
                Select Case True
                    ' Compares the new minimum with the MAX_TEMP already stored in the row, since
                    ' the new value is not written yet. This check is skipped when the row's table
                    ' has a ROW_INDEX column.
                    Case col.ColumnName.Equals("MIN_TEMP") AndAlso Not data_row_base.Table.Columns.Contains("ROW_INDEX") AndAlso data_row_base.Table.Columns.Contains("MAX_TEMP") AndAlso data_row_base("MAX_TEMP") IsNot DBNull.Value AndAlso num_val > data_row_base("MAX_TEMP")
                        Return New Exception("Minimum temperature cannot be greater than maximum.")
                    ' The mirror check for a new maximum against the stored MIN_TEMP. It has no
                    ' ROW_INDEX condition.
                    Case col.ColumnName.Equals("MAX_TEMP") AndAlso data_row_base.Table.Columns.Contains("MIN_TEMP") AndAlso data_row_base("MIN_TEMP") IsNot DBNull.Value AndAlso num_val < data_row_base("MIN_TEMP")
                        Return New Exception("Minimum temperature cannot be greater than maximum.")
                End Select
            Case data_table Is tC_INPUT_MONTHS_rvp
            Case data_table Is tC_INPUT_TRIP
                Select Case True
                    Case col.ColumnName.Equals("L_TRIP") AndAlso (num_val < 0 OrElse num_val > 20)
                        Return New Exception("L Trip values must be between 0 and 20.")
                    Case col.ColumnName.Equals("T_TRIP") AndAlso (num_val < 0 OrElse num_val > 24)
                        Return New Exception("T Trip values must be between 0 and 24.")
                End Select
            Case data_table Is tC_PARAMS_FUEL_SPECS_specs
            Case data_table Is tC_PARAMS_FUEL_EFFECT
                Select Case True
                    Case num_val > 60 AndAlso col.ColumnName.Equals("DSL_CN")
                        Return New Exception("Please insert values between 0 and 60.")
                End Select
            Case data_table Is tC_PARAMS_FUEL_SPECS_consum
            Case data_table Is tB_VEHICLES
            Case data_table Is tC_INPUT_VEHICLES_fleet
            Case data_table Is tC_INPUT_VEHICLES_share
            Case data_table Is tC_INPUT_VEHICLES_evap
            Case data_table Is tC_INPUT_VEHICLES_sloap_load
                If col.IS_ID Then
                    ' The ID text is mapped through the project's row functions. A DBNull result
                    ' is reported as an invalid slope, and otherwise the mapped value is the one
                    ' returned.
                    val_obj = PROJECT.row_funcs.get_id_col_val(col.ColumnName, val_obj)
                    If val_obj Is DBNull.Value Then Return New Exception("Slope value is incorrect.")
                End If
            Case data_table Is tC_INPUT_VEHICLES_axles
                ' Negatives were already rejected above, so this catches values from 0 up to 2.
                If num_val < 2 Then Return New Exception("Vehicle cannot have less than 2 axles.")
            Case data_table Is tC_INPUT_VEHICLES_ac
            Case data_table Is tC_INPUT_VEHICLES_TECHS
                ' Looks up the vehicle by primary key in tB_VEHICLES using the row's VEH_ID.
                Dim veh_row = tB_VEHICLES.Rows.Find(data_row_base("VEH_ID"))
                ' The technology index is the first character of the column name. For example,
                ' "2_TECH_PERC" gives "2".
                Dim has_tech As Boolean = PROJECT.tech_funcs.has_tech_index(veh_row, col.ColumnName.Substring(0, 1))

                ' A technology the vehicle has needs a share. A technology it lacks must stay
                ' empty. These columns are in the nullable list, so empty values reach this point.
                If has_tech Then
                    If val_obj Is DBNull.Value OrElse String.IsNullOrEmpty(val_str) Then Return New Exception("Please insert values between 0 and 1 (0% and 100%).")
                ElseIf Not has_tech Then
                    If Not (val_obj Is DBNull.Value OrElse String.IsNullOrEmpty(val_str)) Then Return New Exception("Vehicle does not have this technology.")
                End If
            Case data_table Is tC_INPUT_VEHICLES_BLENDS
                ' The first blend's share is required and must be between 0 and 1.
                If col.ColumnName.Equals("1_FOSSILBIO_PERC") Then
                    If (val_obj Is DBNull.Value OrElse String.IsNullOrEmpty(val_str) OrElse num_val < 0) OrElse num_val > 1 Then Return New Exception("Please insert values between 0 and 1 (0% and 100%) for 1st blend.")
                ElseIf col.ColumnName.Equals("2_FOSSILBIO_PERC") AndAlso Not (val_obj Is DBNull.Value OrElse String.IsNullOrEmpty(val_str)) Then
                    If num_val < 0 OrElse num_val > 1 Then Return New Exception("Please insert values between 0 and 1 (0% and 100%) for 2nd blend.")
                End If
            Case data_table Is tC_INPUT_VEHICLES_BIFUELS
            Case data_table Is tC_INPUT_CO2_CORRECTION
                Select Case True
                    ' Upper limits for CO2 correction inputs. Negatives were already rejected, so
                    ' each column ends up between 0 and its limit.
                    Case num_val > 20000 AndAlso col.ColumnName.Equals("CAPACITY")
                        Return New Exception("Capacity of a vehicle cannot exceed 20.000 cc.")
                    Case num_val > 5000 AndAlso col.ColumnName.Equals("MASS")
                        Return New Exception("Mass of a vehicle cannot exceed 5.000 kg.")
                    Case num_val > 400 AndAlso col.ColumnName.Equals("CO2_TA")
                        Return New Exception("CO2 TA of a vehicle cannot exceed 400 gr/km.")
                End Select

            Case data_table Is tC_PARAMS_HOT
            Case data_table Is tC_PARAMS_COLD
            Case data_table Is tC_PARAMS_AC
            Case data_table Is tC_PARAMS_MILDEG
            Case data_table Is tC_PARAMS_NMVOC
            Case data_table Is tC_PARAMS_CH4_COLD
            Case data_table Is tC_PARAMS_N2ONH3
            Case data_table Is tC_INPUT_VEHICLES_NO2_NOx
            Case data_table Is tC_INPUT_VEHICLES_EC_OM_PM
            Case data_table Is tC_PARAMS_BETA_COR
        End Select

        ' Returns the converted value, or DBNull for an allowed empty cell, or the mapped ID for
        ' slope rows.
        Return val_obj

    End Function

    ''' <summary>
    ''' Validates every row without stopping at the first failure, so each row's RowError is set or
    ''' cleared. Returns False if any row failed.
    ''' </summary>
    Friend Function validate_all_rows() As Boolean
        Dim valid As Boolean = True
        For Each d_r As DataRow In data_table.Rows
            If Not validate_row(d_r) Then valid = False
        Next
        Return valid
    End Function

    ''' <summary>
    ''' Checks rules that span several columns of a row already stored. For tables without a case,
    ''' errors stays empty and any earlier row error is cleared.
    ''' </summary>
    Friend Function validate_row(ByRef data_row_base As DataRow) As Boolean
        ' An empty array means the row is valid and is what set_row_error uses to clear errors.
        Dim errors() As String = New String() {}
        Dim total As Double

        Select Case True
            Case data_table Is tC_INPUT_MONTHS_env
                total = get_avg(data_row_base, share_avg_cols)
                If total < -40 OrElse total > 40 Then errors = {"Average temperature must be between -40°C and 40°C."}
            Case data_table Is tC_INPUT_VEHICLES_share
                total = get_sum(data_row_base, share_sum_cols)
                ' The sum must be exactly 0 or 1 after get_sum rounds it to 8 decimals. A row with
                ' every column empty also passes, because get_sum returns 1 for it.
                If Not total.Equals(0) AndAlso Not total.Equals(1) Then errors = {"Sum of vehicle share must equal to 100%."}
            Case data_table Is tC_INPUT_VEHICLES_evap
                total = get_sum(data_row_base, evap_sum_cols)
                If Not total.Equals(0) AndAlso Not total.Equals(1) Then errors = {"Sum of evaporation share must equal to 100%."}
            Case data_table Is tC_INPUT_VEHICLES_TECHS
                total = get_sum(data_row_base, tech_sum_cols)
                If Not total.Equals(0) AndAlso Not total.Equals(1) Then errors = {"Sum of technology share must equal to 100%."}
            Case data_table Is tC_INPUT_VEHICLES_BLENDS
                total = get_sum(data_row_base, blend_sum_cols)
                If Not total.Equals(0) AndAlso Not total.Equals(1) Then errors = {"Sum of blends share must equal to 100%."}
            Case data_table Is tC_INPUT_VEHICLES_BIFUELS
                total = get_sum(data_row_base, bifuel_sum_cols)
                If Not total.Equals(0) AndAlso Not total.Equals(1) Then errors = {"Sum of bifuels share must equal to 100%."}
            Case data_table Is tC_INPUT_CO2_CORRECTION
                ' CO2 correction rows can collect several messages at once, unlike the single
                ' message in the other cases.
                errors = validate_row_CO2(data_row_base)
        End Select

        ' Runs on every call, so fixing a row removes its old error message.
        set_row_error(data_row_base, errors)
        Return errors.Length = 0
    End Function

    ''' <summary>
    ''' Returns the list of error messages for a CO2 correction row. An empty array means the row is
    ''' valid.
    ''' </summary>
    Private Function validate_row_CO2(ByRef data_row_base As DataRow) As String()
        Dim errors() As String = New String() {}

        Dim reg_share = data_row_base("SHARE_REG")
        Dim capacity = data_row_base("CAPACITY")
        Dim mass = data_row_base("MASS")
        Dim CO2_TA = data_row_base("CO2_TA")

        ' An empty TIME_EFFECT counts as no time effect.
        Dim time_effect As Double = If(data_row_base("TIME_EFFECT") Is DBNull.Value, 0, data_row_base("TIME_EFFECT"))

        ' A row with all four inputs empty counts as blank and has no errors, so vehicles without
        ' a correction need no data.
        If reg_share Is DBNull.Value AndAlso capacity Is DBNull.Value AndAlso mass Is DBNull.Value AndAlso CO2_TA Is DBNull.Value Then Return {}

        ' Sums SHARE_REG over all rows of the same vehicle, so the share rule is checked per
        ' vehicle and not per row. The VEH_ID value is joined into the filter text as it is.
        Dim total As Object = data_table.Compute("SUM(SHARE_REG)", "VEH_ID = " & data_row_base("VEH_ID"))
        ' Compute returns DBNull when no row has a share. Otherwise the total must be within
        ' 0.0000001 of 1. For example, shares 0.3, 0.3 and 0.4 sum to about 0.9999999999999999 and
        ' still pass.
        If total IsNot DBNull.Value AndAlso Math.Abs(total - 1) > 0.0000001 Then array_insert(errors, "Total percentage must equal to 100% per vehicle.")
        If reg_share Is DBNull.Value Then array_insert(errors, "Share of Registration value must not be empty.")
        If capacity Is DBNull.Value Then array_insert(errors, "Capacity value must not be empty.")
        If mass Is DBNull.Value Then array_insert(errors, "Mass value must not be empty.")
        If CO2_TA Is DBNull.Value Then array_insert(errors, "CO2 T/A value must not be empty.")

        ' The corrected CO2 is only calculated when every input is present and the shares are
        ' valid, so the calculation never receives DBNull.
        If errors.Length = 0 Then
            Dim vehicle As New vehicle(data_row_base("VEH_ID"))
            ' Uses the fossil fuel of the row's vehicle. A result outside 0 to 450 is added as one
            ' more row error.
            Dim co2 As Double = vehicle.fuel.fuel_fossil.co2_corrected(capacity, mass, CO2_TA, time_effect)
            If co2 < 0 OrElse co2 > 450 Then array_insert(errors, "Result must be between 0 and 450.")

        End If

        Return errors
    End Function

    ''' <summary>
    ''' Adds the non-empty values of the listed columns. Empty cells are skipped, not counted as 0.
    ''' </summary>
    Private Function get_sum(ByRef data_row_base As DataRow, cols() As String) As Double
        ' Double.MinValue marks that no value has been added yet. It is replaced by 0 at the first
        ' non-empty value.
        Dim sum As Double = Double.MinValue
        Dim val_obj As Object
        For Each col_name In cols
            val_obj = data_row_base(col_name)
            If val_obj Is DBNull.Value Then Continue For
            If sum = Double.MinValue Then sum = 0
            sum += val_obj
        Next
        ' When every column is empty, the sum is reported as 1, so the 0-or-1 check in
        ' validate_row passes for blank rows.
        If sum = Double.MinValue Then sum = 1
        ' Rounds to 8 decimals so floating-point leftovers compare equal. For example, 0.1 + 0.2 +
        ' 0.7 becomes exactly 1.
        Return Math.Round(sum, 8)
    End Function

    ''' <summary>
    ''' Averages the listed columns, counting empty cells as 0 but still dividing by the total
    ''' number of columns.
    ''' </summary>
    Private Function get_avg(ByRef data_row_base As DataRow, cols() As String) As Double
        Dim avg As Double = 0
        Dim val_obj As Object
        For Each col_name In cols
            val_obj = data_row_base(col_name)
            If val_obj IsNot DBNull.Value Then avg += val_obj
        Next
        ' For example, MIN_TEMP -10 with an empty MAX_TEMP gives -10 / 2 = -5.
        Return avg / cols.Length
    End Function

    ''' <summary>
    ''' Writes all messages into the row's RowError, or clears the row's errors when there are none.
    ''' </summary>
    Private Sub set_row_error(ByRef data_row_base As DataRow, error_str As String())
        If error_str.Length > 0 Then
            ' One message per line, joined with CR LF.
            data_row_base.RowError = String.Join(vbCrLf, error_str)
        Else
            data_row_base.ClearErrors()
        End If
    End Sub


    ''' <summary>
    ''' Converts a cell value to the target column type. It returns the converted value, DBNull for
    ''' DBNull, or an Exception whose message is meant for the user.
    ''' </summary>
    Private Shared Function check_col_val(cell_value As Object, ByRef data_type As Type) As Object

        Dim ret_val As Object = Nothing
        ' Handled first, because DBNull has no type to convert.
        If cell_value Is DBNull.Value Then Return DBNull.Value

        ' A value whose type code already matches the column is returned unchanged. Otherwise it
        ' is parsed into the target type, and a failed parse leaves ret_val as Nothing.
        If Type.GetTypeCode(data_type).Equals(Type.GetTypeCode(cell_value.GetType)) Then
            ret_val = cell_value
        Else
            Select Case Type.GetTypeCode(data_type)
                Case TypeCode.Double
                    Dim result As Double
                    If Double.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.String
                    Dim result As String = cell_value.ToString
                    ' Empty text is treated as a format error for string columns.
                    If result.Length > 0 Then ret_val = result
                Case TypeCode.Char
                    Dim result As Char
                    If Char.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.Byte
                    Dim result As Byte
                    If Byte.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.SByte
                    Dim result As SByte
                    If SByte.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.Single
                    Dim result As Single
                    If Single.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.Boolean
                    Dim result As Boolean
                    If Boolean.TryParse(cell_value = 1, result) Then ret_val = result
                Case TypeCode.Int16
                    Dim result As Int16
                    If Int16.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.UInt16
                    Dim result As UInt16
                    If UInt16.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.Int32
                    Dim result As Int32
                    If Int32.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.UInt32
                    Dim result As UInt32
                    If UInt32.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.Int64
                    Dim result As Int64
                    If Int64.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.UInt64
                    Dim result As UInt64
                    If UInt64.TryParse(cell_value, result) Then ret_val = result
                Case TypeCode.Decimal
                    Dim result As Decimal
                    If Decimal.TryParse(cell_value, result) Then ret_val = result
            End Select
        End If

        ' Parsed infinities and NaN are rejected for floating-point columns. For example, the text
        ' "Infinity" parses as a Double but fails here.
        Select Case Type.GetTypeCode(data_type)
            Case TypeCode.Double
                ' When parsing failed, ret_val is Nothing, which Visual Basic converts to 0 here.
                ' The test then passes, and the format error below applies.
                If Double.IsInfinity(ret_val) OrElse Double.IsNaN(ret_val) Then ret_val = New Exception("Infinity value is not valid.")
            Case TypeCode.Single
                If Single.IsInfinity(ret_val) OrElse Single.IsNaN(ret_val) Then ret_val = New Exception("Infinity value is not valid.")
        End Select

        ' A Nothing result from any failed parse becomes a single format error.
        If IsNothing(ret_val) Then ret_val = New Exception("Input value was not in correct format.")

        Return ret_val
    End Function

End Class
