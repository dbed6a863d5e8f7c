' Edits the mileage degradation parameters of the active project year in a grid that layers
' project rows over base rows, filtered by category and pollutant. Four check buttons choose an
' effect mode. Choosing a different mode copies that mode's preset values into both the base grid
' table and the project table, and only the user-values mode leaves the grid editable. The chosen
' mode is kept in mil_deg and is written back to the active year only after the grid submits
' successfully.
Imports DevExpress.XtraGrid.Views.Base

Friend Class frm_params_mildeg
    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    ''' <summary>
    ''' Starts as the active year's mode. Because it is copied back only on a successful submit, a
    ''' mode change made before Cancel is discarded.
    ''' </summary>
    Private mil_deg As MILDEG_EFFECT

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mil_deg = PROJECT.active_year.mil_deg_type
        BASE_TABLE = BASE.tC_PARAMS_MILDEG
        PROJ_TABLE = PROJECT.tE_PARAMS_MILDEG
    End Sub

    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.add_filter("CATEGORY_ID", True)
        copert_grid.add_filter("POLLUTANT_ID", True)
        read_only_cols()
        copert_grid.apply_datasource()

        chek_styles()
    End Sub

    Private Sub frm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' When the MDI parent is closing, the grid is not asked about pending changes. Otherwise
        ' the close is cancelled whenever cancel_changes(True) returns False.
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    ''' <summary>
    ''' OK and Apply share this handler. If submit fails, the mode is not stored and the form stays
    ''' open. Only OK closes the form.
    ''' </summary>
    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click, btn_apply.Click
        If Not copert_grid.submit() Then
            Return
        End If

        PROJECT.active_year.mil_deg_type = mil_deg
        If sender Is btn_ok Then
            Close()
        End If
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Close()
    End Sub

    Private Sub read_only_cols()
        ' The grid is editable only in USER_VALUES mode. The three preset modes lock it.
        copert_grid.is_read_only = (Not mil_deg = MILDEG_EFFECT.USER_VALUES)
    End Sub

    Private Sub check_effect_CheckedChanged(sender As Object, e As EventArgs) Handles check_effect_no.CheckedChanged, _
        check_effect_user.CheckedChanged, check_effect_with.CheckedChanged, check_effect_without.CheckedChanged
        ' Unchecking a button also raises CheckedChanged. That case skips the mode logic, but
        ' chek_styles below re-checks the current mode's button, so clicking the checked button
        ' again cannot leave every button unchecked.
        Dim b = TryCast(sender, DevExpress.XtraEditors.CheckButton)
        Dim t As MILDEG_EFFECT
        If b IsNot Nothing AndAlso b.Checked Then
            If sender Is check_effect_no Then
                t = MILDEG_EFFECT.NO_EFFECT
            ElseIf sender Is check_effect_without Then
                t = MILDEG_EFFECT.WITHOUT_IM_EEFECT
            ElseIf sender Is check_effect_with Then
                t = MILDEG_EFFECT.WITH_IM_EFFECT
            ElseIf sender Is check_effect_user Then
                t = MILDEG_EFFECT.USER_VALUES
            End If

            ' Reselecting the current mode does nothing, so the current grid values are not
            ' overwritten.
            If Not t = mil_deg Then
                mil_deg = t
                set_mildeg_values()
                read_only_cols()
            End If
        End If

        chek_styles()
    End Sub

    Private Sub set_mildeg_values()
        Dim ROW_B, ROW_P, ROW_P_OLD As DataRow

        ' Grid refreshes are suspended while many rows change and are resumed after the loop.
        copert_grid.grid_view.BeginDataUpdate()
        'Mileage degradation parameters
        For Each ROW_B In BASE.tB_PARAMS_MILDEG_VALUES.Select("MILDEG_ID = " & CShort(mil_deg))
            ' Looks up the base grid row by its (VEH_ID, POLLUTANT_ID) key, and its values are
            ' overwritten so the grid's base layer shows the preset.
            ROW_P_OLD = BASE_TABLE.Rows.Find(New Object() {ROW_B("VEH_ID"), ROW_B("POLLUTANT_ID")})


            ROW_P_OLD("VEH_ID") = ROW_B("VEH_ID")
            ROW_P_OLD("POLLUTANT_ID") = ROW_B("POLLUTANT_ID")
            ROW_P_OLD("KM19_AM") = ROW_B("KM19_AM")
            ROW_P_OLD("KM19_BM") = ROW_B("KM19_BM")
            ROW_P_OLD("KM63_AM") = ROW_B("KM63_AM")
            ROW_P_OLD("KM63_BM") = ROW_B("KM63_BM")
            ROW_P_OLD("MAX_MIL") = ROW_B("MAX_MIL")

            ' Reuses the project row that matches the base row. If there is none, a new row is
            ' built, stamped with the active year, and added only while it is still detached.
            ROW_P = copert_grid.get_project_row(ROW_P_OLD)
            If ROW_P Is Nothing Then
                ROW_P = PROJ_TABLE.NewRow
            End If

            ROW_P("YEAR") = PROJECT.active_year.year_ID
            ROW_P("VEH_ID") = ROW_B("VEH_ID")
            ROW_P("POLLUTANT_ID") = ROW_B("POLLUTANT_ID")
            ROW_P("KM19_AM") = ROW_B("KM19_AM")
            ROW_P("KM19_BM") = ROW_B("KM19_BM")
            ROW_P("KM63_AM") = ROW_B("KM63_AM")
            ROW_P("KM63_BM") = ROW_B("KM63_BM")
            ROW_P("MAX_MIL") = ROW_B("MAX_MIL")
            If ROW_P.RowState = DataRowState.Detached Then
                PROJ_TABLE.Rows.Add(ROW_P)
            End If
        Next
        copert_grid.grid_view.EndDataUpdate()
    End Sub

    Private Sub chek_styles()
        ' The shared handler is detached so that the Checked assignments below do not re-enter
        ' check_effect_CheckedChanged. It is reattached at the end.
        RemoveHandler check_effect_no.CheckedChanged, AddressOf check_effect_CheckedChanged
        RemoveHandler check_effect_with.CheckedChanged, AddressOf check_effect_CheckedChanged
        RemoveHandler check_effect_without.CheckedChanged, AddressOf check_effect_CheckedChanged
        RemoveHandler check_effect_user.CheckedChanged, AddressOf check_effect_CheckedChanged

        check_effect_no.Checked = False
        check_effect_no.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        check_effect_without.Checked = False
        check_effect_without.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        check_effect_with.Checked = False
        check_effect_with.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        check_effect_user.Checked = False
        check_effect_user.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default

        ' Exactly one button is checked and highlighted. If mil_deg matches none of the four
        ' modes, all buttons stay unchecked.
        If mil_deg = MILDEG_EFFECT.NO_EFFECT Then
            check_effect_no.Checked = True
            check_effect_no.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        ElseIf mil_deg = MILDEG_EFFECT.WITHOUT_IM_EEFECT Then
            check_effect_without.Checked = True
            check_effect_without.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        ElseIf mil_deg = MILDEG_EFFECT.WITH_IM_EFFECT Then
            check_effect_with.Checked = True
            check_effect_with.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        ElseIf mil_deg = MILDEG_EFFECT.USER_VALUES Then
            check_effect_user.Checked = True
            check_effect_user.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        End If

        AddHandler check_effect_no.CheckedChanged, AddressOf check_effect_CheckedChanged
        AddHandler check_effect_with.CheckedChanged, AddressOf check_effect_CheckedChanged
        AddHandler check_effect_without.CheckedChanged, AddressOf check_effect_CheckedChanged
        AddHandler check_effect_user.CheckedChanged, AddressOf check_effect_CheckedChanged
    End Sub
End Class
