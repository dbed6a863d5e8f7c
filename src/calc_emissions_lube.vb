''' <summary>
''' For vehicles with lubricant use, computes a lubricant amount per mode as factor × population ×
''' mode mileage and adds it under EMISSIONS.LUBE. Every POLLUTANTS_LUBE member is processed when
''' the active year's lube_effect is on; otherwise only LC is. The LC amount also yields one
''' emission for each POLLUTANTS_LC member, derived from the lubricant's ppm content.
''' </summary>
Class calc_emissions_lube : Inherits calc_emissions_base

    Sub New(vehicle As vehicle)
        MyBase.New(vehicle, EMISSIONS.LUBE)
    End Sub

    ''' <summary>
    ''' lubricant consumption "VLUBE" is estimated for each vehicle class based on its annual mileage
    ''' </summary>

    Friend Overrides Sub calc()
        If Not vehicle.has_lube Then Exit Sub
        Dim EF_base, EF_proj As DataRow

        For Each POLLUTANT_ID As POLLUTANTS_LUBE In [Enum].GetValues(GetType(POLLUTANTS_LUBE)).Cast(Of POLLUTANTS_LUBE).Where(Function(x) PROJECT.active_year.lube_effect Or x = POLLUTANTS_LUBE.LC) 'LC POLLUTANT IS ALWAYS ACTIVE
            EF_base = PROJECT.tF_EF_LUBE.Rows.Find({vehicle.id, POLLUTANT_ID})
            EF_proj = PROJECT.row_funcs.get_proj_row(EF_base, PROJECT.tG_EF_LUBE)
            For Each mode In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))

                Dim lube_factor As Double = PROJECT.row_funcs.get_proj_value(EF_base, EF_proj, PROJECT.row_funcs.mode_str_by_id(mode) & "_LUBE_FACTOR", DataRowVersion.Original)
                Dim v_lube As Double = lube_factor * vehicle.population * vehicle.mileageByMode(mode)

                add_emission(mode, POLLUTANT_ID, v_lube)
                If POLLUTANT_ID.Equals(POLLUTANTS_LUBE.LC) Then
                    For Each heavy_element As POLLUTANTS_LC In [Enum].GetValues(GetType(POLLUTANTS_LC))
                        Dim lube_heavy_ppm = vehicle.lube.heavy_metal_content_PPM(heavy_element)
                        lube_heavy_ppm = lube_heavy_ppm * (10 ^ -6)
                        ' ppm becomes a mass fraction through 1e-6, and SO2 is scaled by a further
                        ' 0.002. For example, 1000 ppm and a lubricant amount of 500 give 500 ×
                        ' 0.001 × 0.002 = 0.001.
                        If heavy_element = POLLUTANTS_LC.SO2 Then lube_heavy_ppm = lube_heavy_ppm * 0.002
                        add_emission(mode, heavy_element, v_lube * lube_heavy_ppm)
                    Next
                End If
            Next
        Next
    End Sub

End Class
