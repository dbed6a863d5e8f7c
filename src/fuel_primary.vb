''' <summary>
''' Wraps one primary fuel: its tA_FUEL_PRIMARY row, its spec and consumption parameter rows, and
''' the projection rows for both, found through row_funcs.get_proj_row. Each property reads one
''' named column with row_funcs.get_proj_value from a base and projection row pair. perc holds the
''' share that fuel_fossil_bio assigns after construction and then uses to weight these values.
''' </summary>
Friend Class fuel_primary
    Private data_row_fuel_primary As DataRow
    Private data_row_fuel_spec_BASE As DataRow
    Private data_row_fuel_consum_BASE As DataRow
    Private data_row_fuel_spec_PROJ As DataRow
    Private data_row_fuel_consum_PROJ As DataRow
    ''' <summary>
    ''' Starts at 0 and stays there until the owning fuel_fossil_bio sets it; until then every
    ''' weighted sum treats this primary as absent.
    ''' </summary>
    Private perc_local As Double

    Sub New(fuel_primary_id As Int16)

        ' All three base lookups use the same primary ID as key, so the spec and consumption
        ' tables are keyed by primary fuel.
        data_row_fuel_primary = tA_FUEL_PRIMARY.Rows.Find(fuel_primary_id)
        data_row_fuel_spec_BASE = tC_PARAMS_FUEL_SPECS_specs.Rows.Find(fuel_primary_id)
        ' The projection rows are found from the base rows, so the base lookups must run first.
        data_row_fuel_spec_PROJ = row_funcs.get_proj_row(data_row_fuel_spec_BASE, tE_PARAMS_FUEL_SPECS_specs)
        data_row_fuel_consum_BASE = tC_PARAMS_FUEL_SPECS_consum.Rows.Find(fuel_primary_id)
        data_row_fuel_consum_PROJ = row_funcs.get_proj_row(data_row_fuel_consum_BASE, tE_PARAMS_FUEL_SPECS_consum)
        perc_local = 0

    End Sub

    Friend ReadOnly Property fuel_id As FUELS
        Get
            Return data_row_fuel_primary.Item("FUEL_ID")
        End Get
    End Property

    Friend ReadOnly Property ratio_hc As Double
        Get
            Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "HC_RATIO")
        End Get
    End Property

    Friend ReadOnly Property ratio_oc As Double
        Get
            Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "OC_RATIO")
        End Get
    End Property

    Friend ReadOnly Property heavy_metal_content_PPM(pollutant_id As POLLUTANTS) As Double
        Get

            ' Each supported pollutant maps to one content column, with SO2 mapped to
            ' SULPHUR_CONTENT. Any other pollutant throws, and
            ' fuel_fossil_bio.heavy_metal_content_PPM passes that exception on whenever it has at
            ' least one primary.
            Select Case pollutant_id
                Case POLLUTANTS.SO2 : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "SULPHUR_CONTENT")
                Case POLLUTANTS.Pb : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "LEAD_CONTENT")
                Case POLLUTANTS.Cadmium : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "CADMIUM_CONTENT")
                Case POLLUTANTS.Copper : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "COPPER_CONTENT")
                Case POLLUTANTS.Chromium : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "CHROMIUM_CONTENT")
                Case POLLUTANTS.Nickel : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "NICKEL_CONTENT")
                Case POLLUTANTS.Selenium : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "SELENIUM_CONTENT")
                Case POLLUTANTS.Zinc : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "ZINC_CONTENT")
                Case POLLUTANTS.Mercury : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "MERCURY_CONTENT")
                Case POLLUTANTS.Arsenic : Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "ARSENIC_CONTENT")
                Case Else : Throw New Exception("No heavy metal found")
            End Select


        End Get
    End Property

    Friend ReadOnly Property density As Double
        Get
            Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "DENSITY")
        End Get
    End Property

    Friend ReadOnly Property energy_content As Double
        Get
            Return row_funcs.get_proj_value(data_row_fuel_spec_BASE, data_row_fuel_spec_PROJ, "ENERGY_CONTENT")
        End Get
    End Property

    Friend ReadOnly Property energy_consumption As Double
        Get
            ' Consumption comes from the separate consum tables, not the spec rows;
            ' fuel_fossil_bio uses it both for the perc shares and for density weighting.
            Return row_funcs.get_proj_value(data_row_fuel_consum_BASE, data_row_fuel_consum_PROJ, "FUEL_CONSUMPTION")
        End Get
    End Property

    Friend Property perc As Double
        Get
            Return perc_local
        End Get
        Set(value As Double)
            perc_local = value
        End Set
    End Property



End Class
