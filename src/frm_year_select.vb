''' <summary>
''' Lets the user pick the active entry from PROJECT.tD_YEAR and passes its YEAR key to
''' PROJECT.year_funcs.Selects. Loading binds a YEAR-sorted view to the lookup, shows only LABEL,
''' and preselects the current active year if there is one. OK goes ahead only when the combo passes
''' validation, which also reruns on each edit; Cancel just closes.
''' </summary>
Friend Class frm_year_select

    Private binding_year As BindingSource

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        validation_provider = New DevExpress.XtraEditors.DXErrorProvider.DXValidationProvider()
        validation_provider.SetIconAlignment(combo_year_from, ErrorIconAlignment.MiddleRight)
        validation_provider.SetValidationRule(combo_year_from, New rule_project_coutry_name("Year"))
    End Sub

    Private Sub frm_select_year_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = "Select active " + PROJECT.properties.EntityLabel
        label_year.Text = PROJECT.properties.EntityLabel
        binding_year = New BindingSource()
        binding_year.DataSource = New DataView(PROJECT.tD_YEAR)
        CType(binding_year.DataSource, DataView).Sort = "YEAR ASC"
        With combo_year_from
            .Properties.DataSource = binding_year
            .Properties.PopulateColumns()
            .Properties.DisplayMember = "LABEL"
            .Properties.ValueMember = "YEAR"
            ' Hide every column, then show LABEL again, so only the label appears however many
            ' columns the table has.
            For Each dc As DataColumn In PROJECT.tD_YEAR.Columns
                .Properties.Columns(dc.ColumnName).Visible = False
            Next
            .Properties.Columns("LABEL").Visible = True
            ' Finishes the editor's setup before EditValue is assigned below.
            .Properties.ForceInitialize()
            If Not PROJECT.active_year Is Nothing Then
                .EditValue = PROJECT.active_year.year_ID
            End If
        End With

        re_calc()
    End Sub

    Friend Sub re_calc()
        combo_year_from.Refresh()
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click
        If Not validation_provider.Validate() Then
            Return
        End If

        ' EditValue holds the YEAR value because ValueMember is YEAR.
        PROJECT.year_funcs.Selects(CShort(combo_year_from.EditValue), True)
        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub combo_year_from_EditValueChanged(sender As Object, e As EventArgs) Handles combo_year_from.EditValueChanged
        ' Validating just this control on each change updates its error icon at once.
        validation_provider.Validate(CType(sender, Control))
    End Sub
End Class
