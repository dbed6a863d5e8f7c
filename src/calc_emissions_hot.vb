''' <summary>
''' Computes hot-running emissions for one vehicle and records them per driving mode through
''' add_emission. It first builds arr_share_Beta by summing, over every month, a per-mode share that
''' moves driving between the peak/off-peak pair and rural according to each month's beta. That
''' table is used only for passenger cars and light commercial vehicles on CH4, NH3 and N2O. It then
''' walks the hot pollutants with FC first, looks up each vehicle/pollutant factor row with its
''' projection row, and turns factor × population × mileage into an emission. NOx, PM and CH4
''' results also derive NO/NO2, BC/OM and NMVOC.
''' </summary>
Friend Class calc_emissions_hot
    Inherits calc_emissions_base

    Sub New(vehicle As vehicle)

        MyBase.New(vehicle, EMISSIONS.HOT)

    End Sub

    Friend Overrides Sub calc()

        Dim rowFactors As DataRow
        Dim rowCH4 As DataRow

        Dim POLLUTANT_HOT As POLLUTANTS_HOT
        Dim MODE_ID As MODES
        Dim MONTH_ID As MONTHS
        Dim mMonth As month

        Dim static_share, Beta_share, month_beta, kmr, HOT_FACTOR As Double
        Dim dTime_start As DateTime = Now
        Dim arr_share_Beta(4) As Double

        For Each MODE_ID In CType([Enum].GetValues(GetType(MODES)), MODES()).Where(Function(z) Not z.Equals(MODES.NONE))

            static_share = vehicle.share_by_mode(MODE_ID)

            ' Beta_share is the combined peak and off-peak share, and each month's beta is
            ' compared against it.
            Beta_share = (vehicle.share_by_mode(MODES.PEAK) + vehicle.share_by_mode(MODES.OFF_PEAK))

            For Each MONTH_ID In CType([Enum].GetValues(GetType(MONTHS)), MONTHS())

                mMonth = New month(MONTH_ID)
                month_beta = mMonth.beta

                Select Case MODE_ID
                    Case MODES.PEAK, MODES.OFF_PEAK

                        ' When the month's beta is below the urban share, the shortfall is split
                        ' between peak and off-peak by their shares: peak 0.3, off-peak 0.2 and
                        ' beta 0.4 give peak 0.1 × 0.6 = 0.06 and off-peak 0.04 for that month.
                        If month_beta >= Beta_share Then
                            arr_share_Beta(MODE_ID) += 0
                        Else
                            arr_share_Beta(MODE_ID) += (Beta_share - month_beta) * (vehicle.share_by_mode(MODE_ID) / Beta_share)
                        End If

                    Case MODES.RURAL

                        ' Rural absorbs any beta above the urban share: with the same shares and
                        ' beta 0.6, rural gets its static share minus 0.1, while peak and off-peak
                        ' get nothing for that month.
                        If month_beta >= Beta_share Then
                            arr_share_Beta(MODE_ID) += static_share - (month_beta - Beta_share)
                        Else
                            arr_share_Beta(MODE_ID) += static_share
                        End If

                    Case MODES.HIGHWAY
                        arr_share_Beta(MODE_ID) += static_share

                End Select

            Next

        Next

        ' FC sorts first, and when is_fuel_balance is set every other pollutant is skipped, so
        ' only fuel consumption is produced.
        For Each POLLUTANT_HOT In CType([Enum].GetValues(GetType(POLLUTANTS_HOT)), POLLUTANTS_HOT()).OrderBy(Function(v) IIf(v = POLLUTANTS_HOT.FC, 0, 1))

            If is_fuel_balance = True AndAlso POLLUTANT_HOT <> POLLUTANTS_HOT.FC Then
                Continue For
            End If

            rowFactors = tF_EF_HOT_FINAL.Rows.Find({vehicle.id, POLLUTANT_HOT})
            If rowFactors Is Nothing Then Continue For

            Dim rowFacPrj = row_funcs.get_proj_row(rowFactors, tG_EF_HOT_FINAL)

            If POLLUTANT_HOT = POLLUTANTS_HOT.CH4 Then
                ' NMVOC for CH4 is derived from the hot VOC emission already stored in
                ' tH_EMISSIONS, so that row must exist before CH4 is processed.
                rowCH4 = tH_EMISSIONS.Rows.Find({EMISSIONS.HOT, vehicle.id, POLLUTANTS.VOC})
            Else
                rowCH4 = Nothing
            End If

            For Each MODE_ID In CType([Enum].GetValues(GetType(MODES)), MODES()).Where(Function(z) Not z.Equals(MODES.NONE))

                static_share = vehicle.share_by_mode(MODE_ID)

                ' The factor comes from the mode-specific column, combining the base row and the
                ' projection row at their Original version.
                HOT_FACTOR = row_funcs.get_proj_value(rowFactors, rowFacPrj, row_funcs.mode_str_by_id(MODE_ID) & "_HOT_FACTOR", DataRowVersion.Original)

                If (vehicle.category_id = VEH_CATS.PC Or vehicle.category_id = VEH_CATS.LCV) AndAlso
                   (POLLUTANT_HOT = POLLUTANTS_HOT.CH4 Or POLLUTANT_HOT = POLLUTANTS_HOT.NH3 Or POLLUTANT_HOT = POLLUTANTS_HOT.N2O) Then
                    ' Monthly mileage (total / 12) times the month-summed share, so each month
                    ' contributes its own mode share of one twelfth of annual mileage.
                    kmr = arr_share_Beta(MODE_ID) * HOT_FACTOR * vehicle.population * (vehicle.mileageTotal / 12)
                Else
                    kmr = HOT_FACTOR * vehicle.population * vehicle.mileageByMode(MODE_ID)
                End If

                add_emission(MODE_ID, POLLUTANT_HOT, kmr)
                'If there is any NOx -> calculate NO and NO2
                If POLLUTANT_HOT = POLLUTANTS_HOT.NOx Then
                    ' A ratio of -1 marks an unknown split, and NO2 and NO are then stored as
                    ' DBNull rather than zero; otherwise NO2 = kmr × ratio and NO takes the
                    ' remainder.
                    If vehicle.ratio_no2_nox = -1 Then
                        add_emission(MODE_ID, POLLUTANTS.NO2, DBNull.Value)
                        add_emission(MODE_ID, POLLUTANTS.NO, DBNull.Value)
                    Else
                        Dim ratio As Double = vehicle.ratio_no2_nox
                        add_emission(MODE_ID, POLLUTANTS.NO2, kmr * ratio)
                        ratio = 1 - vehicle.ratio_no2_nox
                        add_emission(MODE_ID, POLLUTANTS.NO, kmr * ratio)
                    End If
                End If

                'If there is any PM -> calculate OM and BC
                If POLLUTANT_HOT = POLLUTANTS_HOT.PM Then
                    If vehicle.ratio_ec_pm = -1 Then
                        add_emission(MODE_ID, POLLUTANTS.BC, DBNull.Value)
                    Else
                        Dim ratio As Double = vehicle.ratio_ec_pm
                        add_emission(MODE_ID, POLLUTANTS.BC, kmr * ratio)
                    End If
                    ' OM is the PM emission times the EC ratio times the OM ratio, so it is null
                    ' when either ratio is missing; BC needs only the EC ratio.
                    If (vehicle.ratio_ec_pm = -1) Or (vehicle.ratio_om_pm = -1) Then
                        add_emission(MODE_ID, POLLUTANTS.OM, DBNull.Value)
                    Else
                        Dim ratio As Double = vehicle.ratio_ec_pm * vehicle.ratio_om_pm
                        add_emission(MODE_ID, POLLUTANTS.OM, kmr * ratio)
                    End If
                End If

                If POLLUTANT_HOT = POLLUTANTS_HOT.CH4 Then
                    ' NMVOC is this mode's stored hot VOC multiplied by 1,000,000, minus the CH4
                    ' amount just computed.
                    add_emission(MODE_ID, POLLUTANTS.NMVOC, rowCH4(row_funcs.mode_str_by_id(MODE_ID) & "_EMISSIONS") * 1000000 - kmr)
                End If

            Next

        Next
    End Sub


End Class
