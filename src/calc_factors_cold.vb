''' <summary>
''' Computes monthly cold-start factors for one vehicle and stores them in tF_EF_COLD. calc derives
''' a share-weighted average speed. Then, for each cold pollutant and month, it picks the
''' tC_PARAMS_COLD row whose speed and temperature bounds contain that speed and the month's mean
''' temperature. The chosen row's ALPHA, BETA and GAMMA feed the expression from tA_EQUATION, which
''' equation_result evaluates with NCalc, and add_factor upserts the result. FC is processed first,
''' and in fuel-balance mode it is the only pollutant computed.
''' </summary>
Friend Class calc_factors_cold
    Inherits kernel_base_veh
    Public Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub
    Friend Overrides Sub calc()

        Dim data_row As DataRow = Nothing
        ' Lookup key in primary-key column order: vehicle, pollutant, range, month; slots 1 to 3
        ' are overwritten inside the loops.
        Dim keys(3) As Object
        keys(0) = vehicle.id
        Dim p_cold As POLLUTANTS_COLD
        Dim mt As MONTHS
        Dim range_rows() As DataRow
        Dim range As RANGES
        Dim avg_speed As Double
        Dim tmp_avg As Double
        Dim result As Double
        Dim Pmin As Double
        Dim Pmax As Double
        Dim Smin As Double
        Dim Smax As Double

        Dim share_peak = vehicle.share_by_mode(MODES.PEAK)
        Dim share_off_peak = vehicle.share_by_mode(MODES.OFF_PEAK)
        Dim speed_peak = vehicle.speed_by_mode(MODES.PEAK)
        Dim speed_off_peak = vehicle.speed_by_mode(MODES.OFF_PEAK)
        ' Weighted by mode share: shares 0.3 and 0.7 at speeds 20 and 50 give 41. With no share at
        ' all the speed falls back to 0 instead of dividing by zero.
        If share_peak + share_off_peak = 0 Then
            avg_speed = 0
        Else
            avg_speed = (share_peak * speed_peak + share_off_peak * speed_off_peak) / (share_peak + share_off_peak)
        End If
        ' Sorts FC ahead of every other pollutant while keeping the enum order among the rest,
        ' since OrderBy is stable.
        For Each p_cold In DirectCast([Enum].GetValues(GetType(POLLUTANTS_COLD)), POLLUTANTS_COLD()).OrderBy(Function(v) IIf(v = POLLUTANTS_COLD.FC, 0, 1))
            If is_fuel_balance AndAlso p_cold <> POLLUTANTS_COLD.FC Then Continue For

            keys(1) = p_cold
            For Each mt In DirectCast([Enum].GetValues(GetType(MONTHS)), MONTHS())
                keys(3) = mt
                Dim m As New month(mt)
                tmp_avg = m.temp_avg
                result = 0
                ReDim range_rows(-1)
                For range = RANGES.RANGE_1 To RANGES.RANGE_3
                    keys(2) = range
                    data_row = tC_PARAMS_COLD.Rows.Find(keys)
                    If data_row IsNot Nothing Then
                        array_insert(range_rows, data_row)
                    End If
                Next

                ' Overall speed and temperature span across the found rows; a span of exactly 0 to
                ' 0 later means that dimension is not checked.
                Pmin = Double.MaxValue
                Pmax = Double.MinValue
                Smin = Double.MaxValue
                Smax = Double.MinValue
                For Each data_row In range_rows
                    If data_row("MIN_SPEED") < Pmin Then Pmin = data_row("MIN_SPEED")
                    If data_row("MAX_SPEED") > Pmax Then Pmax = data_row("MAX_SPEED")
                    If data_row("MIN_TEMP") < Smin Then Smin = data_row("MIN_TEMP")
                    If data_row("MAX_TEMP") > Smax Then Smax = data_row("MAX_TEMP")
                Next

                range = RANGES.NONE

                For Each data_row In range_rows
                    ' The first row whose bounds hold both speed and temperature wins; after Exit
                    ' For, data_row still points at it, and equation_result relies on that.
                    If ((avg_speed >= data_row("MIN_SPEED") AndAlso avg_speed <= data_row("MAX_SPEED")) OrElse (Pmin = 0 AndAlso Pmax = 0)) AndAlso (tmp_avg >= data_row("MIN_TEMP") AndAlso tmp_avg <= data_row("MAX_TEMP") OrElse (Smin = 0 AndAlso Smax = 0)) Then
                        range = data_row("RANGE_ID")
                        Exit For
                    End If
                Next
                ' With no matching row nothing is written for this pollutant and month, so any
                ' value already stored in tF_EF_COLD stays.
                If range_rows.Length = 0 OrElse range = RANGES.NONE Then
                    Continue For
                End If

                result = equation_result(avg_speed, tmp_avg, data_row)
                ' Non-diesel vehicles of Euro 1 or newer get a factor of at least 1 for every
                ' pollutant except PM.
                If result < 1 AndAlso vehicle.euro_number >= VEH_EURO_NUMBER.EURO_1 AndAlso p_cold <> POLLUTANTS_COLD.PM Then
                    If Not vehicle.fuel.id = FUELS.DIESEL Then result = 1
                End If

                add_factor(p_cold, mt, result)

            Next
        Next

    End Sub

    Private Sub add_factor(POLLUTANT_ID As POLLUTANTS, MONTH_ID As MONTHS, factor As Object)
        ' Upserts by vehicle, pollutant and month; YEAR is set only when the row is new.
        Dim data_row As DataRow = tF_EF_COLD.Rows.Find(New Object() {vehicle.id, POLLUTANT_ID, MONTH_ID})
        If data_row Is Nothing Then
            data_row = tF_EF_COLD.NewRow
            data_row("YEAR") = active_year.year_ID
            data_row("VEH_ID") = vehicle.id
            data_row("POLLUTANT_ID") = POLLUTANT_ID
            data_row("MONTH_ID") = MONTH_ID
        End If

        data_row("COLD_FACTOR") = factor

        If data_row.RowState = DataRowState.Detached Then tF_EF_COLD.Rows.Add(data_row)
        ' Marks the row unchanged so it does not appear as a pending edit in the table.
        data_row.AcceptChanges()
    End Sub

    Private Function equation_result(speed As Double, temp As Double, data_row As DataRow) As Double
        If data_row Is Nothing Then Return 0

        Dim e As NCalc.Expression
        Dim tC_EQUATION As DataRow = tA_EQUATION.Rows.Find(New Object() {24})
        Dim result As Double
        Dim equation As String = tC_EQUATION("NAME").ToString.Trim
        ' Rewrites the upper-case function names into the spelling NCalc's built-in functions use.
        equation = equation.Replace("LOG", "Log")
        equation = equation.Replace("EXP", "Exp")
        e = New NCalc.Expression(equation)

        e.Parameters("SPEED") = speed
        e.Parameters("TEMP") = temp
        e.Parameters("E") = 2.718281828459045

        ' Null coefficients are not passed as parameters at all.
        If data_row("ALPHA") IsNot DBNull.Value Then e.Parameters("ALPHA") = data_row("ALPHA")
        If data_row("BETA") IsNot DBNull.Value Then e.Parameters("BETA") = data_row("BETA")
        If data_row("GAMMA") IsNot DBNull.Value Then e.Parameters("GAMMA") = data_row("GAMMA")

        result = e.Evaluate()

        ' Negative evaluation results are clamped to 0.
        If result < 0 Then result = 0
        Return result

    End Function


End Class
