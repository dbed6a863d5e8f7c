' Shows the open project's status in a panel of four groups: project details, the active year's
' settings and run state, the calculate-all button and the configuration checkboxes.
' refresh_status fills every group from the global PROJECT, but only while the shadowed Enabled
' flag is True. Ticking a configuration checkbox writes the flag to PROJECT.active_year. When the
' all-years option is on, UpdateAllYears then copies the flags to every year in the database
' before the year group is redrawn. The buttons start PROJECT calculations.
Imports DevExpress.XtraEditors

Partial Class status_panel
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' m_Enabled starts as False, so this first refresh does nothing unless the owner has set
    ''' Enabled to True before the control loads.
    ''' </summary>
    Private Sub status_panel_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        refresh_status()
    End Sub


    ''' <summary>
    ''' Runs the four group refreshes in a fixed order. The Enabled setter turns all three buttons
    ''' on, and refresh_year_group and refresh_calc_group then narrow that per button, so calling
    ''' refresh_status after changing Enabled brings the buttons back in line with the project.
    ''' </summary>
    Friend Sub refresh_status()

        If Me.Enabled Then
            refresh_project_group()
            refresh_year_group()
            refresh_calc_group()
            refresh_configuration_group()
        End If

    End Sub
    ''' <summary>
    ''' Backing value for the shadowed Enabled property; it is the only state the control keeps of
    ''' its own.
    ''' </summary>
    Private m_Enabled As Boolean
    ''' <summary>
    ''' Shadows hides the inherited Control.Enabled, so setting it here never disables the panel or
    ''' its other child controls. It only records the flag and switches the three calculate buttons,
    ''' and it does not refresh the labels.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            Return Me.m_Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.m_Enabled = value
            Me.btn_calculate_fuel.Enabled = value
            Me.btn_calculate_year.Enabled = value
            Me.btn_calculate_all.Enabled = value
        End Set
    End Property

    Private Sub refresh_configuration_group()

        ' The handlers are detached before the checkboxes are set from PROJECT; otherwise each
        ' assignment would raise CheckedChanged and write the value straight back into the active
        ' year, possibly triggering UpdateAllYears. Each removal is paired with an AddHandler at
        ' the end, so the number of subscriptions is unchanged after the method.
        RemoveHandler checkbox_fuel_balance.CheckedChanged, AddressOf fuelBalance_CheckedChanged
        RemoveHandler checkbox_lube_oil.CheckedChanged, AddressOf lube_CheckedChanged
        RemoveHandler checkbox_ac.CheckedChanged, AddressOf ac_CheckedChanged
        RemoveHandler checkbox_co2_correction.CheckedChanged, AddressOf co2Effect_CheckedChanged
        RemoveHandler checkbox_SCR.CheckedChanged, AddressOf scr_CheckedChanged

        RemoveHandler checkbox_NOEVAP.CheckedChanged, AddressOf noevap_CheckedChanged
        RemoveHandler checkbox_all_years.CheckedChanged, AddressOf allYears_CheckedChanged

        ' With no open project or no active year, every checkbox is greyed out and cleared; the
        ' cleared values are not saved because the handlers are detached.
        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            For Each ctrl As Control In Me.group_configuration.Controls
                Me.disable_control(ctrl)
            Next
            Me.group_configuration.Enabled = False

            Me.checkbox_fuel_balance.Checked = False
            Me.checkbox_lube_oil.Checked = False
            Me.checkbox_ac.Checked = False
            Me.checkbox_co2_correction.Checked = False
            Me.checkbox_SCR.Checked = False

            Me.checkbox_NOEVAP.Checked = False
            Me.checkbox_all_years.Checked = False


        Else
            Me.group_configuration.Enabled = True
            For Each ctrl As Control In Me.group_configuration.Controls
                Me.enable_control(ctrl)
            Next
            Me.checkbox_fuel_balance.Checked = PROJECT.active_year.fuel_balance
            Me.checkbox_lube_oil.Checked = PROJECT.active_year.lube_effect
            Me.checkbox_ac.Checked = PROJECT.active_year.ac_effect
            Me.checkbox_co2_correction.Checked = PROJECT.active_year.co2_effect
            Me.checkbox_SCR.Checked = PROJECT.active_year.scr_co2_effect

            Me.checkbox_NOEVAP.Checked = PROJECT.active_year.no_evap
            ' Unlike the other checkboxes, the all-years box reflects a project-wide property
            ' rather than a per-year flag.
            Me.checkbox_all_years.Checked = PROJECT.properties.AllYears
        End If

        AddHandler checkbox_fuel_balance.CheckedChanged, AddressOf fuelBalance_CheckedChanged
        AddHandler checkbox_lube_oil.CheckedChanged, AddressOf lube_CheckedChanged
        AddHandler checkbox_ac.CheckedChanged, AddressOf ac_CheckedChanged
        AddHandler checkbox_co2_correction.CheckedChanged, AddressOf co2Effect_CheckedChanged
        AddHandler checkbox_SCR.CheckedChanged, AddressOf scr_CheckedChanged

        AddHandler checkbox_NOEVAP.CheckedChanged, AddressOf noevap_CheckedChanged
        AddHandler checkbox_all_years.CheckedChanged, AddressOf allYears_CheckedChanged

    End Sub

    ''' <summary>
    ''' Refresh The Project Information in the dock window.
    ''' </summary>
    Private Sub refresh_project_group()
        ' is_enabled is always True and serves only as the Case True label in the Select blocks
        ' below.
        Dim is_enabled As Boolean = True

        If Not PROJECT.is_opened Then
            Me.label_date_created.Text = ""
            Me.label_date_saved.Text = ""
            Me.label_country_name.Text = ""
            Me.label_run_mode.Text = ""
            For Each ctrl As Control In Me.group_project.Controls
                Me.disable_control(ctrl)
            Next
            Me.group_project.Enabled = False
        Else
            Me.group_project.Enabled = True
            For Each ctrl As Control In Me.group_project.Controls
                Me.enable_control(ctrl)
            Next
            ' DateCreated is formatted with a fixed en-US culture so month abbreviations do not
            ' depend on the user's locale, e.g. "05 Mar 2021, 14:30".
            Me.label_date_created.Text = PROJECT.properties.DateCreated.ToString("dd MMM yyyy, HH:mm", New Globalization.CultureInfo("en-US"))

            ' A project that has never been saved shows "Never" instead of a DateSaved value.
            Select Case PROJECT.properties.HasSaved
                Case False
                    Me.label_date_saved.Text = "Never"
                Case is_enabled
                    Me.label_date_saved.Text = PROJECT.properties.DateSaved.ToString("dd MMM yyyy, HH:mm", New Globalization.CultureInfo("en-US"))
            End Select


            Me.label_country_name.Text = PROJECT.properties.Name

            ' In YEAR mode the label reads "Timeseries"; in ENTITY mode it shows the project's own
            ' entity label. Any other mode leaves the previous text in place.
            Select Case PROJECT.properties.RUN_MODE
                Case RUN_MODE.YEAR  'Yearseries run
                    Me.label_run_mode.Text = "Timeseries"
                Case RUN_MODE.ENTITY  'Country run
                    Me.label_run_mode.Text = PROJECT.properties.EntityLabel
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Refresh the Year Information in the dock window.
    ''' </summary>
    Private Sub refresh_year_group()
        Dim is_enabled As Boolean = True
        ' The group title takes the form "<entity label> : <year label>". With a project open but
        ' no active year it shows the entity label with a dash, such as "Country : -"; with no
        ' project it shows "- : -".
        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            Me.group_active_year.Text = "- : -"
            If PROJECT.is_opened Then Me.group_active_year.Text = PROJECT.properties.EntityLabel + " : -"

            Me.label_run_fuel.Text = ""
            Me.label_run.Text = ""
            Me.label_fuel_balance.Text = ""
            Me.label_fuel_year.Text = ""
            Me.label_mileage_degr.Text = ""
            Me.label_lube.Text = ""
            Me.label_ac.Text = ""
            Me.label_co2.Text = ""
            Me.label_scr.Text = ""

            For Each ctrl As Control In Me.group_active_year.Controls
                Me.disable_control(ctrl)
            Next
            Me.group_active_year.Enabled = False
        Else
            Me.group_active_year.Enabled = True
            For Each ctrl As Control In Me.group_active_year.Controls
                Me.enable_control(ctrl)
            Next
            Me.group_active_year.Text = PROJECT.properties.EntityLabel + " : " + PROJECT.active_year.label
            Me.label_fuel_balance.Text = If(PROJECT.active_year.fuel_balance, "YES", "NO")
            ' The fuel year is shown as its ToString text with every underscore removed, so a name
            ' written A_B would display as AB.
            Me.label_fuel_year.Text = PROJECT.active_year.fuel_year.ToString.Replace("_", "")
            Select Case PROJECT.active_year.mil_deg_type
                Case MILDEG_EFFECT.NO_EFFECT
                    label_mileage_degr.Text = "No Effect"
                Case MILDEG_EFFECT.WITHOUT_IM_EEFECT
                    label_mileage_degr.Text = "Without IM Effect"
                Case MILDEG_EFFECT.WITH_IM_EFFECT
                    label_mileage_degr.Text = "With IM Effect"
                Case MILDEG_EFFECT.USER_VALUES
                    label_mileage_degr.Text = "User Values"
            End Select
            Me.label_lube.Text = If(PROJECT.active_year.lube_effect, "YES", "NO")
            Me.label_ac.Text = If(PROJECT.active_year.ac_effect, "YES", "NO")
            Me.label_co2.Text = If(PROJECT.active_year.co2_effect, "YES", "NO")
            Me.label_scr.Text = If(PROJECT.active_year.scr_co2_effect, "YES", "NO")

            ' The fuel-run status only applies when fuel balance is on. Otherwise its caption
            ' label is greyed out and its value cleared.
            Select Case PROJECT.active_year.fuel_balance
                Case False
                    disable_control(Me.LabelControl3)
                    Me.label_run_fuel.Text = ""

                Case is_enabled
                    enable_control(Me.LabelControl3)
                    ' Pending changes always show a red "NO", because a previous fuel run is
                    ' outdated. With no pending changes the label is black and tells whether a
                    ' fuel run has happened.
                    Select Case PROJECT.active_year.has_changes_torun_fuel
                        Case False
                            If Not PROJECT.active_year.has_ran_fuel Then
                                Me.label_run_fuel.Text = "NO"

                            Else
                                Me.label_run_fuel.Text = "YES"
                            End If
                            Me.label_run_fuel.ForeColor = Color.Black
                        Case is_enabled
                            Me.label_run_fuel.Text = "NO"
                            Me.label_run_fuel.ForeColor = Color.Red
                    End Select

            End Select


            ' The fuel button needs the panel enabled and fuel balance switched on for the active
            ' year. This overrides the blanket value set by the Enabled setter.
            btn_calculate_fuel.Enabled = Me.Enabled AndAlso PROJECT.active_year IsNot Nothing AndAlso PROJECT.active_year.fuel_balance

            ' Follows the same rule as the fuel status: red "NO" for unrun changes, otherwise
            ' black YES/NO from has_ran.
            Select Case PROJECT.active_year.has_changes_torun
                Case False
                    If Not PROJECT.active_year.has_ran Then
                        Me.label_run.Text = "NO"
                    Else
                        Me.label_run.Text = "YES"
                    End If
                    Me.label_run.ForeColor = Color.Black
                Case is_enabled
                    Me.label_run.Text = "NO"
                    Me.label_run.ForeColor = Color.Red
            End Select

            btn_calculate_year.Enabled = Me.Enabled AndAlso PROJECT.active_year IsNot Nothing

        End If
    End Sub

    ''' <summary>
    ''' In ENTITY run mode only the active year is fuel-balanced through the entity routine; every
    ''' other mode uses calc_fuel_balanced.
    ''' </summary>
    Private Sub btn_calculate_ItemClick(sender As System.Object, e As System.EventArgs) Handles btn_calculate_fuel.Click
        If PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY Then
            PROJECT.calc_entity_fuel_balanced_for_one_year()
        Else
            PROJECT.calc_fuel_balanced()
        End If
    End Sub
    Private Sub btn_calculate_year_Click(sender As System.Object, e As System.EventArgs) Handles btn_calculate_year.Click
        PROJECT.calc_year()
    End Sub

    Private Sub refresh_calc_group()

        ' With no project the button and group fall back to generic captions. Once a project is
        ' open, the captions use the plural entity label, and the button is enabled only when the
        ' project has years.
        If Not PROJECT.is_opened Then
            Me.btn_calculate_all.Text = "Calculate All"
            Me.group_calculate.Text = "All"
            Me.btn_calculate_all.Enabled = False
            Me.group_calculate.Enabled = False
        Else
            Me.group_calculate.Enabled = True
            Me.btn_calculate_all.Enabled = PROJECT.has_years
            Me.group_calculate.Text = "All " + PROJECT.properties.EntityLabelPlural
            Me.btn_calculate_all.Text = "Calculate All " + PROJECT.properties.EntityLabelPlural
        End If
    End Sub

    Private Sub btn_calculate_all_Click(sender As System.Object, e As System.EventArgs) Handles btn_calculate_all.Click

        PROJECT.calc_all_years()
    End Sub

    ''' <summary>
    ''' Each checkbox handler follows the same order. It ignores the change without an active year,
    ''' stores the flag on the active year, and pushes all six flags to every year when AllYears is
    ''' set. It then redraws only the year group, which leaves the checkboxes alone and so cannot
    ''' re-enter these handlers.
    ''' </summary>
    Private Sub fuelBalance_CheckedChanged(sender As Object, e As System.EventArgs) Handles checkbox_fuel_balance.CheckedChanged
        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            Exit Sub
        End If

        PROJECT.active_year.fuel_balance = checkbox_fuel_balance.Checked

        If PROJECT.properties.AllYears Then
            UpdateAllYears()
        End If

        refresh_year_group()
    End Sub
    Private Sub ac_CheckedChanged(sender As Object, e As System.EventArgs) Handles checkbox_ac.CheckedChanged

        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            Exit Sub
        End If

        PROJECT.active_year.ac_effect = checkbox_ac.Checked
        If PROJECT.properties.AllYears Then
            UpdateAllYears()
        End If
        refresh_year_group()
    End Sub
    Private Sub scr_CheckedChanged(sender As Object, e As System.EventArgs) Handles checkbox_SCR.CheckedChanged

        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            Exit Sub
        End If

        PROJECT.active_year.scr_co2_effect = checkbox_SCR.Checked
        If PROJECT.properties.AllYears Then
            UpdateAllYears()
        End If
        refresh_year_group()
    End Sub

    Private Sub noevap_CheckedChanged(sender As Object, e As System.EventArgs) Handles checkbox_NOEVAP.CheckedChanged

        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            Exit Sub
        End If

        PROJECT.active_year.no_evap = checkbox_NOEVAP.Checked
        If PROJECT.properties.AllYears Then
            UpdateAllYears()
        End If
        refresh_year_group()
    End Sub
    Private Sub lube_CheckedChanged(sender As Object, e As System.EventArgs) Handles checkbox_lube_oil.CheckedChanged
        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            Exit Sub
        End If

        PROJECT.active_year.lube_effect = checkbox_lube_oil.Checked
        If PROJECT.properties.AllYears Then
            UpdateAllYears()
        End If
        refresh_year_group()
    End Sub
    Private Sub co2Effect_CheckedChanged(sender As Object, e As System.EventArgs) Handles checkbox_co2_correction.CheckedChanged
        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            Exit Sub
        End If
        PROJECT.active_year.co2_effect = checkbox_co2_correction.Checked
        If PROJECT.properties.AllYears Then
            UpdateAllYears()
        End If
        refresh_year_group()
    End Sub
    ''' <summary>
    ''' Turning AllYears on immediately copies the active year's current flags to every year.
    ''' Turning it off changes only the property; the active year is still marked as changed in both
    ''' cases.
    ''' </summary>
    Private Sub allYears_CheckedChanged(sender As Object, e As System.EventArgs) Handles checkbox_all_years.CheckedChanged
        If Not PROJECT.is_opened OrElse PROJECT.active_year Is Nothing Then
            Exit Sub
        End If


        PROJECT.properties.AllYears = checkbox_all_years.Checked
        PROJECT.active_year.changed()

        If PROJECT.properties.AllYears Then
            UpdateAllYears()
        End If
        refresh_year_group()
    End Sub

    ''' <summary>
    ''' Makes the active year's six configuration flags apply to all years. Missing E_INPUT_YEARS
    ''' rows are created first, then the flags are copied, and the edit time is stamped on every
    ''' D_YEAR row in memory and in the database.
    ''' </summary>
    Private Sub UpdateAllYears()
        ' A single timestamp is captured once and reused, so the in-memory rows and the database
        ' rows get the same DATE_EDITED.
        Dim edit_time As DateTime = DateTime.Now

        ' A year that was never selected has no E_INPUT_YEARS row yet; it gets one so the updates
        ' below reach every year.
        Dim stored As DataTable = DATA_BASE.get_datatable("SELECT [YEAR] FROM E_INPUT_YEARS", PROJECT.sqlce_con, "E_INPUT_YEARS", Nothing, True)
        ' A year already present in the stored table is skipped, so running this twice never
        ' inserts duplicate rows.
        For Each y As Short In PROJECT.years
            If stored.Select("YEAR = " & y).Length > 0 Then Continue For
            Using cmd As New SqlServerCe.SqlCeCommand("INSERT INTO E_INPUT_YEARS ([YEAR]) VALUES (@Year)", PROJECT.sqlce_con)
                cmd.Parameters.Add("@Year", SqlDbType.SmallInt).Value = y
                cmd.ExecuteNonQuery()
            End Using
        Next

        ' These UPDATEs have no WHERE clause, so every row receives the active year's value,
        ' written as 1 or 0. With lube_effect True, for example, the statement becomes "UPDATE
        ' E_INPUT_YEARS SET LUBE_EFFECT = 1".
        DATA_BASE.exec_sql("UPDATE E_INPUT_YEARS SET FUEL_BALANCE = " + If(PROJECT.active_year.fuel_balance, 1, 0).ToString, PROJECT.sqlce_con)
        DATA_BASE.exec_sql("UPDATE E_INPUT_YEARS SET LUBE_EFFECT = " + If(PROJECT.active_year.lube_effect, 1, 0).ToString, PROJECT.sqlce_con)
        DATA_BASE.exec_sql("UPDATE E_INPUT_YEARS SET AC_EFFECT = " + If(PROJECT.active_year.ac_effect, 1, 0).ToString, PROJECT.sqlce_con)
        DATA_BASE.exec_sql("UPDATE E_INPUT_YEARS SET CO2_EFFECT = " + If(PROJECT.active_year.co2_effect, 1, 0).ToString, PROJECT.sqlce_con)
        DATA_BASE.exec_sql("UPDATE E_INPUT_YEARS SET SCR_CO2_EFFECT = " + If(PROJECT.active_year.scr_co2_effect, 1, 0).ToString, PROJECT.sqlce_con)
        DATA_BASE.exec_sql("UPDATE E_INPUT_YEARS SET NO_EVAP = " + If(PROJECT.active_year.no_evap, 1, 0).ToString, PROJECT.sqlce_con)


        For Each row As DataRow In PROJECT.tD_YEAR.Rows
            row("DATE_EDITED") = edit_time
        Next
        ' AcceptChanges marks the stamped rows as unchanged, so the in-memory edit is not treated
        ' as pending. The database is updated separately by the command below.
        PROJECT.tD_YEAR.AcceptChanges()

        Using cmd As New SqlServerCe.SqlCeCommand("UPDATE D_YEAR SET DATE_EDITED= @NewTime", PROJECT.sqlce_con)

            cmd.Parameters.Add("@NewTime", SqlDbType.DateTime).Value = edit_time
            cmd.ExecuteNonQuery()
        End Using
    End Sub


    ''' <summary>
    ''' Disabling a DevExpress LabelControl also sets its text to a fixed light grey, since setting
    ''' Enabled alone is not relied on to dim it. Other control types only have Enabled switched
    ''' off.
    ''' </summary>
    Private Sub disable_control(ByRef controla As Control)
        controla.Enabled = False
        If TypeOf (controla) Is LabelControl Then
            CType(controla, LabelControl).Appearance.ForeColor = Color.FromArgb(191, 193, 198)
        End If
    End Sub
    ''' <summary>
    ''' Reverses disable_control and sets label text back to black, so labels disabled earlier
    ''' return to normal colour.
    ''' </summary>
    Private Sub enable_control(ByRef controla As Control)
        controla.Enabled = True
        If TypeOf (controla) Is LabelControl Then
            CType(controla, LabelControl).Appearance.ForeColor = Color.Black
        End If
    End Sub
End Class
