''' <summary>
''' Computes non-exhaust particulate and dust-element emissions per mode. calc calls
''' non_exhaust_emissions for PM2.5, PM10 and TSP with size-class shares. It then calls it for each
''' POLLUTANTS_NON_EXHAUST element with fixed tyre and brake contents. non_exhaust_emissions records
''' the tyre part, the brake part and, for particulate pollutants, a road-surface part in turn.
''' Before each add_emission call it sets the inherited emissionId to TYRE, BRAKE_WEAR or
''' ROAD_ABRASION.
''' </summary>
Class calc_emissions_nonex_PM : Inherits calc_emissions_base

    Sub New(vehicle As vehicle)
        MyBase.New(vehicle, EMISSIONS.TYRE)
    End Sub

    Friend Overrides Sub calc()
        For Each emi_mode As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
            'Calculates non-exhaust emissions in kg/year
            non_exhaust_emissions(POLLUTANTS.PM25, emi_mode, 0.42, 0.39, 0.27)
            non_exhaust_emissions(POLLUTANTS.PM10, emi_mode, 0.6, 0.98, 0.5)
            non_exhaust_emissions(POLLUTANTS.TSP, emi_mode, 1, 1, 1)

            'line 142-191
            'Nonexhaust emissions
            Dim f_tyres As Double
            Dim f_brake As Double
            For Each p As POLLUTANTS_NON_EXHAUST In [Enum].GetValues(GetType(POLLUTANTS_NON_EXHAUST))
                Select Case p
                    Case POLLUTANTS_NON_EXHAUST.Pb
                        f_tyres = 176
                        f_brake = 6072
                    Case POLLUTANTS_NON_EXHAUST.Cadmium
                        f_tyres = 4.7
                        f_brake = 22.4
                    Case POLLUTANTS_NON_EXHAUST.Copper
                        f_tyres = 174
                        f_brake = 51112
                    Case POLLUTANTS_NON_EXHAUST.Chromium
                        f_tyres = 23.8
                        f_brake = 2311
                    Case POLLUTANTS_NON_EXHAUST.Nickel
                        f_tyres = 29.9
                        f_brake = 327
                    Case POLLUTANTS_NON_EXHAUST.Selenium
                        f_tyres = 20
                        f_brake = 20
                    Case POLLUTANTS_NON_EXHAUST.Zinc
                        f_tyres = 7434
                        f_brake = 8676
                    Case POLLUTANTS_NON_EXHAUST.Arsenic
                        f_tyres = 3.8
                        f_brake = 67.5
                    Case POLLUTANTS_NON_EXHAUST.BC
                        f_tyres = 153000
                        f_brake = 26100
                End Select
                'Original units [mg/kg] COPERT does not accout for mass of dust elements less than 1 kg/y
                f_tyres = f_tyres * 10 ^ -6
                f_brake = f_brake * 10 ^ -6
                non_exhaust_emissions(p, emi_mode, 0.42, 0.39, 0.0106, f_tyres, f_brake)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns the sum of the three parts, which calc ignores; the emissions are recorded through
    ''' add_emission as it runs.
    ''' </summary>
    Private Function non_exhaust_emissions(POLLUTANT_ID As POLLUTANTS, MODE_ID As MODES, f_tyre As Double, f_break As Double, f_roadabr As Double, Optional mean_tyre As Double = 1, Optional mean_break As Double = 1) As Double
        Dim PM10_TYRE As Double
        Dim AF As Double = 0.0107
        'line 111-127
        Select Case vehicle.category_id
            Case VEH_CATS.PC
                PM10_TYRE = AF
            Case VEH_CATS.LCV
                PM10_TYRE = 0.0169
            Case VEH_CATS.HD, VEH_CATS.BUS
                ' Heavy vehicles scale by axle pairs and load: 4 axles and load 0.5 give 2 × (1.41
                ' + 0.69) × 0.0107 ≈ 0.0449.
                PM10_TYRE = ((vehicle.axles_no / 2) * (1.41 + 1.38 * vehicle.load_by_mode(MODE_ID))) * AF
            Case VEH_CATS.L_CATEGORY
                PM10_TYRE = 0.0046
        End Select

        Dim V_tyre As Double '[-] speed index in terms of speed
        ' The speed correction is piecewise and meets its constants at the bounds: 1.39 below 40,
        ' then linear from about 1.39 at 40 to about 0.90 at 90, e.g. 1.196 at 60.
        If vehicle.speed_by_mode(MODE_ID) < 40 Then
            V_tyre = 1.39
        ElseIf vehicle.speed_by_mode(MODE_ID) >= 40 And vehicle.speed_by_mode(MODE_ID) <= 90 Then
            V_tyre = -0.00974 * vehicle.speed_by_mode(MODE_ID) + 1.78
        ElseIf vehicle.speed_by_mode(MODE_ID) > 90 Then
            V_tyre = 0.902
        End If
        Dim P_tyre As Double = vehicle.population * vehicle.mileageByMode(MODE_ID) * PM10_TYRE * f_tyre * V_tyre * mean_tyre
        ' Keep this assignment ahead of add_emission, because each part sets its own emission type
        ' right before it is recorded.
        emissionId = EMISSIONS.TYRE
        add_emission(MODE_ID, POLLUTANT_ID, P_tyre)

        AF = 0.0075
        'line 130-137
        Select Case vehicle.category_id
            Case VEH_CATS.PC
                PM10_TYRE = AF
            Case VEH_CATS.LCV
                PM10_TYRE = 0.0117
            Case VEH_CATS.HD, VEH_CATS.BUS
                ' For load 0.5 this gives 3.13 × 1.395 × 0.0075 ≈ 0.0327.
                PM10_TYRE = (3.13 * (1 + 0.79 * vehicle.load_by_mode(MODE_ID))) * AF
            Case VEH_CATS.L_CATEGORY
                PM10_TYRE = 0.0037
        End Select

        'line 139-141
        If vehicle.speed_by_mode(MODE_ID) < 40 Then
            ' The brake correction runs linearly from 1.67 at 40 to 0.185 at 95, e.g. 1.13 at 60.
            V_tyre = 1.67
        ElseIf vehicle.speed_by_mode(MODE_ID) >= 40 And vehicle.speed_by_mode(MODE_ID) <= 95 Then
            V_tyre = -0.027 * vehicle.speed_by_mode(MODE_ID) + 2.75
        ElseIf vehicle.speed_by_mode(MODE_ID) > 95 Then
            V_tyre = 0.185
        End If
        Dim P_brake As Double = vehicle.population * vehicle.mileageByMode(MODE_ID) * PM10_TYRE * f_break * V_tyre * mean_break
        emissionId = EMISSIONS.BRAKE_WEAR
        add_emission(MODE_ID, POLLUTANT_ID, P_brake)

        'line 192-211        
        Dim P_roadsurface As Double = 0
        ' Road abrasion applies only to these four pollutants; for any other pollutant
        ' P_roadsurface stays 0.
        If POLLUTANT_ID = POLLUTANTS.PM10 Or POLLUTANT_ID = POLLUTANTS.PM25 Or POLLUTANT_ID = POLLUTANTS.TSP Or POLLUTANT_ID = POLLUTANTS.BC Then
            AF = 0
            Select Case vehicle.category_id
                Case VEH_CATS.PC
                    PM10_TYRE = 0.015
                Case VEH_CATS.LCV
                    PM10_TYRE = 0.015
                Case VEH_CATS.HD, VEH_CATS.BUS
                    PM10_TYRE = 0.076
                Case VEH_CATS.L_CATEGORY
                    PM10_TYRE = 0.006
            End Select

            P_roadsurface = vehicle.population * vehicle.mileageByMode(MODE_ID) * PM10_TYRE * f_roadabr
            emissionId = EMISSIONS.ROAD_ABRASION
            add_emission(MODE_ID, POLLUTANT_ID, P_roadsurface)
        End If

        Return P_tyre + P_brake + P_roadsurface
    End Function

End Class
