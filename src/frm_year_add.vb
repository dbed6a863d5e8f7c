''' <summary>
''' Adds one or more years to the project. On load it binds three lookup combos to separate views of
''' the base year table and the project's year table. It picks the default start and end years, then
''' calls re_calc. re_calc re-filters the lists against PROJECT.years and shows or enables the range
''' and copy controls. It runs again whenever the start year or either checkbox changes. On OK the
''' chosen years are collected, all bindings are detached, and the years go to PROJECT.year_funcs,
''' optionally copying data from an existing year.
''' </summary>
Friend Class frm_year_add
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' binding_year feeds the start combo, binding_year_to the end combo and binding_year_copy the
    ''' copy-source combo; each wraps its own DataView, so their filters do not affect each other.
    ''' </summary>
    Private binding_year As BindingSource
    Private binding_year_to As BindingSource
    Private binding_year_copy As BindingSource

    Private Sub frm_year_add_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Add new " + PROJECT.properties.EntityLabel
        Me.check_copy.Text = "Copy data from existing " + PROJECT.properties.EntityLabel

        ' year range
        Me.binding_year_to = New BindingSource
        Me.binding_year_to.DataSource = New DataView(BASE.tA_YEAR)

        Me.binding_year = New BindingSource
        Me.binding_year_copy = New BindingSource
        Me.binding_year.DataSource = New DataView(BASE.tA_YEAR)
        Me.binding_year_copy.DataSource = New DataView(PROJECT.tD_YEAR)

        Dim default_year_from As Short
        ' From
        Dim year_from_filter As String = "(YEAR_ID NOT IN(-666, " + String.Join(",", PROJECT.years) + "))"
        ' The filter excludes -666 and every year already in the project, e.g. with years
        ' {2019,2020} it reads "(YEAR_ID NOT IN(-666, 2019,2020))"; the current year wins if it
        ' passes, otherwise the lowest unused YEAR_ID, otherwise -1.
        If BASE.tA_YEAR.Compute("COUNT(YEAR_ID)", "(YEAR_ID = " & Date.Now.Year & ")" & IIf(String.IsNullOrEmpty(year_from_filter), "", " AND " + year_from_filter)) > 0 Then
            ' if the Current year is not used -> default value is the Current year
            default_year_from = Date.Now.Year
        ElseIf BASE.tA_YEAR.Compute("COUNT(YEAR_ID)", year_from_filter) > 0 Then
            ' else get the first year (from those not used), if any, as the default value
            default_year_from = BASE.tA_YEAR.Select(year_from_filter, "YEAR_ID ASC")(0)("YEAR_ID")
        Else
            ' else (no year left to add), set the value to "undefined"
            default_year_from = -1
        End If

        With Me.combo_year
            .Properties.DataSource = Me.binding_year
            .Properties.PopulateColumns()
            .Properties.DisplayMember = "NAME"
            .Properties.ValueMember = "YEAR_ID"
            ' Hiding YEAR_ID and ORDER leaves NAME as the visible column; ForceInitialize runs
            ' before EditValue is set so the value resolves against the bound rows.
            .Properties.Columns.Item("YEAR_ID").Visible = False
            .Properties.Columns.Item("ORDER").Visible = False
            .Properties.ForceInitialize()
            .EditValue = default_year_from
        End With

        ' copy
        With Me.combo_year_copy
            .Properties.DataSource = Me.binding_year_copy
            .Properties.PopulateColumns()
            .Properties.DisplayMember = "LABEL"
            .Properties.ValueMember = "YEAR"
            ' Every column of tD_YEAR is hidden first, then LABEL alone is shown again.
            For Each col As DataColumn In PROJECT.tD_YEAR.Columns
                .Properties.Columns.Item(col.ColumnName).Visible = False
            Next
            .Properties.Columns.Item("LABEL").Visible = True
            .Properties.ForceInitialize()
            ' The copy combo starts at -1.
            .EditValue = CShort(-1)
        End With

        ' repopulate year
        ' To
        Dim default_year_to As Short
        If BASE.tA_YEAR.Select("YEAR_ID NOT IN(-666, " + String.Join(",", PROJECT.years) + ")").Length > 0 Then
            ' Sorting descending makes the highest unused year the default end of the range.
            default_year_to = BASE.tA_YEAR.Select("YEAR_ID NOT IN(-666, " + String.Join(",", PROJECT.years) + ")", "YEAR_ID DESC")(0)("YEAR_ID")
        Else
            default_year_to = -1
        End If

        With Me.combo_year_to
            .Properties.DataSource = Me.binding_year_to
            .Properties.PopulateColumns()
            .Properties.DisplayMember = "NAME"
            .Properties.ValueMember = "YEAR_ID"
            .Properties.Columns.Item("YEAR_ID").Visible = False
            .Properties.Columns.Item("ORDER").Visible = False
            .Properties.ForceInitialize()
            .EditValue = default_year_to
        End With

        Me.re_calc()

        Me.btn_ok.Focus()
        Me.btn_ok.Select()
    End Sub

    Private Sub combo_year_from_EditValueChanged(sender As Object, e As EventArgs) Handles combo_year.EditValueChanged
        Me.re_calc()
    End Sub

    Private Sub check_add_range_CheckedChanged(sender As Object, e As EventArgs) Handles check_add_range.CheckedChanged, check_copy.CheckedChanged
        Me.re_calc()
    End Sub

    Friend Sub re_calc()
        ' Rebuilt on each call from the current PROJECT.years; when no year is left, both the
        ' start combo and OK are disabled.
        Me.binding_year.Filter = "YEAR_ID NOT IN(-666, " + String.Join(",", PROJECT.years) + ")"
        Me.combo_year.Enabled = BASE.tA_YEAR.Select(Me.binding_year.Filter).Length > 0
        Me.btn_ok.Enabled = Me.combo_year.Enabled

        ' year range
        Me.binding_year_to.Filter = "YEAR_ID NOT IN(-666, " + String.Join(",", PROJECT.years) + ") AND YEAR_ID > " & Me.combo_year.EditValue

        ' Unused years strictly after the start year, e.g. start 2020 keeps only unused YEAR_IDs
        ' above 2020.
        Dim rows As DataRow() = BASE.tA_YEAR.Select(Me.binding_year_to.Filter)

        ' With MIN_YEAR 2000 and MAX_YEAR 2010, holding 10 project years hides the range checkbox,
        ' end combo and its label.
        If PROJECT.years.Length - (BASE.MAX_YEAR - BASE.MIN_YEAR) = 0 Then
            Me.check_add_range.Visible = False
            Me.combo_year_to.Visible = False
            Me.label_year_to.Visible = False
        Else
            ' When the end year is not after the start year, it moves to the first matching row,
            ' if any.
            If Me.combo_year_to.EditValue <= Me.combo_year.EditValue Then
                If rows.Length > 0 Then
                    Me.combo_year_to.EditValue = rows(0)("YEAR_ID")
                End If
            End If
            Me.combo_year_to.Enabled = rows.Length > 0
            Me.combo_year_to.Visible = Me.check_add_range.Checked
            Me.label_year_to.Visible = Me.check_add_range.Checked
        End If

        ' copy
        Me.check_copy.Enabled = (PROJECT.tD_YEAR.Rows.Count > 0)
        ' The copy source is shown only when the project already has years and the box is checked.
        Me.combo_year_copy.Visible = (Me.check_copy.Enabled AndAlso Me.check_copy.Checked)

        ' refresh
        Me.combo_year_to.Refresh()
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click
        Dim added_years() As Short = {}

        ' The copy source is read before the data sources are cleared below.
        Dim copy_from As Short = Me.combo_year_copy.EditValue

        COPERT.FUNCS.array_insert(added_years, CShort(Me.combo_year.EditValue))
        ' year range
        If Me.check_add_range.Checked Then
            ' Range years already in the project are skipped, e.g. start 2020, end 2023, with 2021
            ' present, collects 2020, 2022 and 2023.
            For y As Short = Me.combo_year.EditValue + 1 To Me.combo_year_to.EditValue
                If Array.IndexOf(PROJECT.years, y) < 0 Then
                    COPERT.FUNCS.array_insert(added_years, y)
                End If
            Next
        End If

        ' The bindings and combo sources are detached before year_funcs changes the year tables.
        Me.binding_year.DataSource = Nothing
        Me.binding_year_to.DataSource = Nothing
        Me.binding_year_copy.DataSource = Nothing

        Me.combo_year.Properties.DataSource = Nothing
        Me.combo_year_to.Properties.DataSource = Nothing
        Me.combo_year_copy.Properties.DataSource = Nothing

        If Not Me.check_copy.Checked Then
            ' Without copying, -1 is passed as the source year.
            PROJECT.year_funcs.Add(Array.ConvertAll(added_years, Function(x As Short) x.ToString()), added_years, -1)
        Else
            ' In YEAR run mode the copy source goes straight to Add; otherwise the years are added
            ' empty and Copy is then called with year times ENTITY_ID for each entity row.
            If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then
                PROJECT.year_funcs.Add(Array.ConvertAll(added_years, Function(x As Short) x.ToString()), added_years, copy_from)
            Else
                ' take all entities into account
                Dim added_years_final() As Short = {}

                For Each year As Short In added_years
                    For Each row As Object In PROJECT.tD_Entity.Rows
                        Dim ENTITY_ID As Object = row("ENTITY_ID")
                        ' For example, year 2020 with entities 1 and 2 gives 2020 and 4040.
                        COPERT.FUNCS.array_insert(added_years_final, CShort(year * ENTITY_ID))
                    Next
                Next

                PROJECT.year_funcs.Add(Array.ConvertAll(added_years, Function(x As Short) x.ToString()), added_years, -1)
                PROJECT.year_funcs.Copy(copy_from, added_years_final)
            End If
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing without OK leaves the project unchanged.
    ''' </summary>
    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub
End Class
