''' <summary>
''' Climate inputs, RVP and beta factor for one month. Each is read from the base row and its
''' projection row.
''' </summary>
Friend Class month
    ''' <summary>
    ''' Key passed to Rows.Find on all three base tables, so each of those tables needs a primary
    ''' key matching it.
    ''' </summary>
    Private month_id As MONTHS
    ''' <summary>
    ''' Each base row is paired with a projection row, and each property reads its column through
    ''' both rows via get_proj_value.
    ''' </summary>
    Private data_row_input_BASE_env, data_row_input_PROJ_env As DataRow
    Private data_row_input_BASE_rvp, data_row_input_PROJ_rvp As DataRow
    Private data_row_factor_BASE, data_row_factor_PROJ As DataRow

    Sub New(fuelid As MONTHS)
        month_id = fuelid

        ' Each base row is found before its projection row because get_proj_row takes it as input;
        ' Find returns Nothing when no row has this key.
        data_row_input_BASE_env = tC_INPUT_MONTHS_env.Rows.Find(month_id)
        data_row_input_PROJ_env = row_funcs.get_proj_row(data_row_input_BASE_env, tE_INPUT_MONTHS_env)
        data_row_input_BASE_rvp = tC_INPUT_MONTHS_rvp.Rows.Find(month_id)
        data_row_input_PROJ_rvp = row_funcs.get_proj_row(data_row_input_BASE_rvp, tE_INPUT_MONTHS_rvp)
        data_row_factor_BASE = tF_CF_BETA.Rows.Find(month_id)
        data_row_factor_PROJ = row_funcs.get_proj_row(data_row_factor_BASE, tG_CF_BETA)

    End Sub


    ''' <summary>
    ''' Nothing is cached: every read of these properties goes back to the stored rows.
    ''' </summary>
    Friend ReadOnly Property temp_min As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_BASE_env, data_row_input_PROJ_env, "MIN_TEMP")
        End Get
    End Property


    Friend ReadOnly Property temp_max As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_BASE_env, data_row_input_PROJ_env, "MAX_TEMP")
        End Get
    End Property

    Friend ReadOnly Property humidity As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_BASE_env, data_row_input_PROJ_env, "HUMIDITY")
        End Get
    End Property

    Friend ReadOnly Property rvp As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_BASE_rvp, data_row_input_PROJ_rvp, "RVP")
        End Get
    End Property

    ''' <summary>
    ''' The midpoint of min and max, e.g. 4 and 14 give 9.
    ''' </summary>
    Friend ReadOnly Property temp_avg As Double
        Get
            ' Reads temp_min and temp_max afresh, so each call makes two lookups.
            Return (temp_min + temp_max) / 2
        End Get
    End Property


    ''' <summary>
    ''' Unlike the climate and RVP values, beta comes from the factor tables tF_CF_BETA and
    ''' tG_CF_BETA.
    ''' </summary>
    Friend ReadOnly Property beta As Double
        Get
            Return row_funcs.get_proj_value(data_row_factor_BASE, data_row_factor_PROJ, "BETA_FACTOR")
        End Get
    End Property


End Class
