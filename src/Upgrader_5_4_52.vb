' Upgrades a project to 5.4.52 and stamps that version only after every update has run.
' ClearVehicles runs first. The step then drops H_EMISSIONS_OTHERFOSSIL if it exists, and replaces
' H_ENERGY_FUEL with a new H_ENERGY_BREAKDOWN table only when H_ENERGY_BREAKDOWN does not exist
' yet. Finally it rebalances the per-year technology shares in E_INPUT_VEHICLES_TECHS, so that no
' share remains in a slot beyond a vehicle's last defined technology. The INFORMATION_SCHEMA
' checks let the step run against databases that already partly match the new schema.
Imports COPERT.FUNCS
Imports System.Data
Imports COPERT.PROJECT

Public Class Upgrader_5_4_52
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        Dim returnVersionObj As New VersionObj("5.4.52")
        ClearVehicles()
        Update_H_EMISSIONS_OTHERFOSSIL()
        Update_H_ENERGY_BREAKDOWN()
        Update_tE_INPUT_VEHICLES_TECHS()
        SetEqualVersion(returnVersionObj.VerString)
        Return returnVersionObj
    End Function

    Private Sub Update_H_EMISSIONS_OTHERFOSSIL()
        ' The existence lookup makes the DROP conditional, so a missing table is simply skipped.
        Dim dt_row_test As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'H_EMISSIONS_OTHERFOSSIL'")
        If dt_row_test.Rows.Count > 0 Then
            ExecSql("DROP TABLE [H_EMISSIONS_OTHERFOSSIL]")
        End If
        dt_row_test.Dispose()
    End Sub

    Private Sub Update_H_ENERGY_BREAKDOWN()
        Dim dt_row_test As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'H_ENERGY_BREAKDOWN'")
        ' The whole block is skipped when H_ENERGY_BREAKDOWN already exists, so a rerun leaves
        ' both tables untouched.
        If dt_row_test.Rows.Count = 0 Then
            dt_row_test = GetData("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'H_ENERGY_FUEL'")
            If dt_row_test.Rows.Count > 0 Then
                ExecSql("DROP TABLE [H_ENERGY_FUEL]")
            End If

            ExecSql("            
               CREATE TABLE [H_ENERGY_BREAKDOWN] (
                  [YEAR] smallint NOT NULL
                , [VEH_ID] smallint NOT NULL
                , [EMISSION_ID] smallint NOT NULL
                , [FOSSILBIO_ID] smallint NOT NULL
                , [FUEL_FOSSILBIO_ID] smallint NOT NULL
                , [POLLUTANT_ID] smallint NOT NULL
                , [OP_EMISSIONS] float NOT NULL
                , [PK_EMISSIONS] float NOT NULL
                , [R_EMISSIONS] float NOT NULL
                , [H_EMISSIONS] float NOT NULL
                )
            ")
            ' The six-column key allows one row per year, vehicle, emission, fossil-bio and fuel
            ' fossil-bio combination, and pollutant.
            ExecSql("ALTER TABLE [H_ENERGY_BREAKDOWN] ADD CONSTRAINT [PK_H_ENERGY_BREAKDOWN] PRIMARY KEY ([YEAR],[VEH_ID],[EMISSION_ID],[FOSSILBIO_ID],[FUEL_FOSSILBIO_ID],[POLLUTANT_ID])")
        End If
        dt_row_test.Dispose()
    End Sub

    ''' <summary>
    ''' Each E_INPUT row is matched by year and by a vehicle that has technologies. Rows with no
    ''' input are skipped, and inputs for vehicles missing from tC_INPUT_VEHICLES_TECHS are deleted.
    ''' Any remaining row with a share set beyond its last technology slot has those extra shares
    ''' moved onto the earlier slots.
    ''' </summary>
    Private Sub Update_tE_INPUT_VEHICLES_TECHS()
        Dim dt_D_YEAR As DataTable = GetData("SELECT * FROM D_YEAR")
        dt_D_YEAR.PrimaryKey = {dt_D_YEAR.Columns("YEAR")}
        Dim dt_E_INPUT_VEHICLES_TECHS As DataTable = GetData("SELECT * FROM E_INPUT_VEHICLES_TECHS")
        dt_E_INPUT_VEHICLES_TECHS.PrimaryKey = {dt_E_INPUT_VEHICLES_TECHS.Columns("YEAR"), dt_E_INPUT_VEHICLES_TECHS.Columns("VEH_ID")}

        Dim dr_year As DataRow
        Dim dr_vehicles As DataRow
        Dim dr_vehicles_techs As DataRow
        Dim dr_input_vehicles_techs As DataRow
        For Each dr_year In dt_D_YEAR.Rows
            For Each dr_vehicles In BASE.tB_VEHICLES.Select("VEH_ID IN(" & tech_funcs.get_ids_string(True) & ")")
                dr_vehicles_techs = BASE.tC_INPUT_VEHICLES_TECHS.Rows.Find(New Object() {dr_vehicles("VEH_ID")})
                dr_input_vehicles_techs = dt_E_INPUT_VEHICLES_TECHS.Rows.Find(New Object() {dr_year("YEAR"), dr_vehicles("VEH_ID")})
                If dr_input_vehicles_techs Is Nothing Then
                    Continue For
                End If
                If dr_vehicles_techs Is Nothing Then
                    dr_input_vehicles_techs.Delete()
                    Continue For
                End If

                Dim tech_total As Double = 1.0

                Dim tech_index_last_input As Double = 0.0
                Dim index_last_tech As Integer
                Dim index_last_input As Integer
                ' index_last_tech is the highest slot holding a technology id; index_last_input is
                ' the highest slot holding a share.
                For i As Integer = 1 To 3
                    If Not dr_vehicles(i & "_TECH_ID") Is DBNull.Value Then
                        index_last_tech = i
                    End If
                    If Not dr_input_vehicles_techs(i & "_TECH_PERC") Is DBNull.Value Then
                        index_last_input = i
                    End If
                    If Not dr_input_vehicles_techs(i & "_TECH_PERC") Is DBNull.Value Then
                        tech_index_last_input += CDbl(dr_input_vehicles_techs(i & "_TECH_PERC"))
                    End If
                Next
                ' Only rows whose shares reach past the last technology slot need work, for
                ' example technologies in slots 1 and 2 with a share in slot 3.
                If Not index_last_tech < index_last_input Then
                    Continue For
                End If

                ' The sum of the shares up to the last technology slot becomes the denominator of
                ' the redistribution weights.
                tech_index_last_input = 0.0
                Dim kept_count As Integer = 0
                For index As Integer = 1 To index_last_tech
                    If Not dr_input_vehicles_techs(index & "_TECH_PERC") Is DBNull.Value Then
                        tech_index_last_input += CDbl(dr_input_vehicles_techs(index & "_TECH_PERC"))
                        kept_count += 1
                    End If
                Next
                Dim techs As New Dictionary(Of Short, Double)
                For index As Integer = 1 To index_last_tech
                    If Not dr_input_vehicles_techs(index & "_TECH_PERC") Is DBNull.Value Then
                        ' Each kept slot's weight is its share divided by the kept sum, or
                        ' 1/kept_count when that sum is 0. With shares of 0.3, 0.1 and 0.6 and
                        ' technologies in slots 1 and 2, the weights are 0.75 and 0.25.
                        techs.Add(CShort(index), If(tech_index_last_input = 0.0, 1.0 / kept_count, dr_input_vehicles_techs(index & "_TECH_PERC") / tech_index_last_input))
                    End If
                Next

                Dim total_rest As Double = 0.0
                ' Shares beyond the last technology slot are summed and cleared; in the example
                ' this gives a total of 0.6.
                For index As Integer = (index_last_tech + 1) To index_last_input
                    If Not dr_input_vehicles_techs(index & "_TECH_PERC") Is DBNull.Value Then
                        total_rest += CDbl(dr_input_vehicles_techs(index & "_TECH_PERC"))
                        dr_input_vehicles_techs(index & "_TECH_PERC") = DBNull.Value
                    End If
                Next
                ' Adds the cleared total by weight: 0.3 + 0.6 × 0.75 = 0.75 and 0.1 + 0.6 × 0.25 =
                ' 0.25, so the shares still sum to 1. When no slot up to index_last_tech has a
                ' share, nothing is added and the cleared total is not reassigned.
                For index As Integer = 1 To index_last_tech
                    If Not dr_input_vehicles_techs(index & "_TECH_PERC") Is DBNull.Value Then
                        dr_input_vehicles_techs(index & "_TECH_PERC") += total_rest * techs(CShort(index))
                    End If
                Next

            Next
        Next

        dt_E_INPUT_VEHICLES_TECHS.TableName = "E_INPUT_VEHICLES_TECHS"
        ' AcceptChanges removes the rows deleted above from the collection and marks the edited
        ' rows Unchanged before the table is passed to SetData.
        dt_E_INPUT_VEHICLES_TECHS.AcceptChanges()
        SetData(dt_E_INPUT_VEHICLES_TECHS, True)
        dt_E_INPUT_VEHICLES_TECHS.Dispose()
    End Sub

End Class
