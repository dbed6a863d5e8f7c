' Dialog that either creates a new project or renames the open one, taking its country from a
' continent and country lookup pair or from a free-text custom name. The constructor attaches
' validation rules, and the Load handler binds the lookups, picks defaults and, when a project is
' open, hides the creation options and shows the current values. Every input change calls re_calc,
' which filters the country list by the chosen continent, toggles which controls are usable and
' revalidates. OK writes either to PROJECT.properties (rename) or through PROJECT.create (new),
' and only after validation passes.
Partial Friend Class frm_file_create
    ''' <summary>
    ''' Each binding source wraps its own DataView, so the filters set in re_calc narrow only these
    ''' lookup lists.
    ''' </summary>
    Dim binding_continent As BindingSource
    Dim binding_country As BindingSource
    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' The same rule class guards all four editors, differing only in the label passed to it,
        ' and the error icon sits to the right of each editor.
        validation_provider = New DevExpress.XtraEditors.DXErrorProvider.DXValidationProvider
        validation_provider.SetIconAlignment(combo_continent, System.Windows.Forms.ErrorIconAlignment.MiddleRight)
        validation_provider.SetValidationRule(combo_continent, New rule_project_coutry_name("Continent name"))
        validation_provider.SetIconAlignment(combo_country, System.Windows.Forms.ErrorIconAlignment.MiddleRight)
        validation_provider.SetValidationRule(combo_country, New rule_project_coutry_name("Country name"))
        validation_provider.SetIconAlignment(text_country_name, System.Windows.Forms.ErrorIconAlignment.MiddleRight)
        validation_provider.SetValidationRule(text_country_name, New rule_project_coutry_name("Country name"))
        validation_provider.SetIconAlignment(text_entity_name, System.Windows.Forms.ErrorIconAlignment.MiddleRight)
        validation_provider.SetValidationRule(text_entity_name, New rule_project_coutry_name("Entity name"))


    End Sub
    Private Sub frm_create_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Dim combo As DevExpress.XtraEditors.LookUpEdit
        binding_continent = New BindingSource
        binding_country = New BindingSource
        binding_continent.DataSource = New DataView(BASE.tA_CONTINENT)
        binding_country.DataSource = New DataView(BASE.tA_COUNTRY)
        'CONTINENT
        combo = Me.combo_continent
        combo.Properties.ShowHeader = False
        ' Columns must be populated from the data source before the lines below can hide the key
        ' and ORDER columns by name.
        combo.Properties.DataSource = binding_continent
        combo.Properties.PopulateColumns()
        combo.Properties.DisplayMember = "NAME"
        combo.Properties.ValueMember = "CONTINENT_ID"
        combo.Properties.Columns("CONTINENT_ID").Visible = False
        combo.Properties.Columns("ORDER").Visible = False
        combo.Properties.ForceInitialize()
        ' The default continent is whichever row sits at a fixed position in the table, so
        ' reordering the table changes the default.
        combo.EditValue = BASE.tA_CONTINENT.Rows(2).Item("CONTINENT_ID")
        combo = Nothing
        'COUNTRY
        combo = Me.combo_country
        combo.Properties.ShowHeader = False
        combo.Properties.DataSource = binding_country
        combo.Properties.PopulateColumns()
        combo.Properties.DisplayMember = "NAME"
        combo.Properties.ValueMember = "COUNTRY_ID"
        combo.Properties.Columns("COUNTRY_ID").Visible = False
        combo.Properties.Columns("ORDER").Visible = False
        combo.Properties.Columns("CONTINENT_ID").Visible = False
        combo.Properties.ForceInitialize()
        combo.EditValue = BASE.tA_COUNTRY.Rows(116).Item("COUNTRY_ID")
        combo = Nothing

        ' Limits the custom country name to 15 characters.
        Me.text_country_name.Properties.MaxLength = 15

        If PROJECT.is_opened Then
            Me.Text = "Rename Project"
            Me.group_run_mode.Visible = False
            Me.group_tier_mode.Visible = False
            ' The form shrinks by both hidden groups plus 6 pixels of spacing each; groups 60 and
            ' 40 high, for example, remove 112 pixels from the minimum, maximum and current
            ' heights alike.
            Me.MinimumSize = New Size(Me.MinimumSize.Width, Me.MinimumSize.Height - (Me.group_run_mode.Height + 6) - (Me.group_tier_mode.Height + 6))
            Me.MaximumSize = New Size(Me.MaximumSize.Width, Me.MaximumSize.Height - (Me.group_run_mode.Height + 6) - (Me.group_tier_mode.Height + 6))
            Me.Size = New Size(Me.Size.Width, Me.Size.Height - (Me.group_run_mode.Height + 6) - (Me.group_tier_mode.Height + 6))
            Me.btn_ok.Text = "Rename"
            If PROJECT.properties.CountryId > -1 Then
                ' The continent is set before the country so that re_calc, fired by
                ' EditValueChanged, has already filtered the country list to a continent
                ' containing this id; Find looks the id up by the table's primary key.
                Me.combo_continent.EditValue = BASE.tA_COUNTRY.Rows.Find(New Object() {PROJECT.properties.CountryId}).Item("CONTINENT_ID")
                Me.combo_country.EditValue = PROJECT.properties.CountryId
            Else
                ' A CountryId of -1 marks a custom name, the same value btn_ok_Click stores for
                ' one.
                Me.check_custom_country.Checked = True
                Me.text_country_name.Text = PROJECT.properties.Name
            End If
        End If
        re_calc()
    End Sub

    Private Sub combo_continent_EditValueChanged(sender As System.Object, e As System.EventArgs) Handles combo_continent.EditValueChanged
        Call re_calc()
    End Sub

    Private Sub combo_country_EditValueChanged(sender As System.Object, e As System.EventArgs) Handles combo_country.EditValueChanged
        Call re_calc()
    End Sub

    Private Sub check_custom_country_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles check_custom_country.CheckedChanged
        Call re_calc()
    End Sub

    Private Sub text_project_name_EditValueChanged(sender As Object, e As System.EventArgs) Handles text_country_name.TextChanged, text_entity_name.TextChanged
        ' Only the edited text box is validated on each keystroke, not the whole form.
        Me.validation_provider.Validate(sender)
    End Sub

    Friend Sub re_calc()

        binding_continent.Filter = ""
        ' Convert.ToString turns Nothing into an empty string, so an unset continent clears the
        ' filter and lists every country.
        If String.IsNullOrEmpty(Convert.ToString(Me.combo_continent.EditValue)) Then
            binding_country.Filter = ""
        Else
            ' The filter is built by concatenation, so a continent value of 3 gives "CONTINENT_ID
            ' = 3".
            binding_country.Filter = "CONTINENT_ID = " & Me.combo_continent.EditValue
        End If

        Me.label_continent.Enabled = Not (Me.check_custom_country.Checked)
        Me.combo_continent.Enabled = Not (Me.check_custom_country.Checked)
        Me.label_country.Enabled = Not (Me.check_custom_country.Checked)
        Me.combo_country.Enabled = Not (Me.check_custom_country.Checked)


        Me.label_custom.Enabled = Me.check_custom_country.Checked
        Me.text_country_name.Enabled = Me.check_custom_country.Checked
        ' The entity name is usable only when a run mode other than the first one is selected.
        Me.text_entity_name.Enabled = (Me.radio_run_mode.SelectedIndex > 0)
        Me.validation_provider.Validate()

    End Sub

    Private Sub btn_ok_Click(sender As System.Object, e As System.EventArgs) Handles btn_ok.Click
        ' Any failed rule leaves the dialog open with its error icons showing.
        If Not Me.validation_provider.Validate() Then Exit Sub
        Dim run As RUN_MODE
        Dim tier As TIER_TYPE
        If PROJECT.is_opened Then
            If Not Me.check_custom_country.Checked Then
                PROJECT.properties.CountryId = Me.combo_country.EditValue
                ' The project name is the country's displayed text, not its id.
                PROJECT.properties.Name = Me.combo_country.Text
            Else
                PROJECT.properties.CountryId = -1
                PROJECT.properties.Name = Me.text_country_name.Text
            End If

            Call PROJECT.Changed()
            Call MAIN_FORM.review_menu(False)
        ElseIf Not PROJECT.is_opened Then
            run = Me.radio_run_mode.EditValue
            tier = Me.radio_tier_type.EditValue
            Dim entity_name As String = Me.text_entity_name.Text
            ' Year runs never carry an entity name, even when one was typed.
            If run = RUN_MODE.YEAR Then entity_name = ""
            If Not Me.check_custom_country.Checked Then
                ' Create is given the country id here and the custom name text in the other
                ' branch.
                PROJECT.create(Me.combo_country.EditValue, run, tier, entity_name)
            Else
                PROJECT.create(Me.text_country_name.Text, run, tier, entity_name)
            End If

        End If
        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub radio_run_mode_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles radio_run_mode.SelectedIndexChanged, radio_tier_type.SelectedIndexChanged
        Call re_calc()
    End Sub

    Private Sub frm_create_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' While a lookup popup is open, Enter is left to pick the item instead of submitting
            ' the form.
            If Me.combo_continent.IsPopupOpen = False AndAlso Me.combo_country.IsPopupOpen = False Then
                Me.btn_ok.PerformClick()
            End If
        End If
    End Sub
End Class
