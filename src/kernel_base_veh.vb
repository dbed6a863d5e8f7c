''' <summary>
''' Abstract base for per-vehicle calculations. It holds the vehicle passed in and starts
''' is_fuel_balance as False. It also gives subclasses an N2O/NH3 factor lookup from
''' tC_PARAMS_N2ONH3 and its tE projection.
''' </summary>
MustInherit Class kernel_base_veh
    Inherits kernel_base

    Protected vehicle As vehicle
    Public is_fuel_balance As Boolean
    Sub New(ByRef vehicle As vehicle)
        Me.vehicle = vehicle
        is_fuel_balance = False

    End Sub

    Protected Function calc_factor_N2O_NH3(N2ONH3_ID As N2ONH3_MODES, POLLUTANT_ID As POLLUTANTS, modes As MODES) As Double
        Dim km As Double
        Dim row_base, row_proj As DataRow
        Dim criteria As String = "N2ONH3_ID = " & N2ONH3_ID & " AND POLLUTANT_ID = " & POLLUTANT_ID & " AND VEH_ID = " & vehicle.id & " AND MODE_ID = " & modes
        ' Nothing assigned to a Double is 0, so the early returns and a sulphur value that fits no
        ' band all yield 0.
        calc_factor_N2O_NH3 = Nothing

        If tC_PARAMS_N2ONH3.Compute("COUNT(VEH_ID)", criteria) = 0 Then Return calc_factor_N2O_NH3
        If vehicle.share_by_mode(modes) = 0 Then Return calc_factor_N2O_NH3

        km = IIf(vehicle.cummulative_mileage > 250000, 250000, vehicle.cummulative_mileage)
        calc_factor_N2O_NH3 = 0
        For Each row_base In tC_PARAMS_N2ONH3.Select(criteria)
            row_proj = row_funcs.get_proj_row(row_base, tE_PARAMS_N2ONH3)
            ' The first row whose band contains the fuel's SO2 ppm wins, with SULPHUR_MIN
            ' inclusive and SULPHUR_MAX exclusive; e.g. 10 ppm fits 10 to 50 but not 0 to 10.
            ' Mileage is capped at 250000.
            If vehicle.fuel.heavy_metal_content_PPM(POLLUTANTS.SO2) >= row_funcs.get_proj_value(row_base, row_proj, "SULPHUR_MIN", DataRowVersion.Original) AndAlso
             vehicle.fuel.heavy_metal_content_PPM(POLLUTANTS.SO2) < row_funcs.get_proj_value(row_base, row_proj, "SULPHUR_MAX", DataRowVersion.Original) Then
                calc_factor_N2O_NH3 = (row_funcs.get_proj_value(row_base, row_proj, "ALPHA", DataRowVersion.Original) * km + row_funcs.get_proj_value(row_base, row_proj, "BETA", DataRowVersion.Original)) * row_funcs.get_proj_value(row_base, row_proj, "BASE_EF", DataRowVersion.Original)
                Exit For
            End If
        Next

    End Function
End Class
