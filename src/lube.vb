''' <summary>
''' Reads lubricant specification values for one LUBE_SPECS id. The constructor looks up the rows
''' once. Every property and function then hands the base row and the project row to
''' PROJECT.row_funcs.get_proj_value with a column name, so all values come through that one call.
''' </summary>
Public Class lube
    ''' <summary>
    ''' Found by spec id in BASE.tA_LUBE_SPEC; Rows.Find leaves the field Nothing when no row has
    ''' that key.
    ''' </summary>
    Dim data_row_lube_spec_primary As DataRow
    ''' <summary>
    ''' The base parameter row for the spec; it also serves as the input for obtaining the project
    ''' row.
    ''' </summary>
    Dim data_row_lube_spec_BASE As DataRow
    Dim data_row_lube_spec_PROJ As DataRow

    Sub New(ByVal lube_spec_id As LUBE_SPECS)
        data_row_lube_spec_primary = BASE.tA_LUBE_SPEC.Rows.Find(lube_spec_id)
        data_row_lube_spec_BASE = BASE.tC_PARAMS_LUBE_SPECS.Rows.Find(lube_spec_id)
        ' The project row is derived from the base row, not from the id, so the base lookup must
        ' come first.
        data_row_lube_spec_PROJ = PROJECT.row_funcs.get_proj_row(data_row_lube_spec_BASE, PROJECT.tE_PARAMS_LUBE_SPECS)
    End Sub

    Friend ReadOnly Property ratio_hc As Double
        Get
            ' Every read in this class passes DataRowVersion.Original, so the ratios and contents
            ' all use the same row version.
            Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "HC_RATIO", DataRowVersion.Original)
        End Get
    End Property

    Friend ReadOnly Property ratio_oc As Double
        Get
            ' The OC ratio is read exactly like the HC ratio, only from OC_RATIO.
            Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "OC_RATIO", DataRowVersion.Original)
        End Get
    End Property

    ''' <summary>
    ''' Maps a pollutant to its content column; for example, POLLUTANTS.Cadmium reads
    ''' CADMIUM_CONTENT, and SO2 reads SULPHUR_CONTENT.
    ''' </summary>
    Friend Function heavy_metal_content_PPM(ByVal pollutant_id As POLLUTANTS) As Double
        Select Case pollutant_id
            Case POLLUTANTS.Pb
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "LEAD_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.Cadmium
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "CADMIUM_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.Copper
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "COPPER_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.Chromium
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "CHROMIUM_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.Nickel
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "NICKEL_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.Selenium
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "SELENIUM_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.Zinc
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "ZINC_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.Mercury
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "MERCURY_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.Arsenic
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "ARSENIC_CONTENT", DataRowVersion.Original)
            Case POLLUTANTS.SO2
                Return PROJECT.row_funcs.get_proj_value(data_row_lube_spec_BASE, data_row_lube_spec_PROJ, "SULPHUR_CONTENT", DataRowVersion.Original)
            ' Only the ten listed pollutants are accepted; any other value throws instead of
            ' returning zero.
            Case Else
                Throw New Exception("No heavy metal found")
        End Select
    End Function

End Class
