' Produces one fuel-effect factor per pollutant for petrol and diesel vehicles. The factor is the
' ratio of an emission correction using the active fuel year's parameters to the same correction
' using a reference year's parameters. calc screens out combinations that get no factor and picks
' the reference row. It then calls calc_petrol or calc_diesel twice per pollutant, and add_factor
' upserts the ratio into tF_CF_FUEL_EFFECTS. Fuel properties come from row_funcs.get_proj_value
' over a tC row and its tE counterpart, and System.Math supplies Exp.
Imports System.Math

Class calc_fuel_effect
    Inherits kernel_base_veh

    Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub

    Friend Overrides Sub calc()
        Dim base_fac, proj_fac As Double
        Dim row_year, row_base, row_proj As DataRow

        ' Other fuels return before any factor is written.
        If Not (vehicle.fuel.id = FUELS.PETROL Or vehicle.fuel.id = FUELS.DIESEL) Then Exit Sub
        ' For fuel year 1996 the year row and the reference row are the same row, so the ratio
        ' would be 1 and nothing is written.
        If active_year.fuel_year = FUEL_YEARS._1996 Then Exit Sub
        ' Euro 3 or later skips fuel year 2000; in 2005 and 2009 only vehicles up to Euro 3
        ' continue.
        If active_year.fuel_year = FUEL_YEARS._2000 AndAlso vehicle.euro_number >= VEH_EURO_NUMBER.EURO_3 Then Exit Sub
        If (active_year.fuel_year = FUEL_YEARS._2005 AndAlso vehicle.euro_number > VEH_EURO_NUMBER.EURO_3) OrElse (active_year.fuel_year = FUEL_YEARS._2009 AndAlso vehicle.euro_number > VEH_EURO_NUMBER.EURO_3) Then Exit Sub
        row_year = tC_PARAMS_FUEL_EFFECT.Rows.Find(active_year.fuel_year)
        row_proj = row_funcs.get_proj_row(row_year, tE_PARAMS_FUEL_EFFECT)

        ' Euro 3 vehicles in 2005 or 2009 are compared against the 2000 row and all others against
        ' 1996; e.g. a Euro 2 car in 2009 uses 1996.
        If (active_year.fuel_year = FUEL_YEARS._2005 AndAlso vehicle.euro_number = VEH_EURO_NUMBER.EURO_3) OrElse (active_year.fuel_year = FUEL_YEARS._2009 AndAlso vehicle.euro_number = VEH_EURO_NUMBER.EURO_3) Then
            row_base = tC_PARAMS_FUEL_EFFECT.Rows.Find(FUEL_YEARS._2000)
        Else
            row_base = tC_PARAMS_FUEL_EFFECT.Rows.Find(FUEL_YEARS._1996)
        End If

        ' Each value is passed on as a POLLUTANTS by its number, and a value that matches no Case
        ' makes both helpers return 1, which gives a factor of 1.
        For Each pollutant_id As POLLUTANTS_FUEL_EFFECT In System.Enum.GetValues(GetType(POLLUTANTS_FUEL_EFFECT))
            If vehicle.fuel.id = FUELS.PETROL Then
                base_fac = calc_petrol(pollutant_id, row_base, row_proj)
                proj_fac = calc_petrol(pollutant_id, row_year, row_proj)
            ElseIf vehicle.fuel.id = FUELS.DIESEL Then
                base_fac = calc_diesel(pollutant_id, row_base, row_proj)
                proj_fac = calc_diesel(pollutant_id, row_year, row_proj)
            End If
            add_factor(pollutant_id, proj_fac / base_fac)
        Next

    End Sub

    ''' <summary>
    ''' Values stored as fractions are scaled to percentages. The base row decides oxygen and
    ''' sulphur: a 1996 row uses the fixed values 0.4 and 150, and any other row reads them from the
    ''' vehicle's fossil fuel. With a 2000 reference, both calls therefore share oxygen and sulphur.
    ''' PM and any other id return 1.
    ''' </summary>
    Friend Function calc_petrol(POLLUTANT_ID As POLLUTANTS, ByRef data_row_base As DataRow, ByRef data_row_proj As DataRow) As Double

        Dim GAS_E100 As Double = row_funcs.get_proj_value(data_row_base, data_row_proj, "GAS_E100", DataRowVersion.Original) * 100
        Dim GAS_150 As Double = row_funcs.get_proj_value(data_row_base, data_row_proj, "GAS_150", DataRowVersion.Original) * 100
        Dim GAS_AROMATICS As Double = row_funcs.get_proj_value(data_row_base, data_row_proj, "GAS_AROMATICS", DataRowVersion.Original) * 100
        Dim GAS_OLEFINS As Double = row_funcs.get_proj_value(data_row_base, data_row_proj, "GAS_OLEFINS", DataRowVersion.Original) * 100

        Dim OXYGEN_CONTENT As Double
        Dim SULPHUR As Double

        Dim RVP As Double = 1
        If data_row_base("YEAR_ID") = FUEL_YEARS._1996 Then
            OXYGEN_CONTENT = 0.4
        Else
            ' Oxygen percentage from the fuel's ratios; e.g. ratio_oc 0.5 and ratio_hc 2 give 16 /
            ' (24 + 4 + 16) * 100 = 36.4.
            OXYGEN_CONTENT = (16 / (12 / vehicle.fuel.fuel_fossil.ratio_oc + vehicle.fuel.fuel_fossil.ratio_hc / vehicle.fuel.fuel_fossil.ratio_oc + 16) * 100)

        End If
        If data_row_base("YEAR_ID") = FUEL_YEARS._1996 Then
            SULPHUR = 150
        Else
            SULPHUR = vehicle.fuel.fuel_fossil.heavy_metal_content_PPM(POLLUTANTS.SO2)
        End If

        Select Case POLLUTANT_ID
            Case POLLUTANTS.CO
                ' The trailing multipliers equal 1 when OXYGEN_CONTENT is 1.75 and GAS_150 is
                ' 90.2, so only the first bracket matters then.
                RVP = (2.459 - 0.05513 * GAS_E100 + 0.0005343 * GAS_E100 * GAS_E100 + 0.009226 * GAS_AROMATICS - 0.0003101 * (97 - SULPHUR)) * (1 - 0.037 * (OXYGEN_CONTENT - 1.75)) * (1 - 0.008 * (GAS_150 - 90.2))
            Case POLLUTANTS.NOx
                RVP = (0.1884 + 0.001438 * GAS_AROMATICS + 0.00001959 * GAS_AROMATICS * GAS_E100 - 0.00005302 * (97 - SULPHUR)) * (1 + 0.004 * (GAS_OLEFINS - 4.97)) * (1 + 0.001 * (OXYGEN_CONTENT - 1.75)) * (1 + 0.008 * (GAS_150 - 90.2))
            Case POLLUTANTS.VOC
                RVP = (0.1347 + 0.0005489 * GAS_AROMATICS + 25.7 * GAS_AROMATICS * Exp(-0.2642 * GAS_E100) - 0.0000406 * (97 - SULPHUR)) * (1 - 0.004 * (GAS_OLEFINS - 4.97)) * (1 - 0.022 * (OXYGEN_CONTENT - 1.75)) * (1 - 0.01 * (GAS_150 - 90.2))
            Case POLLUTANTS.PM
                RVP = 1

        End Select

        Return RVP

    End Function

    ''' <summary>
    ''' PC and LCV share one coefficient set and HD and BUS another, while any other category
    ''' returns 1. Only DSL_PCA is scaled to a percentage. Sulphur is fixed at 400 ppm for a 1996
    ''' base row and is otherwise read from the vehicle's fossil fuel.
    ''' </summary>
    Friend Function calc_diesel(POLLUTANT_ID As POLLUTANTS, ByRef data_row_base As DataRow, ByRef data_row_proj As DataRow) As Double
        Dim density As Double = vehicle.fuel.fuel_fossil.density

        Dim DSL_PCA As Double = row_funcs.get_proj_value(data_row_base, data_row_proj, "DSL_PCA", DataRowVersion.Original) * 100
        Dim DSL_CN As Double = row_funcs.get_proj_value(data_row_base, data_row_proj, "DSL_CN", DataRowVersion.Original)
        Dim DSL_T95 As Double = row_funcs.get_proj_value(data_row_base, data_row_proj, "DSL_T95", DataRowVersion.Original)

        Dim SULPHUR_PPM As Double

        Dim rvp As Double = 1
        If data_row_base("YEAR_ID") = FUEL_YEARS._1996 Then
            SULPHUR_PPM = 400
        Else
            SULPHUR_PPM = vehicle.fuel.fuel_fossil.heavy_metal_content_PPM(POLLUTANTS.SO2)
        End If

        Select Case vehicle.category_id


            Case VEH_CATS.PC, VEH_CATS.LCV

                Select Case POLLUTANT_ID
                    Case POLLUTANTS.CO
                        rvp = -1.3250726 + 0.003037 * density - 0.0025643 * DSL_PCA - 0.015856 * DSL_CN + 0.0001706 * DSL_T95
                    Case POLLUTANTS.NOx
                        rvp = 1.0039726 - 0.0003113 * density + 0.0027263 * DSL_PCA - 0.0000883 * DSL_CN - 0.0005805 * DSL_T95
                    Case POLLUTANTS.VOC
                        rvp = -0.293192 + 0.0006759 * density - 0.0007306 * DSL_PCA - 0.0032733 * DSL_CN - 0.000038 * DSL_T95
                    Case POLLUTANTS.PM
                        ' The sulphur multiplier is 1 at 450 ppm and falls as sulphur drops; e.g.
                        ' 50 ppm gives 1 - 0.015 * 400 / 100 = 0.94.
                        rvp = (-0.3879873 + 0.0004677 * density + 0.0004488 * DSL_PCA + 0.0004098 * DSL_CN + 0.0000788 * DSL_T95) * (1 - (0.015) * (450 - SULPHUR_PPM) / 100)

                End Select

            Case VEH_CATS.HD, VEH_CATS.BUS
                Select Case POLLUTANT_ID
                    Case POLLUTANTS.CO
                        rvp = 2.24407 - 0.0011 * density + 0.00007 * DSL_PCA - 0.00768 * DSL_CN - 0.00087 * DSL_T95
                    Case POLLUTANTS.NOx
                        rvp = -1.75444 + 0.00906 * density - 0.0163 * DSL_PCA + 0.00493 * DSL_CN + 0.00266 * DSL_T95
                    Case POLLUTANTS.VOC
                        rvp = 1.61466 - 0.00123 * density + 0.00133 * DSL_PCA - 0.00181 * DSL_CN - 0.00068 * DSL_T95
                    Case POLLUTANTS.PM
                        ' Here DSL_T95 has no term and DSL_CN's coefficient is 0; at 50 ppm the
                        ' sulphur multiplier is 1 - 0.0086 * 4 = 0.9656.
                        rvp = (0.06959 + 0.00006 * density + 0.00065 * DSL_PCA - 0 * DSL_CN) * (1 - (0.0086 * (450 - SULPHUR_PPM) / 100))

                End Select

        End Select
        Return rvp

    End Function

    ''' <summary>
    ''' Find with the array {vehicle id, pollutant} needs the table's primary key to be those two
    ''' columns in that order. A new row also gets YEAR, and AcceptChanges leaves the row unchanged
    ''' rather than Added.
    ''' </summary>
    Private Sub add_factor(POLLUTANT_ID As POLLUTANTS, factor As Object)

        Dim row As DataRow

        row = tF_CF_FUEL_EFFECTS.Rows.Find({vehicle.id, POLLUTANT_ID})

        If row Is Nothing Then
            row = tF_CF_FUEL_EFFECTS.NewRow
            row("YEAR") = active_year.year_ID
            row("VEH_ID") = vehicle.id
            row("POLLUTANT_ID") = POLLUTANT_ID
        End If

        row("FUEL_EFFECTS_FACTOR") = factor

        If row.RowState = DataRowState.Detached Then tF_CF_FUEL_EFFECTS.Rows.Add(row)

        row.AcceptChanges()

    End Sub

End Class
