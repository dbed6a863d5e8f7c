' Shows implied emission factors in a pivot grid built over PROJECT.tH_EMISSIONS, with rows
' grouped by category, fuel label, segment and, in single-year mode, euro class, and one data
' column per emission kind. frm_Load calls re_calc to create the binding source and load vehicle
' inputs for the non-active years. It then calls add_fields and starts an asynchronous
' recalculation. Each data cell is recomputed in CustomCellValue by get_weight_avg: the cell's
' summed emissions are divided by a population × mileage × share weight over the matching vehicles
' and scaled by 10^6. Unbound vehicle attributes, display texts and sort order are looked up by ID
' in the BASE tables, and the first completed async pass applies the initial pollutant filter.
Imports DevExpress.XtraPivotGrid

Partial Friend Class frm_implied_emissions_factors
    'PRIVATE PIVOT OBJECTS
    Private fld_year As DevExpress.XtraPivotGrid.PivotGridField
    Private ReadOnly fld_emission As PivotGridField
    ''' <summary>
    ''' Field references are kept as members so the event handlers can recognise a field by identity
    ''' (Is) rather than by name.
    ''' </summary>
    Private fld_pollutant As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_data_pk As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_data_op As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_data_r As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_data_h As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_data_all As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_category As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_segement As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_euro As DevExpress.XtraPivotGrid.PivotGridField
    Private fld_fuel As DevExpress.XtraPivotGrid.PivotGridField

    ''' <summary>
    ''' Vehicle inputs for every year except the active one, keyed by (YEAR, VEH_ID); get_weight_avg
    ''' reads non-active years from here and the active year from PROJECT tables.
    ''' </summary>
    Private tE_INPUT_VEHICLES As DataTable

    ''' <summary>
    ''' Created anew by re_calc; frm_Load binds the grid to it, so re_calc has to run before that
    ''' DataSource assignment.
    ''' </summary>
    Private binding_scenario As BindingSource

    ''' <summary>
    ''' True from Load until the first AsyncOperationCompleted, where the initial pollutant filter
    ''' and best fit are applied once.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' Set before add_fields: it hides the year column, adds the euro row field, makes category and
    ''' segment unbound, and makes get_weight_avg collect VEH_IDs instead of category/fuel/segment
    ''' IDs.
    ''' </summary>
    Private IS_SINGLE_YEAR As Boolean

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load
        loading = True
        IS_SINGLE_YEAR = True

        ' Must precede the DataSource assignment below, since it creates binding_scenario.
        Call re_calc()

        pop_export_xlsx_pivottable.Visibility = DevExpress.XtraBars.BarItemVisibility.Never

        pop_export_xlsx_table.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        pop_export_xls_table.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        pop_export_csv_table.Visibility = DevExpress.XtraBars.BarItemVisibility.Never

        ' Options, data source and fields are applied in one batch; EndUpdateAsync below starts
        ' the background calculation whose completion raises AsyncOperationCompleted.
        Call pivot_control.BeginUpdate()
        With pivot_control.OptionsBehavior
            .LoadingPanelDelay = 1
            ' Async mode computes on a background thread, which is why CustomDrawFieldValue checks
            ' IsAsyncInProgress and uses ThreadSafeArgs.
            .UseAsyncMode = True
            .CopyToClipboardWithFieldValues = True
        End With

        With pivot_control.OptionsCustomization
            .AllowEdit = False
            .AllowHideFields = DevExpress.XtraPivotGrid.AllowHideFieldsType.WhenCustomizationFormVisible
            .AllowSortBySummary = False
            .AllowFilterBySummary = False
            .AllowExpand = False
            .AllowExpandOnDoubleClick = False
            .AllowDrag = True
            .CustomizationFormStyle = DevExpress.XtraPivotGrid.Customization.CustomizationFormStyle.Excel2007
            .AllowCustomizationForm = True
            .AllowFilterInCustomizationForm = True
            .AllowDragInCustomizationForm = True
            .AllowSortInCustomizationForm = True
            .CustomizationFormAllowedLayouts = DevExpress.XtraPivotGrid.Customization.CustomizationFormAllowedLayouts.TopPanelOnly
        End With

        With pivot_control.OptionsView
            .ShowColumnHeaders = True
            .ShowDataHeaders = False
            .ShowColumnGrandTotals = True
            .ShowRowGrandTotals = False
            .ShowGrandTotalsForSingleValues = False
            .ShowTotalsForSingleValues = False
        End With

        With pivot_control.Appearance
            .FieldHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            .FieldHeader.Options.UseTextOptions = True
            .FieldValue.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            .FieldValue.Options.UseTextOptions = True
            .Cell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            .Cell.Options.UseTextOptions = True
        End With

        With pivot_control.OptionsFilterPopup
        End With

        ' Bound inside the update batch and before add_fields, so the new fields resolve against
        ' the emissions table columns.
        pivot_control.DataSource = binding_scenario
        Call add_fields()
        pivot_control.EndUpdateAsync()
    End Sub

    ''' <summary>
    ''' Rebuilds the binding source, the caption and the per-year vehicle inputs. The active year is
    ''' excluded from the query because get_weight_avg takes its values from
    ''' PROJECT.tE_INPUT_VEHICLES_fleet and _share instead. With no active year, proj_year keeps its
    ''' initial value in the NOT IN list.
    ''' </summary>
    Public Sub re_calc()
        binding_scenario = New BindingSource With {
            .DataSource = PROJECT.tH_EMISSIONS
        }

        ' The year part of the caption is empty when no year is active.
        Text = "Implied Emission Factors For " & PROJECT.properties.EntityLabel & " ~ " & If(PROJECT.active_year IsNot Nothing, PROJECT.active_year.label, "")

        Dim proj_year As Short = -666
        If PROJECT.active_year IsNot Nothing Then proj_year = PROJECT.active_year.year_ID
        Dim sql = "SELECT YEAR, VEH_ID, POPULATION, MILEAGE, OP_SHARE, PK_SHARE, R_SHARE, H_SHARE, OP_SPEED FROM E_INPUT_VEHICLES WHERE YEAR NOT IN(" & proj_year & ")"
        tE_INPUT_VEHICLES = DATA_BASE.get_datatable(sql, PROJECT.sqlce_con, "E_INPUT_VEHICLES", Nothing, False)
        ' The composite key is what makes Rows.Find({year_id, VEH_ID}) in get_weight_avg possible;
        ' DataRowCollection.Find throws when a table has no primary key.
        tE_INPUT_VEHICLES.PrimaryKey = New DataColumn() {tE_INPUT_VEHICLES.Columns("YEAR"), tE_INPUT_VEHICLES.Columns("VEH_ID")}
        ' Marks all rows unchanged, so their Original version matches the loaded values that
        ' get_weight_avg asks for with DataRowVersion.Original.
        tE_INPUT_VEHICLES.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Fields are added by area: year column, pollutant filter, then row fields category, fuel,
    ''' segment and optional euro, whose order sets the nesting, then five data fields.
    ''' </summary>
    Private Sub add_fields()
        Dim col As COLUMN
        Dim field_name As String

        fld_year = New PivotGridField("YEAR", PivotArea.ColumnArea)
        With fld_year
            .Name = "export_" & .FieldName
            .Caption = PROJECT.properties.EntityLabel
            .Options.AllowFilter = DevExpress.Utils.DefaultBoolean.True
            .Options.AllowSort = DevExpress.Utils.DefaultBoolean.False
            ' The year field is still created in single-year mode, hidden, so the display-text and
            ' header checks can refer to it.
            .Visible = Not IS_SINGLE_YEAR
        End With
        pivot_control.Fields.Add(fld_year)

        fld_pollutant = New PivotGridField("POLLUTANT_ID", PivotArea.FilterArea)
        With fld_pollutant
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            ' Custom sort mode hands ordering to pivot_control_CustomFieldSort, which orders by
            ' the lookup tables' ORDER or NAME columns.
            .SortMode = PivotSortMode.Custom
            ' Radio mode lets the filter hold a single pollutant; SetFilter chooses the first one
            ' after the initial async pass.
            .Options.IsFilterRadioMode = DevExpress.Utils.DefaultBoolean.True
            .Options.AllowSort = DevExpress.Utils.DefaultBoolean.False
        End With
        pivot_control.Fields.Add(fld_pollutant)

        'BEGIN ROWS
        'CATEGORY_ID
        fld_category = New PivotGridField("CATEGORY_ID", PivotArea.RowArea)
        With fld_category
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            .SortMode = PivotSortMode.Custom
            .Options.AllowFilter = DevExpress.Utils.DefaultBoolean.True
            .Options.AllowSort = DevExpress.Utils.DefaultBoolean.False
            ' When unbound, the category value comes from CustomUnboundFieldData via the row's
            ' VEH_ID in tB_VEHICLES rather than from the emissions table.
            If IS_SINGLE_YEAR Then .UnboundType = DevExpress.Data.UnboundColumnType.Integer
        End With
        pivot_control.Fields.Add(fld_category)
        'FUEL_LABEL_ID
        fld_fuel = New PivotGridField("FUEL_LABEL_ID", PivotArea.RowArea)
        With fld_fuel
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            .SortMode = PivotSortMode.Custom
            .Options.AllowFilter = DevExpress.Utils.DefaultBoolean.True
            .Options.AllowSort = DevExpress.Utils.DefaultBoolean.False
            ' FUEL_LABEL_ID is unbound in both modes.
            .UnboundType = DevExpress.Data.UnboundColumnType.Integer
        End With
        pivot_control.Fields.Add(fld_fuel)
        'SEGMENT_ID
        fld_segement = New PivotGridField("SEGMENT_ID", PivotArea.RowArea)
        With fld_segement
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            .SortMode = PivotSortMode.Custom
            .Options.AllowFilter = DevExpress.Utils.DefaultBoolean.True
            .Options.AllowSort = DevExpress.Utils.DefaultBoolean.False
            If IS_SINGLE_YEAR Then .UnboundType = DevExpress.Data.UnboundColumnType.Integer
        End With
        pivot_control.Fields.Add(fld_segement)

        'EURO_ID
        If IS_SINGLE_YEAR Then
            ' Created only in single-year mode; otherwise fld_euro stays Nothing and the identity
            ' checks against it never match.
            fld_euro = New PivotGridField("EURO_ID", PivotArea.RowArea)
            With fld_euro
                .Name = "export_" & .FieldName
                col = New COLUMN(.FieldName, True)
                .Caption = col.get_caption_one_row_unit("")
                .SortMode = PivotSortMode.Custom
                .Options.AllowFilter = DevExpress.Utils.DefaultBoolean.True
                .Options.AllowSort = DevExpress.Utils.DefaultBoolean.False
                .UnboundType = DevExpress.Data.UnboundColumnType.Integer
            End With
            pivot_control.Fields.Add(fld_euro)
        End If
        'BEGIN DATA
        'OP_EMISSIONS
        field_name = "OP_EMISSIONS"
        ' The text before the first "_" of each data field name (OP, PK, R, H, TL) becomes
        ' cal_code in get_weight_avg and picks the share column, e.g. "PK_EMISSIONS" reads
        ' "PK_SHARE".
        fld_data_op = New PivotGridField(field_name, PivotArea.DataArea)
        With fld_data_op
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            ' Up to four decimals; toggle_precision_Toggled rewrites this string on every
            ' data-area field.
            .CellFormat.FormatString = "#,##0.####"
            .Appearance.Cell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            .Appearance.Cell.Options.UseTextOptions = True
            ' Cells with no value show nothing instead of a zero or placeholder.
            .EmptyCellText = String.Empty
            .EmptyValueText = String.Empty
        End With
        pivot_control.Fields.Add(fld_data_op)
        'PK_EMISSIONS
        field_name = "PK_EMISSIONS"
        fld_data_pk = New PivotGridField(field_name, PivotArea.DataArea)
        With fld_data_pk
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            .CellFormat.FormatString = "#,##0.####"
            .Appearance.Cell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            .Appearance.Cell.Options.UseTextOptions = True
            .EmptyCellText = String.Empty
            .EmptyValueText = String.Empty
        End With
        pivot_control.Fields.Add(fld_data_pk)
        'R_EMISSIONS
        field_name = "R_EMISSIONS"
        fld_data_r = New PivotGridField(field_name, PivotArea.DataArea)
        With fld_data_r
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            .CellFormat.FormatString = "#,##0.####"
            .Appearance.Cell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            .Appearance.Cell.Options.UseTextOptions = True
            .EmptyCellText = String.Empty
            .EmptyValueText = String.Empty
        End With
        pivot_control.Fields.Add(fld_data_r)
        'H_EMISSIONS
        field_name = "H_EMISSIONS"
        fld_data_h = New PivotGridField(field_name, PivotArea.DataArea)
        With fld_data_h
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            .CellFormat.FormatString = "#,##0.####"
            .Appearance.Cell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            .Appearance.Cell.Options.UseTextOptions = True
            .EmptyCellText = String.Empty
            .EmptyValueText = String.Empty
        End With
        pivot_control.Fields.Add(fld_data_h)
        'TL_EMISSIONS
        field_name = "TL_EMISSIONS"
        fld_data_all = New PivotGridField(field_name, PivotArea.DataArea)
        With fld_data_all
            .Name = "export_" & .FieldName
            col = New COLUMN(.FieldName, True)
            .Caption = col.get_caption_one_row_unit("")
            .CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            .CellFormat.FormatString = "#,##0.####"
            .Appearance.Cell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            .Appearance.Cell.Options.UseTextOptions = True
            .EmptyCellText = String.Empty
            .EmptyValueText = String.Empty
            ' Only this data field enables a grand total, matching ShowColumnGrandTotals set in
            ' frm_Load.
            .Options.ShowGrandTotal = True
        End With
        pivot_control.Fields.Add(fld_data_all)

    End Sub

    ''' <summary>
    ''' The switch picks 30 or 4 optional decimals; e.g. off gives "#,##0.####". BestFit runs after
    ''' EndUpdate so column widths are measured on the reformatted text.
    ''' </summary>
    Private Sub toggle_precision_Toggled(sender As Object, e As EventArgs) Handles toggle_precision.Toggled
        Dim digits As Integer
        If toggle_precision.IsOn = True Then
            digits = 30
        Else
            digits = 4
        End If

        Cursor.Current = Cursors.WaitCursor
        Call pivot_control.BeginUpdate()
        For Each f As PivotGridField In pivot_control.GetFieldsByArea(PivotArea.DataArea)
            f.CellFormat.FormatString = "#,##0." & StrDup(digits, "#")
        Next
        Call pivot_control.EndUpdate()
        Call pivot_control.BestFit()
        Cursor.Current = Cursors.Arrow
    End Sub

    Private Sub async_start() Handles pivot_control.AsyncOperationStarting

    End Sub

    ''' <summary>
    ''' Runs after each async operation; the loading flag limits filter setup and best fit to the
    ''' first one, while MAIN_FORM.is_busy is cleared every time.
    ''' </summary>
    Private Sub async_fnish() Handles pivot_control.AsyncOperationCompleted
        If loading Then
            loading = False
            ' The initial pollutant value is converted to Short before being used as the included
            ' filter value.
            Call SetFilter(New Object() {CShort(POLLUTANTS.EC)})
            Call pivot_control.BestFit()
        End If

        MAIN_FORM.is_busy = False
    End Sub

    ''' <summary>
    ''' Clearing and then setting the included values inside one update batch makes the grid
    ''' recalculate once with exactly filter_vals.
    ''' </summary>
    Private Sub SetFilter(filter_vals() As Object)
        Call pivot_control.BeginUpdate()
        fld_pollutant.FilterValues.ValuesIncluded = New Object() {}
        fld_pollutant.FilterValues.ValuesIncluded = filter_vals
        Call pivot_control.EndUpdate()
    End Sub

    ''' <summary>
    ''' The drill-down source holds the emissions rows behind this cell. When get_weight_avg returns
    ''' Nothing, which happens when there are no source rows, the pivot's own summary is kept.
    ''' </summary>
    Private Sub pivot_control_CustomCellValue(sender As Object, e As PivotCellValueEventArgs) Handles pivot_control.CustomCellValue
        Dim ds As PivotDrillDownDataSource = e.CreateDrillDownDataSource()
        Dim field As PivotGridField = e.DataField
        Dim value As Object = get_weight_avg(ds, field, e.ColumnFieldIndex, e.ColumnIndex)
        If value IsNot Nothing Then
            e.Value = value
        End If
    End Sub

    ''' <summary>
    ''' The numerator is the data field summed over the drill-down rows. The denominator is Σ pop ×
    ''' mil × weight over every collected year and every matching non-secondary vehicle. The result
    ''' is numerator / denominator × 10^6, or 0 when the denominator is not positive. Example: TL
    ''' cell, numerator 5, one vehicle with pop 100 and mileage 10000 gives a denominator of
    ''' 1,000,000 and a result of 5; a PK cell with PK_SHARE 0.5 gives 500,000 and a result of 10.
    ''' </summary>
    Private Function get_weight_avg(ByRef ds As PivotDrillDownDataSource, ByRef fld As PivotGridField, columnFieldIndex As Integer, columnIndex As Integer)
        If ds.RowCount = 0 Then Return Nothing
        Dim row As PivotDrillDownDataRow
        Dim veh_row As DataRow
        Dim project_row As DataRow
        ' E.g. "TL_EMISSIONS" yields "TL".
        Dim cal_code As String = fld.FieldName.Split(New Char() {"_"c})(0)
        Dim pop As Double
        Dim mil As Double
        Dim share As Double
        Dim denominator_sum As Double = 0
        Dim numerator_sum As Double = 0
        Dim year_ids() As Short = {}
        Dim veh_ids() As Short = {}
        Dim cat_ids() As Short = {}
        Dim fue_ids() As Short = {}
        Dim seg_ids() As Short = {}

        Dim POLLUTANT_ID As Short
        Dim SELECT_text As String
        Dim FILTER_rows As DataRow()

        For i = 0 To ds.RowCount - 1
            row = ds(i)
            ' Overwritten on each row, so the last row's pollutant is the one used in the
            ' beta-factor query below.
            POLLUTANT_ID = row("POLLUTANT_ID")
            numerator_sum += row(fld)
            ' IDs are appended only when not already present, so each list holds distinct values.
            If Not year_ids.Contains(row("YEAR")) Then FUNCS.array_insert(year_ids, row("YEAR"))

            If IS_SINGLE_YEAR Then
                If Not veh_ids.Contains(row("VEH_ID")) Then FUNCS.array_insert(veh_ids, row("VEH_ID"))
            Else
                If Not cat_ids.Contains(row("CATEGORY_ID")) Then FUNCS.array_insert(cat_ids, row("CATEGORY_ID"))
                If Not fue_ids.Contains(row("FUEL_LABEL_ID")) Then FUNCS.array_insert(fue_ids, row("FUEL_LABEL_ID"))
                If Not seg_ids.Contains(row("SEGMENT_ID")) Then FUNCS.array_insert(seg_ids, row("SEGMENT_ID"))
            End If
        Next

        ' E.g. veh_ids {3,7} gives "VEH_ID IN(3,7)". The multi-year form matches any vehicle whose
        ' category, fuel and segment each appear among the collected rows, not only the exact
        ' combinations seen.
        If IS_SINGLE_YEAR Then
            SELECT_text = "VEH_ID IN(" & String.Join(",", veh_ids) & ")"
        Else
            SELECT_text = "CATEGORY_ID IN(" & String.Join(",", cat_ids) & ") AND FUEL_LABEL_ID IN(" & String.Join(",", fue_ids) & ") AND SEGMENT_ID IN(" & String.Join(",", seg_ids) & ")"
        End If
        FILTER_rows = BASE.tB_VEHICLES.Select(SELECT_text)

        ' Every collected year is paired with every matching vehicle, so each vehicle contributes
        ' once per year.
        For Each year_id In year_ids
            For Each filter_row In FILTER_rows

                ' Vehicles that bifuel_funcs types as SECONDARY add nothing to the denominator.
                If PROJECT.bifuel_funcs.get_type(filter_row) = BIFUEL_TYPE.SECONDARY Then Continue For

                veh_row = BASE.tC_INPUT_VEHICLES.Rows.Find({filter_row("VEH_ID")})
                ' The active year reads the project's fleet table; other years read
                ' tE_INPUT_VEHICLES loaded in re_calc.
                If PROJECT.active_year IsNot Nothing AndAlso year_id.Equals(PROJECT.active_year.year_ID) Then
                    project_row = PROJECT.row_funcs.get_proj_row(veh_row, PROJECT.tE_INPUT_VEHICLES_fleet)
                Else
                    project_row = tE_INPUT_VEHICLES.Rows.Find({year_id, veh_row("VEH_ID")})
                End If
                pop = CType(PROJECT.row_funcs.get_proj_value(veh_row, project_row, "POPULATION", DataRowVersion.Original), Double)
                mil = CType(PROJECT.row_funcs.get_proj_value(veh_row, project_row, "MILEAGE", DataRowVersion.Original), Double)

                ' For the cell at column field index 1 and column index 9, the weight is the mean
                ' BETA_FACTOR_VEH of matching tF_CF_BETA_VEH rows instead of a share. E.g. betas
                ' 0.2 and 0.4 give MEAN 0.3 and add pop × mil × 0.3; a zero beta sum leaves MEAN
                ' at 0.
                If columnFieldIndex = 1 And columnIndex = 9 Then
                    Dim FILTER_scens As DataRow() = PROJECT.tF_CF_BETA_VEH.Select("VEH_ID = " & veh_row("VEH_ID") & " AND YEAR = " & year_id & " AND POLLUTANT_ID = " & POLLUTANT_ID)
                    If FILTER_scens IsNot Nothing Then
                        Dim Beta_Sum As Double = 0
                        Dim MEAN As Double = 0
                        For Each r In FILTER_scens
                            Beta_Sum += r("BETA_FACTOR_VEH")
                        Next
                        If Beta_Sum <> 0 Then MEAN = Beta_Sum / FILTER_scens.Count
                        denominator_sum += (pop * mil * MEAN)
                    End If
                ElseIf columnFieldIndex = 1 Then
                    ' Any other cell at column field index 1 has its denominator reset on every
                    ' vehicle, so it ends at 0 and the function returns 0.
                    denominator_sum = 0
                Else
                    If PROJECT.active_year IsNot Nothing AndAlso year_id.Equals(PROJECT.active_year.year_ID) Then
                        ' Shares for the active year come from a separate project table from the
                        ' one used for population and mileage.
                        project_row = PROJECT.row_funcs.get_proj_row(veh_row, PROJECT.tE_INPUT_VEHICLES_share)
                    Else
                        project_row = tE_INPUT_VEHICLES.Rows.Find({year_id, veh_row("VEH_ID")})
                    End If
                    ' TL uses a share of 1, so its weight is pop × mil alone; the other codes read
                    ' their own <code>_SHARE column.
                    share = If(cal_code.Equals("TL"), 1, PROJECT.row_funcs.get_proj_value(veh_row, project_row, cal_code & "_SHARE", DataRowVersion.Original))
                    denominator_sum += (pop * mil * share)
                End If
            Next
        Next

        Return If(denominator_sum > 0, (numerator_sum / denominator_sum * 10 ^ 6), 0)

    End Function

    ''' <summary>
    ''' Fills the unbound fields (fuel always; category, segment and euro in single-year mode). It
    ''' takes the source row's VEH_ID, finds it in tB_VEHICLES and returns the column named like the
    ''' field as Integer. A missing vehicle or any conversion error yields Nothing.
    ''' </summary>
    Private Sub pivot_control_CustomUnboundFieldData(sender As Object, e As CustomFieldDataEventArgs) Handles pivot_control.CustomUnboundFieldData
        Try
            Dim VEH_ID As Short = Convert.ToInt16(e.GetListSourceColumnValue("VEH_ID"))
            Dim tb_vehicle_row = BASE.tB_VEHICLES.Rows.Find({VEH_ID})

            If tb_vehicle_row IsNot Nothing Then
                e.Value = CType(tb_vehicle_row(e.Field.FieldName), Integer)
            Else
                e.Value = Nothing
            End If
        Catch ex As Exception
            e.Value = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Replaces raw IDs with labels: years use tD_YEAR LABEL, other header fields use the NAME from
    ''' the table that COLUMN.get_table_id returns, and unknown IDs show "-". Errors are logged
    ''' rather than raised.
    ''' </summary>
    Private Sub pivot_control_FieldValueDisplayText(sender As Object, e As PivotFieldDisplayTextEventArgs) Handles pivot_control.FieldValueDisplayText
        Try
            If e.Value Is Nothing Then Exit Sub
            Dim DISPLAY_TEXT As String
            Dim row As DataRow

            If e.Field Is fld_year Then
                row = PROJECT.tD_YEAR.Rows.Find({e.Value})
                If row IsNot Nothing Then
                    DISPLAY_TEXT = row("LABEL")
                Else
                    DISPLAY_TEXT = "-"
                End If
            Else
                If Not is_header_field(e.Field) Then Exit Sub
                Dim col As New COLUMN(e.Field.FieldName, False)
                row = col.get_table_id.Rows.Find({e.Value})
                If row IsNot Nothing Then
                    DISPLAY_TEXT = row("NAME")
                Else
                    DISPLAY_TEXT = "-"
                End If
            End If

            ' Total rows get a suffix, e.g. NAME "Cars" on a total becomes "Cars Total".
            e.DisplayText = DISPLAY_TEXT & IIf(e.ValueType = PivotGridValueType.Total, " Total", "")

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Exporting data error")
        End Try
    End Sub

    ''' <summary>
    ''' Identity comparison, so only the exact field objects created in add_fields count.
    ''' </summary>
    Private Function is_header_field(ByRef [field] As DevExpress.XtraPivotGrid.PivotGridField) As Boolean
        Return [field] Is fld_category OrElse [field] Is fld_segement OrElse [field] Is fld_euro OrElse [field] Is fld_fuel OrElse [field] Is fld_pollutant OrElse [field] Is fld_emission OrElse [field] Is fld_year
    End Function

    ''' <summary>
    ''' Orders lookup-backed fields by their table rows. When ListSourceRowIndex1 &gt; -1 the ORDER
    ''' values are compared, e.g. 2 against 5 gives -1; otherwise NAME is compared. If either ID has
    ''' no row, including fld_year, which has no table branch, Handled stays False and default
    ''' sorting applies.
    ''' </summary>
    Private Sub pivot_control_CustomFieldSort(sender As Object, e As PivotGridCustomFieldSortEventArgs) Handles pivot_control.CustomFieldSort
        Dim row1 As DataRow = Nothing
        Dim row2 As DataRow = Nothing
        If e.Value1 Is Nothing OrElse e.Value2 Is Nothing Then Exit Sub
        If Not is_header_field(e.Field) Then Exit Sub

        Dim ID1 As Short = CType(e.Value1, Short)
        Dim ID2 As Short = CType(e.Value2, Short)

        If e.Field Is fld_category Then
            row1 = BASE.tA_CATEGORY.Rows.Find({ID1})
            row2 = BASE.tA_CATEGORY.Rows.Find({ID2})
        ElseIf e.Field Is fld_segement Then
            row1 = BASE.tA_SEGMENT.Rows.Find({ID1})
            row2 = BASE.tA_SEGMENT.Rows.Find({ID2})
        ElseIf e.Field Is fld_euro Then
            row1 = BASE.tA_EURO.Rows.Find({ID1})
            row2 = BASE.tA_EURO.Rows.Find({ID2})
        ElseIf e.Field Is fld_fuel Then
            row1 = BASE.tA_FUEL_LABEL.Rows.Find({ID1})
            row2 = BASE.tA_FUEL_LABEL.Rows.Find({ID2})
        ElseIf e.Field Is fld_pollutant Then
            row1 = BASE.tA_POLLUTANT.Rows.Find({ID1})
            row2 = BASE.tA_POLLUTANT.Rows.Find({ID2})
        End If
        If row1 Is Nothing OrElse row2 Is Nothing Then Exit Sub

        If e.ListSourceRowIndex1 > -1 Then
            Dim value1 = CType(row1("ORDER"), Double)
            Dim value2 = CType(row2("ORDER"), Double)
            e.Result = value1.CompareTo(value2)
        Else
            Dim value1 = CType(row1("NAME"), String)
            Dim value2 = CType(row2("NAME"), String)
            e.Result = value1.CompareTo(value2)
        End If

        e.Handled = True
    End Sub

    ''' <summary>
    ''' While an async operation runs, only ThreadSafeArgs is used; row labels are left-aligned and
    ''' data values right-aligned in both branches.
    ''' </summary>
    Private Sub pivot_control_CustomDrawFieldValue(sender As Object, e As PivotCustomDrawFieldValueEventArgs) Handles pivot_control.CustomDrawFieldValue
        If pivot_control.IsAsyncInProgress Then
            If e.ThreadSafeArgs.Area = PivotArea.RowArea Then
                e.ThreadSafeArgs.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            ElseIf e.ThreadSafeArgs.Area = PivotArea.DataArea Then
                e.ThreadSafeArgs.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            End If
        Else
            If e.Area = PivotArea.RowArea Then
                e.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            ElseIf e.Area = PivotArea.DataArea Then
                e.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cells whose row or column value type is not a plain Value, i.e. totals, get a tinted
    ''' background unless focused or selected. Zero values, including the 0 that get_weight_avg
    ''' returns for an empty denominator, are drawn in gray.
    ''' </summary>
    Private Sub pivot_control_CustomDrawCell(sender As Object, e As PivotCustomDrawCellEventArgs) Handles pivot_control.CustomDrawCell
        e.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        e.Appearance.Options.UseTextOptions = True
        If Not e.ThreadSafeArgs.Focused AndAlso Not e.ThreadSafeArgs.Selected Then
            If e.ThreadSafeArgs.RowValueType <> PivotGridValueType.Value OrElse e.ThreadSafeArgs.ColumnValueType <> PivotGridValueType.Value Then
                e.Appearance.BackColor = Color.FromArgb(242, 246, 251)
                e.Appearance.BackColor2 = Color.FromArgb(231, 236, 242)
            End If
        End If
        If e.ThreadSafeArgs.Value IsNot Nothing AndAlso e.ThreadSafeArgs.Value = 0 Then
            e.Appearance.ForeColor = Color.Gray
        End If
    End Sub

End Class
