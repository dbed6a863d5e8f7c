''' <summary>
''' Reads one blend slot (index 1 or 2) of a vehicle from three rows found at construction: the base
''' input blend row, its project counterpart from get_proj_row, and the project fuel balance row.
''' Column names are built by prefixing the index, e.g. index 2 reads 2_BLEND_PERC and
''' 2_FOSSILBIO_PERC. Values come from get_proj_value over the Original version, and the fuel
''' balance columns ending in _FB take precedence when they are non-null. perc_bio_J is not computed
''' here; fuel assigns it when a vehicle id is set.
''' </summary>
Public Class blend

    Public vehicle_id As Int16
    Public blend_index As Int16
    Private data_row_fuel_balance As DataRow
    Private data_row_input_vehicle_blends As DataRow
    Private data_row_input_vehicle_blends_PROJ As DataRow

    Public Sub New(ByVal vehicle_id As Int16, blend_index As Byte)
        Me.vehicle_id = vehicle_id
        Me.blend_index = blend_index
        Me.data_row_input_vehicle_blends = BASE.tC_INPUT_VEHICLES_BLENDS.Rows.Find(vehicle_id)
        Me.data_row_input_vehicle_blends_PROJ = PROJECT.row_funcs.get_proj_row(data_row_input_vehicle_blends, PROJECT.tE_INPUT_VEHICLES_BLENDS)
        Me.data_row_fuel_balance = PROJECT.tH_FUEL_BALANCE.Rows.Find(vehicle_id)
    End Sub

    Public ReadOnly Property exists As Boolean
        Get
            ' The project row is checked first, and the base row only when the project row has no
            ' Original version; when neither has one, the getter returns False.
            If Not Me.data_row_input_vehicle_blends_PROJ Is Nothing AndAlso Me.data_row_input_vehicle_blends_PROJ.HasVersion(DataRowVersion.Original) Then
                Return Not (Me.data_row_input_vehicle_blends_PROJ(CStr(Me.blend_index) & "_FOSSILBIO_PERC", DataRowVersion.Original) Is DBNull.Value)
            ElseIf Not Me.data_row_input_vehicle_blends Is Nothing AndAlso Me.data_row_input_vehicle_blends.HasVersion(DataRowVersion.Original) Then
                Return Not (Me.data_row_input_vehicle_blends(CStr(Me.blend_index) & "_FOSSILBIO_PERC", DataRowVersion.Original) Is DBNull.Value)
            End If
        End Get
    End Property

    Public ReadOnly Property perc As Double
        Get
            If Not Me.data_row_input_vehicle_blends Is Nothing Then
                ' Fuel balance overrides this share only when the active year uses fuel balancing.
                ' With no base blend row, the blend counts as the whole fuel and 1 is returned.
                perc = PROJECT.row_funcs.get_proj_value(Me.data_row_input_vehicle_blends, Me.data_row_input_vehicle_blends_PROJ, CStr(Me.blend_index) & "_BLEND_PERC", DataRowVersion.Original)

                If PROJECT.active_year.fuel_balance Then
                    'Fuel balance should not be stored on input flow. It is just used to cought values from the fuel balancing one after the other and form the object
                    If Not Me.data_row_fuel_balance Is Nothing AndAlso Not Me.data_row_fuel_balance(CStr(Me.blend_index) & "_BLEND_PERC_FB") Is DBNull.Value Then
                        perc = Me.data_row_fuel_balance(CStr(Me.blend_index) & "_BLEND_PERC_FB")
                    End If
                End If
            Else
                Return 1
            End If
        End Get
    End Property

    Public ReadOnly Property perc_fossil_J As Double
        Get
            Return 1 - Me.perc_bio_J
        End Get
    End Property

    Public Property perc_bio_J As Double


    Public ReadOnly Property perc_fossil As Double
        Get
            ' E.g. a bio share of 0.07 gives a fossil share of 0.93.
            Return 1 - Me.perc_bio
        End Get
    End Property

    Public ReadOnly Property perc_bio As Double
        Get
            If Not Me.data_row_input_vehicle_blends Is Nothing Then
                perc_bio = PROJECT.row_funcs.get_proj_value(Me.data_row_input_vehicle_blends, Me.data_row_input_vehicle_blends_PROJ, CStr(Me.blend_index) & "_FOSSILBIO_PERC", DataRowVersion.Original)
            Else
                Throw New System.Exception("Cannot find default fuel blend for this vehicle.")
            End If

            ' Unlike perc, this fuel balance override does not depend on the active year's
            ' fuel_balance flag.
            If Not Me.data_row_fuel_balance Is Nothing AndAlso Not Me.data_row_fuel_balance(CStr(Me.blend_index) & "_FOSSILBIO_PERC_FB") Is DBNull.Value Then perc_bio = Me.data_row_fuel_balance(CStr(Me.blend_index) & "_FOSSILBIO_PERC_FB")
        End Get
    End Property

End Class
