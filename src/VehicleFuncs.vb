''' <summary>
''' Builds vehicle selections and VEH_ID filter text over the project and base vehicle tables. Each
''' select_vehicles overload takes the choice in a different form: a category, one ID or an ID
''' array. It passes that choice with the year and clear flags to a new worker_vehicle_select and
''' calls its init. get_vehicle_filter turns the project's original vehicle rows into a filter
''' expression.
''' </summary>
Public Class VehicleFuncs

    Public Sub select_vehicles(Optional ByVal vehCats As VEH_CATS = VEH_CATS.ALL,
                                   Optional ByVal allYears As Boolean = False,
                               Optional ByVal clearOthers As Boolean = False)

        Dim selV As New worker_vehicle_select(vehCats, allYears, clearOthers)
        selV.init()
    End Sub

    Public Sub select_vehicles(ByVal vehID As Short,
                                   Optional ByVal allYears As Boolean = False,
                               Optional ByVal clearOthers As Boolean = False)

        Dim selV As New worker_vehicle_select(vehID, allYears, clearOthers)
        selV.init()
    End Sub

    Public Sub select_vehicles(ByVal vehIDs As Short(),
                               Optional ByVal allYears As Boolean = False,
                               Optional ByVal clearOthers As Boolean = False)
        Dim selV As New worker_vehicle_select(vehIDs, allYears, clearOthers)
        selV.init()
    End Sub
    ''' <summary>
    ''' Returns a space-padded clause so it can be spliced into larger filter text. Only
    ''' OriginalRows count, so rows added since the last accept are skipped. With extraFilter set, a
    ''' vehicle is kept only when exactly one tB_VEHICLES row matches its ID and the filter, and
    ''' duplicates are dropped. Keeping every base row gives VEH_ID &gt; -1, and keeping 3, 5 and 9
    ''' gives VEH_ID IN(3,5,9).
    ''' </summary>
    Public Function get_vehicle_filter(Optional ByVal extraFilter As String = "") As String
        Dim ret_val As String = ""
        Dim res As Object

        If PROJECT.tE_VEHICLES.Select("", "", DataViewRowState.OriginalRows).Length > 0 Then

            Dim selectedVehicles As Short() = {}
            For Each row_vehicles In PROJECT.tE_VEHICLES.Select("", "", DataViewRowState.OriginalRows)

                res = 1
                If extraFilter <> "" Then
                    res = BASE.tB_VEHICLES.Compute("COUNT(VEH_ID)", "VEH_ID = " & row_vehicles("VEH_ID", DataRowVersion.Original) & " AND (" & extraFilter & ")")
                End If

                If res = 1 Then
                    Dim veh_id = BASE.tB_VEHICLES.Rows.Find({row_vehicles("VEH_ID", DataRowVersion.Original)})
                    If Array.IndexOf(selectedVehicles, veh_id("VEH_ID")) < 0 Then
                        array_insert(selectedVehicles, veh_id("VEH_ID"))
                    End If
                End If
            Next

            If selectedVehicles.Length = BASE.tB_VEHICLES.Rows.Count Then
                ret_val = "VEH_ID > -1"
            Else
                ret_val = "VEH_ID IN(" & String.Join(",", selectedVehicles) & ")"
            End If
        Else
            ' When the project has no original vehicle rows, this fixed clause is returned instead
            ' of an IN list.
            ret_val = "VEH_ID = -666"
        End If

        Return " " & ret_val & " "
    End Function

End Class
