' Runs the fuel balance for the active year on a background worker. The work step snapshots the
' calculated tables, clears them and recomputes beta factors. For every vehicle it then runs the
' hot, cold, evaporative and optional air-conditioning factor and emission calculators in
' fuel-balance mode before handing the vehicle to fuel_balance.calc_vehicle, and
' fuel_balance.step_2 finishes once all vehicles are done. The completion handler reverts user
' values, restores the snapshot and puts expression columns back; on error or cancel it also rolls
' back fuel_balance's own changes.
Imports System.ComponentModel
Imports COPERT.ERROR_LOGGER

Public Class worker_project_calc_fuel
    Inherits worker_project_calc_year

    Private data_set_undo As DataSet

    Dim fuel_balance As fuel_balance
    ''' <summary>
    ''' Passed unchanged to fuel_balance.step_2 once all vehicles have been processed.
    ''' </summary>
    Dim first_run As Boolean
    Public Sub New(Optional first_run As Boolean = False)
        MyBase.New("Fuel balance", True, PROGRES_TYPE.PROJECT_CALC_FUEL_BALANCE)
        Me.first_run = first_run
    End Sub

    Protected Overrides Sub BackworkerDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If
        ' Expression columns come off before anything is snapshotted or cleared, and
        ' BackworkerFinished adds them back on every outcome.
        For Each DS In datasets_calculated
            expression_cols_remove(DS)
        Next
        ' With fuel balance off, no tables are touched, but progress still advances by 4 plus
        ' vehicle_count, mirroring the four step increments and the per-vehicle increments of the
        ' full path. Because no snapshot is taken on this path, apply_undo later returns at once.
        If Not active_year.fuel_balance Then
            ProgVal += 4
            If backworker.CancellationPending Then
                e.Cancel = True
                Return
            End If
            ProgVal += vehicle_count
            If backworker.CancellationPending Then
                e.Cancel = True
                Return
            End If
            Return
        End If

        '   prepaire the UNDO datset
        prepaire_undo()
        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        '   initialize the fuel balance class
        fuel_balance = New fuel_balance
        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        '   clear the calculated tabled
        clear_calculated_tables()
        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        '   Calculate BETA factors fuel <>
        Dim calc_beta As New calc_factors_beta
        calc_beta.calc()
        calc_beta.Dispose()
        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        Dim drVehicles As DataRow
        Dim Veh As vehicle
        ' OriginalRows walks the committed vehicle list, so rows added since the last
        ' AcceptChanges are left out. VEH_ID is read from the original row version, so pending
        ' edits do not change which vehicle is calculated.
        For Each drVehicles In tE_VEHICLES.Select("", "", DataViewRowState.OriginalRows)
            Veh = New vehicle(drVehicles("VEH_ID", DataRowVersion.Original))
            Dim calc_factors As calc_factors_hot
            Dim calc_cold As calc_factors_cold
            Dim calc_evap As calc_factors_evap
            Dim calc_ac As calc_factors_ac
            Dim calc_em As calc_emissions_hot
            Dim calc_em_cold As calc_emissions_cold
            Dim calc_em_evap As calc_emissions_evap
            Dim calc_em_ac As calc_emissions_ac
            '   calculate the factors for the vehicle
            calc_factors = New calc_factors_hot(Veh)
            ' Every calculator in this loop is flagged is_fuel_balance and disposed right after
            ' calc, and a vehicle's factors are computed before its emissions.
            calc_factors.is_fuel_balance = True
            calc_factors.calc()
            calc_factors.Dispose()

            calc_cold = New calc_factors_cold(Veh)
            calc_cold.is_fuel_balance = True
            calc_cold.calc()
            calc_cold.Dispose()

            calc_evap = New calc_factors_evap(Veh)
            calc_evap.is_fuel_balance = True
            calc_evap.calc()
            calc_evap.Dispose()

            If active_year.ac_effect Then
                calc_ac = New calc_factors_ac(Veh)
                calc_ac.is_fuel_balance = True
                calc_ac.calc()
                calc_ac.Dispose()
            End If
            '   calculate the emissions for the vehicle
            calc_em = New calc_emissions_hot(Veh)
            calc_em.is_fuel_balance = True
            calc_em.calc()
            calc_em.Dispose()

            calc_em_cold = New calc_emissions_cold(Veh)
            calc_em_cold.is_fuel_balance = True
            calc_em_cold.calc()
            calc_em_cold.Dispose()

            calc_em_evap = New calc_emissions_evap(Veh)
            calc_em_evap.is_fuel_balance = True
            calc_em_evap.calc()
            calc_em_evap.Dispose()

            If active_year.ac_effect Then
                calc_em_ac = New calc_emissions_ac(Veh)
                calc_em_ac.is_fuel_balance = True
                calc_em_ac.calc()
                calc_em_ac.Dispose()
            End If

            ' Runs only after all of this vehicle's factor and emission calculators have finished.
            fuel_balance.calc_vehicle(Veh)

            ProgVal += 1
            If backworker.CancellationPending Then
                e.Cancel = True
                Return
            End If
        Next

        fuel_balance.step_2(first_run)
        '   set the sort columns for the calculated tables
        add_sort()
        e.Result = ""

    End Sub

    Protected Overrides Sub BackworkerFinished(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)


        ' fuel_balance is Nothing when DoWork returned early, either because fuel balance was off
        ' or because the run was cancelled before the object was created; that is why this check
        ' and the ones below exist.
        If fuel_balance IsNot Nothing Then fuel_balance.revert_user_values()

        '   apply undo
        apply_undo()

        '   add expression columns
        For Each DS In datasets_calculated
            expression_cols_add(DS)
        Next
        '   show error/warning
        If e.Error IsNot Nothing Then
            LOG(e.Error, "Calculate fuel")
            ' On error or cancel, fuel_balance also undoes its own changes, after the table
            ' snapshot is back in place.
            If fuel_balance IsNot Nothing Then fuel_balance.apply_undo()
            ErrorMessage("Error while calculating fuel balance.", e.Error)
        ElseIf e.Cancelled Then
            If fuel_balance IsNot Nothing Then fuel_balance.apply_undo()
        Else
            ' Also reached when fuel balance is off, since that path returns without an error or a
            ' cancel.
            active_year.just_ran_fuel()
            Changed()
        End If
        fuel_balance = Nothing
    End Sub

End Class
