' Edits fuel-effect parameters in a grid that pairs a base table with the project's own table,
' together with a year chosen from a combo box. Load hands both tables to the grid, then binds the
' combo to four fixed years and preselects the project's current fuel year. OK and Apply write the
' chosen year to the project before submitting the grid, and put the last saved year back if the
' submit fails.
Imports DevExpress.XtraEditors

Friend Class frm_fuel_specs_advanced


#Region "Form Related Variables"

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable
    Private binding_year As BindingSource


    ''' <summary>
    ''' Fuel year as of the last successful submit, used to undo the project's year when a later
    ''' submit fails.
    ''' </summary>
    Private first_year As Int16
#End Region

#Region "Form Constructor"

    Public Sub New()
        InitializeComponent()

        BASE_TABLE = BASE.tC_PARAMS_FUEL_EFFECT
        PROJ_TABLE = PROJECT.tE_PARAMS_FUEL_EFFECT

    End Sub

#End Region


#Region "On Load Procedure"

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE

        copert_grid.show_bands = True
        ' The tables and the band setting are all assigned before the grid builds its data source.
        copert_grid.apply_datasource()

        'prepare year binding datasource
        binding_year = New BindingSource
        binding_year.DataSource = New System.Data.DataView(BASE.tA_YEAR)
        binding_year.Filter = "YEAR_ID IN(1996,2000,2005,2009)"

        ' Read before the combo is given a value, so it holds the project's saved year.
        first_year = PROJECT.active_year.fuel_year

        With combo_year
            .Properties.DataSource = binding_year
            .Properties.PopulateColumns()
            .Properties.DisplayMember = "NAME"
            .Properties.ValueMember = "YEAR_ID"
            .Properties.Columns("YEAR_ID").Visible = False
            .Properties.Columns("ORDER").Visible = False
            ' Initialized before EditValue is set, so the value is matched against the already
            ' populated list.
            .Properties.ForceInitialize()

            .EditValue = first_year
        End With

    End Sub

#End Region

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'check for changes
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' The form stays open when cancel_changes(True) returns False; when the MDI parent is
            ' closing this check is skipped.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub


#Region "Form Button Clicks"

    'APPLY/OK BUTTONS
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click

        'set parameters
        PROJECT.active_year.fuel_year = combo_year.EditValue

        ' fuel_year is assigned above and is set back to the last saved year if submit fails and
        ' the form stays open.
        If Not copert_grid.submit() Then
            ' If 2005 was saved, 2009 is picked and submit fails, the project goes back to 2005
            ' and the form stays open.
            PROJECT.active_year.fuel_year = first_year
            Return
        End If
        first_year = PROJECT.active_year.fuel_year

        'close if ok button clicked
        If sender Is btn_ok Then
            ' Apply uses the same handler and leaves the form open.
            Me.Close()
        End If

    End Sub

    ' CANCEL button

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        'undo changes and close
        copert_grid.cancel_changes(False)

        Me.Close()
    End Sub

#End Region


End Class
