''' <summary>
''' Computes one vehicle's evaporative emission factors for each evaporation process and writes them
''' to tF_EF_EVAP, with a CONT_FACTOR value (from column 0 of the local factors array) and an
''' UNCONT_FACTOR value (from column 1). calc first sets the fields read later: it caps
''' FLEET_MILEAGE, lets Calculate_Mileage_Degredation derive DEGRADATION and SLOPE_PURGE, sets
''' multi_share, and then lets Calculate_Permeation_Rate set the permeation rates. It then loops
''' over months, processes and, for non-HD vehicles, the parking rows of tB_PARAMS_EVAP_PARK. For
''' each row it combines tank vapour generation, a canister loading curve held in discharge_array,
''' and trip purge taken from tB_PARAMS_EVAP_TRIP. The sums, weighted by PERC and divided by 12, go
''' to add_factor once per EVAPS value.
''' </summary>
Class calc_factors_evap : Inherits kernel_base_veh
    ''' <summary>
    ''' Permeation rate set by Calculate_Permeation_Rate; calc weights it by ROGGENKAMP, while
    ''' m_perm_multi is weighted by multi_share.
    ''' </summary>
    Private m_perm_fluor As Double
    Private m_perm_multi As Double
    Private ethanol_tank As Double
    ''' <summary>
    ''' calc sets this to 1 - ROGGENKAMP before calling Calculate_Permeation_Rate, which then forces
    ''' it to 0 for L-category vehicles, so that call order decides the final value.
    ''' </summary>
    Private multi_share As Double
    ''' <summary>
    ''' Capped at 160000 in calc before Calculate_Mileage_Degredation reads it.
    ''' </summary>
    Private FLEET_MILEAGE As Double
    ''' <summary>
    ''' Set by Calculate_Mileage_Degredation; it scales each trip row's TRIP_DISTR into an offset
    ''' added to the base distance of 30.
    ''' </summary>
    Private SLOPE_PURGE As Double
    Private alpha As Double
    Private beta As Double
    ''' <summary>
    ''' Holds the reciprocal of the vehicle's canister size, or -1 when the size is not positive;
    ''' later checks against -1 switch off canister loading and trip purge.
    ''' </summary>
    Private CANISTER_SIZE As Double
    ''' <summary>
    ''' Mileage multiplier 1 - 0.01 * FLEET_MILEAGE / fraction distance; 160000 over 40000 gives
    ''' 0.96, and over 8000 gives 0.8. It scales every discharge_array entry.
    ''' </summary>
    Private DEGRADATION As Double
    ''' <summary>
    ''' Only hands the vehicle to the base class; every field gets its value during calc.
    ''' </summary>
    Sub New(ByVal vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub
    ''' <summary>
    ''' Vehicles without evap return at once and get no rows. All other vehicles get one tF_EF_EVAP
    ''' row per EVAPS value through add_factor, including zero rows for processes not computed.
    ''' </summary>
    Friend Overrides Sub calc()
        If Not vehicle.has_evap Then
            Exit Sub
        End If

        Dim AMBIENT_TEMP_MIN As Double
        Dim AMBIENT_TEMP_MAX As Double
        ' imax sets the size of discharge_array and the top index the canister scan may reach
        ' (499).
        Dim imax As Integer = 500
        Dim m_scanner As Integer
        Dim discharge_array() As Double
        ' ReDim on an unallocated array simply allocates 500 zeroed elements, indices 0 to 499.
        ReDim Preserve discharge_array(imax - 1)

        CANISTER_SIZE = vehicle.canister_size 'Χωρητικότητα δοχείου σε lts

        ' The reciprocal is stored, so a size of 2 becomes 0.5; the purge formula later divides by
        ' it and so multiplies by the size.
        If CANISTER_SIZE > 0 Then
            CANISTER_SIZE = 1 / CANISTER_SIZE
        Else
            CANISTER_SIZE = -1
        End If
        Dim first_evap As EVAPS
        Dim last_evap As EVAPS
        ' L-category vehicles loop over the EVAPS_2W range and others over EVAPS from diurnal to
        ' hot_running_losses_fi; the For loop below steps through the numeric enum values between
        ' the two ends.
        Dim isLstats As Boolean = vehicle.category_id = VEH_CATS.L_CATEGORY
        If isLstats Then
            first_evap = EVAPS_2W.diurnal
            last_evap = EVAPS_2W.hot_soak_fi
        Else
            first_evap = EVAPS.diurnal
            last_evap = EVAPS.hot_running_losses_fi
        End If


        ' Rows are indexed by the numeric process id and columns are 0 for CONT_FACTOR and 1 for
        ' UNCONT_FACTOR, so process ids used as indexes must stay within 0 to 7.
        Dim factors(7, 1) As Double
        Dim k As Integer = 0

        'initialize array
        For k = 0 To 7
            factors(k, 0) = 0
            factors(k, 1) = 0
        Next

        Dim leak_per_day_per_liter As Double
        ' The empty tank fraction is 1 - 40/100 = 0.6. Vapour is tank_size * 0.6 * 0.025 *
        ' exp(0.0205 * rvp) * (exp(0.0716 * T_end) - exp(0.0716 * T_start)). For a 50 tank, rvp 60
        ' and 10 to 25 degrees, this gives 0.75 * 3.421 * 3.943 ≈ 10.1.
        Dim percentage_tank_filled As Integer = 40
        Dim relation_S_D As Double = 0.025
        Dim relation_S_F As Double = 0.0205
        Dim relation_S_G As Double = 0.0716

        FLEET_MILEAGE = vehicle.cummulative_mileage
        ' Mileage beyond 160000 no longer lowers DEGRADATION.
        If FLEET_MILEAGE > 160000 Then
            FLEET_MILEAGE = 160000
        End If

        ' Must run after FLEET_MILEAGE is set, because DEGRADATION is derived from it.
        Calculate_Mileage_Degredation()

        Dim CORNELIUS As Double = 30
        Dim ROGGENKAMP As Double
        ' Weight of the fluorinated permeation rate: 1 for euro_number of 0 or less or any HD
        ' vehicle, 0.65 for Euro 1 to 3, and 0.35 for Euro 4 and later.
        If vehicle.euro_number <= 0 OrElse vehicle.category_id = VEH_CATS.HD Then
            ROGGENKAMP = 1
        ElseIf vehicle.euro_number > 0 And vehicle.euro_number < 4 Then
            ROGGENKAMP = 0.65
        Else
            ROGGENKAMP = 0.35
        End If

        ' The complementary weight; Euro 2 gives 0.35 and HD gives 0.
        multi_share = 1 - ROGGENKAMP
        Dim tank_size As Double = vehicle.tank_size
        Dim t_trip As Double = active_year.t_trip

        ' Runs after multi_share is set, so the L-category override to 0 inside it is the value
        ' that stays.
        Calculate_Permeation_Rate()
        ' Every month adds its result divided by 12, so the totals are a mean over the MONTHS
        ' values when there are twelve of them.
        Dim month_list As MONTHS() = [Enum].GetValues(GetType(MONTHS))
        For Each item In month_list

            Dim month_data As New month(item)

            AMBIENT_TEMP_MIN = month_data.temp_min
            ' Both daily extremes are floored at -10 before they enter the exponential vapour and
            ' loss formulas.
            If AMBIENT_TEMP_MIN < -10 Then AMBIENT_TEMP_MIN = -10
            AMBIENT_TEMP_MAX = month_data.temp_max
            If AMBIENT_TEMP_MAX < -10 Then AMBIENT_TEMP_MAX = -10
            Dim rvp As Double = month_data.rvp

            For item_evap = first_evap To last_evap
                ' HD vehicles skip the parking model. Only diurnal gets a non-zero uncontrolled
                ' value: a full daily swing from temp_min to temp_max plus permeation. The
                ' controlled column stays 0.
                If vehicle.category_id = VEH_CATS.HD Then
                    Dim fuel_consumption, lek_factor, tot_factor_ev_1 As Double
                    fuel_consumption = 0
                    tot_factor_ev_1 = 0


                    If item_evap = EVAPS.diurnal Then
                        leak_per_day_per_liter = tank_size * (1 - percentage_tank_filled / 100) * relation_S_D * Math.Exp(relation_S_F * rvp) * (Math.Exp(relation_S_G * AMBIENT_TEMP_MAX) - Math.Exp(relation_S_G * AMBIENT_TEMP_MIN))
                        ' For HD, ROGGENKAMP is 1 and multi_share is 0, so this equals
                        ' m_perm_fluor (0.125 after Calculate_Permeation_Rate).
                        lek_factor = ROGGENKAMP * m_perm_fluor + multi_share * m_perm_multi
                        tot_factor_ev_1 = leak_per_day_per_liter + lek_factor
                    End If

                    factors(item_evap, 0) += fuel_consumption 'per month
                    factors(item_evap, 1) += tot_factor_ev_1 / 12 'per month
                ElseIf Not vehicle.category_id = VEH_CATS.HD Then
                    ' Each parking row supplies HOUR_ID, DURATION in minutes and a PERC weight
                    ' that scales its contribution below.
                    For Each row As DataRow In tB_PARAMS_EVAP_PARK.Rows

                        Dim fuel_consumption, lek_factor, tot_factor_ev_1, vap_rate_used_tot As Double
                        fuel_consumption = 0
                        tot_factor_ev_1 = 0

                        ' HOUR_ID is shifted down by one to give the hour used in the temperature
                        ' profile.
                        Dim hour_id_double As Double = row("HOUR_ID") - 1


                        ' Minutes become hours; 90 becomes 1.5.
                        Dim duration As Double = row("DURATION") / 60
                        Dim percentage = CDbl(row("PERC"))
                        Dim park_time_non_trip As Double


                        ' Start of parking, given as an hour: for hour 15 and a 3-hour park this
                        ' is 12. It is 0 when the park is as long as the hour or longer.
                        If duration < hour_id_double Then
                            park_time_non_trip = hour_id_double - duration
                        Else
                            park_time_non_trip = 0
                        End If

                        Dim long_temp As Double
                        Dim dbl_T_parking As Double
                        ' Temperature profile Tmin + (Tmax - Tmin) * exp(-0.0247 * (h - 12)^2)
                        ' reaches Tmax at h = 12 and gives about Tmin + 0.03 * range at h = 0.
                        ' Soak and diurnal cases take long_temp at the park start, and running
                        ' cases take it at the hour. The end temperature dbl_T_parking is either
                        ' the profile at the hour (diurnal) or long_temp plus a fixed rise for
                        ' each process.
                        Select Case item_evap
                            Case EVAPS.diurnal
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (park_time_non_trip - 12) ^ 2)
                                dbl_T_parking = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (hour_id_double - 12) ^ 2)
                            Case EVAPS.hot_running_losses_carb
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (hour_id_double - 12) ^ 2)
                                dbl_T_parking = long_temp + 5
                            Case EVAPS.hot_running_losses_fi
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (hour_id_double - 12) ^ 2)
                                dbl_T_parking = long_temp + 5
                            Case EVAPS.hot_soak_carb
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (park_time_non_trip - 12) ^ 2)
                                dbl_T_parking = long_temp + 6
                            Case EVAPS.hot_soak_fi
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (park_time_non_trip - 12) ^ 2)
                                dbl_T_parking = long_temp + 6
                            Case EVAPS.warm_running_losses_carb
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (hour_id_double - 12) ^ 2)
                                dbl_T_parking = long_temp + 1
                            Case EVAPS.warm_soak_carb
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (park_time_non_trip - 12) ^ 2)
                                dbl_T_parking = long_temp + 4.5
                            Case EVAPS_2W.diurnal
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (park_time_non_trip - 12) ^ 2)
                                dbl_T_parking = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (hour_id_double - 12) ^ 2)
                            Case EVAPS_2W.hot_running_losses_carb
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (hour_id_double - 12) ^ 2)
                                dbl_T_parking = long_temp + 2.5
                            Case EVAPS_2W.hot_running_losses_fi
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (hour_id_double - 12) ^ 2)
                                dbl_T_parking = long_temp + 1
                            Case EVAPS_2W.hot_soak_carb
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (park_time_non_trip - 12) ^ 2)
                                dbl_T_parking = long_temp + 3.5
                            Case EVAPS_2W.hot_soak_fi
                                long_temp = AMBIENT_TEMP_MIN + (AMBIENT_TEMP_MAX - AMBIENT_TEMP_MIN) * Math.Exp(-0.0247 * (park_time_non_trip - 12) ^ 2)
                                dbl_T_parking = long_temp + 1.5
                        End Select

                        ' The mean of start and end temperature, taken before the adjustments
                        ' below, so alpha, beta and the two-wheeler permeation use the unadjusted
                        ' end temperature.
                        Dim Temp_park As Double = (long_temp + dbl_T_parking) / 2
                        ' After hour 12 the end temperature used for vapour becomes long_temp when
                        ' the park started more than 12 hours earlier, and Tmax otherwise.
                        If hour_id_double <= 12 Then
                            If duration <= hour_id_double Then
                            Else
                                park_time_non_trip = 0
                            End If
                        Else
                            If park_time_non_trip > 12 Then
                                dbl_T_parking = long_temp
                            Else
                                dbl_T_parking = AMBIENT_TEMP_MAX
                            End If
                        End If

                        ' Canister curve parameters: for rvp 60 and Temp_park 20, alpha = -3.2786
                        ' - 0.6312 + 0.458 = -3.4518 and beta = 0.03247 + 0.0324 + 0.0112 =
                        ' 0.07607.
                        alpha = -3.2786 - 0.01052 * rvp + 0.0229 * Temp_park
                        beta = 0.03247 + 0.00054 * rvp + 0.00056 * Temp_park

                        ' Parks shorter than 24 hours, and every carb or non-diurnal two-wheeler
                        ' process, take a single rise from long_temp to dbl_T_parking.
                        If duration < 24 Or (item_evap = EVAPS.hot_running_losses_carb Or item_evap = EVAPS.hot_soak_carb Or item_evap = EVAPS.warm_running_losses_carb Or item_evap = EVAPS.warm_soak_carb Or item_evap = EVAPS_2W.hot_running_losses_carb Or item_evap = EVAPS_2W.hot_running_losses_fi Or item_evap = EVAPS_2W.hot_soak_carb Or item_evap = EVAPS_2W.hot_soak_fi) Then
                            vap_rate_used_tot = tank_size * (1 - percentage_tank_filled / 100) * relation_S_D * Math.Exp(relation_S_F * rvp) * (Math.Exp(relation_S_G * dbl_T_parking) - Math.Exp(relation_S_G * long_temp))
                        Else
                            If item_evap = EVAPS.diurnal Or item_evap = EVAPS.hot_running_losses_fi Or item_evap = EVAPS.hot_soak_fi Or item_evap = EVAPS_2W.diurnal Then
                                ' Multi-day parks of diurnal, hot_running_losses_fi, hot_soak_fi
                                ' or two-wheeler diurnal add one full Tmin-to-Tmax swing per whole
                                ' day. A 50-hour park counts Fix(50/24) = 2 days plus the partial
                                ' rise.
                                vap_rate_used_tot = CDbl(Fix(duration / 24)) * (tank_size * (1 - percentage_tank_filled / 100)) * relation_S_D * Math.Exp(relation_S_F * rvp) * (Math.Exp(relation_S_G * AMBIENT_TEMP_MAX) - Math.Exp(relation_S_G * AMBIENT_TEMP_MIN)) + tank_size * (1 - percentage_tank_filled / 100) * relation_S_D * Math.Exp(relation_S_F * rvp) * (Math.Exp(relation_S_G * dbl_T_parking) - Math.Exp(relation_S_G * long_temp))
                            End If
                        End If

                        ' With a canister, m_scanner is where x - exp(alpha + beta*C*x) peaks, so
                        ' its derivative 1 - beta*C*exp(...) is zero. For alpha -3.4518, beta
                        ' 0.07607 and C 0.5, ln(829.7)/0.038035 ≈ 176.7, which rounds to 177 on
                        ' assignment to Integer. Indexes are capped at 499.
                        If CANISTER_SIZE > -1 Then
                            m_scanner = Math.Log((1 / (Math.Exp(alpha) * beta * CANISTER_SIZE))) * (1 / (beta * CANISTER_SIZE))
                            If m_scanner >= imax Then
                                m_scanner = imax - 1
                            End If
                        Else
                            m_scanner = imax - 1
                        End If

                        ' Zero marks an entry not yet computed. Entries are filled lazily below,
                        ' so the array is cleared for each parking row, whose alpha and beta
                        ' differ.
                        Array.Clear(discharge_array, 0, discharge_array.Length)
                        ' The peak of the degraded curve. With the numbers above, 177 -
                        ' exp(3.2804) ≈ 150.4, times 0.96 gives about 144.4.
                        discharge_array(m_scanner) = (m_scanner - Math.Exp(alpha + beta * CANISTER_SIZE * m_scanner)) * DEGRADATION
                        'Discharge array is the array which shows the pollutant balance
                        'New formula for Preload

                        'Ο discharge array είναι ο τελικός υπολογισμός σε σχέση με την ισορροπία της ρύπανσης
                        'Νέος τύπος Preload

                        If item_evap = EVAPS_2W.diurnal Then
                            If Temp_park < 0 Then
                                lek_factor = Math.Exp(0.004 * rvp) * (0.0206)
                            Else
                                lek_factor = Math.Exp(0.004 * rvp) * ((0.0000061656 * Temp_park ^ 2.5) + 0.0206)
                            End If
                        End If

                        ' Coefficients of the two-exponential purge curve over mean trip distance.
                        Dim a, b, c, D As Double
                        a = 0.08476
                        b = -0.05755
                        c = 0.1272
                        D = -0.002579
                        Dim TripPurge_contribution_tot As Double = 0
                        ' Trip purge is computed only with a canister and only for the listed
                        ' processes; the others keep 0.
                        If (CANISTER_SIZE <> -1) Then
                            If item_evap = EVAPS.diurnal Or item_evap = EVAPS.warm_soak_carb Or item_evap = EVAPS.hot_soak_carb Or item_evap = EVAPS_2W.diurnal Or item_evap = EVAPS_2W.hot_running_losses_carb Or item_evap = EVAPS_2W.hot_running_losses_fi Or item_evap = EVAPS_2W.hot_soak_carb Or item_evap = EVAPS_2W.hot_soak_fi Then
                                For Each row_trip As DataRow In tB_PARAMS_EVAP_TRIP.Rows
                                    ' Mean trip distance is 30 + SLOPE_PURGE * TRIP_DISTR;
                                    ' TRIP_DISTR 1 with slope 9.66 gives 39.66.
                                    Dim offset_4 As Double = SLOPE_PURGE * row_trip("TRIP_DISTR")
                                    Dim mean_distance_4 As Double = CORNELIUS + offset_4
                                    ' Dividing by the reciprocal multiplies by the canister size.
                                    ' At 39.66, 0.08476*0.1020 + 0.1272*0.9028 ≈ 0.1235, and with
                                    ' C 0.5 this gives 0.1235 * 700 ≈ 86.4.
                                    Dim TripPurge_contribution As Double = ((a * Math.Exp(b * mean_distance_4) + c * Math.Exp(D * mean_distance_4)) * 350 / CANISTER_SIZE)
                                    Dim scanner4 As Integer
                                    ' A purge below the peak searches upward from its floor for
                                    ' the first position whose discharge exceeds it, filling
                                    ' entries as needed; a larger purge starts at the peak.
                                    If TripPurge_contribution < (discharge_array(m_scanner)) Then
                                        For scanner4 = Math.Floor(TripPurge_contribution) To imax - 1
                                            If (discharge_array(scanner4)).Equals(0) Then
                                                discharge_array(scanner4) = (scanner4 - Math.Exp(alpha + beta * CANISTER_SIZE * scanner4)) * DEGRADATION
                                            End If
                                            If ((discharge_array(scanner4)) > TripPurge_contribution) Then
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        scanner4 = m_scanner
                                    End If
                                    Dim pos_steady_state As Double = scanner4
                                    ' The load after parking is the purge position plus the
                                    ' vapour, rounded up and capped at the peak: 100 + 10.1
                                    ' becomes 111.
                                    Dim pos_filonium As Double = pos_steady_state + vap_rate_used_tot
                                    Dim pos_filonium_numin As Integer = Math.Floor(pos_filonium + 1)

                                    If pos_filonium_numin > m_scanner Then pos_filonium_numin = m_scanner

                                    If (discharge_array(pos_filonium_numin)).Equals(0) Then
                                        discharge_array(pos_filonium_numin) = (pos_filonium_numin - Math.Exp(alpha + beta * CANISTER_SIZE * pos_filonium_numin)) * DEGRADATION
                                    End If
                                    ' Breakthrough is the change in position minus stored amount
                                    ' between the start position scanner4 and the end position.
                                    Dim pos_discharge As Double = Math.Floor(pos_filonium + 1) - (discharge_array(pos_filonium_numin)) - (scanner4 - (discharge_array(scanner4)))
                                    ' Diurnal values are per hour of parking, so they are divided
                                    ' by duration and multiplied by 24, plus permeation. Each trip
                                    ' row adds its share weighted by its PERC.
                                    If item_evap = EVAPS.diurnal Then
                                        TripPurge_contribution_tot += (pos_discharge / duration + ROGGENKAMP * m_perm_fluor + multi_share * m_perm_multi) * 24 * row_trip("PERC")
                                    ElseIf item_evap = EVAPS_2W.diurnal Then
                                        TripPurge_contribution_tot += (pos_discharge / duration + lek_factor) * 24 * row_trip("PERC")
                                    ElseIf item_evap = EVAPS.warm_soak_carb Or item_evap = EVAPS.hot_soak_carb Or item_evap = EVAPS_2W.hot_running_losses_carb Or item_evap = EVAPS_2W.hot_running_losses_fi Or item_evap = EVAPS_2W.hot_soak_carb Or item_evap = EVAPS_2W.hot_soak_fi Then
                                        TripPurge_contribution_tot += (pos_discharge) * row_trip("PERC")
                                    End If
                                Next
                            End If
                        End If

                        Dim evap_loss As Double
                        ' Column 0 gets fuel_consumption and column 1 gets tot_factor_ev_1. The
                        ' losses use exp(0.004*rvp) * (6.1656e-6 * (T + offset)^2.5 + 0.0206),
                        ' with offset 15 for running and 11 for soak; running losses also multiply
                        ' by t_trip. For rvp 60 and long_temp 20, the running term is 1.2712 *
                        ' 0.06528 ≈ 0.083 per unit t_trip.
                        Select Case item_evap
                            Case EVAPS.diurnal
                                fuel_consumption = TripPurge_contribution_tot
                                tot_factor_ev_1 = (vap_rate_used_tot / duration + ROGGENKAMP * m_perm_fluor + multi_share * m_perm_multi) * 24
                            Case EVAPS.hot_running_losses_carb
                                evap_loss = t_trip * Math.Exp(0.004 * rvp) * ((0.0000061656 * ((long_temp + 15) ^ 2.5)) + 0.0206)
                                fuel_consumption = evap_loss
                                tot_factor_ev_1 = vap_rate_used_tot + evap_loss
                            Case EVAPS.hot_running_losses_fi
                                evap_loss = t_trip * Math.Exp(0.004 * rvp) * ((0.0000061656 * ((long_temp + 15) ^ 2.5)) + 0.0206)
                                fuel_consumption = evap_loss
                                tot_factor_ev_1 = evap_loss
                            Case EVAPS.hot_soak_carb
                                evap_loss = Math.Exp(0.004 * rvp) * ((0.0000061656 * ((long_temp + 11) ^ 2.5)) + 0.0206)
                                fuel_consumption = TripPurge_contribution_tot + evap_loss
                                tot_factor_ev_1 = vap_rate_used_tot + evap_loss
                            Case EVAPS.hot_soak_fi
                                evap_loss = Math.Exp(0.004 * rvp) * ((0.0000061656 * ((long_temp + 11) ^ 2.5)) + 0.0206)
                                fuel_consumption = evap_loss
                                tot_factor_ev_1 = evap_loss
                            Case EVAPS.warm_running_losses_carb
                                evap_loss = t_trip * Math.Exp(0.004 * rvp) * ((0.0000061656 * ((long_temp + 15) ^ 2.5)) + 0.0206)
                                fuel_consumption = evap_loss
                                tot_factor_ev_1 = vap_rate_used_tot + evap_loss
                            Case EVAPS.warm_soak_carb
                                evap_loss = Math.Exp(0.004 * rvp) * ((0.0000061656 * ((long_temp + 11) ^ 2.5)) + 0.0206)
                                fuel_consumption = TripPurge_contribution_tot + evap_loss
                                tot_factor_ev_1 = vap_rate_used_tot + evap_loss
                            Case EVAPS_2W.diurnal
                                fuel_consumption = TripPurge_contribution_tot
                                tot_factor_ev_1 = (vap_rate_used_tot / duration + lek_factor) * 24
                            Case EVAPS_2W.hot_running_losses_carb
                                fuel_consumption = TripPurge_contribution_tot
                                tot_factor_ev_1 = vap_rate_used_tot
                            Case EVAPS_2W.hot_running_losses_fi
                                fuel_consumption = TripPurge_contribution_tot
                                tot_factor_ev_1 = vap_rate_used_tot
                            Case EVAPS_2W.hot_soak_carb
                                fuel_consumption = TripPurge_contribution_tot
                                tot_factor_ev_1 = vap_rate_used_tot
                            Case EVAPS_2W.hot_soak_fi
                                fuel_consumption = TripPurge_contribution_tot
                                tot_factor_ev_1 = vap_rate_used_tot
                        End Select
                        ' Without a canister the controlled column is forced to 0.
                        If CANISTER_SIZE = -1 Then
                            fuel_consumption = 0
                        End If

                        percentage = CDbl(row("PERC"))

                        ' Two-wheeler results are stored under the matching EVAPS id, because
                        ' add_factor walks only the EVAPS values.
                        If isLstats Then
                            Dim new_operation As EVAPS
                            Select Case item_evap
                                Case EVAPS_2W.diurnal
                                    new_operation = EVAPS.diurnal
                                Case EVAPS_2W.hot_running_losses_carb
                                    new_operation = EVAPS.hot_running_losses_carb
                                Case EVAPS_2W.hot_running_losses_fi
                                    new_operation = EVAPS.hot_running_losses_fi
                                Case EVAPS_2W.hot_soak_carb
                                    new_operation = EVAPS.hot_soak_carb
                                Case EVAPS_2W.hot_soak_fi
                                    new_operation = EVAPS.hot_soak_fi
                            End Select

                            ' Both columns are weighted by the parking row's PERC and divided by
                            ' 12 for the month.
                            factors(new_operation, 0) += fuel_consumption * percentage / 12 ' per month
                            factors(new_operation, 1) += tot_factor_ev_1 * percentage / 12 'per month
                        Else
                            factors(item_evap, 0) += fuel_consumption * percentage / 12 'per month
                            factors(item_evap, 1) += tot_factor_ev_1 * percentage / 12 'per month
                        End If
                    Next


                End If
            Next item_evap
        Next

        ' One row is written per EVAPS value, so processes outside the looped range get zero
        ' factors.
        Dim operations As EVAPS() = [Enum].GetValues(GetType(EVAPS))
        For Each operation In operations
            add_factor(operation, factors(operation, 0), factors(operation, 1))
        Next

    End Sub


    ''' <summary>
    ''' Updates or creates the row keyed by vehicle id and EVAP_ID, which relies on the table's
    ''' primary key being those two columns. Negative factors are stored as 0. YEAR is set only on
    ''' new rows.
    ''' </summary>
    Private Sub add_factor(EVAP_ID As EVAPS, factor As Double, factor_un As Double)
        'check if factor already exists
        Dim row As DataRow = tF_EF_EVAP.Rows.Find(New Object() {vehicle.id, EVAP_ID})

        If row Is Nothing Then
            row = tF_EF_EVAP.NewRow
            row("YEAR") = active_year.year_ID
            row("VEH_ID") = vehicle.id
            row("EVAP_ID") = EVAP_ID
        End If

        'write emission factor
        If factor < 0 Then
            row("CONT_FACTOR") = 0
        Else
            row("CONT_FACTOR") = factor
        End If

        If factor_un < 0 Then
            row("UNCONT_FACTOR") = 0
        Else
            row("UNCONT_FACTOR") = factor_un
        End If

        ' A new row is still detached until it is added; an existing row found by Find is already
        ' in the table.
        If row.RowState = DataRowState.Detached Then
            tF_EF_EVAP.Rows.Add(row)
        End If
        ' Marks the row unchanged, so the written values count as the row's original state.
        row.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Returns length evenly spaced values from start to finish: 0, 1 and 5 give 0, 0.25, 0.5, 0.75
    ''' and 1.
    ''' </summary>
    Private Function linspace(ByVal start As Double, ByVal finish As Double, ByVal length As Double) As Double()

        Dim gap As Double
        gap = finish - start
        Dim increment As Double
        increment = gap / (length - 1)

        ' Math.Round(length - 1) is the upper bound, so the array holds length elements.
        Dim rtn(Math.Round(length - 1)) As Double
        Dim counter As Integer = 0
        Dim i As Double
        For i = start To finish Step increment
            rtn(counter) = i
            counter = counter + 1
        Next
        ' The last element is set to finish, so rounding from repeated Step additions cannot leave
        ' it short.
        rtn(UBound(rtn)) = finish
        linspace = rtn
    End Function

    ''' <summary>
    ''' Adds every element from LBound to UBound; a Nothing array gives 0. The return type is not
    ''' declared, so the result is an Object.
    ''' </summary>
    Private Function Sum_Array(ByRef dblArray() As Double)
        Dim lngLoop As Long
        Dim lngStart As Long
        Dim lngEnd As Long
        Dim dblSum As Double

        '--- If the array is empty, return a sum of zero and leave
        If dblArray Is Nothing Then
            Sum_Array = 0
            Exit Function
        End If

        'Retrieve the array boundaries
        lngStart = LBound(dblArray)
        lngEnd = UBound(dblArray)

        For lngLoop = lngStart To lngEnd
            dblSum = dblSum + dblArray(lngLoop)
        Next

        Sum_Array = dblSum
    End Function


    ''' <summary>
    ''' HD vehicles add 0.125 to the fluorinated rate. L-category vehicles get a fluorinated rate
    ''' chosen by segment and Euro class, with multi_share forced to 0. All other vehicles add 0.025
    ''' and 0.008, plus 0.0125 each when any blend has bio content and the bio fuel exists.
    ''' </summary>
    Private Sub Calculate_Permeation_Rate()

        Select Case vehicle.category_id
            Case VEH_CATS.HD
                m_perm_fluor += 0.125
                m_perm_multi += 0
            Case VEH_CATS.L_CATEGORY
                m_perm_multi += 0
                multi_share = 0
                Select Case vehicle.segment_id
                    ' Two-stroke 50 segments are picked by an enum range, so they depend on the
                    ' enum's order. Euro classes outside both cases leave the rate unchanged.
                    Case SEGEMENTS.MOPEDS_2_STROKE_50 To SEGEMENTS.MOTORCYCLES_2_STROKE_50
                        Select Case vehicle.euro_number
                            Case VEH_EURO_NUMBER.CONVENTIONAL To VEH_EURO_NUMBER.EURO_4
                                m_perm_fluor = 0.075
                            Case VEH_EURO_NUMBER.EURO_5
                                m_perm_fluor = 0.0218
                        End Select
                    Case SEGEMENTS.MOTORCYCLES_4_STROKE_SMALLER_250
                        m_perm_fluor = 0.0145
                    Case SEGEMENTS.MOTORCYCLES_4_STROKE_250_750
                        m_perm_fluor = 0.029
                    Case SEGEMENTS.MOTORCYCLES_4_STROKE_BIGGER_750
                        m_perm_fluor = 0.0609
                    Case SEGEMENTS.ATV_QUAD
                        Select Case vehicle.euro_number
                            Case VEH_EURO_NUMBER.CONVENTIONAL To VEH_EURO_NUMBER.EURO_4
                                m_perm_fluor = 0.22
                            Case VEH_EURO_NUMBER.EURO_5
                                m_perm_fluor = 0.0638
                        End Select
                End Select
            Case Else
                m_perm_fluor += 0.025
                m_perm_multi += 0.008
                ethanol_tank = 0
                ' ethanol_tank is either 0 or 0.0125; several bio blends do not add up.
                For Each item In vehicle.fuel.blends
                    If vehicle.fuel.fuel_bio.exists AndAlso item.perc_bio > 0 Then
                        ethanol_tank = 0.0125 '%
                    End If
                Next
                m_perm_fluor += ethanol_tank
                m_perm_multi += ethanol_tank
        End Select
    End Sub

    ''' <summary>
    ''' Picks a fraction distance and purge slope by category, segment and vehicle id. A bio blend
    ''' with etbeFactor below 1 lowers the distance (12000 to 8000, or 40000 to 32000), which speeds
    ''' degradation: 160000 over 12000 gives 0.867, and over 8000 gives 0.8.
    ''' </summary>
    Private Sub Calculate_Mileage_Degredation()

        'Calculate the distance to break down with and without Ethanol 
        Dim actEtbe = tC_FUEL_ETBE.Select("1 = 1").First
        Dim etbe_proj = row_funcs.get_proj_row(actEtbe, tE_FUEL_ETBE)
        ' The ETBE value is read from the Original version of the projected row.
        Dim etbeFactor As Double = row_funcs.get_proj_value(actEtbe, etbe_proj, "ETBE", DataRowVersion.Original)

        Dim e10_fuel As Boolean = False
        For Each item In vehicle.fuel.blends
            If vehicle.fuel.fuel_bio.exists AndAlso item.perc_bio > 0 AndAlso etbeFactor < 1 Then
                e10_fuel = True
            End If
        Next

        If vehicle.category_id = VEH_CATS.L_CATEGORY Then
            Dim fraction_distance As Double = 12000
            If e10_fuel = True Then
                fraction_distance = 8000
            End If

            SLOPE_PURGE = 9.66
            DEGRADATION = 1 - 0.01 * (FLEET_MILEAGE / fraction_distance)
        Else
            If vehicle.segment_id = SEGEMENTS.MINI Or vehicle.segment_id = SEGEMENTS.SMALL Then
                ' Vehicle ids 6670 and 6680 among mini and small segments use the 40000 basis with
                ' slope 16.77; other mini and small vehicles use 12000 with slope 9.66.
                If vehicle.id = 6670 Or vehicle.id = 6680 Then
                    Dim fraction_distance_pres2000 As Double = 40000
                    If e10_fuel = True Then
                        fraction_distance_pres2000 = 32000
                    End If
                    SLOPE_PURGE = 16.77
                    DEGRADATION = 1 - 0.01 * (FLEET_MILEAGE / fraction_distance_pres2000)
                Else
                    Dim fraction_distance As Double = 12000
                    If e10_fuel = True Then
                        fraction_distance = 8000
                    End If

                    SLOPE_PURGE = 9.66
                    DEGRADATION = 1 - 0.01 * (FLEET_MILEAGE / fraction_distance)
                End If
            Else
                ' The listed ids use slope 28.97 and the remaining vehicles use 16.68, both on the
                ' 40000 basis.
                If vehicle.id = 6690 Or vehicle.id = 6780 Or vehicle.id = 6790 Or vehicle.id = 6700 Or vehicle.id = 6800 Then
                    Dim fraction_distance_pres2000 As Double = 40000
                    If e10_fuel = True Then
                        fraction_distance_pres2000 = 32000
                    End If
                    SLOPE_PURGE = 28.97
                    DEGRADATION = 1 - 0.01 * (FLEET_MILEAGE / fraction_distance_pres2000)
                Else
                    Dim fraction_distance_pres2000 As Double = 40000
                    If e10_fuel = True Then
                        fraction_distance_pres2000 = 32000
                    End If
                    SLOPE_PURGE = 16.68
                    DEGRADATION = 1 - 0.01 * (FLEET_MILEAGE / fraction_distance_pres2000)
                End If
            End If
        End If
    End Sub
End Class
