''' <summary>
''' Balances the inventory against fuel statistics. Each instance holds the snapshots taken in New:
''' apply_undo restores the H tables from them and revert_user_values restores the user inputs.
''' </summary>
Public Class fuel_balance

    Private ENERGY_CONSUMPTION_local As Double
    Private ENERGY_CONSUMPTION_FOSSIL_local As Double
    Private ENERGY_CONSUMPTION_BIO_local As Double
    Private VOLUME_FOSSIL_local As Double
    Private VOLUME_BIO_local As Double
    Private tH_FUEL As DataTable
    Private tH_FUEL_BALANCE As DataTable
    Private tE_INPUT_VEHICLES_BLENDS_undo As DataTable
    Private tE_INPUT_VEHICLES_fleet_undo As DataTable
    Private tE_INPUT_VEHICLES_BIFUELS_undo As DataTable
    Private mileage_balanced As Boolean = False

    Sub New()

        ' make copies of tables
        tH_FUEL = PROJECT.tH_FUEL.Copy
        PROJECT.tH_FUEL.Clear()
        PROJECT.tH_FUEL.AcceptChanges()

        tH_FUEL_BALANCE = PROJECT.tH_FUEL_BALANCE.Copy
        PROJECT.tH_FUEL_BALANCE.Clear()
        PROJECT.tH_FUEL_BALANCE.AcceptChanges()

        ' stores the original values of blends so the user can play with fls
        tE_INPUT_VEHICLES_BLENDS_undo = PROJECT.tE_INPUT_VEHICLES_BLENDS.Copy
        ' Fleet and bifuel inputs are snapshotted as well because balance_mileage rewrites them;
        ' revert_user_values restores all three.
        tE_INPUT_VEHICLES_fleet_undo = PROJECT.tE_INPUT_VEHICLES_fleet.Copy
        tE_INPUT_VEHICLES_BIFUELS_undo = PROJECT.tE_INPUT_VEHICLES_BIFUELS.Copy
    End Sub

    Private Function calc_sum(filter As String) As Double

        Dim sum As Double = 0.0
        ' Sums every mode except NONE. A mode with no matching rows returns DBNull and adds
        ' nothing.
        For Each mode In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) z.Equals(MODES.NONE) = False)
            Dim value As Object = PROJECT.tH_EMISSIONS.Compute("SUM(" + PROJECT.row_funcs.mode_str_by_id(mode) + "_EMISSIONS)", filter)
            If value Is DBNull.Value = False Then sum += value
        Next

        Return sum
    End Function

    Public Sub calc_vehicle(ByRef vehicle As vehicle)

        ' only vehicles that use blends coming from this tool should be considered
        If vehicle.bifuel_type = BIFUEL_TYPE.SECONDARY And vehicle.bifuel_perc = 0.0 Then Return

        ' holds the calculated data for this vehicle
        Dim fuel_calculated As New fuel_calculated(vehicle.fuel.id)

        ' calc energy consumption
        fuel_calculated.energy_consumption = calc_sum("VEH_ID = " & vehicle.id & " AND POLLUTANT_ID = " & 5)
        fuel_calculated.energy_consumption_rest = calc_sum("VEH_ID = " & vehicle.id & " AND POLLUTANT_ID = " & 5 & " AND EMISSION_ID = " & 3)
        ' The diurnal energy is booked under VOC, which add_emission scales by 1e-3 instead of EC's 1e-6.
        fuel_calculated.energy_consumption_diurnal = calc_sum("VEH_ID = " & vehicle.id & " AND POLLUTANT_ID = " & 3 & " AND EMISSION_ID = " & 3) * 0.001

        ' this is for vehicles that are potentially not blend based
        If PROJECT.blend_funcs.supports_blends(vehicle.fuel.id) Then

            ' only check for balance when volumes have enough data
            If vehicle.fuel.fuel_fossil.energy_consumption + vehicle.fuel.fuel_bio.energy_consumption > 0 AndAlso vehicle.fuel.has_biofuel Then

                ' calc the volumes used for fossil and bio
                For Each blend In vehicle.fuel.blends

                    ' The ratio perc_bio/perc_fossil needs a non-zero fossil share, so a pure-bio
                    ' blend goes through the ElseIf.
                    If blend.perc_fossil > 0.0 Then

                        ' Solves E*perc = Vf*ef + Vb*eb with Vb = perc_bio/perc_fossil*Vf, where
                        ' ef and eb are energy per unit volume (energy content times density).
                        ' Example: E*perc 100, ratio 0.25, eb 2 and ef 3 give Vf = 100/3.5 = 28.57
                        ' and Vb = 7.14.
                        fuel_calculated.volume_fossil = fuel_calculated.energy_consumption * blend.perc / (blend.perc_bio / blend.perc_fossil * vehicle.fuel.fuel_bio.energy_content_TJ_kg * vehicle.fuel.fuel_bio.density + vehicle.fuel.fuel_fossil.energy_content_TJ_kg * vehicle.fuel.fuel_fossil.density)
                        If vehicle.fuel.fuel_bio.exists Then fuel_calculated.volume_bio = blend.perc_bio / blend.perc_fossil * fuel_calculated.volume_fossil
                    ElseIf blend.perc_fossil = 0.0 Then
                        fuel_calculated.volume_fossil = 0.0
                        If vehicle.fuel.fuel_bio.exists Then fuel_calculated.volume_bio = fuel_calculated.energy_consumption * blend.perc / (vehicle.fuel.fuel_bio.energy_content_TJ_kg * vehicle.fuel.fuel_bio.density)
                    End If

                    fuel_calculated.energy_consumption_fossil = fuel_calculated.volume_fossil * vehicle.fuel.fuel_fossil.energy_content_TJ_kg * vehicle.fuel.fuel_fossil.density

                    ' Bio energy is taken as the remainder, so fossil plus bio always equals the
                    ' blend's share of the energy consumption.
                    If vehicle.fuel.fuel_bio.exists Then fuel_calculated.energy_consumption_bio = fuel_calculated.energy_consumption * blend.perc - fuel_calculated.energy_consumption_fossil
                Next

                ' max allowable weight increase / decrease
                ' 1 blend only
                Dim blend1 As blend = vehicle.fuel.blends(0)
                Dim blend2 As blend = vehicle.fuel.blends(0)

                If vehicle.fuel.blends.Length > 1 Then
                    ' 2 blends available
                    blend2 = vehicle.fuel.blends(1)

                    ' check which one is low and which is high
                    If blend2.perc_bio_J > blend1.perc_bio_J Then
                        blend1 = vehicle.fuel.blends(1)
                        blend2 = vehicle.fuel.blends(0)
                    End If

                    ' blend1 now holds the higher perc_bio_J. weight_low_total is the bio energy
                    ' lost if all of blend1's share moved to blend2, and weight_high_total is the
                    ' bio energy gained if all of blend2's share moved to blend1. Example: E 100,
                    ' blend1 perc 0.6 at 0.1, blend2 perc 0.4 at 0.05 gives low 0.6*100*0.05 = 3
                    ' and high 0.4*100*0.05 = 2. With one blend neither is set here.
                    fuel_calculated.weight_low_total = (1.0 - blend2.perc) * fuel_calculated.energy_consumption * (blend1.perc_bio_J - blend2.perc_bio_J)
                    fuel_calculated.weight_high_total = (1.0 - blend1.perc) * fuel_calculated.energy_consumption * (blend1.perc_bio_J - blend2.perc_bio_J)
                End If
            End If

        Else
            ' no blend
            fuel_calculated.energy_consumption_fossil = fuel_calculated.energy_consumption
        End If

        fuel_calculated.submit()
    End Sub

    ''' <summary>
    ''' calculates fuel balance per fuel / vehicle / pollutant for EP only
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub step_2(Optional ByVal first_run As Boolean = False)

        ' first we calc the FC and similar on per vehicle level 
        ' then we do the fuel totals

        Dim input_vehicles_blends_rowa As DataRow

        ' loop for all fuels available
        For Each fuel_row As DataRow In BASE.tA_FUEL.Rows
            Dim fuel_calculated As New fuel_calculated(fuel_row("FUEL_ID"))
            fuel_calculated.totals = True

            Dim fuel As New fuel(fuel_row("FUEL_ID"))

            If fuel.fuel_fossil.energy_consumption + fuel.fuel_bio.energy_consumption = 0 Then
                ' no user input, skip
                Continue For
            End If

            If fuel.has_biofuel = False Then Continue For

            ' A positive dif means the inventory burns less bio energy than the statistics ask
            ' for; a negative dif means it burns more.
            Dim dif As Double = fuel.ratio_bio_total_statistical * fuel_calculated.energy_consumption - fuel_calculated.energy_consumption_bio

            Dim template_file As Boolean

            ' VB evaluates AndAlso before OrElse, so this reads as (dif within the increase reach)
            ' OrElse (dif within the decrease reach). Outside that reach no mix of the two blends
            ' can meet the statistics, so template_file puts one blend in charge and step_3
            ' rescales its bio share.
            If dif > 0 AndAlso dif <= fuel_calculated.weight_high_total OrElse dif < 0 AndAlso dif > fuel_calculated.weight_low_total * -1 Then
                template_file = False
            Else
                template_file = True
            End If

            Dim direction As DIRECTIONS

            If dif > 0 Then : direction = DIRECTIONS.INCREASE
            ElseIf dif < 0 Then : direction = DIRECTIONS.DECREASE
            Else
                ' A dif of zero needs no change to the blends.
                template_file = False
                direction = DIRECTIONS.NONE
            End If

            ' apply dif on the weight of the larger adjustable blended amount
            Dim vehicle As vehicle

            ' save all tE_INPUT_VEHICLES_BLENDS changes to vehicle
            PROJECT.tE_INPUT_VEHICLES_BLENDS.AcceptChanges()
            ' OriginalRows with the Original version keeps rows changed or deleted since the last
            ' AcceptChanges, under their original VEH_ID.
            For Each row In PROJECT.tE_VEHICLES.Select("VEH_ID IN(" & PROJECT.blend_funcs.get_ids_string(True) & ")", "", DataViewRowState.OriginalRows)

                vehicle = New vehicle(row("VEH_ID", DataRowVersion.Original))

                ' do not process vehicles who operate a bifuel they did not introduce blends 
                If vehicle.bifuel_type = BIFUEL_TYPE.SECONDARY And vehicle.bifuel_perc = 0.0 Then Continue For

                ' skip if this vehicle does not use the fuel we are working on
                If vehicle.fuel.id.Equals(fuel_calculated.id) = False Then Continue For

                Dim blend1 As blend = vehicle.fuel.blends(0)
                Dim blend2 As blend = vehicle.fuel.blends(0)

                ' Only two-blend vehicles are adjusted here; one-blend vehicles change only
                ' through step_3.
                If vehicle.fuel.blends.Length > 1 Then
                    ' 2 blends
                    blend2 = vehicle.fuel.blends(1)

                    ' check which one is low and which is high
                    If blend2.perc_bio_J > blend1.perc_bio_J Then
                        blend1 = vehicle.fuel.blends(1)
                        blend2 = vehicle.fuel.blends(0)
                    End If

                    input_vehicles_blends_rowa = PROJECT.tE_INPUT_VEHICLES_BLENDS.Rows.Find(blend1.vehicle_id)
                    If input_vehicles_blends_rowa Is Nothing Then input_vehicles_blends_rowa = PROJECT.tE_INPUT_VEHICLES_BLENDS.NewRow
                    input_vehicles_blends_rowa("VEH_ID") = blend1.vehicle_id

                    If direction = DIRECTIONS.INCREASE Then
                        ' The template puts the whole fuel into slot 1 with the high blend's bio
                        ' share, or the low blend's share when decreasing. step_3 then rescales
                        ' that share.
                        If template_file Then
                            ' 1
                            ' 0
                            input_vehicles_blends_rowa(1 & "_BLEND_PERC") = 1
                            input_vehicles_blends_rowa(1 & "_FOSSILBIO_PERC") = blend1.perc_bio

                            input_vehicles_blends_rowa(2 & "_BLEND_PERC") = 0
                            input_vehicles_blends_rowa(2 & "_FOSSILBIO_PERC") = 0
                        Else
                            ' results from balance process
                            input_vehicles_blends_rowa(blend1.blend_index & "_BLEND_PERC") = (1 - blend1.perc) / fuel_calculated.weight_high_total * dif + blend1.perc
                            input_vehicles_blends_rowa(blend1.blend_index & "_FOSSILBIO_PERC") = blend1.perc_bio

                            input_vehicles_blends_rowa(blend2.blend_index & "_BLEND_PERC") = 1 - input_vehicles_blends_rowa(blend1.blend_index & "_BLEND_PERC")
                            input_vehicles_blends_rowa(blend2.blend_index & "_FOSSILBIO_PERC") = blend2.perc_bio
                        End If

                    ElseIf direction = DIRECTIONS.DECREASE Then
                        If template_file Then
                            ' 1
                            ' 0
                            input_vehicles_blends_rowa(1 & "_BLEND_PERC") = 1
                            input_vehicles_blends_rowa(1 & "_FOSSILBIO_PERC") = blend2.perc_bio

                            input_vehicles_blends_rowa(2 & "_BLEND_PERC") = 0
                            input_vehicles_blends_rowa(2 & "_FOSSILBIO_PERC") = 0
                        Else
                            ' This mirrors the increase case. dif is negative here, so the minus
                            ' sign makes the step positive. Example: blend2 perc 0.4, low 3, dif
                            ' -1.5 gives 0.6/3*1.5+0.4 = 0.7 and blend1 0.3, so the bio share goes
                            ' from 0.08 to 0.065 of 100, which is -1.5.
                            input_vehicles_blends_rowa(blend2.blend_index & "_BLEND_PERC") = (-1 * (1 - blend2.perc)) / fuel_calculated.weight_low_total * dif + blend2.perc
                            input_vehicles_blends_rowa(blend2.blend_index & "_FOSSILBIO_PERC") = blend2.perc_bio

                            input_vehicles_blends_rowa(blend1.blend_index & "_BLEND_PERC") = 1 - input_vehicles_blends_rowa(blend2.blend_index & "_BLEND_PERC")
                            input_vehicles_blends_rowa(blend1.blend_index & "_FOSSILBIO_PERC") = blend1.perc_bio
                        End If
                    End If

                    If input_vehicles_blends_rowa.RowState = DataRowState.Detached Then PROJECT.tE_INPUT_VEHICLES_BLENDS.Rows.Add(input_vehicles_blends_rowa)
                    input_vehicles_blends_rowa.AcceptChanges()
                End If
            Next

            ' calc fuel totals now
            fuel_calculated.submit()
            fuel_calculated = Nothing

            ' check if we have a sigle value 100% bio or fossill (or else template file) value, if so, proceed to step 3
            If template_file Then step_3(fuel_row("FUEL_ID"))
        Next

        ' this is just a way to check if the imported data have remained unchanged
        ' if all is OK then the file is really updated and nothing has changed, 
        ' otherwise this file due to a change will always have changed
        check_data()

        ' correction factor for mileage calc
        calc_mileage_correction(first_run)

        ' balance mileage
        If first_run = False Then balance_mileage()

        ' save the vehicle values
        ' the order is important
        saveDataVeh()
    End Sub

    Private Sub step_3(ByRef fuel_id As FUELS)

        ' if there is no blend coming from the user then all is dones and no calculations are required
        ' check is this is the blend is 100% FOSSIL / BIO and react acordingly

        Dim input_vehicles_blends_row As DataRow

        Dim template_file As Boolean = False

        ' calc the active fuel totals
        Dim fuel_calculated = New fuel_calculated(fuel_id)
        ' Zeroed totals are stored first, so the totals read after the vehicle loop are rebuilt
        ' from the recalculated vehicles.
        fuel_calculated.reset()
        fuel_calculated.submit()

        ' update the values for all vehicles that use this fuel
        Dim vehicle As vehicle

        For Each row In PROJECT.tE_VEHICLES.Select("VEH_ID IN(" & PROJECT.blend_funcs.get_ids_string(True) & ")", "", DataViewRowState.OriginalRows)
            ' base vehicle values
            vehicle = New vehicle(row("VEH_ID", DataRowVersion.Original))

            ' skip if this vehicle does not use the fuel we are working on
            If vehicle.fuel.id.Equals(fuel_id) = False Then Continue For

            calc_vehicle(vehicle)
        Next

        ' this should now crunch all the new data and complete the balance for the selected fuel
        fuel_calculated = New fuel_calculated(fuel_id)
        fuel_calculated.totals = True

        Dim blend_perc As Double

        For Each row In PROJECT.tE_VEHICLES.Select("VEH_ID IN(" & PROJECT.blend_funcs.get_ids_string(True) & ")", "", DataViewRowState.OriginalRows)

            vehicle = New vehicle(row("VEH_ID", DataRowVersion.Original))

            ' here we handle the last step of the blend percentage change balance calc.
            ' do not process vehicles who operate a bifuel they did not introduce blends 
            If vehicle.bifuel_type = BIFUEL_TYPE.SECONDARY And vehicle.bifuel_perc = 0.0 Then Continue For

            ' skip if this vehicle does not use the fuel we are working on
            If vehicle.fuel.id.Equals(fuel_id) = False Then Continue For

            ' we match the percent BIO of EP statistics for the selected fuel by spreading accross all selected vehicles
            blend_perc = vehicle.fuel.ratio_bio_total_statistical / fuel_calculated.ratio_bio_total_calculated

            ' Only the first blend is rewritten, and a vehicle without a stored row gets that
            ' blend at a 100% share.
            Dim blend = vehicle.fuel.blends(0)

            input_vehicles_blends_row = PROJECT.tE_INPUT_VEHICLES_BLENDS.Rows.Find(blend.vehicle_id)
            If input_vehicles_blends_row Is Nothing Then
                input_vehicles_blends_row = PROJECT.tE_INPUT_VEHICLES_BLENDS.NewRow
                input_vehicles_blends_row("YEAR") = PROJECT.active_year.year_ID
                input_vehicles_blends_row("VEH_ID") = blend.vehicle_id
                input_vehicles_blends_row(blend.blend_index & "_BLEND_PERC") = 1
            End If

            blend_perc = blend.perc_bio_J * blend_perc

            ' THIS IS THE FINAL STEP : THE PERC BIO also take into consideration the density of blends, so the boost to FOSSIL BLEND is required to service this.
            input_vehicles_blends_row(blend.blend_index & "_FOSSILBIO_PERC") = blend_perc * vehicle.fuel.fuel_bio.energy_content_kg_TJ / vehicle.fuel.fuel_bio.density / (blend_perc * vehicle.fuel.fuel_bio.energy_content_kg_TJ / vehicle.fuel.fuel_bio.density + (1 - blend_perc) * vehicle.fuel.fuel_fossil.energy_content_kg_TJ / vehicle.fuel.fuel_fossil.density)

            If input_vehicles_blends_row.RowState = DataRowState.Detached Then PROJECT.tE_INPUT_VEHICLES_BLENDS.Rows.Add(input_vehicles_blends_row)
        Next

        ' now step 3 is really completed
        PROJECT.tE_INPUT_VEHICLES_BLENDS.AcceptChanges()
    End Sub

    Public Sub check_data()
        Dim diff As Double
        Dim input_vehicles_blends_rowa As DataRow
        Dim input_vehicles_blends_rowp As DataRow
        Dim input_vehicles_blends_row As DataRow
        Dim t As Object
        Dim c As Double = 0
        Dim o As Double
        Dim n As Double

        ' this check only applys to blends
        ' look for differences and report them back to the user
        For Each input_vehicles_blends_row In PROJECT.tE_INPUT_VEHICLES_BLENDS.Rows

            input_vehicles_blends_rowa = BASE.tC_INPUT_VEHICLES_BLENDS.Rows.Find(input_vehicles_blends_row("VEH_ID"))
            ' Compares against the snapshot taken in New, not against the current table.
            input_vehicles_blends_rowp = PROJECT.row_funcs.get_proj_row(input_vehicles_blends_rowa, tE_INPUT_VEHICLES_BLENDS_undo)

            Dim blend_index = 1
            Do
                ' check only the values that available
                t = PROJECT.row_funcs.get_proj_value(input_vehicles_blends_rowa, input_vehicles_blends_rowp, blend_index & "_FOSSILBIO_PERC", DataRowVersion.Original)
                If Not t Is DBNull.Value Then
                    o = PROJECT.row_funcs.get_proj_value(input_vehicles_blends_rowa, input_vehicles_blends_rowp, blend_index & "_FOSSILBIO_PERC", DataRowVersion.Original)
                    n = input_vehicles_blends_row(blend_index & "_FOSSILBIO_PERC")
                    ' Relative change of the stored bio share against the user's original value.
                    ' An original of zero counts as no change, which also avoids dividing by zero.
                    If o <> 0 Then
                        diff = Math.Abs((n - o) / o)
                    Else
                        diff = 0
                    End If

                    ' report only difference greater than 20%
                    If diff > 0.2 Then c += 1
                End If

                blend_index += 1
            Loop While blend_index < 3
        Next

        If c > 0 Then
        End If
    End Sub

    Private Sub calc_mileage_correction(Optional ByVal first_run As Boolean = False)

        Dim fuel_calculated As fuel_calculated
        Dim fuel As fuel
        Dim vehicle As vehicle

        For Each rowf As DataRow In BASE.tA_FUEL.Rows

            ' reset totals and calc total again
            Dim fuel_id As FUELS = rowf("FUEL_ID")

            fuel_calculated = New fuel_calculated(fuel_id)
            fuel_calculated.reset()
            fuel_calculated.submit()

            fuel_calculated = Nothing

            ' update the values for all vehicles that use this fuel
            For Each row In PROJECT.tE_VEHICLES.Select("", "", DataViewRowState.OriginalRows)
                vehicle = New vehicle(row("VEH_ID", DataRowVersion.Original))
                ' skip if this vehicle does not use the fuel we are working on
                If vehicle.fuel.id.Equals(fuel_id) = False Then Continue For


                calc_vehicle(vehicle)
            Next

            ' this should now crunch all the new data and complete the balance for the selected fuel
            fuel_calculated = New fuel_calculated(fuel_id)
            fuel_calculated.totals = True

            If fuel_calculated.energy_consumption_fossil + fuel_calculated.energy_consumption_bio > 0 Then
                fuel = New fuel(fuel_id)

                ' normally if the mileage is not balanced then we do a multi-year scenario so we cant go after the H tables
                ' or else results will always be balanced no matter what mileage was applied
                If first_run = True Or (first_run = False And PROJECT.properties.RUN_MODE = RUN_MODE.YEAR) Then
                    ' mileage is balanced : it must be
                    fuel_calculated.energy_correction = (fuel.fuel_fossil.energy_consumption + fuel.fuel_bio.energy_consumption - fuel_calculated.energy_consumption_diurnal) / (fuel_calculated.energy_consumption_fossil + fuel_calculated.energy_consumption_bio)
                Else
                    ' mileage should not be balanced, correction should be wether 5 run wide or the least year available (< filter year)

                    ' we need to extract the sum of all years before the provided year, including this year
                    ' also if multiple scenarios than need to extract all years before that scenario too

                    Dim fc As Double = 0
                    Dim dc As Double = 0

                    ' grab from H_FUEL all records of this fuel for the years of the project

                    Dim connection As System.Data.SqlServerCe.SqlCeConnection = Nothing
                    DATA_BASE.open_connection(connection, VARS.WOKING_PATH & "\copuser.saf", "<database-password>")

                    Dim scmd As System.Data.SqlServerCe.SqlCeCommand
                    Dim sreader As System.Data.SqlServerCe.SqlCeDataReader

                    ' fc and dc add up all years in entities_years, so the correction is one
                    ' factor for the whole period.
                    For Each year In PROJECT.entities_years
                        scmd = New System.Data.SqlServerCe.SqlCeCommand("SELECT * FROM H_FUEL WHERE YEAR = @year AND FUEL_ID = @fuel_id", connection)
                        scmd.Parameters.AddWithValue("@year", CInt(year))
                        scmd.Parameters.AddWithValue("@fuel_id", CInt(fuel_id))
                        sreader = scmd.ExecuteReader

                        While sreader.Read
                            fc += sreader("ENERGY_CONSUMPTION_FOSSIL") + sreader("ENERGY_CONSUMPTION_BIO")
                            dc += sreader("ENERGY_CONSUMPTION_DIURNAL")
                        End While
                        sreader.Close()
                        scmd.Dispose()
                    Next
                    connection.Dispose()

                    Dim ratio As Double = (fuel.fuel_fossil.energy_consumption + fuel.fuel_bio.energy_consumption - dc) / (fc)
                    fuel_calculated.energy_correction = ratio

                End If
            Else
                ' With no calculated energy for this fuel, a factor of 1.0 leaves mileage
                ' unchanged and avoids dividing by zero.
                fuel_calculated.energy_correction = 1.0
            End If

            fuel_calculated.submit()

            fuel_calculated = Nothing

        Next
    End Sub

    Private Sub balance_mileage()

        ' this is expensive but we need to recalc the mileage values from the changes on the blending percentages of the user
        ' or the changes the user applied on the bifuels

        PROJECT.tE_INPUT_VEHICLES_BIFUELS.AcceptChanges()
        PROJECT.tE_INPUT_VEHICLES_fleet.AcceptChanges()

        Dim c1 As DataRow
        Dim c2 As DataRow
        Dim c3 As DataRow
        Dim input_vehicles_bifuels_rowa As DataRow
        Dim input_vehicles_bifuels_rowp As DataRow
        Dim input_vehicles_fleet_rowa As DataRow
        Dim input_vehicles_fleet_rowp As DataRow
        Dim bifuel_perc As Double
        Dim value1 As Double
        Dim value2 As Double
        Dim bifuel_type As BIFUEL_TYPE
        Dim fuel_id1 As FUELS
        Dim fuel_id2 As FUELS
        Dim veh_id1 As Int16
        Dim veh_id2 As Int16
        Dim fuel_calculated1 As fuel_calculated
        Dim fuel_calculated2 As fuel_calculated

        For Each rowv As DataRow In PROJECT.tE_VEHICLES.Select("", "", DataViewRowState.OriginalRows)
            veh_id1 = rowv("VEH_ID", DataRowVersion.Original)
            bifuel_type = PROJECT.bifuel_funcs.get_type(veh_id1)

            ' base vehicle values
            If bifuel_type = BIFUEL_TYPE.NO Then
                fuel_id1 = PROJECT.bifuel_funcs.get_fuel(veh_id1)
                fuel_calculated1 = New fuel_calculated(fuel_id1)
                ' Single-fuel vehicles scale mileage by their own fuel's correction alone.
                bifuel_perc = fuel_calculated1.energy_correction
            Else
                fuel_id1 = PROJECT.bifuel_funcs.get_fuel(veh_id1)
                fuel_calculated1 = New fuel_calculated(fuel_id1)

                veh_id2 = PROJECT.bifuel_funcs.get_bifuel_pair(veh_id1)
                fuel_id2 = PROJECT.bifuel_funcs.get_fuel(veh_id2)
                fuel_calculated2 = New fuel_calculated(fuel_id2)

                If bifuel_type = BIFUEL_TYPE.PRIMARY Then
                    ' The key is vehicle, 1_FUEL_ID, 2_FUEL_ID, so a secondary vehicle's own fuel
                    ' is the last key part.
                    c1 = BASE.tC_INPUT_VEHICLES_BIFUELS.Rows.Find(New Object() {veh_id1, fuel_calculated1.id, fuel_calculated2.id})
                ElseIf bifuel_type = BIFUEL_TYPE.SECONDARY Then
                    c1 = BASE.tC_INPUT_VEHICLES_BIFUELS.Rows.Find(New Object() {veh_id1, fuel_calculated2.id, fuel_calculated1.id})
                End If

                input_vehicles_bifuels_rowa = c1
                input_vehicles_bifuels_rowp = PROJECT.row_funcs.get_proj_row(input_vehicles_bifuels_rowa, PROJECT.tE_INPUT_VEHICLES_BIFUELS)

                ' store the ratios before the correction
                If PROJECT.bifuel_funcs.get_type(veh_id1) = BIFUEL_TYPE.PRIMARY Then
                    ' value1 is always the share of this vehicle's own fuel and value2 that of its
                    ' pair, whichever column each is stored in.
                    value1 = PROJECT.row_funcs.get_proj_value(input_vehicles_bifuels_rowa, input_vehicles_bifuels_rowp, "1_BIFUEL_PERC", DataRowVersion.Original)
                    value2 = PROJECT.row_funcs.get_proj_value(input_vehicles_bifuels_rowa, input_vehicles_bifuels_rowp, "2_BIFUEL_PERC", DataRowVersion.Original)
                Else
                    value1 = PROJECT.row_funcs.get_proj_value(input_vehicles_bifuels_rowa, input_vehicles_bifuels_rowp, "2_BIFUEL_PERC", DataRowVersion.Original)
                    value2 = PROJECT.row_funcs.get_proj_value(input_vehicles_bifuels_rowa, input_vehicles_bifuels_rowp, "1_BIFUEL_PERC", DataRowVersion.Original)
                End If

                ' Bifuel vehicles scale mileage by the share-weighted corrections of both fuels.
                ' Example: shares 0.7 and 0.3 with corrections 1.1 and 0.9 give 0.77 + 0.27 =
                ' 1.04.
                bifuel_perc = value1 * fuel_calculated1.energy_correction + value2 * fuel_calculated2.energy_correction

                ' write out results
                If bifuel_type = BIFUEL_TYPE.PRIMARY Then
                    c2 = BASE.tC_INPUT_VEHICLES_BIFUELS.Rows.Find(New Object() {veh_id1, fuel_calculated1.id, fuel_calculated2.id})
                ElseIf bifuel_type = BIFUEL_TYPE.SECONDARY Then
                    c2 = BASE.tC_INPUT_VEHICLES_BIFUELS.Rows.Find(New Object() {veh_id1, fuel_calculated2.id, fuel_calculated1.id})
                End If

                input_vehicles_bifuels_rowa = c2
                input_vehicles_bifuels_rowp = PROJECT.row_funcs.get_proj_row(input_vehicles_bifuels_rowa, PROJECT.tE_INPUT_VEHICLES_BIFUELS)
                If input_vehicles_bifuels_rowp Is Nothing Then input_vehicles_bifuels_rowp = PROJECT.tE_INPUT_VEHICLES_BIFUELS.NewRow
                input_vehicles_bifuels_rowp("YEAR") = PROJECT.active_year.year_ID
                input_vehicles_bifuels_rowp("VEH_ID") = c2("VEH_ID")
                input_vehicles_bifuels_rowp("1_FUEL_ID") = c2("1_FUEL_ID")
                input_vehicles_bifuels_rowp("2_FUEL_ID") = c2("2_FUEL_ID")

                If bifuel_type = BIFUEL_TYPE.PRIMARY Then
                    ' Each new share is that fuel's corrected part of the total, e.g. 0.77/1.04 =
                    ' 0.740 and 0.260, so the pair always sums to 1.
                    input_vehicles_bifuels_rowp("1_BIFUEL_PERC") = value1 * fuel_calculated1.energy_correction / (value1 * fuel_calculated1.energy_correction + value2 * fuel_calculated2.energy_correction)
                    input_vehicles_bifuels_rowp("2_BIFUEL_PERC") = 1 - input_vehicles_bifuels_rowp("1_BIFUEL_PERC")
                ElseIf bifuel_type = BIFUEL_TYPE.SECONDARY Then
                    input_vehicles_bifuels_rowp("2_BIFUEL_PERC") = value1 * fuel_calculated1.energy_correction / (value1 * fuel_calculated1.energy_correction + value2 * fuel_calculated2.energy_correction)
                    input_vehicles_bifuels_rowp("1_BIFUEL_PERC") = 1 - input_vehicles_bifuels_rowp("2_BIFUEL_PERC")
                End If

                If input_vehicles_bifuels_rowp.RowState = DataRowState.Detached Then PROJECT.tE_INPUT_VEHICLES_BIFUELS.Rows.Add(input_vehicles_bifuels_rowp)
            End If

            ' give the intended value NaN or -1 causes problems to blending the mileage values with the inventory
            If (bifuel_perc = -1) Then bifuel_perc = 0

            ' mileage values
            c3 = BASE.tC_INPUT_VEHICLES_fleet.Rows.Find(New Object() {veh_id1})
            input_vehicles_fleet_rowa = c3
            input_vehicles_fleet_rowp = PROJECT.row_funcs.get_proj_row(input_vehicles_fleet_rowa, PROJECT.tE_INPUT_VEHICLES_fleet)

            Dim mileage As Double = PROJECT.row_funcs.get_proj_value(input_vehicles_fleet_rowa, input_vehicles_fleet_rowp, "MILEAGE", DataRowVersion.Original)
            Dim mileage_fleet As Double = PROJECT.row_funcs.get_proj_value(input_vehicles_fleet_rowa, input_vehicles_fleet_rowp, "FLEET_MILEAGE", DataRowVersion.Original)

            If input_vehicles_fleet_rowp Is Nothing Then input_vehicles_fleet_rowp = PROJECT.tE_INPUT_VEHICLES_fleet.NewRow
            input_vehicles_fleet_rowp("YEAR") = PROJECT.active_year.year_ID
            input_vehicles_fleet_rowp("VEH_ID") = input_vehicles_fleet_rowa("VEH_ID")
            ' Mileage and fleet mileage are scaled by the same factor.
            input_vehicles_fleet_rowp("MILEAGE") = mileage * bifuel_perc
            input_vehicles_fleet_rowp("FLEET_MILEAGE") = mileage_fleet * bifuel_perc

            If input_vehicles_fleet_rowp.RowState = DataRowState.Detached Then PROJECT.tE_INPUT_VEHICLES_fleet.Rows.Add(input_vehicles_fleet_rowp)

        Next

        PROJECT.tE_INPUT_VEHICLES_BIFUELS.AcceptChanges()
        PROJECT.tE_INPUT_VEHICLES_fleet.AcceptChanges()

        mileage_balanced = True
    End Sub

    Public Sub saveDataVeh()
        saveDataVeh("1_BIFUEL_PERC_FB", PROJECT.tE_INPUT_VEHICLES_BIFUELS)
        saveDataVeh("2_BIFUEL_PERC_FB", PROJECT.tE_INPUT_VEHICLES_BIFUELS)
        saveDataVeh("1_BLEND_PERC_FB", PROJECT.tE_INPUT_VEHICLES_BLENDS)
        saveDataVeh("2_BLEND_PERC_FB", PROJECT.tE_INPUT_VEHICLES_BLENDS)
        saveDataVeh("1_FOSSILBIO_PERC_FB", PROJECT.tE_INPUT_VEHICLES_BLENDS)
        saveDataVeh("2_FOSSILBIO_PERC_FB", PROJECT.tE_INPUT_VEHICLES_BLENDS)
        saveDataVeh("MILEAGE_FB", PROJECT.tE_INPUT_VEHICLES_fleet)
        saveDataVeh("FLEET_MILEAGE_FB", PROJECT.tE_INPUT_VEHICLES_fleet)
    End Sub

    Private Sub saveDataVeh(col_name As String, ByRef dataTableSource As DataTable)

        Dim dest_row As DataRow

        For Each source_row As DataRow In dataTableSource.Rows

            ' tH_FUEL_BALANCE has one row per VEH_ID. Each call fills one column, so values from
            ' the three source tables merge into the same vehicle row.
            dest_row = PROJECT.tH_FUEL_BALANCE.Rows.Find(source_row("VEH_ID"))
            If dest_row Is Nothing Then dest_row = PROJECT.tH_FUEL_BALANCE.NewRow

            dest_row("YEAR") = PROJECT.active_year.year_ID
            dest_row("VEH_ID") = source_row("VEH_ID")
            ' The source column is the destination name without "_FB", e.g. MILEAGE_FB takes
            ' MILEAGE.
            dest_row(col_name) = source_row(col_name.Replace("_FB", ""))

            If col_name = "MILEAGE_FB" Then
                ' Activity is population times mileage, and vehicles without a population get no
                ' ACTIVITY_FB.
                If source_row("POPULATION") Is DBNull.Value = False Then dest_row("ACTIVITY_FB") = source_row("POPULATION") * source_row("MILEAGE")
            End If

            If dest_row.RowState = DataRowState.Detached Then PROJECT.tH_FUEL_BALANCE.Rows.Add(dest_row)
        Next

        PROJECT.tH_FUEL_BALANCE.AcceptChanges()
    End Sub

    Public Sub revert_user_values()

        ' the original user blends are saved on the first execution of this class. 
        ' we use the the original values to reset PROJECT.tE_INPUT_VEHICLES_BLENDS
        PROJECT.tE_INPUT_VEHICLES_BLENDS.Clear()
        DATA_TABLES.merge_rows(PROJECT.tE_INPUT_VEHICLES_BLENDS, tE_INPUT_VEHICLES_BLENDS_undo.Select)
        tE_INPUT_VEHICLES_BLENDS_undo.Dispose()

        ' bifuels need to be reset as well
        PROJECT.tE_INPUT_VEHICLES_BIFUELS.Clear()
        DATA_TABLES.merge_rows(PROJECT.tE_INPUT_VEHICLES_BIFUELS, tE_INPUT_VEHICLES_BIFUELS_undo.Select)
        tE_INPUT_VEHICLES_BIFUELS_undo.Dispose()

        ' the mileage too is adjusted on bifuels / blends update, revert changes
        PROJECT.tE_INPUT_VEHICLES_fleet.Clear()
        DATA_TABLES.merge_rows(PROJECT.tE_INPUT_VEHICLES_fleet, tE_INPUT_VEHICLES_fleet_undo.Select)
        tE_INPUT_VEHICLES_fleet_undo.Dispose()

    End Sub

    Public Sub apply_undo()
        ' Restores the H tables copied in New, then disposes the copies.
        PROJECT.tH_FUEL.Clear()
        DATA_TABLES.merge_rows(PROJECT.tH_FUEL, tH_FUEL.Select)
        tH_FUEL.Dispose()

        PROJECT.tH_FUEL_BALANCE.Clear()
        DATA_TABLES.merge_rows(PROJECT.tH_FUEL_BALANCE, tH_FUEL_BALANCE.Select)
        tH_FUEL_BALANCE.Dispose()
    End Sub
End Class
