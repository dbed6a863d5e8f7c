' Implements a reusable DevExpress banded grid control that shows a baseline DataTable through a
' BindingSource and hands formatting, filtering, sorting, import/export, editing, validation and
' undo to helper objects built around this control. A host assigns base_table, which formats
' columns and binds the data. It may then assign proj_table to hide value columns the project
' table lacks, and calls apply_datasource to add bands, filters, sorting and undo history and to
' end the loading state. The is_loading flag and MAIN_FORM.is_busy are shared state across these
' steps. BeginHistory/EndHistory and BeginUpdate/EndUpdate bracket batched edits so the view
' repaints once per batch.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Columns
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports DevExpress.XtraEditors
Public Class copert_grid

    Public project_table As DataTable
    Public baseline_table As DataTable
    Dim binding_source As BindingSource
    ''' <summary>
    ''' Wrapper around the baseline table, rebuilt each time base_table is assigned;
    ''' show_bifuel_vehs reads it.
    ''' </summary>
    Dim TABLE As TABLE

    Private grid_format_view As grid_format_view
    Private grid_format_columns As grid_format_columns
    Private grid_filters As grid_filters
    Private grid_sort As grid_sort
    Private grid_imp_exp As grid_imp_exp
    Private grid_data As grid_data
    Private grid_input_validator As validator
    ''' <summary>
    ''' Stays Nothing until apply_datasource runs or allow_undo is set to True, and every use of it
    ''' is checked for Nothing or guarded by allow_undo.
    ''' </summary>
    Private grid_undo As grid_undo
    Private show_units_val As Boolean

    Private allow_delete_val As Boolean
    ''' <summary>
    ''' True from construction until apply_datasource finishes; while set, filter data sources are
    ''' refreshed only when forced and is_read_only skips its layout refresh.
    ''' </summary>
    Private is_loading_val As Boolean
    Private read_only_val As Boolean
    Private did_auto_width_val As Boolean
    ''' <summary>
    ''' Set only between BeginHistory and EndHistory, so a nested BeginHistory call is ignored
    ''' rather than starting a second batch.
    ''' </summary>
    Private is_history_updating_val As Boolean
    Private is_data_updating As Boolean
    Private allow_undo_val As Boolean

    Private empty_cell_text_val As String
    Private empty_rows_text_val As String
    Private exclude_rows_filter_text As String
    Private extra_filter_val As String
    Private id_to_name_val As String
    ''' <summary>
    ''' Raised by apply_filters with an empty-string argument after every filter application.
    ''' </summary>
    Friend Event filter_changed(ByVal sender As Object, ByVal e As copert_event_args)

    ''' <summary>
    ''' Builds every helper with a reference to this control, so they can reach the view and the
    ''' binding source. Undo history is not created here even though allow_undo starts True;
    ''' apply_datasource creates it once data is bound.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        ' Marks the control as loading so later property setters avoid layout refreshes until
        ' apply_datasource clears the flag.
        is_loading = True

        binding_source = New BindingSource
        grid_format_view = New grid_format_view(Me)
        grid_format_columns = New grid_format_columns(Me)
        grid_filters = New grid_filters(Me)
        grid_sort = New grid_sort(Me)
        grid_imp_exp = New grid_imp_exp(Me)
        grid_data = New grid_data(Me)
        allow_undo_val = True
        show_units_val = True
        empty_cell_text_val = ""
        empty_rows_text_val = "No records match the current filter criteria."
        exclude_rows_filter_text = ""
        id_to_name = "NAME"

        Me.grid_format_view.init_view()

    End Sub
#Region "Properties"

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property width_mode() As GRID_MODE
        Get
            If grid_view.OptionsView.ColumnAutoWidth Then
                Return GRID_MODE.FILL_GRID
            End If

            Return GRID_MODE.AUTO_WIDTH
        End Get
        Set(ByVal value As GRID_MODE)
            Select Case value
                Case GRID_MODE.FILL_GRID
                    ' In fill mode the vertical scrollbar is shown when needed. Auto-width mode always
                    ' shows it.
                    grid_view.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
                    grid_view.OptionsView.ColumnAutoWidth = True

                Case GRID_MODE.AUTO_WIDTH
                    grid_view.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
                    grid_view.OptionsView.ColumnAutoWidth = False
            End Select
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public WriteOnly Property base_table() As DataTable
        Set(ByVal value As DataTable)
            baseline_table = value
            TABLE = New TABLE(baseline_table)

            If value IsNot Nothing AndAlso TypeOf value Is DataTable Then
                ' do this to avoid undo massage
                binding_source.DataSource = value.Clone
                Me.grid_control.DataSource = binding_source
                grid_format_columns.format_columns()
                binding_source.DataSource = value
                ' The validator is tied to this table instance, so validate_cell, validate_row and
                ' validate_all_rows only work after a non-null base_table has been assigned.
                grid_input_validator = New validator(value)
            Else
                binding_source.DataSource = Nothing
                grid_control.DataSource = Nothing
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public WriteOnly Property proj_table() As DataTable
        Set(ByVal value As DataTable)
            project_table = value
            If value IsNot Nothing AndAlso TypeOf value Is DataTable Then
                ' Walks the columns from last to first; the loop only changes Visible, so the
                ' order does not affect which columns end up hidden.
                For index = grid_view.Columns.Count - 1 To 0 Step -1
                    Dim g_col As BandedGridColumn = grid_view.Columns(index)
                    If Not g_col.UnboundType.Equals(DevExpress.Data.UnboundColumnType.Bound) Then Continue For

                    Dim col As New COLUMN(baseline_table.Columns(g_col.FieldName), False)
                    If Not col.IS_VALUE Then Continue For

                    If Not value.Columns.Contains(g_col.FieldName) Then
                        g_col.Visible = False
                        Continue For
                    End If


                Next
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property show_footer() As Boolean
        Get
            Return Me.grid_view.OptionsView.ShowFooter
        End Get
        Set(ByVal value As Boolean)
            Me.grid_view.OptionsView.ShowFooter = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property show_export() As Boolean
        Get
            Return drop_export.Visible
        End Get
        Set(ByVal value As Boolean)
            drop_export.Visible = value
            Dim reduce_size As Integer = drop_export.Width
            If value Then reduce_size *= -1
            btn_undo.Location = New Point(btn_undo.Location.X + reduce_size, btn_undo.Location.Y)
            btn_redo.Location = New Point(btn_redo.Location.X + reduce_size, btn_redo.Location.Y)
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property show_import() As Boolean
        Get
            Return drop_import.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Same relative shift as show_export, using the import dropdown's width.
            drop_import.Visible = value
            Dim reduce_size As Integer = drop_import.Width
            If value Then reduce_size *= -1
            btn_undo.Location = New Point(btn_undo.Location.X + reduce_size, btn_undo.Location.Y)
            btn_redo.Location = New Point(btn_redo.Location.X + reduce_size, btn_redo.Location.Y)
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property show_redo() As Boolean
        Get
            Return btn_redo.Visible
        End Get
        Set(ByVal value As Boolean)
            btn_redo.Visible = value
            btn_undo.Visible = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property show_bands() As Boolean
        Get
            Return Me.grid_view.OptionsView.ShowBands
        End Get
        Set(ByVal value As Boolean)
            Me.grid_view.OptionsView.ShowBands = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property show_header() As Boolean
        Get
            Return grid_view.OptionsView.ShowGroupPanel
        End Get
        Set(ByVal value As Boolean)
            grid_view.OptionsView.ShowGroupPanel = value
            For i As Integer = Controls.Count - 1 To 0 Step -1
                If TypeOf Controls(i) Is DevExpress.XtraEditors.LookUpEdit Then
                    Dim lookup As LookUpEdit = Controls(i)
                    lookup.Visible = value
                End If
            Next

            drop_export.Visible = value
            drop_import.Visible = value
            btn_undo.Visible = value
            btn_redo.Visible = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property show_bifuel_vehs() As Boolean
        Get
            Return TABLE IsNot Nothing AndAlso TABLE.show_bifuel_vehs
        End Get
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property allow_delete() As Boolean
        Get
            Return allow_delete_val
        End Get
        Set(ByVal value As Boolean)
            allow_delete_val = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property is_read_only() As Boolean
        Get
            Return read_only_val
        End Get
        Set(ByVal value As Boolean)

            read_only_val = value

            For Each c_col As BandedGridColumn In grid_view.Columns
                If Not baseline_table.Columns.Contains(c_col.FieldName) Then Continue For

                Dim col As New COLUMN(baseline_table.Columns(c_col.FieldName), False)
                If Not col.IS_VALUE Then Continue For

                c_col.OptionsColumn.AllowEdit = Not is_read_only
                c_col.OptionsColumn.ReadOnly = is_read_only
            Next
            ' The layout refresh is skipped during loading because apply_datasource calls
            ' LayoutChanged itself at the end.
            If Not is_loading Then grid_view.LayoutChanged()
            enabled_elements()
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property filter() As String
        Get
            If binding_source IsNot Nothing AndAlso binding_source.Filter IsNot Nothing Then
                Return binding_source.Filter
            End If

            Return ""
        End Get
        Set(ByVal value As String)
            If value Is Nothing OrElse value.Trim = "" Then
                value = "1 = 1"
            End If

            binding_source.Filter = value.Trim
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property extra_filter() As String
        Get
            Return extra_filter_val
        End Get
        Set(ByVal value As String)
            extra_filter_val = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property id_to_name() As String
        Get
            Return id_to_name_val
        End Get
        Set(ByVal value As String)
            id_to_name_val = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property sort() As String
        Get
            Return Me.grid_sort.sort_string
        End Get
        Set(ByVal value As String)
            binding_source.Sort = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property did_auto_width() As Boolean
        Get
            Return did_auto_width_val
        End Get
        Set(ByVal value As Boolean)
            did_auto_width_val = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property allow_undo() As Boolean
        Get
            Return allow_undo_val
        End Get
        Set(ByVal value As Boolean)
            allow_undo_val = value
            If value Then
                If grid_undo IsNot Nothing Then
                    grid_undo.Dispose()
                    grid_undo = Nothing
                End If
                grid_undo = New grid_undo(Me)
            Else
                If grid_undo IsNot Nothing Then grid_undo.Dispose()
                grid_undo = Nothing
            End If
            undo_redo_state()
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property is_loading() As Boolean
        Get
            Return is_loading_val
        End Get
        Set(ByVal value As Boolean)
            is_loading_val = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property empty_cell_text() As String
        Get
            Return empty_cell_text_val
        End Get
        Set(ByVal value As String)
            empty_cell_text_val = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property empty_rows_text() As String
        Get
            Return empty_rows_text_val
        End Get
        Set(ByVal value As String)
            empty_rows_text_val = value
        End Set
    End Property

    ReadOnly Property is_history_updating As Boolean
        Get
            Return is_history_updating_val
        End Get
    End Property

    ReadOnly Property show_all_cols As String()
        Get
            Return Me.grid_filters.show_all_cols
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Finishes setup after base_table is assigned. With no data source it clears the columns and
    ''' hides the toolbar. Otherwise it adds unbound columns and bands, orders columns, syncs
    ''' changes, binds, builds and applies filters and sorting, sizes columns, and focuses the first
    ''' cell. Undo history is created last so that it starts from the fully loaded state.
    ''' </summary>
    Public Sub apply_datasource()

        If binding_source.DataSource Is Nothing Then
            ' The empty case also clears is_loading and MAIN_FORM.is_busy, because the normal path
            ' that clears them is skipped by Exit Sub.
            grid_view.Columns.Clear()
            drop_import.Visible = False
            drop_export.Visible = False
            btn_undo.Visible = False
            btn_redo.Visible = False
            is_loading = False
            MAIN_FORM.is_busy = False
            Exit Sub
        End If

        Dim handlers As New grid_handlers(Me)
        Dim grid_unbounds As New grid_unbounds(Me)
        grid_unbounds.add_default_unbounds()
        Me.grid_format_columns.add_bands()
        Me.reorder_visible_columns()
        Me.sync_changes()
        grid_control.DataSource = binding_source

        ' Forced because is_loading is still True at this point, and refresh_filters_datasource
        ' would otherwise do nothing.
        Me.refresh_filters_datasource(True)
        Me.apply_filters()
        Me.refresh_sort()

        If VARS.IN_DEBUG_MODE Then Me.show_footer = False
        Me.best_fit_columns()

        grid_view.ClearSelection()

        ' Requires at least one visible column, since the first visible column is indexed directly
        ' to focus and select the top-left cell.
        grid_view.FocusedRowHandle = 0
        grid_view.FocusedColumn = grid_view.VisibleColumns(0)
        grid_view.SelectCell(0, grid_view.VisibleColumns(0))
        Me.grid_view.LayoutChanged()

        ' Created even when allow_undo is False; undo_redo_state then keeps the buttons hidden,
        ' and undo and redo do nothing because of the allow_undo guard.
        grid_undo = New grid_undo(Me)
        undo_redo_state()

        is_loading = False
        MAIN_FORM.is_busy = False

    End Sub

    Public Sub add_filter(ByVal col_name As String, Optional show_all As Boolean = True)
        Me.grid_filters.add(col_name, show_all)
    End Sub

    Public Sub remove_filter(ByVal col_name As String)
        Me.grid_filters.remove(col_name)
    End Sub

    Public Sub apply_filters()
        Me.grid_filters.apply()
        RaiseEvent filter_changed(Me, New copert_event_args(""))
    End Sub

    Public Sub refresh_sort()
        Me.grid_sort.refresh()
    End Sub

    Public Sub reset_sort()
        Me.grid_sort.reset()
    End Sub

    Public Sub sync_changes()
        Me.grid_data.sync_changes()
    End Sub

    ''' <summary>
    ''' Does nothing while loading unless force is True, so property changes made during setup do
    ''' not rebuild filter lists repeatedly.
    ''' </summary>
    Public Sub refresh_filters_datasource(Optional force As Boolean = False)
        If Not is_loading OrElse force Then
            Me.grid_filters.refresh_filters_datasource()
        End If
    End Sub

    Public Sub best_fit_columns()
        Me.grid_format_columns.best_fit_columns()
    End Sub

    Public Sub reorder_visible_columns()
        Me.grid_format_columns.reorder_visible_columns()
    End Sub

    ''' <summary>
    ''' With zero rows, scrollbars, the row indicator and the toolbar and popup actions are switched
    ''' off. With rows, they are switched on, and import, paste, default and cancel follow
    ''' is_read_only. The final undo_redo_state call recomputes the undo and redo buttons after they
    ''' are set here, so its visibility and history checks decide their state.
    ''' </summary>
    Public Sub enabled_elements()
        If grid_view.RowCount = 0 Then
            grid_view.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
            grid_view.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
            grid_view.OptionsView.ShowIndicator = False
            btn_redo.Enabled = False
            btn_undo.Enabled = False
            drop_import.Enabled = False
            drop_export.Enabled = False
            pop_grid_btn_paste.Enabled = False
            pop_grid_btn_default.Enabled = False
            pop_grid_btn_cancel.Enabled = False

            grid_view.Appearance.HeaderPanelBackground.BackColor = Color.White
            grid_view.Appearance.HeaderPanelBackground.Options.UseBackColor = True

            For Each c As Control In Me.Controls
                If TypeOf c Is DevExpress.XtraEditors.LookUpEdit Then
                    Dim lookup As LookUpEdit = c
                    ' With no rows, a LookUpEdit stays usable only when its DataTable source has
                    ' more than one row; for example, 3 choices enable it and 1 choice disables
                    ' it. The source has to be a DataTable for this cast.
                    lookup.Enabled = CType(lookup.Properties.DataSource, DataTable).Rows.Count > 1
                End If
            Next
        Else
            grid_view.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
            grid_view.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
            grid_view.OptionsView.ShowIndicator = True
            btn_redo.Enabled = True
            btn_undo.Enabled = True
            drop_import.Enabled = Not is_read_only
            drop_export.Enabled = True
            pop_grid_btn_paste.Enabled = Not is_read_only
            pop_grid_btn_default.Enabled = Not is_read_only
            pop_grid_btn_cancel.Enabled = Not is_read_only

            For Each c As Control In Me.Controls
                If TypeOf c Is DevExpress.XtraEditors.LookUpEdit Then
                    Dim lookup As LookUpEdit = c
                    lookup.Enabled = True
                End If
            Next

            ' Hides any band whose columns are all hidden, so no empty band headers appear; a band
            ' with one visible column stays shown.
            For Each band As GridBand In grid_view.Bands
                band.Visible = band.Columns.Cast(Of BandedGridColumn).Any(Function(col) col.Visible)
            Next
        End If
        Me.undo_redo_state()
    End Sub

    Public Sub add_history()
        If grid_undo IsNot Nothing Then grid_undo.add_history()
    End Sub

    ''' <summary>
    ''' The undo and redo buttons are shown only when at least one column is editable and not
    ''' read-only, allow_undo is True, and a history object exists. Their enabled state then mirrors
    ''' whether the history has steps to undo or redo.
    ''' </summary>
    Public Sub undo_redo_state()
        Dim has_write_col As Boolean = False
        For Each c_col As BandedGridColumn In grid_view.Columns
            If c_col.OptionsColumn.AllowEdit AndAlso Not c_col.OptionsColumn.ReadOnly Then
                has_write_col = True
            End If
        Next

        If Not has_write_col OrElse Not allow_undo OrElse grid_undo Is Nothing Then
            btn_undo.Visible = False
            btn_redo.Visible = False
            Exit Sub
        End If

        If grid_undo IsNot Nothing Then
            btn_undo.Visible = True
            btn_redo.Visible = True

            btn_undo.Enabled = grid_undo.has_history_undo
            btn_redo.Enabled = grid_undo.has_history_redo
        End If
    End Sub

    ''' <summary>
    ''' Guarded only by allow_undo, so it relies on grid_undo having been created by
    ''' apply_datasource or the allow_undo setter.
    ''' </summary>
    Public Sub undo()
        If allow_undo Then grid_undo.undo()
    End Sub

    Public Sub redo()
        If allow_undo Then grid_undo.redo()
    End Sub

    ' *** GRID___ VALIDATION INPUTS FOR EACH TABLES
    Public Function validate_cell(ByRef data_row_base As DataRow,
                                  ByVal edit_value As Object,
                                  ByVal col_name As String) As Object
        Return grid_input_validator.validate_cell(data_row_base, edit_value, col_name)
    End Function

    Public Sub validate_row(ByRef data_row As DataRow)
        grid_input_validator.validate_row(data_row)
    End Sub

    Public Sub validate_all_rows()
        grid_input_validator.validate_all_rows()
    End Sub

    Public Sub delete_values()
        Me.grid_data.delete_values(grid_view.GetSelectedCells)
    End Sub

    Public Sub hide_columns(ByVal ParamArray col_names As String())
        For Each col_name As String In col_names
            Me.grid_format_columns.hide_column(col_name)
        Next
    End Sub

    Public Sub show_columns(ByVal ParamArray col_names As String())
        For Each col_name As String In col_names
            Me.grid_format_columns.show_column(col_name)
        Next
    End Sub

    '' *** GRID___ HISTORY 
    Public Sub BeginHistory()
        If is_history_updating_val Then Exit Sub

        is_history_updating_val = True

        MAIN_FORM.is_busy = True

        grid_view.BeginDataUpdate()

    End Sub

    ''' <summary>
    ''' Closes a batch opened by BeginHistory. It resumes view updates, records one history step for
    ''' the whole batch unless add_history is False, revalidates every row, relayouts, and clears
    ''' the busy flag. A call with no open batch does nothing.
    ''' </summary>
    Public Sub EndHistory(Optional ByVal add_history As Boolean = True)
        If Not is_history_updating_val Then Exit Sub

        is_history_updating_val = False

        grid_view.EndDataUpdate()

        If add_history AndAlso Me.grid_undo IsNot Nothing Then Me.grid_undo.add_history()

        validate_all_rows()
        Me.grid_view.LayoutChanged()
        MAIN_FORM.is_busy = False

    End Sub

    '' *** GRID___ UPDATE 
    Public Sub BeginUpdate()
        If is_data_updating Then Exit Sub
        is_data_updating = True
        grid_view.BeginDataUpdate()
        reset_sort()


    End Sub

    ''' <summary>
    ''' Reapplies the sort before resuming view updates, so the view redraws once with the restored
    ''' order.
    ''' </summary>
    Public Sub EndUpdate()
        If Not is_data_updating Then Exit Sub
        is_data_updating = False

        refresh_sort()
        grid_view.EndDataUpdate()


    End Sub

    '' *** GRID___ STRUCTURE 
    Public Function add_unbound(ByVal col_name As String, ByVal unbound_type As UnboundColumnType) As BandedGridColumn
        Dim grid_unbounds As New grid_unbounds(Me)
        Return grid_unbounds.add_unbound(col_name, unbound_type)
    End Function

    ''' <summary>
    ''' After a successful submit the undo history is reset, so committed changes can no longer be
    ''' undone. If nothing was submitted, the history is kept.
    ''' </summary>
    Public Function submit() As Boolean
        Dim changes_submit = Me.grid_data.submit
        If changes_submit AndAlso Me.grid_undo IsNot Nothing Then Me.grid_undo.reset()
        Me.undo_redo_state()
        Return changes_submit
    End Function

    Public Function cancel_changes(Optional show_msg As Boolean = True) As Boolean
        Return Me.grid_data.reject(show_msg)
    End Function

    ''' <summary>
    ''' list_index is a position in the binding source's current list, which follows its Filter and
    ''' Sort, so the same index can map to different rows after filtering or sorting changes.
    ''' </summary>
    Public Function get_base_row(ByVal list_index As Integer) As DataRow
        Return TryCast(binding_source(list_index), DataRowView).Row
    End Function

    Public Function get_project_row(ByRef data_row_base As DataRow) As DataRow
        Return Me.grid_data.get_project_row(data_row_base)
    End Function

    Public Function get_cell_value(ByRef data_row_base As DataRow,
                                    ByVal col_name As String
                                    ) As Object
        Return Me.grid_data.get_cell_value(data_row_base, col_name)
    End Function

    Public Function set_cell_value(ByRef data_row_base As DataRow,
                                   ByVal col_name As String,
                                   ByVal value As Object
                                   ) As Boolean
        Return Me.grid_data.set_cell_value(data_row_base, col_name, value)
    End Function

    Public Function has_changes() As Boolean
        Return Me.grid_data.has_changes
    End Function

    '' *** GRID___ FORMAT 
    Public Sub format_columns(ByVal col_names As String(), ByVal num_format As NUM_FORMAT,
                                       Optional ByVal percis As PERCISION = PERCISION._2)
        For Each col_name As String In col_names
            Me.grid_format_columns.format_column(col_name, num_format, percis)
        Next
    End Sub

    Public Sub format_columns(ByVal col_names As String(), ByVal algn As ALIGN)
        For Each col_name As String In col_names
            Me.grid_format_columns.format_column(col_name, algn)
        Next
    End Sub

    ''' <summary>
    ''' Formats only key columns, meaning those whose COLUMN.IS_VALUE is False; format_val_columns
    ''' is its complement. Every grid column's field name is looked up in baseline_table.
    ''' </summary>
    Public Sub format_key_columns(ByVal num_format As NUM_FORMAT, Optional ByVal percis As PERCISION = PERCISION._2)
        For Each c_col As BandedGridColumn In grid_view.Columns
            Dim col As New COLUMN(baseline_table.Columns(c_col.FieldName), False)
            If col.IS_VALUE Then Continue For

            Me.grid_format_columns.format_column(col.ColumnName, num_format, percis)
        Next
    End Sub

    Public Sub format_val_columns(ByVal num_format As NUM_FORMAT, Optional ByVal percis As PERCISION = PERCISION._2)
        For Each c_col As BandedGridColumn In grid_view.Columns
            Dim col As New COLUMN(baseline_table.Columns(c_col.FieldName), False)
            If Not col.IS_VALUE Then Continue For

            Me.grid_format_columns.format_column(col.ColumnName, num_format, percis)
        Next
    End Sub

    Public Sub read_only_column(ByVal col_names As String())
        For Each col_name As String In col_names
            Me.grid_format_columns.read_only_column(col_name)
        Next
    End Sub

#Region "ALL STRUCTURE IMP_EXCL__ DATA"

    ' *** GRID__ EXPORT 
    Private Sub btn_export_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btn_export_excel_2010.ItemClick, btn_export_excel_2003.ItemClick, btn_export_csv.ItemClick
        Select Case e.Item.Name
            Case btn_export_excel_2010.Name
                Me.grid_imp_exp.export(EXPORT_TABLE_TYPE.EXCEL_2010)
            Case btn_export_excel_2003.Name
                Me.grid_imp_exp.export(EXPORT_TABLE_TYPE.EXCEL_2003)
            Case btn_export_csv.Name
                Me.grid_imp_exp.export(EXPORT_TABLE_TYPE.CSV)
        End Select
    End Sub

    ' *** GRID__ IMPORT 
    Private Sub btn_import_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btn_import_excel_2010.ItemClick, btn_import_excel_2003.ItemClick, btn_import_csv.ItemClick
        BeginHistory()
        Select Case e.Item.Name
            Case btn_import_excel_2010.Name
                Me.grid_imp_exp.import(EXPORT_TABLE_TYPE.EXCEL_2010)
            Case btn_import_excel_2003.Name
                Me.grid_imp_exp.import(EXPORT_TABLE_TYPE.EXCEL_2003)
            Case btn_import_csv.Name
                Me.grid_imp_exp.import(EXPORT_TABLE_TYPE.CSV)
        End Select

    End Sub

    ' *** GRID__ COPY AND PASTE 
    Private Sub pop_grid_btn_copy_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_grid_btn_copy.ItemClick, pop_grid_btn_copy_headers.ItemClick
        Dim clipboard As New grid_clipboard(Me)
        ' Column headers are copied along with the cells only when the copy-with-headers item was
        ' clicked.
        clipboard.copy(e.Item Is pop_grid_btn_copy_headers)
    End Sub

    Private Sub pop_grid_btn_paste_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_grid_btn_paste.ItemClick
        Dim clipboard As New grid_clipboard(Me)
        clipboard.paste()
    End Sub

    Private Sub pop_grid_btn_default_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_grid_btn_default.ItemClick
        ' Both the default and cancel actions work on the currently selected cells only.
        Me.grid_data.default_values(grid_view.GetSelectedCells)
    End Sub

    Private Sub pop_grid_btn_cancel_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_grid_btn_cancel.ItemClick
        Me.grid_data.cancel_changes(grid_view.GetSelectedCells)
    End Sub

    ' *** GRID___ UNDO REDO
    Private Sub btn_undo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_undo.Click, btn_redo.Click
        refresh_sort()
        If Not allow_undo Then Exit Sub

        Select Case True
            Case sender Is btn_undo
                grid_undo.undo()
            Case sender Is btn_redo
                grid_undo.redo()
        End Select
    End Sub

#End Region

End Class
