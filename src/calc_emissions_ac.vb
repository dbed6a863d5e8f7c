''' <summary>
''' For vehicles with air conditioning, computes an EC value for each mode except NONE and records
''' it under EMISSIONS.AC through the inherited add_emission.
''' </summary>
Class calc_emissions_ac : Inherits calc_emissions_base
    Sub New(vehicle As vehicle)
        MyBase.New(vehicle, EMISSIONS.AC)
    End Sub

    Friend Overrides Sub calc()
        If Not vehicle.has_ac Then Exit Sub

        Dim row_EF, row_proj As DataRow
        Dim POLLUTANT_ID As POLLUTANTS = POLLUTANTS.EC

        For Each mode As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
            Dim cf_ac As Double = 0

            ' Sums the mode's AC factor over all months, and the later division by 12 averages it:
            ' a factor of 0.1 in each of twelve months yields 0.1.
            For Each month As MONTHS In [Enum].GetValues(GetType(MONTHS))
                Dim _month = New month(month)

                row_EF = PROJECT.tF_CF_AC.Rows.Find({vehicle.id, POLLUTANT_ID, month})
                cf_ac += PROJECT.row_funcs.get_proj_value(row_EF, PROJECT.tG_CF_AC, PROJECT.row_funcs.mode_str_by_id(mode) & "_AC_FACTOR", DataRowVersion.Original)
            Next


            'line 2-45 COPERT 3.19.3

            Dim Pm As Double = cf_ac * vehicle.population * vehicle.ac_vehicles * vehicle.mileageByMode(mode) * vehicle.ac_vehicle_usage / 12
            add_emission(mode, POLLUTANT_ID, Pm)
        Next


    End Sub
End Class
