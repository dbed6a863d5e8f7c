''' <summary>
''' Shared base for the emission calculators tied to one vehicle. Subclasses override calc and
''' report each computed amount through add_emission. add_emission validates and scales the amount,
''' then adds it into two in-memory result tables: tH_EMISSIONS per vehicle, and tI_EMISSIONS
''' aggregated by year, category, fuel label and segment. A TSP amount from sources other than tyre,
''' brake wear and road abrasion is also copied to PM2.5 and PM10 rows through CloneRow.
''' GetCalcEmissions reads totals back from tH_EMISSIONS, and emissionId sets the emission kind of
''' every row this instance writes.
''' </summary>
Friend MustInherit Class calc_emissions_base
    Inherits kernel_base_veh

    ''' <summary>
    ''' Part of every result key; the one-argument constructor leaves it at 0.
    ''' </summary>
    Protected emissionId As EMISSIONS

    Public Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
        emissionId = 0
    End Sub
    Public Sub New(vehicle As vehicle, emissionId As EMISSIONS)
        MyBase.New(vehicle)
        Me.emissionId = emissionId
    End Sub
    ''' <summary>
    ''' Calculates emissions based on what kind of is its connected.
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overrides Sub calc()
    End Sub
    ''' <summary>
    ''' Amounts accumulate per mode column, so calling twice for the same emission, vehicle,
    ''' pollutant and mode sums the values instead of replacing them.
    ''' </summary>
    Protected Sub add_emission(modeId As MODES, polId As POLLUTANTS, val As Object)

        'test if values are ok
        If Not (val IsNot DBNull.Value AndAlso Not val < 0 AndAlso Not Double.IsNaN(val) AndAlso Not Double.IsInfinity(val)) OrElse vehicle.speed_by_mode(modeId) = 0 Then
            val = 0
        End If

        Dim d As DataRow
        Dim tech_idTmp As Short

        'select CONVERSION factor

        Select Case polId
            ' EC and any pollutant not listed in the next case are scaled by 0.000001, the listed
            ' ones by 0.001; a CO2 amount of 2500 is stored as 2.5.
            Case POLLUTANTS.EC
                val *= 0.000001
            Case POLLUTANTS.CO2, POLLUTANTS.CH4, POLLUTANTS.N2O, POLLUTANTS.NOx, POLLUTANTS.NH3, POLLUTANTS.CO, POLLUTANTS.VOC, POLLUTANTS.PM, POLLUTANTS.PM10, POLLUTANTS.PM25, POLLUTANTS.TSP
                val *= 0.001
            Case Else 'NOT set yet
                val *= 0.000001
        End Select

        ' For the secondary side of a bifuel vehicle, rows are keyed under bifuel_id instead of
        ' the vehicle id.
        If Not vehicle.bifuel_type.Equals(BIFUEL_TYPE.SECONDARY) Then
            tech_idTmp = vehicle.id
        Else
            tech_idTmp = vehicle.bifuel_id
        End If
        ' PM is stored under TSP, so the lookup, the new row and the PM2.5/PM10 copies below all
        ' use TSP.
        If polId = POLLUTANTS.PM Then polId = POLLUTANTS.TSP
        d = PROJECT.tH_EMISSIONS.Rows.Find({emissionId, tech_idTmp, polId})
        If d Is Nothing Then
            d = PROJECT.tH_EMISSIONS.NewRow
            d("YEAR") = PROJECT.active_year.year_ID
            d("EMISSION_ID") = emissionId
            d("VEH_ID") = tech_idTmp
            d("POLLUTANT_ID") = polId
            PROJECT.tH_EMISSIONS.Rows.Add(d)
        End If
        ' The column is chosen from the mode name plus _EMISSIONS; a DBNull cell is set rather
        ' than added to.
        If d(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") Is DBNull.Value Then
            d(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") = val
        Else
            d(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") += val
        End If
        ' AcceptChanges after each write leaves the row Unchanged, with its Original version equal
        ' to the current total.
        d.AcceptChanges()
        ' The copies take the whole row including the running total, so PM2.5 and PM10 mirror TSP
        ' rather than accumulate on their own.
        If polId = POLLUTANTS.TSP AndAlso Not emissionId = EMISSIONS.TYRE _
            AndAlso Not emissionId = EMISSIONS.BRAKE_WEAR _
            AndAlso Not emissionId = EMISSIONS.ROAD_ABRASION Then
            Dim tempPollutants() As POLLUTANTS = {POLLUTANTS.PM25, POLLUTANTS.PM10}
            For Each tempPol In tempPollutants
                CloneRow(d, "POLLUTANT_ID", tempPol)
            Next
        End If

        ' Same accumulation on the aggregate table, whose key adds the active year and the
        ' vehicle's category, fuel label and segment, so several vehicles sum into one row.
        d = PROJECT.tI_EMISSIONS.Rows.Find({PROJECT.active_year.year_ID, emissionId, vehicle.category_id, vehicle.fuel_label_id, vehicle.segment_id, polId})
        If d Is Nothing Then
            d = PROJECT.tI_EMISSIONS.NewRow
            d("YEAR") = PROJECT.active_year.year_ID
            d("EMISSION_ID") = emissionId
            d("CATEGORY_ID") = vehicle.category_id
            d("FUEL_LABEL_ID") = vehicle.fuel_label_id
            d("SEGMENT_ID") = vehicle.segment_id
            d("POLLUTANT_ID") = polId
            PROJECT.tI_EMISSIONS.Rows.Add(d)
        End If
        If d(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") Is DBNull.Value Then
            d(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") = val
        Else
            d(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") += val
        End If
        d.AcceptChanges()
        If polId = POLLUTANTS.TSP AndAlso Not emissionId = EMISSIONS.TYRE _
             AndAlso Not emissionId = EMISSIONS.BRAKE_WEAR _
             AndAlso Not emissionId = EMISSIONS.ROAD_ABRASION Then
            Dim tempPollutants() As POLLUTANTS = {POLLUTANTS.PM25, POLLUTANTS.PM10}
            For Each tempPol In tempPollutants
                CloneRow(d, "POLLUTANT_ID", tempPol)
            Next
        End If


    End Sub
    ''' <summary>
    ''' Creates or overwrites the row whose key equals dataRow's key with colName changed to val,
    ''' copying every other cell from dataRow.
    ''' </summary>
    Private Sub CloneRow(ByRef dataRow As DataRow, colName As String, val As Object)
        Dim arrayTemp() As Object = CType(dataRow.ItemArray.Clone, Object())
        arrayTemp(dataRow.Table.Columns(colName).Ordinal) = val

        ' Columns are visited from the highest ordinal down, so removing one never shifts the
        ' indexes still to be visited; what remains are the key values in column order, which is
        ' the order Find receives them.
        dataRow.Table.Columns.Cast(Of DataColumn)().OrderByDescending(Function(col) col.Ordinal).ToList.ForEach(
            Sub(c)
                If Not c.Table.PrimaryKey.Contains(c.Table.Columns(c.ColumnName)) Then
                    arrayTemp = FUNCS.array_remove_at(arrayTemp, c.Ordinal)
                End If
            End Sub)

        Dim dataRowTemp As DataRow = dataRow.Table.Rows.Find(arrayTemp)
        If dataRowTemp Is Nothing Then dataRowTemp = dataRow.Table.NewRow
        ' The full array is rebuilt because the one used for Find was trimmed to key columns; an
        ' existing target's values are replaced, not added to.
        arrayTemp = CType(dataRow.ItemArray.Clone, Object())
        arrayTemp(dataRow.Table.Columns(colName).Ordinal) = val
        dataRowTemp.ItemArray = arrayTemp
        ' Only a newly created row is added, since a found row is already in the table.
        If dataRowTemp.RowState = DataRowState.Detached Then dataRow.Table.Rows.Add(dataRowTemp)
        dataRowTemp.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Gets calculated emissions from table H_EMISSIONS
    ''' </summary>
    ''' <param name="emissionId"></param>
    ''' <param name="modeId"></param>
    ''' <param name="pollutantId"></param>
    ''' <returns>Returns Nothing if no data found</returns>
    ''' <remarks></remarks>
    Friend Function GetCalcEmissions(emissionId As EMISSIONS, modeId As MODES, pollutantId As POLLUTANTS) As Double?
        ' Wraps the single id in a list and defers to the list overload.
        Return GetCalcEmissions(New List(Of EMISSIONS) From {emissionId}, modeId, pollutantId)
    End Function
    ''' <summary>
    ''' Sums the mode column across the given emission ids for this vehicle and pollutant. If TYRE
    ''' holds 1.2 and BRAKE_WEAR is missing or DBNull, the result is 1.2. If no id has a value, the
    ''' result stays Nothing rather than 0.
    ''' </summary>
    Friend Function GetCalcEmissions(emissionIds As List(Of EMISSIONS), modeId As MODES, pollutantId As POLLUTANTS) As Double?
        Dim r As DataRow
        GetCalcEmissions = Nothing
        For Each emissionId As EMISSIONS In emissionIds
            ' Rows are looked up by vehicle.id only, and add_emission stored PM amounts under TSP.
            r = PROJECT.tH_EMISSIONS.Rows.Find({emissionId, Me.vehicle.id, pollutantId})
            If Not r Is Nothing Then
                If Not r(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") Is DBNull.Value Then
                    If Not GetCalcEmissions.HasValue Then GetCalcEmissions = 0
                    GetCalcEmissions += CDbl(r(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS"))
                End If
            End If
        Next
    End Function

End Class
