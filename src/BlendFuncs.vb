''' <summary>
''' Fills per-vehicle blend shares from default fuel-blend parameters and answers which fuels,
''' vehicles and blend IDs belong together. main_blends walks the vehicles whose fuel has several
''' blends (from get_ids_string, get_ids and get_fuels) and writes two blend slots for each into the
''' base vehicle-blend table and, when it exists, the projection table. Slot values come from
''' get_fuel_default_blend_id and get_fuel_default_blend_perc, which both read the default-blend row
''' keyed by fuel and segment. supports_blends and get_fuels share one rule: a fuel with more than
''' one blend row counts as blended.
''' </summary>
Public NotInheritable Class BlendFuncs

    Public Sub main_blends()


        Dim fuel_row, blend_row, blend_veh_BASE, blend_veh_PROJ, vehicle_row_BASE As DataRow
        Dim fuel_id As FUELS

        Dim default_blend_id As Int16

        Dim jj As Integer

        For Each fuel_row In tA_FUEL.Rows

            ' Only vehicles whose fuel has more than one blend are visited, and the fuel check
            ' below pairs each one with its own fuel row.
            For Each vehicle_row_BASE In tB_VEHICLES.Select("VEH_ID IN(" & blend_funcs.get_ids_string(True) & ")")

                fuel_id = bifuel_funcs.get_fuel(vehicle_row_BASE)

                If fuel_id = fuel_row("FUEL_ID") Then

                    blend_veh_BASE = tC_INPUT_VEHICLES_BLENDS.Rows.Find(vehicle_row_BASE("VEH_ID"))

                    ' Slots 1 and 2 fill the columns "1_BLEND_PERC"/"1_FOSSILBIO_PERC" and
                    ' "2_BLEND_PERC"/"2_FOSSILBIO_PERC"; when the slot's blend row is missing,
                    ' both of its columns are set to DBNull.
                    For jj = 1 To 2


                        default_blend_id = get_fuel_default_blend_id(fuel_id, vehicle_row_BASE("SEGMENT_ID"), jj)

                        blend_row = tA_BLEND.Rows.Find(default_blend_id)

                        ' CObj gives both If branches the Object type, so DBNull.Value and the
                        ' Double share can be mixed.
                        blend_veh_BASE(jj & "_BLEND_PERC") = If(blend_row Is Nothing, DBNull.Value, CObj(get_fuel_default_blend_perc(fuel_id, vehicle_row_BASE("SEGMENT_ID"), jj)))
                        ' The stored value is the complement of the blend's FOSSILBIO_PERC, so
                        ' 0.05 is written as 0.95.
                        blend_veh_BASE(jj & "_FOSSILBIO_PERC") = If(blend_row Is Nothing, DBNull.Value, 1 - blend_row("FOSSILBIO_PERC"))

                    Next

                    If tE_INPUT_VEHICLES_BLENDS IsNot Nothing Then

                        blend_veh_PROJ = tE_INPUT_VEHICLES_BLENDS.Rows.Find(vehicle_row_BASE("VEH_ID"))

                        ' A vehicle without a projection row gets a new detached row, which is
                        ' filled below and added to the table only at the end.
                        If blend_veh_PROJ Is Nothing Then blend_veh_PROJ = tE_INPUT_VEHICLES_BLENDS.NewRow

                        blend_veh_PROJ("YEAR") = active_year.year_ID
                        blend_veh_PROJ("VEH_ID") = vehicle_row_BASE("VEH_ID")

                        For jj = 1 To 2

                            default_blend_id = get_fuel_default_blend_id(fuel_id, vehicle_row_BASE("SEGMENT_ID"), jj)

                            blend_row = tA_BLEND.Rows.Find(default_blend_id)

                            blend_veh_PROJ(jj & "_BLEND_PERC") = If(blend_row Is Nothing, DBNull.Value, CObj(get_fuel_default_blend_perc(fuel_id, vehicle_row_BASE("SEGMENT_ID"), jj)))
                            blend_veh_PROJ(jj & "_FOSSILBIO_PERC") = If(blend_row Is Nothing, DBNull.Value, 1 - blend_row("FOSSILBIO_PERC"))

                        Next

                        If blend_veh_PROJ.RowState = DataRowState.Detached Then tE_INPUT_VEHICLES_BLENDS.Rows.Add(blend_veh_PROJ)

                    End If

                End If

            Next

        Next


    End Sub

    Public Function get_fuel_default_blend_id(fuelId As FUELS, segmentId As Int16, Optional index As Int32 = 1) As Int16
        Dim data_row = tB_PARAMS_DEFAULT_FUELBLENDS.Rows.Find(New Object() {fuelId, segmentId})
        ' The column name is built from index, so 1 reads "1_BLEND_ID" and 2 reads "2_BLEND_ID".
        Dim value As Int16 = row_funcs.get_proj_value(data_row, tE_PARAMS_DEFAULT_FUELBLENDS, index & "_BLEND_ID")
        Return value
    End Function

    Public Function get_fuel_default_blend_perc(fuelId As FUELS, segmentId As Int16, Optional index As Int32 = 1) As Double

        Dim data_row = tB_PARAMS_DEFAULT_FUELBLENDS.Rows.Find(New Object() {fuelId, segmentId})

        Dim value As Double = row_funcs.get_proj_value(data_row, tE_PARAMS_DEFAULT_FUELBLENDS, "BLEND_PERC")

        ' Both slots share one BLEND_PERC column: slot 1 gets it as is and any other index gets
        ' its complement, so 0.9 gives 0.9 and 0.1.
        If index = 1 Then
            Return value
        Else
            Return 1 - value
        End If

    End Function


    Public Function get_ids_string(hasBlends As Boolean) As String
        Dim ids() As Int16 = get_ids(hasBlends)
        ' An empty list gives -666, so "VEH_ID IN(...)" filters stay valid and match no vehicle.
        If ids.Length = 0 Then Return "-666"
        Return String.Join(",", ids)
    End Function

    Public Function get_ids(hasBlends As Boolean) As Int16()

        Dim list() As Int16 = {}
        Dim vehicle_row As DataRow
        Dim fuel_id As FUELS
        Dim fuels() As FUELS = get_fuels(hasBlends)

        For Each vehicle_row In tB_VEHICLES.Rows
            fuel_id = bifuel_funcs.get_fuel(vehicle_row)
            If Array.IndexOf(fuels, fuel_id) > -1 Then
                array_insert(Of Int16)(list, vehicle_row("VEH_ID"))
            End If
        Next


        Return list.Distinct.ToArray


    End Function

    Public Function get_fuels(hasBlends As Boolean) As FUELS()

        Dim values() As FUELS = {}
        Dim filter As String

        If hasBlends Then
            filter = "BLEND_ID > 1"
        Else
            filter = "BLEND_ID <= 1"
        End If

        ' With the COUNT aggregate on BLEND_ID, the filter keeps fuels with more than one blend
        ' row when hasBlends is set, otherwise fuels with at most one.
        For Each row As DataRow In group_by(tA_BLEND, {"FUEL_ID"}, {"BLEND_ID"}, AGGREGATES.COUNT).Select(filter)
            array_insert(Of FUELS)(values, row("FUEL_ID"))
        Next

        Return values

    End Function

    Public Function supports_blends(fuelId As FUELS) As Boolean
        Return tA_BLEND.Compute("COUNT(BLEND_ID)", "FUEL_ID = " & fuelId) > 1
    End Function

    Public Function is_blend_ok(ByRef dataRow As DataRow, blendId As Int16) As Boolean

        ' Rows from tables without a VEH_ID column carry no vehicle, so any blend is accepted for
        ' them.
        If dataRow.Table.Columns.Contains("VEH_ID") = False Then Return True

        Dim vehRow As DataRow

        ' A vehicle row is checked directly, while any other row is resolved to its vehicle
        ' through VEH_ID.
        If dataRow.Table Is tB_VEHICLES Then
            vehRow = dataRow
        Else
            vehRow = tB_VEHICLES.Rows.Find(dataRow("VEH_ID"))
        End If

        Dim fuelId As FUELS = bifuel_funcs.get_fuel(vehRow)

        Dim blendRow As DataRow = tA_BLEND.Rows.Find(blendId)

        ' Returns true only when the blend exists and belongs to the vehicle's fuel.
        Return blendRow IsNot Nothing AndAlso blendRow("FUEL_ID") = fuelId

    End Function

End Class
