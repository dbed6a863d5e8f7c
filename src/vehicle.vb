''' <summary>
''' Wraps one vehicle ID. The constructor looks up, once, its base row and its input rows in the
''' BASE tables. It then pairs each input row with a project row from row_funcs.get_proj_row. Most
''' properties pass such a base/project pair to row_funcs.get_proj_value, always reading
''' DataRowVersion.Original, so project rows take part alongside the base data. When the active year
''' runs a fuel balance and the vehicle's fuel-balance row holds a non-null value, three values use
''' it instead: mileage, fleet mileage and bifuel percentage. Per-mode mileage combines the mileage,
''' the mode share and the bifuel percentage. Technology and CO2 data are read straight from the
''' vehicle row.
''' </summary>
Public Class vehicle
    Public id As Short
    Public fuel As COPERT.fuel
    Public lube As COPERT.lube
    ''' <summary>
    ''' Row of BASE.tB_VEHICLES for this ID, holding category, Euro, technology, bifuel, CO2 and
    ''' lube columns; Find leaves it Nothing if the ID has no row.
    ''' </summary>
    Private data_row_vehicle As DataRow
    Private data_row_input_veh_BASE As DataRow
        Private data_row_input_veh_techs_BASE As DataRow
        Private data_row_scr_BASE As DataRow
    Private data_row_input_veh_fleet_PROJ As DataRow
    Private data_row_input_veh_share_PROJ As DataRow
    Private data_row_input_veh_evap_PROJ As DataRow
    Private data_row_input_veh_sloap_load_PROJ As DataRow
    Private data_row_input_veh_ac_PROJ As DataRow
    Private data_row_input_veh_NO2_NOx_PROJ As DataRow
    Private data_row_input_veh_EC_OM_PM_PROJ As DataRow
    Private data_row_input_veh_techs_PROJ As DataRow
    Private data_row_input_veh_axles_PROJ As DataRow
    ''' <summary>
    ''' May be Nothing when the project has no fuel-balance row for this vehicle, so every reader
    ''' checks it before indexing.
    ''' </summary>
    Private data_row_fuel_balance As DataRow
    Private data_row_scr_PROJ As DataRow
    Private data_row_fuel_balance_mode As DataRow
    Private data_row_input_veh_bifuels_BASE As DataRow
    Private data_row_input_veh_bifuels_PROJ As DataRow
    Sub New(ByVal vehicle_id As Short)
        id = vehicle_id
        data_row_vehicle = BASE.tB_VEHICLES.Rows.Find({vehicle_id})
        data_row_fuel_balance = PROJECT.tH_FUEL_BALANCE.Rows.Find({vehicle_id})

        ' Input for vehicles
        data_row_input_veh_BASE = BASE.tC_INPUT_VEHICLES.Rows.Find({vehicle_id})
        ' All these project rows are derived from the same base input row, and each later pairs
        ' with it in get_proj_value.
        data_row_input_veh_fleet_PROJ = row_funcs.get_proj_row(data_row_input_veh_BASE, PROJECT.tE_INPUT_VEHICLES_fleet)
        data_row_input_veh_share_PROJ = row_funcs.get_proj_row(data_row_input_veh_BASE, PROJECT.tE_INPUT_VEHICLES_share)
        data_row_input_veh_evap_PROJ = row_funcs.get_proj_row(data_row_input_veh_BASE, PROJECT.tE_INPUT_VEHICLES_evap)
        data_row_input_veh_sloap_load_PROJ = row_funcs.get_proj_row(data_row_input_veh_BASE, PROJECT.tE_INPUT_VEHICLES_sloap_load)
        data_row_input_veh_ac_PROJ = row_funcs.get_proj_row(data_row_input_veh_BASE, PROJECT.tE_INPUT_VEHICLES_ac)
        data_row_input_veh_NO2_NOx_PROJ = row_funcs.get_proj_row(data_row_input_veh_BASE, PROJECT.tE_INPUT_VEHICLES_NO2_NOx)
        data_row_input_veh_EC_OM_PM_PROJ = row_funcs.get_proj_row(data_row_input_veh_BASE, PROJECT.tE_INPUT_VEHICLES_EC_OM_PM)
        data_row_input_veh_axles_PROJ = row_funcs.get_proj_row(data_row_input_veh_BASE, PROJECT.tE_INPUT_VEHICLES_axles)


        ' Input techs for vehicles
        data_row_input_veh_techs_BASE = BASE.tC_INPUT_VEHICLES_TECHS.Rows.Find({vehicle_id})
        data_row_input_veh_techs_PROJ = row_funcs.get_proj_row(data_row_input_veh_techs_BASE, PROJECT.tE_INPUT_VEHICLES_TECHS)
        ' Found by scanning VEH_ID instead of Find, so it is Nothing when the vehicle has no
        ' bifuel row.
        data_row_input_veh_bifuels_BASE = BASE.tC_INPUT_VEHICLES_BIFUELS.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) r("VEH_ID") = vehicle_id)
        data_row_input_veh_bifuels_PROJ = row_funcs.get_proj_row(data_row_input_veh_bifuels_BASE, PROJECT.tE_INPUT_VEHICLES_BIFUELS)

        ' Parameters  for SCR
            data_row_scr_BASE = BASE.tC_PARAMS_SCR.Rows.Find({vehicle_id})
            data_row_scr_PROJ = row_funcs.get_proj_row(data_row_scr_BASE, PROJECT.tE_PARAMS_SCR)

        ' Apply bifuels in order to have newly created fuel object to be inside of the vehicle object
        fuel = New COPERT.fuel(PROJECT.bifuel_funcs.get_fuel(data_row_vehicle))
        fuel.vehicle_id = vehicle_id
        lube = New COPERT.lube(lube_spec_id)

    End Sub


    Public ReadOnly Property category_id As VEH_CATS
        Get
            Return data_row_vehicle("CATEGORY_ID")
        End Get
    End Property

    Public ReadOnly Property fuel_label_id As Short
        Get
            Return data_row_vehicle("FUEL_LABEL_ID")
        End Get
    End Property

    Public ReadOnly Property segment_id As SEGEMENTS
        Get
            Return data_row_vehicle("SEGMENT_ID")
        End Get
    End Property

    Public ReadOnly Property euro As Short
        Get
            Return data_row_vehicle("EURO_ID")
        End Get
    End Property

    Public ReadOnly Property euro_number As VEH_EURO_NUMBER
        Get
            ' Maps the vehicle's EURO_ID through tA_EURO to that row's EURO_NO value.
            Return BASE.tA_EURO.Rows.Find({data_row_vehicle("EURO_ID")})("EURO_NO")
        End Get
    End Property

    Public ReadOnly Property year_in As Short
        Get
            Return data_row_vehicle("YEAR_IN")
        End Get
    End Property

    Public ReadOnly Property lube_spec_id As LUBE_SPECS
        Get
            Return data_row_vehicle("LUBE_SPEC_ID")
        End Get
    End Property

    Public ReadOnly Property population As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_fleet_PROJ, "POPULATION", DataRowVersion.Original)
        End Get
    End Property

    ''' <summary>
    ''' Example: base or project mileage 12000, a mode share of 0.5 and bifuel_perc 1 give 6000; a
    ''' non-null MILEAGE_FB replaces the 12000 during a fuel-balance year.
    ''' </summary>
    Public Function mileageByMode(ByVal MODE_ID As MODES) As Double
        Dim _mileageA As Double = row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_fleet_PROJ, "MILEAGE", DataRowVersion.Original)
        If PROJECT.active_year.fuel_balance Then
            If data_row_fuel_balance IsNot Nothing Then
                If Not data_row_fuel_balance("MILEAGE_FB") Is DBNull.Value Then
                    _mileageA = data_row_fuel_balance("MILEAGE_FB")
                End If

            End If
        End If

        Return _mileageA * share_by_mode(MODE_ID) * bifuel_perc

    End Function

    Public ReadOnly Property mileageTotal As Double
        Get
            Dim _mil As Double = 0
            ' Sums mileageByMode over every MODES value except NONE, so shares that add to 1 give
            ' back the full mileage times bifuel_perc.
            For Each mde As MODES In DirectCast([Enum].GetValues(GetType(MODES)), MODES()).Where(Function(z) z.Equals(MODES.NONE) = False)

                _mil += mileageByMode(mde)

            Next
            Return _mil
        End Get
    End Property

    Public ReadOnly Property cummulative_mileage As Double
        Get
            ' Same fuel-balance override as mileageByMode, but with FLEET_MILEAGE and
            ' FLEET_MILEAGE_FB and with no share or bifuel factor.
            Dim _mileageA As Double = row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_fleet_PROJ, "FLEET_MILEAGE", DataRowVersion.Original)
            If PROJECT.active_year.fuel_balance Then
                If data_row_fuel_balance IsNot Nothing Then
                    If Not data_row_fuel_balance("FLEET_MILEAGE_FB") Is DBNull.Value Then
                        _mileageA = data_row_fuel_balance("FLEET_MILEAGE_FB")
                    End If

                End If
            End If

            Return _mileageA
        End Get
    End Property

    Public ReadOnly Property ratio_no2_nox As Double
        Get
            ' A missing ratio comes back as -1 rather than an exception, so callers must test for
            ' it.
            Dim val As Object = row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_NO2_NOx_PROJ, "RATIO_NO2_NOX", DataRowVersion.Original)
            If val Is DBNull.Value Then
                Return -1
            Else
                Return CDbl(val)
            End If
        End Get
    End Property

    Public ReadOnly Property ratio_ec_pm As Double
        Get
            Dim val As Object = row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_EC_OM_PM_PROJ, "RATIO_EC_PM", DataRowVersion.Original)
            If val Is DBNull.Value Then
                Return -1
            Else
                Return CDbl(val)
            End If
        End Get
    End Property

    Public ReadOnly Property ratio_om_pm As Double
        Get
            ' Reads the RATIO_OM_EC column and, like the other ratios, yields -1 when it is null.
            Dim val As Object = row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_EC_OM_PM_PROJ, "RATIO_OM_EC", DataRowVersion.Original)
            If val Is DBNull.Value Then
                Return -1
            Else
                Return CDbl(val)
            End If
        End Get
    End Property

    Public ReadOnly Property axles_no As Double
        Get
            Dim val As Object = row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_axles_PROJ, "AXLES_NO", DataRowVersion.Original)
            Return val
        End Get
    End Property

    Public Function share_by_mode(ByVal mode_id As MODES)
        ' The column name is the mode string plus _SHARE; speed, slope, load and evaporation
        ' lookups use the same pattern with other suffixes.
        Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_share_PROJ, row_funcs.mode_str_by_id(mode_id) + "_SHARE", DataRowVersion.Original)
    End Function

    Public Function speed_by_mode(ByVal mode_id As MODES)
        Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_share_PROJ, row_funcs.mode_str_by_id(mode_id) + "_SPEED", DataRowVersion.Original)
    End Function

    ''' <summary>
    ''' Collects the non-null 1_TECH_ID to 3_TECH_ID values. A vehicle with none gets {-1}, which
    ''' perc_by_tech_id answers with 1, so the whole vehicle counts once.
    ''' </summary>
    Public ReadOnly Property techs() As Short()
        Get
            Dim _return() As Short = {}

            For i = 1 To 3
                If Not data_row_vehicle(i & "_TECH_ID") Is DBNull.Value Then
                    array_insert(_return, data_row_vehicle(i & "_TECH_ID"))
                End If
            Next

            If _return.Length = 0 Then array_insert(_return, -1)

            Return _return
        End Get
    End Property

    ''' <summary>
    ''' The percentage column follows the tech's slot: a tech held in 2_TECH_ID reads 2_TECH_PERC.
    ''' Unknown IDs other than -1 throw.
    ''' </summary>
    Public Function perc_by_tech_id(ByVal tech_id As Short) As Double
        If has_tech_id(tech_id) Then
            Return row_funcs.get_proj_value(data_row_input_veh_techs_BASE, data_row_input_veh_techs_PROJ, tech_index(tech_id) & "_TECH_PERC", DataRowVersion.Original)
        ElseIf tech_id = -1 Then
            Return 1
        Else
            Throw New Exception("No technology with ID [" & CInt(tech_id) & "] for this vehicle.")
        End If
    End Function

    Public Function has_tech_index(ByVal tech_index As Short) As Boolean
        ' Checking Contains first lets callers probe slots the table lacks, such as 4, without an
        ' indexing error.
        Return data_row_vehicle.Table.Columns.Contains(CInt(tech_index) & "_TECH_ID") AndAlso
        Not data_row_vehicle(CInt(tech_index) & "_TECH_ID") Is DBNull.Value
    End Function

    Public Function has_tech_id(ByVal tech_id As Short) As Boolean
        ' Looks through slots 1 to 4, relying on has_tech_index to skip absent or null slots.
        For i = 1 To 4
            If has_tech_index(i) AndAlso data_row_vehicle(i & "_TECH_ID") = tech_id Then
                Return True
            End If
        Next
        Return False

    End Function
    ''' <summary>
    ''' Returns the first slot whose ID matches, or -1 when the vehicle does not have the tech.
    ''' </summary>
    Public Function tech_index(ByVal tech_id As Short) As Integer

        If has_tech_id(tech_id) Then
            For i = 1 To 4
                If has_tech_index(i) AndAlso data_row_vehicle(i & "_TECH_ID") = tech_id Then
                    Return i
                End If
            Next
        End If

        Return -1

    End Function

    ''' <summary>
    ''' Adds the percentages of the vehicle's techs whose tA_TECH row has HAS_SCR set. Example: tech
    ''' A with SCR at 0.7 and tech B without at 0.3 give 0.7.
    ''' </summary>
    Public ReadOnly Property scrTechPerc As Double
        Get
            Dim hasScr As Boolean
            Dim val = 0.0

            ' work with all the techs
            For Each _VehTech In Me.techs
                ' Is with SCR
                hasScr = Convert.ToBoolean(COPERT.BASE.tA_TECH.Rows.Find({_VehTech})("HAS_SCR"))

                If hasScr Then
                    val += perc_by_tech_id(_VehTech)
                End If
            Next
            Return val
        End Get
    End Property
    ''' <summary>
    ''' Only bifuel vehicles have a partner ID in 2_VEH_ID; asking on any other vehicle throws.
    ''' </summary>
    Public ReadOnly Property bifuel_id As Short
        Get
            If bifuel_type = BIFUEL_TYPE.NO Then
                Throw New Exception("This is not a bifuel vehicle.")
            Else
                Return data_row_vehicle("2_VEH_ID")
            End If
        End Get
    End Property

    Public ReadOnly Property bifuel_type As BIFUEL_TYPE
        Get
            Return bifuel_funcs.get_type(data_row_vehicle)
        End Get
    End Property

    ''' <summary>
    ''' Primary vehicles read 1_BIFUEL_PERC and secondary ones 2_BIFUEL_PERC, each replaced by its
    ''' _FB column in a fuel-balance year. Other vehicles get 1, so mileageByMode is left unscaled.
    ''' </summary>
    Public ReadOnly Property bifuel_perc As Double
        Get
            If bifuel_type = BIFUEL_TYPE.PRIMARY Then
                Dim val As Double = row_funcs.get_proj_value(data_row_input_veh_bifuels_BASE, data_row_input_veh_bifuels_PROJ, "1_BIFUEL_PERC", DataRowVersion.Original)

                If PROJECT.active_year.fuel_balance Then
                    If data_row_fuel_balance IsNot Nothing AndAlso Not data_row_fuel_balance("1_BIFUEL_PERC_FB") Is DBNull.Value Then
                        Return data_row_fuel_balance("1_BIFUEL_PERC_FB")
                    End If
                End If

                Return val
            ElseIf bifuel_type = BIFUEL_TYPE.SECONDARY Then
                Dim val As Double = row_funcs.get_proj_value(data_row_input_veh_bifuels_BASE, data_row_input_veh_bifuels_PROJ, "2_BIFUEL_PERC", DataRowVersion.Original)

                If PROJECT.active_year.fuel_balance Then
                    If data_row_fuel_balance IsNot Nothing AndAlso Not data_row_fuel_balance("2_BIFUEL_PERC_FB") Is DBNull.Value Then
                        Return data_row_fuel_balance("2_BIFUEL_PERC_FB")
                    End If
                End If

                Return val

            Else
                Return 1
            End If
        End Get
    End Property

    Public Function slope_id_by_mode(mode_id As MODES) As SLOPES
        Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_sloap_load_PROJ, row_funcs.mode_str_by_id(mode_id) + "_SLOPE_ID", DataRowVersion.Original)
    End Function

    Public Function load_by_mode(mode_id As MODES)
        ' A null load yields -1 instead of failing the Double conversion.
        Dim tmp As Object = row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_sloap_load_PROJ, row_funcs.mode_str_by_id(mode_id) + "_LOAD", DataRowVersion.Original)

        If tmp Is DBNull.Value Then
            Return -1
        Else
            Return CDbl(tmp)
        End If

    End Function

    Public ReadOnly Property has_slope As Boolean
        Get
            ' Tests only the base input row, so a value set solely in a project row does not count
            ' here.
            Return Not data_row_input_veh_BASE("OP_SLOPE_ID") Is DBNull.Value
        End Get
    End Property

    Public ReadOnly Property has_load As Boolean
        Get
            Return Not data_row_input_veh_BASE("OP_LOAD") Is DBNull.Value
        End Get
    End Property

    Public Function share_evap_by_mode(mode_id As MODES)
        Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_evap_PROJ, row_funcs.mode_str_by_id(mode_id) + "_SHARE_EVAP", DataRowVersion.Original)
    End Function

    Public ReadOnly Property has_evap As Boolean
        Get
            ' Evaporation data is taken as present when the base row has a canister size.
            Return Not data_row_input_veh_BASE("CANISTER_SIZE") Is DBNull.Value
        End Get
    End Property

    Public ReadOnly Property tank_size As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_evap_PROJ, "FUEL_TANK_SIZE", DataRowVersion.Original)
        End Get

    End Property

    Public ReadOnly Property canister_size As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_evap_PROJ, "CANISTER_SIZE", DataRowVersion.Original)
        End Get
    End Property

    Public ReadOnly Property evap_control As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_evap_PROJ, "EVAP_CONTROL", DataRowVersion.Original)
        End Get
    End Property

    Public ReadOnly Property fuel_injection As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_evap_PROJ, "FUEL_INJECTION", DataRowVersion.Original)
        End Get
    End Property

    Public ReadOnly Property ac_vehicles As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_ac_PROJ, "AC_VEHICLES", DataRowVersion.Original)
        End Get
    End Property

    Public ReadOnly Property ac_vehicle_usage As Double
        Get
            Return row_funcs.get_proj_value(data_row_input_veh_BASE, data_row_input_veh_ac_PROJ, "AC_VEHICLES_USAGE", DataRowVersion.Original)
        End Get
    End Property

    Public ReadOnly Property has_ac As Boolean
        Get
            ' Presence is judged from the base AC_VEHICLES column, while ac_vehicles itself reads
            ' through the project pair.
            Return Not data_row_input_veh_BASE("AC_VEHICLES") Is DBNull.Value
        End Get
    End Property

    Public ReadOnly Property has_scr As Boolean
        Get
            ' True when tC_PARAMS_SCR has a row for this ID; scrUsage reads from that row, so
            ' check this first.
            Return Not data_row_scr_BASE Is Nothing
        End Get
    End Property

    Public ReadOnly Property scrUsage As Double
        Get
            Return row_funcs.get_proj_value(data_row_scr_BASE, data_row_scr_PROJ, "SER_UC_PERC", DataRowVersion.Original)
        End Get
    End Property

    Public ReadOnly Property has_CO2 As Boolean
        Get
            ' Both years must be set; CO2_start and CO2_end throw when their own column is null.
            Return (Not data_row_vehicle("CO2_START") Is DBNull.Value AndAlso
                    Not data_row_vehicle("CO2_END") Is DBNull.Value)
        End Get
    End Property

    Public ReadOnly Property CO2_start As Short
        Get
            If Not data_row_vehicle("CO2_START") Is DBNull.Value Then
                Return data_row_vehicle("CO2_START")
            Else
                Throw New Exception("No CO2 start year for this vehicle")
            End If
        End Get
    End Property

    Public ReadOnly Property CO2_end As Short
        Get
            If Not data_row_vehicle("CO2_END") Is DBNull.Value Then
                Return data_row_vehicle("CO2_END")
            Else
                Throw New Exception("No CO2 end year for this vehicle")
            End If
        End Get
    End Property

    Public ReadOnly Property has_lube As Boolean
        Get
            ' The null check comes first, and AndAlso stops before the greater-than-zero
            ' comparison is made on a DBNull.
            Return (data_row_vehicle("LUBE_CAT_ID") IsNot DBNull.Value AndAlso data_row_vehicle("LUBE_CAT_ID") > 0)
        End Get
    End Property
End Class
