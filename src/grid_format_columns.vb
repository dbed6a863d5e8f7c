''' <summary>
''' Sets up the columns and bands of a copert_grid's banded view. Each view column is matched by
''' field name to a baseline table column and wrapped in COLUMN, whose flags decide visibility,
''' display format, alignment and editor. format_columns saves each column's VisibleIndex in its
''' Tag. last_column, hide_column and show_column refresh those Tags, and reorder_visible_columns
''' and hide_null_primary_columns read them back as saved positions. The constructor must run before
''' formatting, because it registers the shared check and percentage editors that formatting
''' assigns. Values chosen in check and lookup editors are committed to the row, and the view is
''' refreshed at once.
''' </summary>
Public Class grid_format_columns
    ''' <summary>
    ''' The owner grid supplies the control, the view, the baseline table, the filter string, the
    ''' show_bands flag, and controls that can be looked up by column name.
    ''' </summary>
    Private copert_grid As copert_grid
    Private grid_control As DevExpress.XtraGrid.GridControl
    Private grid_view As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
    'repository items
    Private ri_check As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    ''' <summary>
    ''' format_columns creates a new lookup for each ID column and stores it here, so this field
    ''' refers only to the last one created; each column keeps its own lookup through ColumnEdit.
    ''' </summary>
    Private ri_combo As DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit
    ''' <summary>
    ''' One percentage editor is shared by every PERC column that has no editor of its own when
    ''' numeric_format runs.
    ''' </summary>
    Private ri_text_perc As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Sub New(ByRef copertgrid As copert_grid)
        Me.copert_grid = copertgrid
        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view

        'initialize check
        ri_check = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
        ' Adding the editor to RepositoryItems lets many columns share this one instance.
        Me.copert_grid.grid_control.RepositoryItems.Add(ri_check)
        AddHandler ri_check.EditValueChanged, AddressOf Me.gridcheck_EditValueChanged

        'percentage editor
        ri_text_perc = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        ' The mask allows up to three integer digits, a decimal point, up to thirty optional
        ' decimals and a trailing percent sign, so typed precision is hardly limited.
        ri_text_perc.Mask.EditMask = "##0." & StrDup(30, "#") & "%" 'Specify the format
        ri_text_perc.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric 'data mask
        ' With this off, the mask applies only while editing, and the column's DisplayFormat
        ' decides how cells look otherwise.
        ri_text_perc.Mask.UseMaskAsDisplayFormat = False
        ' The Tag marks the editor as a percentage editor; numeric_format gives the same Tag to
        ' other editors used on PERC columns.
        ri_text_perc.Tag = "PERCENTAGE"
        Me.copert_grid.grid_control.RepositoryItems.Add(ri_text_perc)
        AddHandler ri_check.EditValueChanged, AddressOf Me.gridcheck_EditValueChanged
    End Sub

    'formats the columns: font, align, items etc based on rules
    Public Sub format_columns()
        Dim dv As DataView
        Dim col_class As COLUMN
        ' In the first pass, checks run in order: year, vehicle-id and order columns are hidden
        ' before any other flag is read. Vehicle and primary columns become read-only text, ID
        ' columns get a lookup, BOOL columns get the shared check box, VALUE columns get a number
        ' format, and anything else is hidden.
        For Each col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn In grid_view.Columns
            Dim data_col As DataColumn = Me.copert_grid.baseline_table.Columns(col.FieldName)
            col_class = New COLUMN(data_col, True)
            If (col_class.IS_YEAR = True OrElse col_class.IS_VEH_ID = True) OrElse col_class.IS_ORDER = True Then
                col.Visible = False
            Else
                If col_class.IS_VEH_COL = True OrElse col_class.IS_PRIMARY = True Then
                    col.Visible = True
                    format_column(col_class.ColumnName, NUM_FORMAT.STRN, PERCISION._2)
                    read_only_column(col.FieldName)
                ElseIf col_class.IS_ID = True Then
                    col.Visible = True

                    If col_class.IS_PERC = True Then
                        format_column(col_class.ColumnName, NUM_FORMAT.PERC, PERCISION._2)
                    Else
                        format_column(col_class.ColumnName, NUM_FORMAT.DECM, PERCISION._2)
                    End If

                    ' Each ID column gets its own DataView over the table from get_table_id, which
                    ' supplies both the stored value and the NAME shown to the user.
                    dv = New DataView(col_class.get_table_id)

                    'create a combo for the column
                    ri_combo = New DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit
                    ri_combo.View.OptionsBehavior.AutoPopulateColumns = True
                    ri_combo.View.OptionsView.ShowFooter = False
                    ri_combo.View.OptionsView.ShowGroupPanel = False
                    ri_combo.View.OptionsView.ShowColumnHeaders = False
                    ri_combo.View.OptionsView.ShowIndicator = False
                    ri_combo.DataSource = dv
                    ' Columns are populated from the data source first, so the loop below can
                    ' index them by name.
                    ri_combo.View.PopulateColumns()
                    ri_combo.PopulateViewColumns()
                    ' Cell values are matched against the first primary key column, so
                    ' get_table_id must return a table with a primary key.
                    ri_combo.ValueMember = col_class.get_table_id.PrimaryKey(0).ColumnName
                    ri_combo.DisplayMember = "NAME"
                    ri_combo.ShowFooter = False
                    ri_combo.AutoHeight = True
                    ri_combo.NullValuePrompt = ""
                    ri_combo.ShowNullValuePromptWhenFocused = False
                    ri_combo.NullText = ""
                    ri_combo.PopupSizeable = True
                    ri_combo.PopupFormMinSize = New Size(10, 10)
                    For Each col_id As DataColumn In col_class.get_table_id.Columns
                        ' Only NAME stays visible, and column headers are off, so the dropdown
                        ' shows a plain list of names.
                        ri_combo.View.Columns(col_id.ColumnName).Visible = col_id.ColumnName.Equals("NAME")
                    Next
                    Me.copert_grid.grid_control.RepositoryItems.Add(ri_combo)
                    AddHandler ri_combo.EditValueChanged, AddressOf Me.gridlookup_EditValueChanged
                    AddHandler ri_combo.QueryPopUp, AddressOf Me.gridlookup_QueryPopUp
                    col.ColumnEdit = ri_combo
                ElseIf col_class.IS_BOOL = True Then
                    col.Visible = True
                    format_column(col_class.ColumnName, NUM_FORMAT.STRN, PERCISION._2)
                    ' All BOOL columns share the single check editor created in the constructor.
                    col.ColumnEdit = ri_check
                ElseIf col_class.IS_VALUE = True Then
                    col.Visible = True
                    If col_class.IS_PERC = True Then
                        format_column(col_class.ColumnName, NUM_FORMAT.PERC, PERCISION._2)
                    Else
                        format_column(col_class.ColumnName, NUM_FORMAT.DECM, PERCISION._2)
                    End If
                Else
                    col.Visible = False
                End If
            End If

        Next

        ' The second pass runs once visibility is settled. COLUMN is built here with False to
        ' produce captions, and each Tag records the column's VisibleIndex, which is -1 for hidden
        ' columns.
        For Each col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn In grid_view.Columns
            Dim data_col As DataColumn = Me.copert_grid.baseline_table.Columns(col.FieldName)
            col_class = New COLUMN(data_col, False)
            col.Caption = col_class.get_caption_full_unit("")
            col.Tag = col.VisibleIndex
        Next
    End Sub

    'adds bends to the grid
    Public Sub add_bands()
        Dim gb As DevExpress.XtraGrid.Views.BandedGrid.GridBand
        Dim col_class As COLUMN
        For Each col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn In grid_view.Columns
            ' Bound columns are described from their baseline DataColumn; unbound ones are
            ' described by field name alone.
            If col.UnboundType = DevExpress.Data.UnboundColumnType.Bound Then
                Dim data_col As DataColumn = Me.copert_grid.baseline_table.Columns(col.FieldName)
                col_class = New COLUMN(data_col, False)
            Else
                col_class = New COLUMN(col.FieldName, True)
            End If
            ' Columns that return the same band name share one band, and the first such column
            ' creates it.
            Dim band_name As String = col_class.get_band 'defines band names
            If grid_view.Bands(band_name) IsNot Nothing Then
                gb = grid_view.Bands(band_name)
            Else
                gb = grid_view.Bands.Add
            End If
            col.OwnerBand = gb
            gb.Name = band_name
            gb.Caption = band_name
            ' The caption is reset to the band name on every pass, so it stays empty only while
            ' the band holds a single column and becomes the band name once a second column joins.
            If gb.Columns.Count = 1 Then gb.Caption = ""
            ' Vehicle bands are moved to index 0 and technology bands to index 1, and the move
            ' repeats for every such column.
            If col_class.IS_VEH_COL = True Then grid_view.Bands.MoveTo(0, gb)
            If col_class.IS_TECH_COL = True Then grid_view.Bands.MoveTo(1, gb)

            ' When bands are shown, the band already names the group, so the column takes the
            ' shorter caption.
            If Me.copert_grid.show_bands = True Then
                col.Caption = col_class.get_caption_small_unit("")
            End If
        Next
        ' A band stays visible only if at least one of its columns is visible.
        For Each gb In grid_view.Bands
            gb.Visible = gb.Columns.Cast(Of DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn)().Any(Function(col) col.Visible = True)
        Next
    End Sub

    ''' <summary>
    ''' Each time a lookup is about to open, its popup is resized to 80 by 150 pixels; e.Cancel is
    ''' left unchanged.
    ''' </summary>
    Private Sub gridlookup_QueryPopUp(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim edit As DevExpress.XtraEditors.GridLookUpEdit = CType(sender, DevExpress.XtraEditors.GridLookUpEdit)

        'get the repository item
        Dim myri As DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit = edit.Properties

        myri.PopupFormSize = New Size(80, 150)

        'in e.Cancel if set true the gridlookup will close, if false it will open
    End Sub
    ''' <summary>
    ''' This commits the choice at once: PostEditor writes the value to the cell, UpdateCurrentRow
    ''' ends the row edit, the editor closes, and RefreshData re-evaluates the view.
    ''' </summary>
    Private Sub gridlookup_EditValueChanged(sender As Object, e As System.EventArgs)
        copert_grid.grid_view.PostEditor()
        copert_grid.grid_view.UpdateCurrentRow()
        copert_grid.grid_view.CloseEditor()
        copert_grid.grid_view.RefreshData()
    End Sub
    ''' <summary>
    ''' Uses the same commit sequence as the lookup handler, so toggling a box takes effect without
    ''' leaving the cell.
    ''' </summary>
    Private Sub gridcheck_EditValueChanged(sender As Object, e As System.EventArgs)
        copert_grid.grid_view.PostEditor()
        copert_grid.grid_view.UpdateCurrentRow()
        copert_grid.grid_view.CloseEditor()
        copert_grid.grid_view.RefreshData()
    End Sub


    'pushes the column to the last visible
    Public Sub last_column(col_name As String)
        Dim col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = grid_view.Columns(col_name)
        If col Is Nothing Then Exit Sub

        If col.OwnerBand IsNot Nothing Then
            ' An index of 1000, beyond any likely column count, places the column last in its
            ' band, or last among visible columns when it has no band.
            col.OwnerBand.Columns.MoveTo(1000, col)
        Else
            col.VisibleIndex = 1000
        End If
        ' Tags are refreshed so reorder_visible_columns keeps the new order.
        For Each col In grid_view.Columns
            col.Tag = col.VisibleIndex
        Next
    End Sub
    'hides columnby col_name
    Public Sub hide_column(col_name As String)
        Dim col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = grid_view.Columns(col_name)
        If col Is Nothing Then Exit Sub
        col.Visible = False
        ' After the refresh the hidden column's Tag holds -1, so reorder_visible_columns leaves it
        ' out.
        For Each col In grid_view.Columns
            col.Tag = col.VisibleIndex
        Next
    End Sub
    'shows columnby col_name
    Public Sub show_column(col_name As String)
        Dim col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = grid_view.Columns(col_name)
        If col Is Nothing Then Exit Sub
        col.Visible = True
        For Each col In grid_view.Columns
            col.Tag = col.VisibleIndex
        Next
    End Sub
    'set read only flag on column
    Public Sub read_only_column(col_name As String)
        Dim col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = grid_view.Columns(col_name)
        If col Is Nothing Then Exit Sub
        With col
            ' ReadOnly blocks changes to the value, and AllowEdit False also stops the editor from
            ' opening.
            .OptionsColumn.ReadOnly = True
            .OptionsColumn.AllowEdit = False
        End With
    End Sub

    'column formatting: numeric, caption etc
    Public Sub format_column(col_name As String, num_format As NUM_FORMAT, Optional percis As PERCISION = PERCISION._2)
        Dim col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = grid_view.Columns(col_name)
        ' A field name with no matching column is ignored.
        If col Is Nothing Then Exit Sub
        numeric_format(col, num_format, percis)
    End Sub
    'cell alignment
    Public Sub format_column(col_name As String, algn As ALIGN)
        Dim col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = grid_view.Columns(col_name)
        If col Is Nothing Then Exit Sub
        text_align(col, algn)
    End Sub
    Private Sub numeric_format(grid_column As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn, num_format As NUM_FORMAT, percis As PERCISION)
        Select Case num_format
            Case NUM_FORMAT.STRN
                grid_column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.None
                text_align(grid_column, ALIGN.NEAR)
            Case NUM_FORMAT.DECM
                grid_column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                ' The PERCISION value is the count of optional decimals; a value of 2 gives
                ' #,##0.##, so 1234.5 shows as 1,234.5 and 0.126 as 0.13.
                grid_column.DisplayFormat.FormatString = "#,##0." & StrDup(percis, "#")
                text_align(grid_column, ALIGN.FAR)
            Case NUM_FORMAT.SCNT
                grid_column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                ' A value of 2 gives E2, so 12345 shows as 1.23E+004.
                grid_column.DisplayFormat.FormatString = "E" & CInt(percis).ToString()
                text_align(grid_column, ALIGN.FAR)
            Case NUM_FORMAT.PERC
                grid_column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                ' The % in a .NET format multiplies by 100, so with a value of 2, 0.125 shows as
                ' 12.5%.
                grid_column.DisplayFormat.FormatString = "{0:#,##0." & StrDup(percis, "#") & "%}"
                ' An existing editor is kept and only tagged as a percentage editor; otherwise the
                ' shared percentage editor is assigned.
                If grid_column.ColumnEdit Is Nothing Then
                    grid_column.ColumnEdit = ri_text_perc
                Else
                    grid_column.ColumnEdit.Tag = "PERCENTAGE"
                End If

                text_align(grid_column, ALIGN.FAR)
        End Select
    End Sub
    Private Sub text_align(grid_column As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn, algn As ALIGN)
        Select Case algn
            Case ALIGN.NEAR
                grid_column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            Case ALIGN.FAR
                grid_column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            Case ALIGN.CENTER
                grid_column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        End Select
    End Sub

    'fixed state
    Private Sub fixed_state(grid_column As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn, fixd As FIXED)
        ' FIXED values are mapped onto the column's pinning style, and any other value leaves it
        ' unchanged.
        Select Case fixd
            Case FIXED.NONE
                grid_column.Fixed = DevExpress.XtraGrid.Columns.FixedStyle.None
            Case FIXED.LEFT
                grid_column.Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
            Case FIXED.RIGHT
                grid_column.Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        End Select
    End Sub

    'best fit width without going bellow certain width
    Public Sub best_fit_columns()
        ' Columns are first fitted to their content, then any column narrower than 60 pixels is
        ' widened to 60.
        grid_view.BestFitColumns()
        For Each col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn In grid_view.Columns
            If col.Width < 60 Then col.Width = 60
        Next
    End Sub

    'sets the VisibleIndex parameter to the desired value
    'Works only for visible columns so that it can push hidden columns to the side
    Public Sub reorder_visible_columns()
        Dim pos As Integer = 0
        ' Columns are keyed by the position saved in their Tag, and the sorted keys give the
        ' order. For example, visible columns saved at 0, 3 and 5 get VisibleIndex 0, 1 and 2,
        ' which closes the gaps and keeps their order.
        Dim pos_columns As SortedDictionary(Of Integer, String) = New SortedDictionary(Of Integer, String)
        For Each col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn In grid_view.Columns
            If IsNumeric(col.Tag) AndAlso col.Tag > -1 Then
                Dim add_pos As Integer = 0
                While add_pos <= 100
                    ' Once a column's own Tag key exists, the later passes of the loop add nothing
                    ' more for it, so a column whose Tag matches an earlier column's is not
                    ' entered.
                    If Not pos_columns.ContainsKey(col.Tag) Then pos_columns.Add(col.Tag + add_pos, col.FieldName)
                    add_pos += 1
                End While
            End If
        Next
        For Each kv As KeyValuePair(Of Integer, String) In pos_columns
            ' Columns hidden since their Tag was saved have VisibleIndex -1; they are skipped and
            ' use up no position.
            If grid_view.Columns(kv.Value).VisibleIndex > -1 Then
                grid_view.Columns(kv.Value).VisibleIndex = pos
                pos += 1
            End If
        Next
    End Sub

    'hide columns that has no value at all
    'one difference, primary column names must be unique
    Public Sub hide_null_primary_columns()
        ' RowCount counts only the rows the view currently shows, and that count is compared with
        ' how many rows hold -1 in each primary key column.
        Dim max_rows As Integer = grid_view.RowCount
        Dim Position As Integer
        Dim Total As Object
        For Each data_col As DataColumn In copert_grid.baseline_table.PrimaryKey 'this is assigned to primary columns of table if there can be exclusions on this routine
            ' Tag holds the saved position, and columns saved as hidden (-1) are skipped; Tag must
            ' hold a number for this conversion.
            Position = grid_view.Columns(data_col.ColumnName).Tag
            If Position > -1 Then
                ' With filter "A = 1" the condition becomes "A = 1 AND COL = -1", and with an
                ' empty filter it is just "COL = -1". Because every matching value is -1, negating
                ' the sum gives the match count: 4 matching rows sum to -4, so Total is 4. Compute
                ' returns DBNull when no row matches.
                Total = copert_grid.baseline_table.Compute("SUM(" & data_col.ColumnName & ")", IIf(copert_grid.filter = "", "", copert_grid.filter & " AND ") & data_col.ColumnName & " = -1")
                If Total Is DBNull.Value Then
                    Total = 0
                Else
                    Total = -1 * Total
                End If
                ' If every shown row holds -1, the column is hidden; for example, 10 rows with
                ' Total 10 hide it.
                If max_rows = Total Then
                    grid_view.Columns(data_col.ColumnName).VisibleIndex = -1 '(-)=hide
                ElseIf max_rows > Total Then
                    ' A control on the owner named after the column can block showing it: when
                    ' such a control exists, its Tag must be True.
                    Dim ctrl As Control = copert_grid.Controls(data_col.ColumnName)
                    If ctrl Is Nothing OrElse ctrl.Tag = True Then
                        grid_view.Columns(data_col.ColumnName).VisibleIndex = Position
                    End If
                ElseIf max_rows < Total Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("Wrong row number.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Next
    End Sub

End Class
