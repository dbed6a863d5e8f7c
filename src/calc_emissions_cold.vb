''' <summary>
''' Computes the extra emissions from cold starts for one vehicle and passes them, per road mode, to
''' add_emission under the COLD emission id. Each cold pollutant combines the hot base factor with a
''' monthly cold factor and a monthly beta. A reduction factor splits the affected mileage between
''' peak, off-peak and rural modes, and the monthly slices are summed into a yearly amount. Derived
''' pollutants are added alongside: NO2 and NO from NOx, BC and OM from PM, and CH4, N2O, NH3 and
''' NMVOC from VOC. Fuel consumption can be scaled by a CO2 correction built from yearly
''' registration data.
''' </summary>
Friend Class calc_emissions_cold
    Inherits calc_emissions_base

    ''' <summary>
    ''' Search key for tC_PARAMS_HOT with six slots: slot 0 holds the vehicle id from the
    ''' constructor, slot 2 the pollutant set on each pass, and slots 1 and 3 to 5 are filled just
    ''' before the lookup.
    ''' </summary>
    Private find_key() As Object
    Private data_row_param As DataRow

    Sub New(vehicle As vehicle)
        MyBase.New(vehicle, EMISSIONS.COLD)

        'cold
        ReDim find_key(5)
        find_key(0) = vehicle.id
    End Sub
    ''' <summary>
    ''' Calculates emissions based on what kind of is its connected.
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overrides Sub calc()

        Dim r As DataRow

        For Each polCold As POLLUTANTS_COLD In CType([Enum].GetValues(GetType(POLLUTANTS_COLD)), POLLUTANTS_COLD())

            ' Under fuel balance only fuel consumption is computed, and every other pollutant is
            ' skipped.
            If is_fuel_balance AndAlso Not polCold = POLLUTANTS_COLD.FC Then Continue For
            'select calculation mode

            find_key(2) = polCold

            'hot factors
            Dim cCH4 As Double
            Dim cN2O As Double
            Dim cNH3 As Double


            ' The per-vehicle CH4, N2O and NH3 cold factors are needed only for VOC, whose amount
            ' is split into these species below.
            If polCold = POLLUTANTS_COLD.VOC Then
                cCH4 = Me.calc_factor_CH4
                cN2O = Me.calc_factor_N2O_NH3(N2ONH3_MODES.COLD, POLLUTANTS.N2O, MODES.PEAK)
                cNH3 = Me.calc_factor_N2O_NH3(N2ONH3_MODES.COLD, POLLUTANTS.NH3, MODES.PEAK)
            End If

            r = PROJECT.tF_EF_HOT_BASE.Rows.Find({vehicle.id, polCold})
            ' The hot base factor comes from the project's Original values; it is read once per
            ' pollutant and reused for every mode and month.
            Dim fHot As Double = CDbl(PROJECT.row_funcs.get_proj_value(r, PROJECT.tG_EF_HOT_BASE, "PK_HOT_FACTOR", DataRowVersion.Original))
            r = BASE.tC_PARAMS_BETA_COR.Rows.Find({vehicle.id, polCold})
            Dim reduc As Double
            ' Without a beta correction row the reduction is 0. Then, for any positive peak plus
            ' off-peak share, every month takes the first branch below and all modes get slope 0.
            If Not r Is Nothing Then
                reduc = CDbl(PROJECT.row_funcs.get_proj_value(r, PROJECT.tE_PARAMS_BETA_COR, "REDUC", DataRowVersion.Original))
            Else
                reduc = 0
            End If

            ' NONE and HIGHWAY get no cold-start share.
            For Each modeId As MODES In From c In CType([Enum].GetValues(GetType(MODES)), MODES()) Where Not c.Equals(MODES.NONE) AndAlso Not c.Equals(MODES.HIGHWAY)

                'coeff cold
                Dim share, slope_coeff, value, beta, tempSum, tempSumCH4, tempSumN2O, tempSumNH3, fCold, fHot_Ru, pkoffpk As Double
                Dim monthT As month

                share = CDbl(vehicle.share_by_mode(modeId))
                pkoffpk = CDbl(vehicle.share_by_mode(MODES.PEAK) + vehicle.share_by_mode(MODES.OFF_PEAK))
                tempSum = 0
                tempSumCH4 = 0 'for voc
                tempSumN2O = 0 'for voc
                tempSumNH3 = 0 'for voc
                ' Each month contributes one twelfth of the yearly mileage with its own beta and
                ' cold factor; the sum is the yearly amount for this mode.
                For Each monthId As MONTHS In CType([Enum].GetValues(GetType(MONTHS)), MONTHS())

                    monthT = New month(monthId)
                    beta = monthT.beta

                    r = PROJECT.tF_EF_COLD.Rows.Find({vehicle.id, polCold, monthId})
                    ' A missing or zero cold factor marks the sum with Double.MinValue. After the
                    ' month loop this ends the mode loop, so this pollutant gets no cold emissions
                    ' for this mode or any later one, and the next pollutant continues.
                    If r Is Nothing Then
                        tempSum = Double.MinValue
                        Exit For
                    End If
                    fCold = CDbl(PROJECT.row_funcs.get_proj_value(r, PROJECT.tG_EF_COLD, "COLD_FACTOR", DataRowVersion.Original))
                    If fCold = 0 Then
                        tempSum = Double.MinValue
                        Exit For
                    End If
                    ' The cold share reduc times beta fills peak and off-peak in proportion to
                    ' their shares and spills the rest into rural. With peak 0.3, off-peak 0.2 and
                    ' reduc times beta 0.4, peak gets 0.24, off-peak 0.16 and rural 0; at 0.7,
                    ' peak gets 0.3, off-peak 0.2 and rural 0.2.
                    If reduc * beta < pkoffpk Then 'condition is different for small and large cars
                        Select Case modeId
                            Case MODES.PEAK, MODES.OFF_PEAK
                                slope_coeff = reduc * beta * (share / pkoffpk)
                            Case MODES.RURAL
                                slope_coeff = 0
                        End Select
                    Else
                        Select Case modeId
                            Case MODES.PEAK, MODES.OFF_PEAK
                                slope_coeff = share
                            Case MODES.RURAL
                                slope_coeff = reduc * beta - pkoffpk
                        End Select
                    End If

                    ' Monthly excess over hot: slope 0.24, 1000 vehicles, 12000 yearly mileage,
                    ' fHot 0.5 and fCold 1.4 give 0.24 x 1000 x 1000 x 0.5 x 0.4 = 48000; a cold
                    ' factor of 1 adds nothing.
                    value = slope_coeff * vehicle.population * (vehicle.mileageTotal / 12) * fHot * (fCold - 1)

                    ' Fuel consumption is scaled by the CO2 correction only when the active year
                    ' enables it, the vehicle has CO2 data, and the hot parameter row for its
                    ' first tech names a base-equation vehicle.
                    If polCold = POLLUTANTS_COLD.FC AndAlso PROJECT.active_year.co2_effect AndAlso vehicle.has_CO2 Then
                        find_key(1) = vehicle.techs(0)
                        find_key(3) = MODES.NONE
                        find_key(4) = SLOPES.NONE
                        find_key(5) = LOADS.NONE
                        data_row_param = BASE.tC_PARAMS_HOT.Rows.Find(find_key)
                        If Not data_row_param Is Nothing Then
                            If Not data_row_param("BASE_EQUATION_VEH_ID") Is DBNull.Value Then value *= calc_CO2_reduction()
                        End If
                    End If

                    tempSum += value

                    'voc fc_hot_ru
                    If polCold = POLLUTANTS_COLD.VOC Then
                        ' fHot_Ru is this month's value per vehicle, per unit of yearly mileage,
                        ' divided by beta; it is 0 when population or mileage is 0, which avoids
                        ' dividing by zero.
                        If vehicle.population = 0 Or vehicle.mileageTotal = 0 Then
                            fHot_Ru = 0
                        ElseIf polCold = POLLUTANTS_COLD.VOC Then
                            fHot_Ru = value / vehicle.population / vehicle.mileageTotal / beta
                        End If
                        Select Case modeId
                            Case MODES.PEAK, MODES.OFF_PEAK
                                ' For the species split the slope leaves out the reduction: peak
                                ' and off-peak get beta times their share of peak plus off-peak,
                                ' and rural gets nothing; a pkoffpk of 0 gives 0.
                                If pkoffpk <> 0 Then slope_coeff = beta * (share / pkoffpk) Else slope_coeff = 0
                            Case MODES.RURAL
                                slope_coeff = 0
                        End Select
                        ' CNG vehicles derive CH4 from fHot_Ru with a fixed factor, while other
                        ' fuels use the per-vehicle CH4 cold factor.
                        If vehicle.fuel.id = FUELS.CNG Then
                            If slope_coeff <> 0 Then tempSumCH4 += (vehicle.population * (vehicle.mileageTotal / 12) * slope_coeff * (fHot_Ru * 0.62069 * 12 / (share / pkoffpk)))
                        Else
                            tempSumCH4 += (vehicle.population * (vehicle.mileageTotal / 12) * slope_coeff * cCH4)
                        End If

                        tempSumN2O += (vehicle.population * (vehicle.mileageTotal / 12) * slope_coeff * cN2O)
                        tempSumNH3 += (vehicle.population * (vehicle.mileageTotal / 12) * slope_coeff * cNH3)
                    End If

                Next

                If tempSum = Double.MinValue Then
                    Exit For
                End If

                ' The full yearly sum goes to the cold pollutant itself; the species below are
                ' taken from it or from their own sums.
                add_emission(modeId, polCold, tempSum)


                If polCold = POLLUTANTS_COLD.NOx Then
                    ' A ratio of -1 means the split is unknown; DBNull makes add_emission store 0
                    ' for both NO2 and NO.
                    If vehicle.ratio_no2_nox = -1 Then
                        add_emission(modeId, POLLUTANTS.NO2, DBNull.Value)
                        add_emission(modeId, POLLUTANTS.NO, DBNull.Value)
                    Else
                        value = vehicle.ratio_no2_nox
                        add_emission(modeId, POLLUTANTS.NO2, tempSum * value)
                        value = 1 - vehicle.ratio_no2_nox
                        add_emission(modeId, POLLUTANTS.NO, tempSum * value)
                    End If
                End If

                If polCold = POLLUTANTS_COLD.PM Then
                    If vehicle.ratio_ec_pm = -1 Then
                        add_emission(modeId, POLLUTANTS.BC, DBNull.Value)
                    Else
                        value = vehicle.ratio_ec_pm
                        add_emission(modeId, POLLUTANTS.BC, tempSum * value)
                    End If

                    ' OM is the PM amount times the EC ratio times the OM ratio, and a -1 in
                    ' either ratio stores 0.
                    If vehicle.ratio_ec_pm = -1 Or vehicle.ratio_om_pm = -1 Then
                        add_emission(modeId, POLLUTANTS.OM, DBNull.Value)
                    Else
                        value = vehicle.ratio_ec_pm * vehicle.ratio_om_pm
                        add_emission(modeId, POLLUTANTS.OM, tempSum * value)
                    End If
                End If
                If polCold = POLLUTANTS_COLD.VOC Then
                    add_emission(modeId, POLLUTANTS.CH4, tempSumCH4)
                    add_emission(modeId, POLLUTANTS.N2O, tempSumN2O)
                    add_emission(modeId, POLLUTANTS.NH3, tempSumNH3)
                    ' NMVOC is VOC minus CH4, both summed over the same mode and months.
                    add_emission(modeId, POLLUTANTS.NMVOC, tempSum - tempSumCH4)
                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Per-vehicle CH4 cold factor scaled by 0.001, or 0 when the base table has no row for the
    ''' vehicle.
    ''' </summary>
    Private Function calc_factor_CH4() As Double
        Dim r As DataRow

        Dim cCH4 As Double = 0

        r = BASE.tC_PARAMS_CH4_COLD.Rows.Find({vehicle.id})
        If Not r Is Nothing Then
            cCH4 = CDbl(PROJECT.row_funcs.get_proj_value(r, PROJECT.tE_PARAMS_CH4_COLD, "CH4_COLD", DataRowVersion.Original) * 0.001)
        End If

        Return cCH4
    End Function

    ''' <summary>
    ''' Returns the multiplier for fuel consumption. It is 1 when no usable correction data exists;
    ''' otherwise it is the registration-weighted corrected CO2, divided by a fuel-and-segment
    ''' constant and by the fossil carbon content.
    ''' </summary>
    Private Function calc_CO2_reduction() As Double
        Dim d, d2 As DataRow
        Dim share_reg, capacity, mass, co2_ta, time_effect As Double
        Dim total As Double = 0

        Dim year_start As Short = vehicle.CO2_start
        Dim year_end As Short = vehicle.CO2_end
        ' Years with no project row or no Original version, such as rows added and never accepted,
        ' add nothing; a start year after the end year runs no years and gives 1.
        For y As Short = year_start To year_end
            d = PROJECT.tE_INPUT_CO2_CORRECTION.Rows.Find({vehicle.id, y})
            If Not d Is Nothing AndAlso d.HasVersion(DataRowVersion.Original) Then
                share_reg = CDbl(d("SHARE_REG", DataRowVersion.Original))
                capacity = CDbl(d("CAPACITY", DataRowVersion.Original))
                mass = CDbl(d("MASS", DataRowVersion.Original))
                co2_ta = CDbl(d("CO2_TA", DataRowVersion.Original))
                d2 = BASE.tC_INPUT_CO2_CORRECTION.Rows.Find({vehicle.id, y})
                ' A missing base row or a DBNull time effect counts as 0.
                If Not d2 Is Nothing AndAlso d2("TIME_EFFECT") IsNot DBNull.Value Then
                    time_effect = CDbl(d2("TIME_EFFECT"))
                Else
                    time_effect = 0
                End If
                total += share_reg * vehicle.fuel.fuel_fossil.co2_corrected(capacity, mass, co2_ta, time_effect)
            End If
        Next
        If total = 0 Then Return 1 'Factor

        Dim cf As Double = 0
        ' Only petrol and diesel in the four listed segments have a divisor; anything else throws,
        ' but only once total has turned out non-zero.
        Select Case vehicle.fuel.id
            Case FUELS.PETROL
                Select Case vehicle.segment_id
                    Case SEGEMENTS.MINI
                        cf = 47.01719
                    Case SEGEMENTS.SMALL
                        cf = 59.48146
                    Case SEGEMENTS.MEDIUM
                        cf = 66.2229
                    Case SEGEMENTS.LARGE_SUV_EXECUTIVE
                        cf = 72.84315
                    Case Else
                        Throw New Exception("CO2 Correction petrol fuel error.")
                End Select
            Case FUELS.DIESEL
                Select Case vehicle.segment_id
                    Case SEGEMENTS.MINI
                        cf = 38.76694
                    Case SEGEMENTS.SMALL
                        cf = 38.76694
                    Case SEGEMENTS.MEDIUM
                        cf = 54.42844
                    Case SEGEMENTS.LARGE_SUV_EXECUTIVE
                        cf = 67.7567
                    Case Else
                        Throw New Exception("CO2 Correction diesel fuel error.")
                End Select
            Case Else
                Throw New Exception("CO2 Correction fuel error.")
        End Select
        total /= cf
        Return total / vehicle.fuel.fuel_fossil.carbon_content
    End Function

End Class
