''' <summary>
''' Form for editing statistical energy consumption per fuel. The grid shows the base and project
''' fuel-spec consumption tables, labelled by ENERGY_NAME. The apply toggle mirrors the active
''' year's fuel_balance flag. OK and Apply write the toggle back to that flag, then submit the grid
''' and stop if submission fails. In ENTITY run mode they then collect the YEAR of every tD_YEAR row
''' that shares the active ACTUAL_YEAR but has another ENTITY_ID, and pass those years and the
''' toggle state to YearToYear.update_fuel_specs. Only OK closes the form. A close not caused by the
''' MDI parent is cancelled when cancel_changes(True) returns False.
''' </summary>
Friend Class frm_fuel_consum

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    Private year_to_year As YearToYear

    Sub New()

        InitializeComponent()

        BASE_TABLE = BASE.tC_PARAMS_FUEL_SPECS_consum
        PROJ_TABLE = PROJECT.tE_PARAMS_FUEL_SPECS_consum

    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = Me.BASE_TABLE
        copert_grid.proj_table = Me.PROJ_TABLE
        copert_grid.id_to_name = "ENERGY_NAME"
        copert_grid.apply_datasource()

        toggle_apply.Checked = PROJECT.active_year.fuel_balance

        If PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY Then
            Me.Text = "Statistical Energy Consumption " & CStr(CInt(PROJECT.active_year.year_actual))
        Else
            Me.Text = "Statistical Energy Consumption "

        End If

    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)

        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        PROJECT.active_year.fuel_balance = toggle_apply.Checked

        If Not copert_grid.submit() Then Return

        If PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY Then

            Dim years_to_update As Short() = {}

            Dim rows_to_check As DataRow() = PROJECT.tD_YEAR.Select("ACTUAL_YEAR = " & CStr(CInt(PROJECT.active_year.year_actual)))

            If Not rows_to_check Is Nothing And rows_to_check.Count > 0 Then
                For Each row In rows_to_check
                    If row("ENTITY_ID") <> PROJECT.active_year.entity_ID Then
                        FUNCS.array_insert(years_to_update, CShort(row("YEAR")))
                    End If

                Next

                year_to_year = New YearToYear(years_to_update, toggle_apply.Checked)

                year_to_year.update_fuel_specs()

            End If

        End If

        If sender Is Me.btn_ok Then
            Me.Close()
        End If

    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()

    End Sub


End Class
