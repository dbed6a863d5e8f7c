''' <summary>
''' Builds monthly air-conditioning energy factors for a vehicle, one EC value per month and driving
''' mode, stored in tF_CF_AC. For each month and mode, calc interpolates two candidate values across
''' the 20/50/80 humidity parameter sets read by get_param, keeps the larger, caps it and divides it
''' by the fuel's conversion factor. It then hands the result to add_factor, which creates or reuses
''' the vehicle/pollutant/month row and writes that mode's column. Vehicles without AC get no rows.
''' </summary>
Friend Class calc_factors_ac
    Inherits kernel_base_veh

    Sub New(vehicle As vehicle)

        MyBase.New(vehicle)

    End Sub

    Friend Overrides Sub calc()

        If Not vehicle.has_ac Then Exit Sub

        Dim MONTH_ID As MONTHS
        Dim MODE_ID As MODES
        Dim mMonth As month

        Dim a, c As Double

        For Each MONTH_ID In CType([Enum].GetValues(GetType(MONTHS)), MONTHS())

            mMonth = New month(MONTH_ID)

            For Each MODE_ID In CType([Enum].GetValues(GetType(MODES)), MODES()).Where(Function(z) Not z.Equals(MODES.NONE))

                ' Below an average temperature of 5 the factor is zero for every mode.
                If mMonth.temp_avg < 5 Then

                    c = 0

                Else

                    Dim edge As Double
                    Dim edgerank0 As Double
                    Dim edgerank1 As Double
                    Dim edgerank2 As Double

                    ' Humidity is a fraction, and between set points C_PARAM is interpolated
                    ' linearly per percentage point over the 30-point gap; for example, humidity
                    ' 0.35 lands halfway between the i20 and i50 values. From 0.5 upward it
                    ' interpolates toward i80 with no upper bound, so values above 0.8
                    ' extrapolate.
                    If mMonth.humidity < 0.2 Then
                        edge = get_param(ACS.i20, MODE_ID, "C_PARAM")
                    ElseIf mMonth.humidity >= 0.2 And mMonth.humidity < 0.5 Then
                        edge = get_param(ACS.i20, MODE_ID, "C_PARAM") + ((get_param(ACS.i50, MODE_ID, "C_PARAM") - get_param(ACS.i20, MODE_ID, "C_PARAM")) / 30) * ((mMonth.humidity - 0.2) * 100)
                    ElseIf mMonth.humidity >= 0.5 Then
                        edge = get_param(ACS.i50, MODE_ID, "C_PARAM") + ((get_param(ACS.i80, MODE_ID, "C_PARAM") - get_param(ACS.i50, MODE_ID, "C_PARAM")) / 30) * ((mMonth.humidity - 0.5) * 100)
                    End If

                    ' Each humidity set gives a linear temperature curve A × temp + B, and these
                    ' curves are blended by humidity the same way as edge.
                    edgerank0 = (get_param(ACS.i20, MODE_ID, "A_PARAM") * mMonth.temp_avg) + get_param(ACS.i20, MODE_ID, "B_PARAM")
                    edgerank1 = (get_param(ACS.i50, MODE_ID, "A_PARAM") * mMonth.temp_avg) + get_param(ACS.i50, MODE_ID, "B_PARAM")
                    edgerank2 = (get_param(ACS.i80, MODE_ID, "A_PARAM") * mMonth.temp_avg) + get_param(ACS.i80, MODE_ID, "B_PARAM")

                    If mMonth.humidity < 0.2 Then
                        a = edgerank0
                    ElseIf mMonth.humidity >= 0.2 And mMonth.humidity < 0.5 Then
                        a = edgerank0 + ((edgerank1 - edgerank0) / 30) * ((mMonth.humidity - 0.2) * 100)
                    ElseIf mMonth.humidity >= 0.5 Then
                        a = edgerank1 + ((edgerank2 - edgerank1) / 30) * ((mMonth.humidity - 0.5) * 100)
                    End If

                    ' The larger of the two candidates is kept and then capped by D_PARAM.
                    If edge > a Then
                        c = edge
                    Else
                        c = a
                    End If

                    If c > get_param(ACS.ANY, MODE_ID, "D_PARAM") Then
                        c = get_param(ACS.ANY, MODE_ID, "D_PARAM")
                    End If

                    c /= vehicle.fuel.co2_conversion_J_fossil

                End If

                ' Division by a zero conversion factor yields infinity or NaN, and such results
                ' are stored as 0.
                If Double.IsNaN(c) OrElse Double.IsInfinity(c) Then c = 0

                add_factor(POLLUTANTS.EC, MONTH_ID, MODE_ID, c)

            Next

        Next

    End Sub

    Private Sub add_factor(POLLUTANT_ID As POLLUTANTS, MONTH_ID As MONTHS, MODE_ID As MODES, factor As Object)

        Dim row = tF_CF_AC.Rows.Find({vehicle.id, POLLUTANT_ID, MONTH_ID})

        If row Is Nothing Then

            row = tF_CF_AC.NewRow
            row("YEAR") = active_year.year_ID
            row("VEH_ID") = vehicle.id
            row("POLLUTANT_ID") = POLLUTANT_ID
            row("MONTH_ID") = MONTH_ID

        End If

        ' EC values are scaled by 1e-6 before storage.
        If POLLUTANT_ID = POLLUTANTS.EC Then factor *= 0.000001

        row(row_funcs.mode_str_by_id(MODE_ID) & "_AC_FACTOR") = factor

        If row.RowState = DataRowState.Detached Then tF_CF_AC.Rows.Add(row)

        ' AcceptChanges makes the written value the row's Original version, which is the version
        ' read elsewhere through DataRowVersion.Original.
        row.AcceptChanges()

    End Sub

    Private Function get_param(AC_ID As ACS, MODE_ID As MODES, param_name As String) As Double

        ' ANY has no row of its own and is looked up as the i20 set, which is where D_PARAM is
        ' read from.
        If AC_ID = ACS.ANY Then AC_ID = ACS.i20

        ' Rows are keyed by fuel, humidity set and mode, and the value is combined with
        ' tE_PARAMS_AC through get_proj_value.
        Dim row = tC_PARAMS_AC.Rows.Find({vehicle.fuel.id, AC_ID, MODE_ID})

        Return row_funcs.get_proj_value(row, tE_PARAMS_AC, param_name, DataRowVersion.Original)

    End Function

End Class
