' Recalculates every vehicle for the active year on a background worker and rolls the calculated
' tables back if the run fails or is cancelled. The work step refuses to start while fuel balance
' is on with unrun changes. Otherwise it removes expression columns, snapshots the calculated
' tables with prepaire_undo, clears them and computes beta factors. For each vehicle it then runs
' a fixed chain of factor calculators followed by emission calculators, some of them gated by year
' flags, and add_sort then sets sort columns. The completion handler restores expression columns
' and either applies the snapshot or marks the year as run.
Imports System.ComponentModel
Imports COPERT.ERROR_LOGGER

Public Class worker_project_calc_year
    Inherits worker_base

    Private data_set_undo As DataSet

    ''' <summary>
    ''' Both constructors create hash_times, which the debug report at the end of the work step
    ''' reads.
    ''' </summary>
    Public Sub New()
        MyBase.New("Calculating", True, PROGRES_TYPE.PROJECT_CALC)
        hash_times = New Collections.Hashtable
    End Sub
    Public Sub New(status_message As String, supports_cancel As Boolean, progress_type As PROGRES_TYPE)
        MyBase.New(status_message, supports_cancel, progress_type)
        hash_times = New Collections.Hashtable
    End Sub

    Protected Overrides Sub BackworkerDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        '   check if there aret projects with changes in vehicles thst require fuel balance
        If active_year.fuel_balance AndAlso
           active_year.has_changes_torun_fuel Then
            Throw New worker_warning_error("Please run fuel balance first.")
        End If

        Dim drVehicles As DataRow
        Dim Veh As vehicle
        For Each DS In datasets_calculated
            expression_cols_remove(DS)
        Next
        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        '   'prepaire the UNDO datset
        prepaire_undo()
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

        Dim calc_beta As New calc_factors_beta
        calc_beta.calc()
        calc_beta.Dispose()

        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        Dim calc_beta_veh As calc_factors_beta_veh
        Dim calc_MIL_dist As calc_mil_deg
        Dim calc_fuel_effect As calc_fuel_effect
        Dim calc_factors As calc_factors_hot
        Dim calc_factors_cold As calc_factors_cold
        Dim calc_factors_evap As calc_factors_evap
        Dim calc_factors_AC As calc_factors_ac
        Dim calc_factors_lube As calc_factors_lube

        Dim calc_em As calc_emissions_hot
        Dim calc_em_cold As calc_emissions_cold
        Dim calc_em_evap As calc_emissions_evap
        Dim calc_em_ac As calc_emissions_ac
        Dim calc_em_lube As calc_emissions_lube
        Dim calc_em_PMnon_ex As calc_emissions_nonex_PM
        Dim calc_em_NMVOC As calc_emissions_NMVOC
        Dim calc_em_SCR As calc_emissions_SCR
        Dim calc_em_EC As calc_emissions_EC
        ' Only committed vehicle rows are used. VEH_ID comes from the original row version and is
        ' converted to Int16 for the vehicle constructor.
        For Each drVehicles In tE_VEHICLES.Select("", "", DataViewRowState.OriginalRows)

            Veh = New vehicle(Convert.ToInt16(drVehicles("VEH_ID", DataRowVersion.Original)))

            '   calculate the factors for the vehicle
            calc_beta_veh = New calc_factors_beta_veh(Veh)
            calc_beta_veh.calc()
            calc_beta_veh.Dispose()

            calc_MIL_dist = New calc_mil_deg(Veh)
            calc_MIL_dist.calc()
            calc_MIL_dist.Dispose()

            calc_MIL_dist = New calc_mil_deg(Veh)
            calc_MIL_dist.calc()
            calc_MIL_dist.Dispose()

            calc_fuel_effect = New calc_fuel_effect(Veh)
            calc_fuel_effect.calc()
            calc_fuel_effect.Dispose()


            calc_factors = New calc_factors_hot(Veh)
            calc_factors.calc()
            calc_factors.Dispose()


            calc_factors_cold = New calc_factors_cold(Veh)
            calc_factors_cold.calc()
            calc_factors_cold.Dispose()

            ' Evaporative factors and emissions are skipped when bifuel_perc is 0 or below, or
            ' when the year has no_evap set. For example, bifuel_perc 0.3 with no_evap False runs
            ' both.
            If Veh.bifuel_perc > 0 AndAlso Not active_year.no_evap Then
                calc_factors_evap = New calc_factors_evap(Veh)
                calc_factors_evap.calc()
                calc_factors_evap.Dispose()
            End If

            ' The air-conditioning, lube and SCR steps each depend on their own year flag. For AC
            ' and for lube, the factor step and the emission step test the same flag, so they
            ' always run as a pair.
            If active_year.ac_effect Then
                calc_factors_AC = New calc_factors_ac(Veh)
                calc_factors_AC.calc()
                calc_factors_AC.Dispose()
            End If

            If active_year.lube_effect Then
                calc_factors_lube = New calc_factors_lube(Veh)
                calc_factors_lube.calc()
                calc_factors_lube.Dispose()
            End If
            '   calculate the emissions for the vehicle
            calc_em = New calc_emissions_hot(Veh)
            calc_em.calc()
            calc_em.Dispose()

            calc_em_cold = New calc_emissions_cold(Veh)
            calc_em_cold.calc()
            calc_em_cold.Dispose()
            If Veh.bifuel_perc > 0 AndAlso Not active_year.no_evap Then
                calc_em_evap = New calc_emissions_evap(Veh)
                calc_em_evap.calc()
                calc_em_evap.Dispose()
            End If

            If active_year.ac_effect Then
                calc_em_ac = New calc_emissions_ac(Veh)
                calc_em_ac.calc()
                calc_em_ac.Dispose()
            End If

            If active_year.lube_effect Then
                calc_em_lube = New calc_emissions_lube(Veh)
                calc_em_lube.calc()
                calc_em_lube.Dispose()
            End If

            ' Non-exhaust PM, NMVOC and EC emissions run for every vehicle, whatever the year
            ' flags say.
            calc_em_PMnon_ex = New calc_emissions_nonex_PM(Veh)
            calc_em_PMnon_ex.calc()
            calc_em_PMnon_ex.Dispose()

            calc_em_NMVOC = New calc_emissions_NMVOC(Veh)
            calc_em_NMVOC.calc()
            calc_em_NMVOC.Dispose()

            If active_year.scr_co2_effect Then
                calc_em_SCR = New calc_emissions_SCR(Veh)
                calc_em_SCR.calc()
                calc_em_SCR.Dispose()
            End If

            calc_em_EC = New calc_emissions_EC(Veh)
            calc_em_EC.calc()
            calc_em_EC.Dispose()


            ' One progress step per vehicle, with cancellation checked only after that vehicle's
            ' whole chain has finished.
            ProgVal += 1

            If backworker.CancellationPending Then
                e.Cancel = True
                Return
            End If

        Next

        '   set the sort columns for the calculated tables
        add_sort()

        ' Prints each hash_times entry as its share of the summed values together with its rounded
        ' value. For example, entries of 30 and 70 print as 30% and 70%, followed by a Total line
        ' of 100% and 100.
        If IN_DEBUG_MODE Then

            Dim times As String = ""
            Dim TOTAL As Double = 0
            Dim kvp As DictionaryEntry
            For Each kvp In hash_times
                TOTAL += kvp.Value
            Next

            For Each kvp In hash_times
                times &= kvp.Key & "   -   " & Math.Round((kvp.Value / TOTAL) * 100, 1) & "%   -   " & Math.Round(kvp.Value, 0) & vbNewLine
            Next
            times &= "Total   -   " & Math.Round((TOTAL / TOTAL) * 100, 1) & "%   -   " & Math.Round(TOTAL, 0) & vbNewLine

            Console.WriteLine(times)


        End If
        e.Result = ""

    End Sub


    ''' <summary>
    ''' Expression columns are added back on every outcome. An error or a cancel restores the
    ''' snapshot, while success records the run on the year and raises Changed.
    ''' </summary>
    Protected Overrides Sub BackworkerFinished(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        '   add expression colums
        For Each DS In datasets_calculated
            expression_cols_add(DS)
        Next

        '   show error/warning
        If e.Error IsNot Nothing Then
            LOG(e.Error, "Calculate project")
            apply_undo()
            ErrorMessage("Error while calculating year.", e.Error)
        ElseIf e.Cancelled Then
            apply_undo()
        Else
            active_year.just_ran()
            Changed()
        End If

    End Sub

    ''' <summary>
    ''' For tI_DATASET, only the active year's rows are copied, for example with "YEAR = 5" when
    ''' year_ID is 5; other calculated tables are copied whole. The copies are keyed by table name,
    ''' which apply_undo relies on, so table names across datasets_calculated must be distinct for
    ''' Tables.Add to accept them.
    ''' </summary>
    Public Sub prepaire_undo()
        data_set_undo = New DataSet("UNDO")
        Dim DS As DataSet
        Dim DT As DataTable
        For Each DS In datasets_calculated
            For Each DT In DS.Tables
                If DS Is tI_DATASET Then
                    data_set_undo.Tables.Add(datatable_copy_datatable(DT, "YEAR = " & active_year.year_ID, ""))
                Else
                    data_set_undo.Tables.Add(DT.Copy)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Does nothing if no snapshot was taken. Otherwise it clears the calculated tables, merges the
    ''' snapshot rows back into each table except tH_FUEL and tH_FUEL_BALANCE, and accepts changes
    ''' so the restored rows are no longer marked as edits.
    ''' </summary>
    Public Sub apply_undo()
        If data_set_undo Is Nothing Then Return
        clear_calculated_tables()
        Dim DS As DataSet
        Dim DT As DataTable
        For Each DS In datasets_calculated
            For Each DT In DS.Tables
                If Not DT Is tH_FUEL AndAlso Not DT Is tH_FUEL_BALANCE Then merge_rows(DT, data_set_undo.Tables(DT.TableName).Select())
            Next
            DS.AcceptChanges()
        Next
    End Sub
    ''' <summary>
    ''' For tI_DATASET, only the active year's rows are removed, so other years are kept; other
    ''' datasets are emptied, except for tH_FUEL and tH_FUEL_BALANCE. AcceptChanges on each dataset
    ''' commits the removals, so deleted rows do not linger as pending deletions.
    ''' </summary>
    Protected Sub clear_calculated_tables()

        Dim DS As DataSet
        Dim DT As DataTable
        For Each DS In datasets_calculated
            For Each DT In DS.Tables
                If DS Is tI_DATASET Then
                    remove_rows(DT, "YEAR = " & active_year.year_ID)
                Else
                    If Not DT Is tH_FUEL AndAlso Not DT Is tH_FUEL_BALANCE Then DT.Clear()
                End If
            Next
            DS.AcceptChanges()
        Next
        DS = Nothing
        DT = Nothing

    End Sub

    ''' <summary>
    ''' Ensures tH_EMISSIONS has a row for the vehicle for each pollutant and each emission type
    ''' other than NONE; the Find key order is emission, vehicle id, pollutant. A missing row is
    ''' created with the active year and DBNull in every mode's "_EMISSIONS" column, then accepted
    ''' so it counts as unchanged.
    ''' </summary>
    Private Sub add_rest_of_veh_pol_rows(ByRef vehicle As vehicle)
        Dim drEmission As DataRow
        For Each Pol In [Enum].GetValues(GetType(POLLUTANTS))
            For Each em In [Enum].GetValues(GetType(EMISSIONS)).Cast(Of EMISSIONS).Where(Function(z) Not z.Equals(EMISSIONS.NONE))
                drEmission = tH_EMISSIONS.Rows.Find({em, vehicle.id, Pol})
                If drEmission Is Nothing Then
                    drEmission = tH_EMISSIONS.NewRow
                    drEmission("YEAR") = active_year.year_ID
                    drEmission("EMISSION_ID") = em
                    drEmission("VEH_ID") = vehicle.id
                    drEmission("POLLUTANT_ID") = Pol
                    For Each mode In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                        drEmission(row_funcs.mode_str_by_id(mode) & "_EMISSIONS") = DBNull.Value
                    Next
                    tH_EMISSIONS.Rows.Add(drEmission)
                    drEmission.AcceptChanges()
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every table in tF_DATASET except tF_EF_HOT_BASE gets sort columns from the sorting helper.
    ''' </summary>
    Protected Sub add_sort()

        For Each DT As DataTable In tF_DATASET.Tables
            If DT Is tF_EF_HOT_BASE Then Continue For
            Dim sort_cols As New sorting(DT)
            sort_cols.add_sort_cols()
            sort_cols = Nothing
        Next
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The guard makes later calls no-ops. The snapshot is emptied and committed before it is
        ' disposed.
        If Not Me.disposedValue Then
            If data_set_undo IsNot Nothing Then
                data_set_undo.Clear()
                data_set_undo.AcceptChanges()
                data_set_undo.Dispose()
                data_set_undo = Nothing
            End If

            GC.Collect()
            GC.WaitForPendingFinalizers()
            MyBase.Dispose(disposing)
        End If
        Me.disposedValue = True
    End Sub

#End Region

End Class
