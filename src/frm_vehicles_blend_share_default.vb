''' <summary>
''' Lets the user pick a default petrol blend and a default diesel blend. On OK, for every segment
''' and fuel it stores a project-level override only where the pick differs from the base default,
''' then reruns the blend calculation inside a grid history block. The lookups bind to a private
''' copy of the blend table. A change flag set by either lookup makes closing ask for confirmation.
''' </summary>
Friend Class frm_vehicles_blend_share_default
    ''' <summary>
    ''' Cleared by OK, Cancel and destroy just before closing so that FormClosing does not prompt.
    ''' </summary>
    Private has_changes As Boolean = False
    Private tA_BLEND As DataTable
    Dim frm_parent As frm_vehicles_blend_share
    Public Sub New(ByRef frm_parent As frm_vehicles_blend_share)
        Me.frm_parent = frm_parent
        InitializeComponent()
        validation_provider = New DevExpress.XtraEditors.DXErrorProvider.DXValidationProvider
        validation_provider.SetIconAlignment(combo_fuelblends_petrol, ErrorIconAlignment.TopRight)
        validation_provider.SetValidationRule(combo_fuelblends_petrol, New rule_numeric("Ltrip"))
        validation_provider.SetIconAlignment(combo_fuelblends_diesel, ErrorIconAlignment.TopRight)
        validation_provider.SetValidationRule(combo_fuelblends_diesel, New rule_numeric("Ttrip"))
    End Sub
    Private Sub frm_fuel_main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Works on a copy, so binding and filtering never touch the base blend table.
        tA_BLEND = BASE.tA_BLEND.Copy()
        fill_combo(combo_fuelblends_petrol, CShort(FUELS.PETROL))
        fill_combo(combo_fuelblends_diesel, CShort(FUELS.DIESEL))
    End Sub
    Private Sub fill_combo(ByRef look_up As DevExpress.XtraEditors.LookUpEdit, fuel_id As Short, Optional ByVal segment_id As Short = 1)
        Dim bs As New BindingSource
        bs.DataSource = New DataView(tA_BLEND)
        bs.Filter = "FUEL_ID = " & CInt(fuel_id)
        ' Defaults to segment 1, so each lookup shows segment 1's default even though OK applies
        ' the pick to all segments.
        Dim default_id As Short = PROJECT.blend_funcs.get_fuel_default_blend_id(fuel_id, segment_id, 1)
        With look_up
            .Properties.DataSource = bs

            .Properties.PopulateColumns()
            .Properties.DisplayMember = "NAME"
            .Properties.ValueMember = "BLEND_ID"
            ' PopulateColumns creates one column per table column, and these lines hide the id and
            ' helper ones so the dropdown shows the names.
            .Properties.Columns("BLEND_ID").Visible = False
            .Properties.Columns("ORDER").Visible = False
            .Properties.Columns("FUEL_ID").Visible = False
            .Properties.Columns("FOSSILBIO_PERC").Visible = False
            .Properties.ForceInitialize()
            .EditValue = default_id
        End With
        ' Attached only after EditValue is set, so loading the default does not count as a change.
        AddHandler look_up.EditValueChanged, AddressOf combo_fuel_EditValueChanged
    End Sub
    Private Sub frm_fuel_main_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Dim result As DialogResult
        Dim close_form As Boolean = False
        If (has_changes = True) Then
            result = DevExpress.XtraEditors.XtraMessageBox.Show("You have made changes in this form." & vbNewLine & _
                                                        "Are you sure you want to cancel all?", MSGBOX_TITLE, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
            If (result = DialogResult.Yes) Then
                close_form = True
            End If
        Else
            close_form = True
        End If
        ' Closing goes ahead with no unsaved changes or on a Yes answer; a No keeps the form open.
        e.Cancel = Not close_form
    End Sub
    ''' <summary>
    ''' Closes without the confirmation prompt.
    ''' </summary>
    Friend Sub destroy()
        has_changes = False
        MyBase.Close()
    End Sub
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click
        Dim drow_default, drow_projectparams As DataRow
        'DEFAULT PARAMS (SEGMENT)
        For Each d As DataRow In BASE.tA_SEGMENT.Rows
            For Each fuel_id As FUELS In [Enum].GetValues(GetType(FUELS))
                drow_default = BASE.tB_PARAMS_DEFAULT_FUELBLENDS.Rows.Find({fuel_id, d("SEGMENT_ID")})
                drow_projectparams = PROJECT.tE_PARAMS_DEFAULT_FUELBLENDS.Rows.Find({fuel_id, d("SEGMENT_ID")})
                If (Not drow_default Is Nothing) Then
                    ' If the pick equals the base default, any override row is deleted; otherwise
                    ' one is created or updated. For example, with a base default of 3, picking 3
                    ' removes the override, and picking 5 stores 5 in 1_BLEND_ID.
                    If (drow_default("1_BLEND_ID").Equals(If(fuel_id = FUELS.DIESEL, combo_fuelblends_diesel, combo_fuelblends_petrol).EditValue)) Then 'is default
                        If Not drow_projectparams Is Nothing Then
                            drow_projectparams.Delete()
                        End If
                    Else
                        If (drow_projectparams Is Nothing) Then
                            drow_projectparams = PROJECT.tE_PARAMS_DEFAULT_FUELBLENDS.NewRow
                        End If
                        drow_projectparams("YEAR") = PROJECT.active_year.year_ID
                        drow_projectparams("FUEL_ID") = fuel_id
                        drow_projectparams("SEGMENT_ID") = d("SEGMENT_ID")
                        If (fuel_id = FUELS.PETROL) Then
                            drow_projectparams("1_BLEND_ID") = combo_fuelblends_petrol.EditValue
                        ElseIf (fuel_id = FUELS.DIESEL) Then
                            drow_projectparams("1_BLEND_ID") = combo_fuelblends_diesel.EditValue
                        End If
                        ' A row from NewRow stays Detached until it is added, so this adds only
                        ' new rows and leaves found rows in place.
                        If (drow_projectparams.RowState = DataRowState.Detached) Then
                            PROJECT.tE_PARAMS_DEFAULT_FUELBLENDS.Rows.Add(drow_projectparams)
                        End If
                    End If
                    ' Commits at once: an updated or added row becomes Unchanged, and a row marked
                    ' Deleted is removed from the table.
                    If (Not drow_projectparams Is Nothing) Then drow_projectparams.AcceptChanges()
                End If
            Next
        Next
        ' The blend recalculation runs between BeginHistory and EndHistory on the parent grid.
        frm_parent.copert_grid.BeginHistory()
        PROJECT.blend_funcs.main_blends()
        frm_parent.copert_grid.EndHistory(True)
        PROJECT.Changed()
        has_changes = False
        MyBase.Close()

    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        has_changes = False
        MyBase.Close()
    End Sub
    Private Sub combo_fuel_EditValueChanged(sender As Object, e As EventArgs)
        has_changes = True
    End Sub
End Class
