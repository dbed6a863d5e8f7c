' Shows one results table in a pivot grid: emissions, implied emission factors, NMVOC speciation,
' or energy and greenhouse-gas breakdown, either for the active year or across all years. frm_Load
' reads the form's Tag to set the mode flags, then builds the fields in add_fields and picks the
' bound table; re_calc sets the title, loads per-year vehicle inputs when they are needed, and
' releases the suspended binding and update. Grid events then fill the unbound vehicle fields,
' show names instead of ids, sort by lookup order and keep the pollutant filter to a single value.
' In factor mode every cell is recomputed as a weighted average by get_weight_avg. Menu items and
' keys copy the selection to the clipboard or export it.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPivotGrid
Imports System.Data.SqlServerCe
Imports DevExpress.XtraBars
Imports DevExpress.Data

Friend Class frm_emissions

#Region "VARIABLES"
    ''' <summary>
    ''' Year dimension; shown only in time-series mode, and matched by identity in
    ''' FieldValueDisplayText so its values show year labels.
    ''' </summary>
    Dim fld_year As PivotGridField
    ''' <summary>
    ''' Emission dimension; add_fields does not create it in factor mode, so it stays Nothing there.
    ''' </summary>
    Dim fld_emission As PivotGridField
    Dim fld_vehicle As PivotGridField
    ''' <summary>
    ''' Single-select dimension bound to POLLUTANT_ID, or to NMVOC_ID in NMVOC mode; most filter,
    ''' caption and area rules in this form apply to it.
    ''' </summary>
    Dim fld_pollutant As PivotGridField
    ''' <summary>
    ''' Per-share data fields; add_fields creates them only in plain emissions mode. Their name
    ''' prefix (PK, OP, R, H) also selects the matching share column in get_weight_avg.
    ''' </summary>
    Dim fld_data_pk As PivotGridField
    Dim fld_data_op As PivotGridField
    Dim fld_data_r As PivotGridField
    Dim fld_data_h As PivotGridField
    ''' <summary>
    ''' Total data field; always created, bound to TL_EMISSIONS or TL_NMVOC.
    ''' </summary>
    Dim fld_data_all As PivotGridField
    ''' <summary>
    ''' Only created in energy mode, together with fld_fuel_fossilbio.
    ''' </summary>
    Dim fld_fossilbio As PivotGridField
    Dim fld_fuel_fossilbio As PivotGridField
    ''' <summary>
    ''' Row dimensions; in single-year and energy modes they are unbound, and their values come from
    ''' the vehicle table through VEH_ID.
    ''' </summary>
    Dim fld_category, fld_segement, fld_euro, fld_fuel As PivotGridField
    ''' <summary>
    ''' Wraps the chosen result table so that binding can be suspended while fields are added, and
    ''' so that energy mode can filter rows.
    ''' </summary>
    Dim binding_scenario As BindingSource
    ''' <summary>
    ''' loading is true until the first async completion, which then sets the initial pollutant
    ''' filter. The IS_ flags are set once in frm_Load from the Tag, and every other method branches
    ''' on them.
    ''' </summary>
    Dim loading, IS_SINGLE_YEAR, IS_FACTORS, IS_NMVOC, IS_ENERGY, IS_RESULTS As Boolean
    ''' <summary>
    ''' Per-year vehicle inputs for every year except the active one, with primary key (YEAR,
    ''' VEH_ID); filled only in time-series factor mode.
    ''' </summary>
    Dim tE_INPUT_VEHICLES As DataTable
#End Region

#Region "LOAD"
    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Checked and cleared in async_fnish so the default pollutant filter is applied only once.
        loading = True
        ' Simplifies to: the Tag names the total, factors total, NMVOC or energy results menu
        ' item. Any other Tag (the time-series items) gives multi-year mode.
        IS_SINGLE_YEAR = Not (Not Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_results_total.Name) AndAlso Not Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_results_factors_total.Name) AndAlso Not Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_results_nmvoc.Name)) OrElse Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_results_energy.Name)
        IS_FACTORS = Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_results_factors_total.Name) OrElse Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_timeseries_factors.Name)
        IS_NMVOC = Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_results_nmvoc.Name)
        IS_ENERGY = Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_results_energy.Name) OrElse Me.Tag.Equals(CType(MyBase.Parent.FindForm, frm_main).menu_timeseries_energy.Name)

        ' NMVOC and factor views hide the export items listed below. Factor mode also hides the
        ' xlsx table export.
        If IS_NMVOC Then
            pop_export_xlsx_pivottable.Visibility = BarItemVisibility.Never
            pop_export_xls_table.Visibility = BarItemVisibility.Never
            pop_export_csv_table.Visibility = BarItemVisibility.Never
        End If

        If IS_FACTORS Then
            pop_export_xlsx_pivottable.Visibility = BarItemVisibility.Never
            pop_export_xlsx_table.Visibility = BarItemVisibility.Never
            pop_export_xls_table.Visibility = BarItemVisibility.Never
            pop_export_csv_table.Visibility = BarItemVisibility.Never
        End If


        ' BeginUpdate is not closed here; re_calc closes it with EndUpdateAsync, so re_calc must
        ' run after this block.
        With pivot_control
            .BeginUpdate()
            With .OptionsBehavior
                ' Async mode computes the pivot in the background. AsyncOperationCompleted
                ' (async_fnish) is where the first filter is set and the busy flag is cleared.
                .LoadingPanelDelay = 1
                .UseAsyncMode = True
                .CopyToClipboardWithFieldValues = True
            End With
            With .OptionsCustomization
                .AllowEdit = False
                .AllowHideFields = AllowHideFieldsType.WhenCustomizationFormVisible
                .AllowSortBySummary = False
                .AllowFilterBySummary = False
                ' Expanding and collapsing are turned off, so every row and column level is always
                ' fully shown.
                .AllowExpand = False
                .AllowExpandOnDoubleClick = False
                .AllowDrag = True
                .CustomizationFormStyle = Customization.CustomizationFormStyle.Excel2007
                .AllowCustomizationForm = True
                .AllowFilterInCustomizationForm = True
                .AllowDragInCustomizationForm = True
                .AllowSortInCustomizationForm = True
                .CustomizationFormAllowedLayouts = Customization.CustomizationFormAllowedLayouts.TopPanelOnly
            End With
            With .OptionsView
                .ShowColumnHeaders = True
                .ShowDataHeaders = False
                .ShowColumnGrandTotals = True
                ' Row grand totals are shown only in energy mode; column grand totals are always
                ' on.
                .ShowRowGrandTotals = IS_ENERGY
                .ShowGrandTotalsForSingleValues = IS_ENERGY
                .ShowTotalsForSingleValues = False
            End With
            With .Appearance
                .FieldHeader.TextOptions.HAlignment = HorzAlignment.Center
                .FieldHeader.Options.UseTextOptions = True
                .FieldValue.TextOptions.HAlignment = HorzAlignment.Center
                .FieldValue.Options.UseTextOptions = True
                .Cell.TextOptions.HAlignment = HorzAlignment.Far
                .Cell.Options.UseTextOptions = True
            End With
            With .OptionsFilterPopup
            End With
            ' Fields must exist before the data source is attached, so that the unbound and
            ' custom-sort handlers find them by identity.
            add_fields()

            binding_scenario = New BindingSource
            ' Single-year emissions use tH_EMISSIONS and time series use tI_EMISSIONS; NMVOC
            ' always uses tH_NMVOC; energy uses tH_ENERGY_BREAKDOWN.
            If Not IS_ENERGY Then
                If Not IS_NMVOC Then
                    If IS_SINGLE_YEAR Then binding_scenario.DataSource = PROJECT.tH_EMISSIONS Else binding_scenario.DataSource = PROJECT.tI_EMISSIONS
                ElseIf IS_NMVOC Then
                    binding_scenario.DataSource = PROJECT.tH_NMVOC
                End If
            ElseIf IS_ENERGY Then
                binding_scenario.DataSource = PROJECT.tH_ENERGY_BREAKDOWN
                ' Builds a filter like "POLLUTANT_ID IN (a,b,c,d)" from the numeric ids of EC,
                ' CO2, CH4 and N2O, so the energy view only sees those four pollutants.
                binding_scenario.Filter = "POLLUTANT_ID IN (" & String.Join(",", {POLLUTANTS.EC, POLLUTANTS.CO2, POLLUTANTS.CH4, POLLUTANTS.N2O}.ToList.ConvertAll(Of Short)(AddressOf Short.Parse).ToList) & ")"
            End If


            .DataSource = binding_scenario
            ' Binding stays suspended until re_calc resumes it, so no rows reach the grid before
            ' the title and the helper table are ready.
            binding_scenario.SuspendBinding()
            re_calc()
        End With
    End Sub
    ''' <summary>
    ''' Sets the window title for the current mode and, in time-series factor mode, loads the
    ''' per-year vehicle inputs. It then resumes the binding and the update opened in frm_Load and
    ''' starts an async refresh.
    ''' </summary>
    Sub re_calc()
        With pivot_control
            ' Title choice: energy and NMVOC have their own titles; otherwise emissions or implied
            ' factors, for the active year label or for all entities.
            If Not IS_ENERGY Then
                If Not IS_NMVOC Then
                    If IS_SINGLE_YEAR Then
                        If IS_FACTORS = False Then
                            Text = "Emissions for " & PROJECT.properties.EntityLabel & " ~ " & PROJECT.active_year.label
                        Else
                            Text = "Implied Emission Factors for " & PROJECT.properties.EntityLabel & " ~ " & PROJECT.active_year.label
                        End If
                    ElseIf IS_FACTORS = False Then
                        Text = "Emissions for All " & PROJECT.properties.EntityLabelPlural
                    Else
                        Text = "Implied Emission Factors for all " & PROJECT.properties.EntityLabelPlural
                    End If
                ElseIf IS_NMVOC Then
                    Text = "NMVOC Speciation"
                End If
            ElseIf IS_ENERGY Then
                If IS_SINGLE_YEAR Then
                    Text = "Energy & GHG breakdown for " & PROJECT.properties.EntityLabel & " ~ " & PROJECT.active_year.label
                Else
                    Text = "Energy & GHG breakdown for all " & PROJECT.properties.EntityLabelPlural
                End If
            End If

            ' Only time-series factors need other years' vehicle data, because get_weight_avg
            ' reads the active year from project tables and all other years from this table.
            If IS_FACTORS And IS_SINGLE_YEAR = False Then
                ' With no active year, -666 is used so the NOT IN list still holds a value.
                Dim CURR_YEAR As Short = If(PROJECT.active_year IsNot Nothing, PROJECT.active_year.year_ID, -666)
                Me.tE_INPUT_VEHICLES = DATA_BASE.get_datatable("SELECT YEAR, VEH_ID, POPULATION, MILEAGE, OP_SHARE, PK_SHARE, R_SHARE, H_SHARE, OP_SPEED FROM E_INPUT_VEHICLES WHERE YEAR NOT IN(" & CURR_YEAR & ")", PROJECT.sqlce_con, "E_INPUT_VEHICLES", Nothing, False)
                'Setup the primary keys of table
                tE_INPUT_VEHICLES.PrimaryKey = New DataColumn() {tE_INPUT_VEHICLES.Columns("YEAR"), tE_INPUT_VEHICLES.Columns("VEH_ID")}
                ' AcceptChanges makes the loaded values the Original row version, which
                ' get_weight_avg reads through get_proj_value with DataRowVersion.Original.
                tE_INPUT_VEHICLES.AcceptChanges()
            End If

            ' Pairs with SuspendBinding and BeginUpdate in frm_Load; EndUpdateAsync starts the
            ' background computation that ends in async_fnish.
            Me.binding_scenario.ResumeBinding()
            .ResumeLayout()
            .EndUpdateAsync()
            .RefreshData()
        End With
    End Sub
    ''' <summary>
    ''' Creates every pivot field for the current mode and adds it to the grid. Each name gets an
    ''' "export_" prefix, captions come from COLUMN, and sorting by the user is disabled. Dimension
    ''' fields go to the column, row or filter areas; the numeric fields go to the data area.
    ''' </summary>
    Private Sub add_fields()
        fld_year = New PivotGridField("YEAR", PivotArea.ColumnArea)
        With fld_year
            .Name = "export_" & .FieldName
            .Caption = PROJECT.properties.EntityLabel
            .Options.AllowFilter = DefaultBoolean.True
            .Options.AllowSort = DefaultBoolean.False
            ' In single-year mode every row has the same year, so the field is hidden but still
            ' filterable.
            .Visible = Not Me.IS_SINGLE_YEAR
        End With
        pivot_control.Fields.Add(fld_year)

        If Not IS_FACTORS Then
            If Not IS_ENERGY Then
                fld_emission = New PivotGridField("EMISSION_ID", PivotArea.ColumnArea)
            Else
                ' Energy mode moves the emission dimension to the filter area to leave the columns
                ' for the fossil and bio splits.
                fld_emission = New PivotGridField("EMISSION_ID", PivotArea.FilterArea)
            End If
            With fld_emission
                .Name = "export_" & .FieldName
                .Caption = New COLUMN(.FieldName, True).get_caption_full
                .Options.AllowFilter = DefaultBoolean.True
                .Options.AllowSort = DefaultBoolean.False
            End With
            pivot_control.Fields.Add(fld_emission)
        End If

        If Not IS_NMVOC Then
            fld_pollutant = New PivotGridField("POLLUTANT_ID", PivotArea.FilterArea)
        ElseIf Me.IS_NMVOC Then
            fld_pollutant = New PivotGridField("NMVOC_ID", PivotArea.FilterArea)
        End If
        With fld_pollutant
            .Name = "export_" & .FieldName
            .Caption = New COLUMN(.FieldName, True).get_caption_full
            ' Custom sort and radio-mode filtering make the pivot show one pollutant at a time,
            ' sorted by the lookup ORDER column in CustomFieldSort.
            .SortMode = PivotSortMode.Custom
            .Options.IsFilterRadioMode = DevExpress.Utils.DefaultBoolean.True
            .Options.AllowSort = DefaultBoolean.False
        End With
        pivot_control.Fields.Add(fld_pollutant)

        If IS_ENERGY Then
            fld_fossilbio = New PivotGridField("FOSSILBIO_ID", PivotArea.ColumnArea)
            With fld_fossilbio
                .Name = "export_" & .FieldName
                .Caption = New COLUMN(.FieldName, True).get_caption_full
                .Options.AllowFilter = DefaultBoolean.True
                .Options.AllowSort = DefaultBoolean.False
            End With
            pivot_control.Fields.Add(fld_fossilbio)

            fld_fuel_fossilbio = New PivotGridField("FUEL_FOSSILBIO_ID", PivotArea.ColumnArea)
            With fld_fuel_fossilbio
                .Name = "export_" & .FieldName
                .Caption = New COLUMN(.FieldName, True).get_caption_full
                .Options.AllowFilter = DefaultBoolean.True
                .Options.AllowSort = DefaultBoolean.False
            End With
            pivot_control.Fields.Add(fld_fuel_fossilbio)
        End If

        fld_category = New PivotGridField("CATEGORY_ID", PivotArea.RowArea)
        With fld_category
            .Name = "export_" & .FieldName
            .Caption = New COLUMN(.FieldName, True).get_caption_full
            .SortMode = PivotSortMode.Custom
            .Options.AllowFilter = DefaultBoolean.True
            .Options.AllowSort = DefaultBoolean.False
            ' In single-year and energy data this field is computed, not read:
            ' CustomUnboundFieldData fills it from the vehicle row found through VEH_ID.
            If (Me.IS_SINGLE_YEAR Or Me.IS_ENERGY) Then .UnboundType = DevExpress.Data.UnboundColumnType.Integer
        End With
        pivot_control.Fields.Add(fld_category)

        fld_fuel = New PivotGridField("FUEL_LABEL_ID", PivotArea.RowArea)
        With fld_fuel
            .Name = "export_" & .FieldName
            .SortMode = PivotSortMode.Custom
            .Caption = New COLUMN(.FieldName, True).get_caption_full
            .Options.AllowFilter = DefaultBoolean.True
            .Options.AllowSort = DefaultBoolean.False
            ' Unbound like category and segment: the time series rows carry FUEL_LABEL_ID, not VEH_ID.
            If (Me.IS_SINGLE_YEAR Or Me.IS_ENERGY) Then .UnboundType = DevExpress.Data.UnboundColumnType.Integer
        End With
        pivot_control.Fields.Add(fld_fuel)

        fld_segement = New PivotGridField("SEGMENT_ID", PivotArea.RowArea)
        With fld_segement
            .Name = "export_" & .FieldName
            .Caption = New COLUMN(.FieldName, True).get_caption_full
            .SortMode = PivotSortMode.Custom
            .Options.AllowFilter = DefaultBoolean.True
            .Options.AllowSort = DefaultBoolean.False
            If (Me.IS_SINGLE_YEAR Or Me.IS_ENERGY) Then .UnboundType = DevExpress.Data.UnboundColumnType.Integer
        End With
        pivot_control.Fields.Add(fld_segement)

        If Me.IS_SINGLE_YEAR Or Me.IS_ENERGY Then
            ' Euro is shown only where rows carry VEH_ID, and it is always unbound because the
            ' result rows hold no EURO_ID of their own.
            fld_euro = New PivotGridField("EURO_ID", PivotArea.RowArea)
            With fld_euro
                .Name = "export_" & .FieldName
                .Caption = New COLUMN(.FieldName, True).get_caption_full
                .SortMode = PivotSortMode.Custom
                .Options.AllowFilter = DefaultBoolean.True
                .Options.AllowSort = DefaultBoolean.False
                .UnboundType = DevExpress.Data.UnboundColumnType.Integer
            End With
            pivot_control.Fields.Add(fld_euro)
        End If

        ' Ends as TL_EMISSIONS or TL_NMVOC. The per-share fields between reuse this variable only
        ' while they are built.
        Dim field_name As String = "TL_EMISSIONS"
        If Not IS_NMVOC Then
            ' The four per-share fields appear only in plain emissions mode, in the order OP, PK,
            ' R, H; the total field follows them.
            If Not Me.IS_ENERGY And Not Me.IS_FACTORS Then
                field_name = "OP_EMISSIONS"
                fld_data_op = New PivotGridField(field_name, PivotArea.DataArea)
                With fld_data_op
                    .Name = "export_" & .FieldName
                    .Caption = New COLUMN(.FieldName, True).get_caption_full
                    .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                    ' Four optional decimals, for example 1234.56789 shows as 1,234.5679;
                    ' toggle_precision_Toggled rewrites this pattern.
                    .CellFormat.FormatString = "#,##0.####"
                    .Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Far
                    .Appearance.Cell.Options.UseTextOptions = True
                    ' Empty cells and values show as blank instead of a zero.
                    .EmptyCellText = String.Empty
                    .EmptyValueText = String.Empty
                End With
                pivot_control.Fields.Add(fld_data_op)

                field_name = "PK_EMISSIONS"
                fld_data_pk = New PivotGridField(field_name, PivotArea.DataArea)
                With fld_data_pk
                    .Name = "export_" & .FieldName
                    .Caption = New COLUMN(.FieldName, True).get_caption_full
                    .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                    .CellFormat.FormatString = "#,##0.####"
                    .Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Far
                    .Appearance.Cell.Options.UseTextOptions = True
                    .EmptyCellText = String.Empty
                    .EmptyValueText = String.Empty
                End With
                pivot_control.Fields.Add(fld_data_pk)

                field_name = "R_EMISSIONS"
                fld_data_r = New PivotGridField(field_name, PivotArea.DataArea)
                With fld_data_r
                    .Name = "export_" & .FieldName
                    .Caption = New COLUMN(.FieldName, True).get_caption_full
                    .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                    .CellFormat.FormatString = "#,##0.####"
                    .Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Far
                    .Appearance.Cell.Options.UseTextOptions = True
                    .EmptyCellText = String.Empty
                    .EmptyValueText = String.Empty
                End With
                pivot_control.Fields.Add(fld_data_r)

                field_name = "H_EMISSIONS"
                fld_data_h = New PivotGridField(field_name, PivotArea.DataArea)
                With fld_data_h
                    .Name = "export_" & .FieldName
                    .Caption = New COLUMN(.FieldName, True).get_caption_full
                    .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                    .CellFormat.FormatString = "#,##0.####"
                    .Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Far
                    .Appearance.Cell.Options.UseTextOptions = True
                    .EmptyCellText = String.Empty
                    .EmptyValueText = String.Empty
                End With
                pivot_control.Fields.Add(fld_data_h)
            End If

            field_name = "TL_EMISSIONS"
        Else
            field_name = "TL_NMVOC"
        End If

        fld_data_all = New PivotGridField(field_name, PivotArea.DataArea)
        With fld_data_all
            .Name = "export_" & .FieldName
            .Caption = New COLUMN(.FieldName, True).get_caption_full
            .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            .CellFormat.FormatString = "#,##0.####"
            .Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Far
            .Appearance.Cell.Options.UseTextOptions = True
            .EmptyCellText = String.Empty
            .EmptyValueText = String.Empty
            .Options.ShowGrandTotal = True
            ' A sum of implied factors across years would mean nothing, so the grand total is
            ' turned off for time-series factors.
            If IS_FACTORS And IS_SINGLE_YEAR = False Then .Options.ShowGrandTotal = False
        End With
        pivot_control.Fields.Add(fld_data_all)

    End Sub
    ''' <summary>
    ''' Switches every data field between 4 and 30 optional decimals. For n = 4 the pattern is
    ''' "#,##0.####", the same as the starting format.
    ''' </summary>
    Private Sub toggle_precision_Toggled(sender As Object, e As EventArgs) Handles toggle_precision.Toggled
        Dim n As Integer
        If Me.toggle_precision.IsOn Then
            n = 30
        Else
            n = 4
        End If
        Cursor.Current = Cursors.WaitCursor
        ' The update block applies all format changes in one redraw; BestFit then widens the
        ' columns for the longer numbers.
        Me.pivot_control.BeginUpdate()
        For Each fld As PivotGridField In Me.pivot_control.GetFieldsByArea(PivotArea.DataArea)
            fld.CellFormat.FormatString = "#,##0." & StrDup(n, "#")
        Next

        Me.pivot_control.EndUpdate()
        Me.pivot_control.BestFit()
        Cursor.Current = Cursors.Arrow
    End Sub
    Private Sub async_start() Handles pivot_control.AsyncOperationStarting

    End Sub
    ''' <summary>
    ''' Runs after each async computation. Only the first run after loading selects the default
    ''' pollutant.
    ''' </summary>
    Private Sub async_fnish() Handles pivot_control.AsyncOperationCompleted
        If Me.loading Then
            loading = False
            If Not IS_NMVOC Then
                ' The default filter is EC, or in NMVOC mode the first row of tA_NMVOC, which must
                ' hold at least one row.
                set_filter(fld_pollutant, {CShort(POLLUTANTS.EC)})
            Else
                set_filter(fld_pollutant, {Convert.ToInt16(BASE.tA_NMVOC.Rows(0)("NMVOC_ID"))})
            End If
        End If
        pivot_control.BestFit()
        ' Cleared here, after the background work is finished, not when loading ends.
        MAIN_FORM.is_busy = False
    End Sub
#End Region

#Region "GRID"
    ''' <summary>
    ''' Replaces the pollutant field's included filter values inside one update block, then refits
    ''' the columns. Both callers pass fld_pollutant and a single id.
    ''' </summary>
    Private Sub set_filter(ByRef field As PivotGridField, filter_vals() As Object)
        Me.pivot_control.BeginUpdate()
        fld_pollutant.FilterValues.ValuesIncluded = {}
        fld_pollutant.FilterValues.ValuesIncluded = filter_vals
        Me.pivot_control.EndUpdate()
        Me.pivot_control.BestFit()
    End Sub
    ''' <summary>
    ''' Fills the unbound integer fields (category, fuel label, segment, euro). It finds the
    ''' tB_VEHICLES row keyed by the list row's VEH_ID and reads the column named like the field;
    ''' for example, CATEGORY_ID for VEH_ID 12 becomes row 12's CATEGORY_ID. The value stays Nothing
    ''' when VEH_ID or the vehicle row is missing.
    ''' </summary>
    Private Sub pivot_control_CustomUnboundFieldData(sender As Object, e As DevExpress.XtraPivotGrid.CustomFieldDataEventArgs) Handles pivot_control.CustomUnboundFieldData
        e.Value = Nothing
        If pivot_control.DataSource IsNot Nothing Then
            If CType(pivot_control.DataSource, BindingSource).DataSource IsNot Nothing Then
                Dim d As Object = e.GetListSourceColumnValue("VEH_ID")
                If d IsNot Nothing Then
                    Dim veh_id As Short = Convert.ToInt16(d)
                    Dim veh_row As DataRow = BASE.tB_VEHICLES.Rows.Find(New Object() {veh_id})
                    If veh_row IsNot Nothing Then
                        e.Value = CInt(veh_row(e.Field.FieldName))
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces ids with readable text. Year ids become tD_YEAR labels. Other dimension ids become
    ''' the NAME from the lookup table that COLUMN gives for the field, and "-" is used when no row
    ''' is found. Data fields keep their default text.
    ''' </summary>
    Private Sub pivot_control_FieldValueDisplayText(sender As Object, e As DevExpress.XtraPivotGrid.PivotFieldDisplayTextEventArgs) Handles pivot_control.FieldValueDisplayText

        Try
            If e.Value Is Nothing Then Exit Sub
            Dim display_text As String
            If e.Field Is fld_year Then
                Dim year_row As DataRow = PROJECT.tD_YEAR.Rows.Find(New Object() {e.Value})
                If year_row IsNot Nothing Then
                    display_text = year_row("LABEL")
                Else
                    display_text = "-"
                End If
            Else
                If Not is_header_field(e.Field) Then Exit Sub
                Dim col As COLUMN = New COLUMN(e.Field.FieldName, False)
                Dim dr As DataRow = col.get_table_id.Rows.Find(New Object() {e.Value})
                If dr IsNot Nothing Then display_text = dr("NAME") Else display_text = "-"

                ' While the pollutant field sits in the filter area, a unit suffix from
                ' get_field_caption is added, based on the first data field.
                If e.Field Is fld_pollutant AndAlso e.Field.Area = PivotArea.FilterArea Then
                    display_text = display_text & " " & get_field_caption(pivot_control.GetFieldsByArea(PivotArea.DataArea).FirstOrDefault, CType(e.Value, Short))
                End If
            End If
            ' Total rows and columns get " Total" after the dimension text.
            e.DisplayText = display_text & IIf(e.ValueType = PivotGridValueType.Total, " Total", "")

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Exporting data error")
        End Try
    End Sub
    ''' <summary>
    ''' In factor mode, replaces each summed cell with the implied factor that get_weight_avg
    ''' computes from the cell's underlying rows. A cell with no rows keeps its default value.
    ''' </summary>
    Private Sub pivot_control_CustomCellValue(sender As Object, e As PivotCellValueEventArgs) Handles pivot_control.CustomCellValue
        If Me.IS_FACTORS = False Then Exit Sub
        Dim ds As PivotDrillDownDataSource = e.CreateDrillDownDataSource()
        Dim result_value As Object = get_weight_avg(ds, e.DataField, e.ColumnFieldIndex, e.ColumnIndex)
        If result_value IsNot Nothing Then e.Value = result_value
    End Sub
    ''' <summary>
    ''' Implied factor for one cell: the sum of the field over its drill-down rows, divided by the
    ''' sum over years and matching vehicles of population × mileage × a weight, then × 1,000,000.
    ''' For example, a sum of 50 with one vehicle (population 100, mileage 10,000, share 0.5) gives
    ''' 50 / 500,000 × 1,000,000 = 100. It returns Nothing with no rows, and 0 when the denominator
    ''' is not positive.
    ''' </summary>
    Private Function get_weight_avg(ByRef ds As PivotDrillDownDataSource, ByRef fld As PivotGridField, columnFieldIndex As Integer, columnIndex As Integer)
        If ds.RowCount = 0 Then Return Nothing

        Dim idx As Integer
        Dim fld_veh_row As DataRow
        Dim fld_vehicle_stock_row As DataRow
        Dim row As PivotDrillDownDataRow
        Dim year_vehicles_rows() As DataRow
        Dim fld_vehicle_activity_row As DataRow
        Dim year_vehicles_row1 As DataRow
        Dim pop_dbl, mil_dbl As Double
        Dim w_avg_den_total As Double
        Dim w_avg_nom_total As Double
        Dim current_year As Short
        Dim current_pollutant_id As Short
        Dim v_veh_filter As String

        'Select case field type
        Dim field_type As String = fld.FieldName.Split("_")(0)
        'Calculate weight average value for fields
        w_avg_den_total = 0
        w_avg_nom_total = 0
        ' Empty arrays that gather the distinct years and vehicle keys found in the drill-down
        ' rows.
        Dim a_years(-1) As Short
        Dim a_vehicles(-1) As Short
        Dim a_categories(-1) As Short
        Dim a_fuels(-1) As Short
        Dim a_segments(-1) As Short

        For idx = 0 To ds.RowCount - 1
            row = ds.Item(idx)
            ' Only the last row's pollutant id survives the loop, and the beta lookup below uses
            ' that one.
            current_pollutant_id = row("POLLUTANT_ID")
            w_avg_nom_total += row(fld)
            'GET VEHICLES FILTER CNT
            If Not a_years.Contains(CType(row("YEAR"), Short)) Then FUNCS.array_insert(a_years, CType(row("YEAR"), Short))
            ' Single-year rows carry VEH_ID. Time-series rows carry category, fuel label and
            ' segment instead, so vehicles are matched on those three.
            If Me.IS_SINGLE_YEAR Then
                If Not a_vehicles.Contains(CType(row("VEH_ID"), Short)) Then FUNCS.array_insert(a_vehicles, CType(row("VEH_ID"), Short))
            Else
                If Not a_categories.Contains(CType(row("CATEGORY_ID"), Short)) Then FUNCS.array_insert(a_categories, CType(row("CATEGORY_ID"), Short))
                If Not a_fuels.Contains(CType(row("FUEL_LABEL_ID"), Short)) Then FUNCS.array_insert(a_fuels, CType(row("FUEL_LABEL_ID"), Short))
                If Not a_segments.Contains(CType(row("SEGMENT_ID"), Short)) Then FUNCS.array_insert(a_segments, CType(row("SEGMENT_ID"), Short))
            End If

        Next

        If IS_SINGLE_YEAR Then
            v_veh_filter = "VEH_ID IN(" & String.Join(",", a_vehicles) & ")"
        Else
            ' A vehicle matches when each of its three ids appears in the matching set.
            ' Combinations never seen together in one drill-down row can therefore also match.
            v_veh_filter = "CATEGORY_ID IN(" & String.Join(",", a_categories) & _
                            ") AND FUEL_LABEL_ID IN(" & String.Join(",", a_fuels) & _
                            ") AND SEGMENT_ID IN(" & String.Join(",", a_segments) & ")"
        End If

        'Get v_categories, v_fuels, v_emi_classes
        Dim v_fleet_veh_rows() As DataRow = BASE.tB_VEHICLES.Select(v_veh_filter)
        ' The denominator counts each vehicle once for each year found in the cell.
        For Each current_year In a_years
            For Each fld_veh_row In v_fleet_veh_rows
                ' Secondary bifuel vehicles are skipped, so each such vehicle is counted only
                ' through its primary entry.
                If PROJECT.bifuel_funcs.get_type(fld_veh_row) = BIFUEL_TYPE.SECONDARY Then
                    GoTo NEXT_FLD
                End If
                fld_vehicle_stock_row = BASE.tC_INPUT_VEHICLES.Rows.Find(New Object() {fld_veh_row("VEH_ID")})
                ' The active year's activity comes from the project fleet table; other years come
                ' from tE_INPUT_VEHICLES, found by (year, VEH_ID).
                If PROJECT.active_year IsNot Nothing AndAlso current_year.Equals(PROJECT.active_year.year_ID) Then
                    fld_vehicle_activity_row = PROJECT.row_funcs.get_proj_row(fld_vehicle_stock_row, PROJECT.tE_INPUT_VEHICLES_fleet)
                Else
                    fld_vehicle_activity_row = tE_INPUT_VEHICLES.Rows.Find(New Object() {current_year, fld_vehicle_stock_row("VEH_ID")})
                End If

                pop_dbl = Convert.ToDouble(PROJECT.row_funcs.get_proj_value(fld_vehicle_stock_row, fld_vehicle_activity_row, "POPULATION", DataRowVersion.Original))
                mil_dbl = Convert.ToDouble(PROJECT.row_funcs.get_proj_value(fld_vehicle_stock_row, fld_vehicle_activity_row, "MILEAGE", DataRowVersion.Original))
                ' With fuel balance on for the active year, the mileage is replaced by MILEAGE_FB.
                ' A vehicle with no balance row adds 0 to the denominator.
                If PROJECT.active_year IsNot Nothing AndAlso current_year.Equals(PROJECT.active_year.year_ID) AndAlso PROJECT.active_year.fuel_balance Then
                    Dim fuel_balance_row As DataRow = PROJECT.tH_FUEL_BALANCE.Rows.Find(New Object() {fld_veh_row("VEH_ID")})
                    If fuel_balance_row Is Nothing Then
                        mil_dbl = 0
                    Else
                        mil_dbl = Convert.ToDouble(fuel_balance_row("MILEAGE_FB"))
                    End If
                End If
                'Weighted Average
                'POPULATION X PASSENGER TRANSPORT ACTIVITY X IMPLIED FACTOR 
                If columnFieldIndex = 1 And columnIndex = 9 Then
                    ' For column field 1 at column 9, the weight is the average BETA_FACTOR_VEH of
                    ' the vehicle's rows for that year and pollutant; it stays 0 when those rows
                    ' sum to 0 or none exist.
                    year_vehicles_rows = PROJECT.tF_CF_BETA_VEH.Select("VEH_ID = " & fld_vehicle_stock_row("VEH_ID") & " AND YEAR = " & current_year & " AND POLLUTANT_ID = " & current_pollutant_id)
                    If year_vehicles_rows IsNot Nothing Then
                        Dim beta_value As Double = 0, beta_AVG As Double = 0
                        For Each year_vehicles_row1 In year_vehicles_rows
                            beta_value += year_vehicles_row1("BETA_FACTOR_VEH")
                        Next
                        If beta_value <> 0 Then beta_AVG = beta_value / year_vehicles_rows.Count
                        w_avg_den_total += pop_dbl * mil_dbl * beta_AVG
                    End If
                Else
                    ' The share weights come from a separate share table for the active year, so
                    ' the activity row is looked up again here.
                    If PROJECT.active_year IsNot Nothing AndAlso current_year.Equals(PROJECT.active_year.year_ID) Then
                        fld_vehicle_activity_row = PROJECT.row_funcs.get_proj_row(fld_vehicle_stock_row, PROJECT.tE_INPUT_VEHICLES_share)
                    Else
                        fld_vehicle_activity_row = tE_INPUT_VEHICLES.Rows.Find(New Object() {current_year, fld_vehicle_stock_row("VEH_ID")})
                    End If
                    Dim fld_value As Double = If(field_type.Equals("TL"), 1, PROJECT.row_funcs.get_proj_value(fld_vehicle_stock_row, fld_vehicle_activity_row, field_type & "_SHARE", DataRowVersion.Original))
                    w_avg_den_total += pop_dbl * mil_dbl * fld_value
                End If
NEXT_FLD:
            Next
        Next

        'Calculate ImpliedFactor
        Return If(w_avg_den_total > 0, (w_avg_nom_total / w_avg_den_total * 1000000.0), 0)

    End Function
    ''' <summary>
    ''' Sorts dimension values by the lookup table's ORDER column, or by NAME when the first
    ''' list-source index is -1. It leaves the default order when a value is null, the field has no
    ''' lookup table here, or an id has no row.
    ''' </summary>
    Private Sub pivot_control_CustomFieldSort(sender As Object, e As PivotGridCustomFieldSortEventArgs) Handles pivot_control.CustomFieldSort
        Dim to_sort_row As DataRow = Nothing
        Dim to_sort_with_row As DataRow = Nothing
        If e.Value1 Is Nothing OrElse e.Value2 Is Nothing Then Exit Sub
        If Not is_header_field(e.Field) Then Exit Sub

        Dim val1 As Short = e.Value1
        Dim val2 As Short = e.Value2
        If e.Field Is fld_category Then
            to_sort_row = BASE.tA_CATEGORY.Rows.Find(New Object() {val1})
            to_sort_with_row = BASE.tA_CATEGORY.Rows.Find(New Object() {val2})
        ElseIf e.Field Is fld_segement Then
            to_sort_row = BASE.tA_SEGMENT.Rows.Find(New Object() {val1})
            to_sort_with_row = BASE.tA_SEGMENT.Rows.Find(New Object() {val2})
        ElseIf e.Field Is fld_euro Then
            to_sort_row = BASE.tA_EURO.Rows.Find(New Object() {val1})
            to_sort_with_row = BASE.tA_EURO.Rows.Find(New Object() {val2})
        ElseIf e.Field Is fld_fuel Then
            to_sort_row = BASE.tA_FUEL_LABEL.Rows.Find(New Object() {val1})
            to_sort_with_row = BASE.tA_FUEL_LABEL.Rows.Find(New Object() {val2})
        ElseIf e.Field Is fld_pollutant Then
            to_sort_row = BASE.tA_POLLUTANT.Rows.Find(New Object() {val1})
            to_sort_with_row = BASE.tA_POLLUTANT.Rows.Find(New Object() {val2})
        End If

        If to_sort_row Is Nothing OrElse to_sort_with_row Is Nothing Then Exit Sub

        If e.ListSourceRowIndex1 > -1 Then
            Dim order1 As Double = to_sort_row("ORDER")
            Dim order2 As Double = to_sort_with_row("ORDER")
            e.Result = order1.CompareTo(order2)
        Else
            Dim label1 As String = to_sort_row("NAME")
            Dim label2 As String = to_sort_with_row("NAME")
            e.Result = label1.CompareTo(label2)
        End If
        e.Handled = True
    End Sub
    Private Sub pivot_control_FieldAreaChanging(sender As Object, e As PivotAreaChangingEventArgs) Handles pivot_control.FieldAreaChanging
        ' Same as: the new area is Row, Filter or Column. Only dimension fields may go there, and
        ' the pollutant field may not, except in NMVOC mode.
        If Not (e.NewArea <> PivotArea.RowArea AndAlso e.NewArea <> PivotArea.FilterArea) OrElse e.NewArea = PivotArea.ColumnArea Then
            e.Allow = Me.is_header_field(e.Field) AndAlso (Me.IS_NMVOC OrElse Not (e.Field Is fld_pollutant))
        ElseIf (e.NewArea = PivotArea.DataArea) Then
            ' Only measure fields may enter the data area.
            e.Allow = Not Me.is_header_field(e.Field) AndAlso Not (e.Field Is fld_pollutant)
        End If
    End Sub
    ''' <summary>
    ''' True for any of the nine dimension fields, whether or not add_fields created it in this
    ''' mode; false for data fields.
    ''' </summary>
    Private Function is_header_field(ByRef field As PivotGridField) As Boolean
        Return Not (Not field Is Me.fld_category AndAlso Not field Is Me.fld_segement AndAlso Not field Is Me.fld_euro AndAlso Not field Is Me.fld_fuel AndAlso Not field Is Me.fld_pollutant AndAlso Not field Is Me.fld_emission AndAlso Not field Is Me.fld_year AndAlso Not field Is Me.fld_fossilbio) OrElse
            field Is Me.fld_fuel_fossilbio
    End Function
    Private Sub pop_pivot_copy_ItemClick(sender As Object, e As ItemClickEventArgs) Handles pop_pivot_copy.ItemClick, pop_pivot_copy_headers.ItemClick
        pivot_copy_to_clipboard(e.Item Is Me.pop_pivot_copy_headers)
    End Sub

    ''' <summary>
    ''' When the pollutant field comes back to the filter area, single selection is restored. A
    ''' multi-value filter left from the row or column area is reset to EC.
    ''' </summary>
    Private Sub pivot_control_FieldAreaChanged(sender As Object, e As PivotFieldEventArgs) Handles pivot_control.FieldAreaChanged
        If (e.Field Is Me.fld_pollutant) Then
            If Me.fld_pollutant.Area = PivotArea.FilterArea Then
                Me.fld_pollutant.Options.IsFilterRadioMode = DefaultBoolean.True
                If (CType(Me.fld_pollutant.FilterValues.ValuesIncluded, Object()).Length() > 1) Then
                    set_filter(Me.fld_pollutant, {CShort(POLLUTANTS.EC)})
                End If
            Else
                Me.fld_pollutant.Options.IsFilterRadioMode = DefaultBoolean.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops a multi-pollutant filter while the field is in the filter area, where the summed
    ''' values would mix units.
    ''' </summary>
    Private Sub pivot_control_FieldFilterChanging(sender As Object, e As PivotFieldFilterChangingEventArgs) Handles pivot_control.FieldFilterChanging
        If (e.Field Is Me.fld_pollutant) Then
            If Me.fld_pollutant.Area = PivotArea.FilterArea Then
                If (e.Values.Count > 1) Then
                    XtraMessageBox.Show("Cannot filter more than one pollutant.", "COPERT", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts the selected pollutant's name and unit into the field caption, for example a name
    ''' followed by "[g/km]" in factor mode. The name comes from tA_NMVOC in NMVOC mode and from
    ''' tA_POLLUTANT otherwise.
    ''' </summary>
    Private Sub pivot_control_FieldFilterChanged(sender As Object, e As PivotFieldEventArgs) Handles pivot_control.FieldFilterChanged
        If (e.Field Is Me.fld_pollutant) Then
            If (CType(Me.fld_pollutant.FilterValues.ValuesIncluded, Object()).Length() > 0) Then
                If (TypeOf (CType(Me.fld_pollutant.FilterValues.ValuesIncluded, Object()).First) Is Short) Then
                    Dim pollutant_id As POLLUTANTS = CType(CType(Me.fld_pollutant.FilterValues.ValuesIncluded, Object()).First, Short)
                    Dim factor_field As PivotGridField = Me.pivot_control.GetFieldsByArea(PivotArea.DataArea).FirstOrDefault
                    If Not Me.IS_NMVOC Then
                        Me.fld_pollutant.Caption = CType(BASE.tA_POLLUTANT.Rows.Find(New Object() {pollutant_id}), DataRow).Item("NAME").ToString() & " " & get_field_caption(factor_field, pollutant_id)
                    ElseIf Me.IS_NMVOC Then
                        Me.fld_pollutant.Caption = CType(BASE.tA_NMVOC.Rows.Find(New Object() {pollutant_id}), DataRow).Item("NAME").ToString() & " " & get_field_caption(factor_field, pollutant_id)
                    End If

                End If
            End If
        End If
    End Sub

    Private Sub pivot_control_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles pivot_control.PopupMenuShowing
        ' The built-in menu is always suppressed; right-clicks on cells open pop_pivot from
        ' pivot_control_MouseClick instead.
        e.Allow = False
    End Sub

    ''' <summary>
    ''' Blanks a cell when every underlying value is null, so a null does not show as a computed 0.
    ''' </summary>
    Private Sub pivot_control_CustomCellDisplayText(sender As Object, e As PivotCellDisplayTextEventArgs) Handles pivot_control.CustomCellDisplayText
        Dim ds As PivotDrillDownDataSource = e.CreateDrillDownDataSource()
        If Me.IsNullValue(ds, e.DataField) Then
            e.DisplayText = String.Empty
        End If
    End Sub
    ''' <summary>
    ''' True only when there is at least one row and all of them hold Nothing for the field. With
    ''' zero rows it returns False.
    ''' </summary>
    Private Function IsNullValue(ds As PivotDrillDownDataSource, field As PivotGridField) As Boolean
        If ds.RowCount = 0 Then
            Return False
        End If
        For i As Integer = 0 To ds.RowCount - 1
            If Not Object.Equals(ds(i)(field), Nothing) Then
                Return False
            End If
        Next i
        Return True
    End Function

    Private Sub pivot_control_MouseClick(sender As Object, e As MouseEventArgs) Handles pivot_control.MouseClick
        Dim hitInfo As PivotGridHitInfo = pivot_control.CalcHitInfo(e.Location)
        ' A left click anywhere on a field header opens its filter popup. Clicks on the filter
        ' button itself, or during async work, are left to the grid.
        If e.Button = MouseButtons.Left AndAlso hitInfo.HitTest = PivotGridHitTest.HeadersArea Then
            'Show filtering popup for clicked field
            Dim areaInfo As PivotGridHeadersAreaHitInfo = hitInfo.HeadersAreaInfo
            If areaInfo.Field Is Nothing OrElse areaInfo.HeaderHitTest = PivotGridHeaderHitTest.Filter Then
                Return
            End If
            If pivot_control.IsAsyncInProgress Then
                Return
            End If
            Dim mouse_args As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
            mouse_args.Handled = True
            areaInfo.Field.ShowFilterPopup()


        ElseIf e.Button = MouseButtons.Right AndAlso hitInfo.HitTest = PivotGridHitTest.Cell Then

            ' A right click on an unselected cell first selects just that cell, so the copy
            ' commands act on what was clicked.
            If Not hitInfo.CellInfo.Selected Then
                pivot_control.Cells.[Selection] = New Rectangle(hitInfo.CellInfo.ColumnIndex, hitInfo.CellInfo.RowIndex, 1, 1)
            End If
            pop_pivot.ShowPopup(pivot_control.PointToScreen(e.Location))
        End If

    End Sub

    Private Sub pivot_control_CustomDrawFieldValue(sender As Object, e As PivotCustomDrawFieldValueEventArgs) Handles pivot_control.CustomDrawFieldValue
        ' While async work is running, only ThreadSafeArgs may be touched, so the same alignment
        ' is set through it.
        If Me.pivot_control.IsAsyncInProgress Then
            If (e.ThreadSafeArgs.Area = PivotArea.RowArea) Then
                e.ThreadSafeArgs.Appearance.TextOptions.HAlignment = HorzAlignment.Near
            ElseIf (e.ThreadSafeArgs.Area = PivotArea.DataArea) Then
                e.ThreadSafeArgs.Appearance.TextOptions.HAlignment = HorzAlignment.Far
            End If
        Else
            If (e.Area = PivotArea.RowArea) Then
                e.Appearance.TextOptions.HAlignment = HorzAlignment.Near
            ElseIf (e.Area = PivotArea.DataArea) Then
                e.Appearance.TextOptions.HAlignment = HorzAlignment.Far
            End If
        End If

    End Sub

    Private Sub pivot_control_CustomDrawCell(sender As Object, e As PivotCustomDrawCellEventArgs) Handles pivot_control.CustomDrawCell

        e.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        e.Appearance.Options.UseTextOptions = True


        ' Total cells (where the row or column is not a plain value) get a two-colour background,
        ' unless they are focused or selected.
        If Not e.ThreadSafeArgs.Focused AndAlso Not e.ThreadSafeArgs.Selected Then
            If Not (e.ThreadSafeArgs.RowValueType = PivotGridValueType.Value AndAlso e.ThreadSafeArgs.ColumnValueType = PivotGridValueType.Value) Then
                e.Appearance.BackColor = Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(251, Byte), Integer))
                e.Appearance.BackColor2 = Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(242, Byte), Integer))
            End If
        End If


    End Sub
    ''' <summary>
    ''' Unit text for a data field and pollutant; pollutant_id 0 (the default) takes the plain
    ''' COLUMN unit path. Energy: EC is [TJ]. NMVOC: always [kg]. Emissions: EC is [TJ], Pb and
    ''' POLLUTANTS_HEAVY members are [kg]. Factors: [MJ/km], [mg/km] or [g/km]. It returns "" for a
    ''' Nothing field.
    ''' </summary>
    Private Function get_field_caption(ByRef fld As PivotGridField, Optional pollutant_id As POLLUTANTS = 0) As String
        Dim heavies As List(Of POLLUTANTS_HEAVY) = (CType(System.Enum.GetValues(GetType(POLLUTANTS_HEAVY)), POLLUTANTS_HEAVY())).ToList()
        Dim col As COLUMN
        Dim out As String = ""
        If fld Is Nothing Then Return out
        col = New COLUMN(fld.FieldName, True)
        out = col.get_unit()
        If Me.IS_ENERGY Then
            If pollutant_id = POLLUTANTS.EC Then out = "[TJ]"
        ElseIf Me.IS_NMVOC Then
            out = "[kg]"
        Else
            If Not IS_FACTORS Then
                If (pollutant_id = POLLUTANTS.EC) Then
                    out = "[TJ]"
                ElseIf pollutant_id = POLLUTANTS.Pb OrElse heavies.Contains(CType(pollutant_id, POLLUTANTS_HEAVY)) Then
                    out = "[kg]"
                End If
            Else
                If (pollutant_id = POLLUTANTS.EC) Then
                    out = "[MJ/km]"
                ElseIf pollutant_id = POLLUTANTS.Pb OrElse heavies.Contains(CType(pollutant_id, POLLUTANTS_HEAVY)) Then
                    out = "[mg/km]"
                Else
                    out = "[g/km]"
                End If
            End If
        End If
        Return out
    End Function

    Private Sub pivot_control_KeyDown(sender As Object, e As KeyEventArgs) Handles pivot_control.KeyDown
        ' Ctrl+Shift+C copies with headers and Ctrl+C copies values only. Shift is tested first
        ' because Ctrl+C alone would also match it. Keys are ignored while an editor is active.
        If e.Control AndAlso e.Shift AndAlso e.KeyCode = Keys.C AndAlso pivot_control.ActiveEditor Is Nothing Then
            Me.pivot_copy_to_clipboard(True)
            e.Handled = True
        ElseIf e.Control AndAlso e.KeyCode = Keys.C AndAlso pivot_control.ActiveEditor Is Nothing Then
            Me.pivot_copy_to_clipboard()
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Copies the selected cells as tab-separated text. With headers, it first writes one line per
    ''' column field and a line of data-field captions, each padded by one tab per row field; each
    ''' data line then starts with its row field texts.
    ''' </summary>
    Sub pivot_copy_to_clipboard(Optional headers As Boolean = False)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim result As String = ""

            Dim cells As PivotGridCells = pivot_control.Cells
            Dim [select] As Rectangle = cells.[Selection]
            Dim r2 As Integer = [select].Y + [select].Height - 1
            Dim c2 As Integer = [select].X + [select].Width - 1
            Dim r1 As Integer = [select].Y
            Dim c1 As Integer = [select].X
            ' With no selection, the end row falls below zero, and the focused cell is copied
            ' instead. For example, a selection at X=2, Y=3, width 2, height 1 gives columns 2–3
            ' of row 3.
            If r2 < 0 Then
                r2 = cells.FocusedCell.Y
                c2 = cells.FocusedCell.X
                r1 = cells.FocusedCell.Y
                c1 = cells.FocusedCell.X
            End If


            If headers Then


                For Each fld As PivotGridField In Me.pivot_control.GetFieldsByArea(PivotArea.ColumnArea)
                    Me.pivot_control.GetFieldsByArea(PivotArea.RowArea).ForEach(Sub(x) result &= vbTab)
                    For c As Integer = c1 To c2
                        Dim cell_info As PivotCellEventArgs = cells.GetCellInfo(c, r1)
                        ' A column with no value for this field is a total column, so "Total" is
                        ' written.
                        If cell_info.GetFieldValue(fld) Is Nothing Then
                            result = result & "Total"
                        Else
                            result = result & fld.GetDisplayText(cell_info.GetFieldValue(fld))
                        End If
                        If c < c2 Then
                            result = result & vbTab
                        End If
                    Next c
                    result = result & vbCrLf
                Next
                Me.pivot_control.GetFieldsByArea(PivotArea.RowArea).ForEach(Sub(x) result &= vbTab)

                For c As Integer = c1 To c2
                    Dim cell_info As PivotCellEventArgs = cells.GetCellInfo(c, r1)
                    result = result & cell_info.DataField.HeaderDisplayText
                    If c < c2 Then
                        result = result & vbTab
                    End If
                Next c
                result = result & vbCrLf
            End If

            For r As Integer = r1 To r2
                If headers Then
                    For Each fld As PivotGridField In Me.pivot_control.GetFieldsByArea(PivotArea.RowArea)
                        Dim cell_info As PivotCellEventArgs = cells.GetCellInfo(c1, r)
                        result = result & fld.GetDisplayText(cell_info.GetFieldValue(fld))
                        result = result & vbTab
                    Next
                End If
                For c As Integer = c1 To c2
                    Dim cell_info As PivotCellEventArgs = cells.GetCellInfo(c, r)
                    If cell_info Is Nothing OrElse cell_info.Value Is Nothing Then
                        result = result & ""
                    Else
                        result = result & cell_info.Value.ToString()
                    End If
                    If c < c2 Then
                        result = result & vbTab
                    End If
                Next c
                ' Lines are joined with CRLF and no line break follows the last row, which suits
                ' pasting into a spreadsheet.
                If r < r2 Then
                    result = result & vbCrLf
                End If
            Next
            Clipboard.SetText(result)


        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Error copying values pivot.")
            ' On failure, the clipboard is emptied so no partial text is pasted, and the user is
            ' told.
            Clipboard.SetDataObject("")
            XtraMessageBox.Show("Error while copying values.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Arrow
        End Try
    End Sub


#End Region

#Region "EXPORT"
    ''' <summary>
    ''' Maps each export menu item to its EXPORT_PIVOT_TYPE and passes the single-year flag to
    ''' pivot_export.
    ''' </summary>
    Private Sub btn_export_ItemClick(sender As Object, e As ItemClickEventArgs) Handles pop_export_xlsx_pivottable.ItemClick, pop_export_xlsx_pivot.ItemClick, pop_export_xlsx_table.ItemClick, pop_export_xls_pivot.ItemClick, pop_export_xls_table.ItemClick, pop_export_csv_pivot.ItemClick, pop_export_csv_table.ItemClick
        Dim exporter As pivot_export = New pivot_export(pivot_control)
        With exporter
            Select Case True
                Case e.Item Is pop_export_xlsx_pivottable
                    .export(EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT_TABLE, Me.IS_SINGLE_YEAR)
                Case e.Item Is pop_export_xlsx_pivot
                    .export(EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT, Me.IS_SINGLE_YEAR)
                Case e.Item Is pop_export_xlsx_table
                    .export(EXPORT_PIVOT_TYPE.EXCEL_2010_DATA, Me.IS_SINGLE_YEAR)
                Case e.Item Is pop_export_xls_pivot
                    .export(EXPORT_PIVOT_TYPE.EXCEL_2003_PIVOT, Me.IS_SINGLE_YEAR)
                Case e.Item Is pop_export_xls_table
                    .export(EXPORT_PIVOT_TYPE.EXCEL_2003_DATA, Me.IS_SINGLE_YEAR)
                Case e.Item Is pop_export_csv_pivot
                    .export(EXPORT_PIVOT_TYPE.CSV_PIVOT, Me.IS_SINGLE_YEAR)
                Case e.Item Is pop_export_csv_table
                    .export(EXPORT_PIVOT_TYPE.CSV_DATA, Me.IS_SINGLE_YEAR)
            End Select
        End With
    End Sub

#End Region

#Region "BUTTONS"
    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Closes the form.
        Me.Close()
    End Sub

#End Region

End Class
