' Lets the user pick years and importable input columns, then runs an import from a chosen Excel
' workbook. On load, the column list is filled from _1_COLUMNS, and ReCalc fills the year list
' with every year checked. Either Excel button collects the checked values and asks for a file. It
' then hands everything to worker_table_import_years and, if the active year was among those
' chosen, reselects it through worker_year_reselect. A right-click popup checks or clears
' whichever list was last clicked.
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base

Public Class frm_exchange_import_input

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Sub frm_data_export_input_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.group_years.Text = PROJECT.properties.EntityLabel

        Dim col As COLUMN
        ' Only INPUT columns flagged for import are listed, in ORDERBY order; each item's value is
        ' the column name, its text the one-row caption with unit, and all start unchecked.
        Dim ds() As DataRow = _1_COLUMNS.Select("[TYPE] = 'INPUT' AND [IMPORT] = 1", "ORDERBY ASC")
        For Each row As DataRow In ds
            col = New COLUMN(row("COLUMN_NAME").ToString(), True)

            Me.check_data.Items.Add(col.ColumnName, col.get_caption_one_row_unit(""), CheckState.Unchecked, True)
        Next

        Call Me.ReCalc(True)

    End Sub

    ''' <summary>
    ''' Rebuilds the year list from PROJECT.tD_YEAR while keeping the user's checks: years checked
    ''' before the rebuild stay checked, years not seen before come in unchecked, and on the first
    ''' call every year is checked.
    ''' </summary>
    Friend Sub ReCalc(Optional ByVal first_call As Boolean = False)
        Me.check_years.BeginUpdate()

        Dim row As DataRow
        Dim item As CheckedListBoxItem
        Dim check_hash_table As New Hashtable
        check_hash_table.Add(-1, -1)
        For Each item In Me.check_years.CheckedItems
            check_hash_table.Add(item.Value, item.Value)
        Next

        Me.check_years.Items.Clear()
        For Each row In PROJECT.tD_YEAR.Select("", "YEAR ASC")
            Me.check_years.Items.Add(row("YEAR"), row("LABEL").ToString(), CType(IIf(check_hash_table.ContainsKey(row("YEAR")) Or first_call, CheckState.Checked, CheckState.Unchecked), CheckState), True)
        Next

        Me.check_years.EndUpdate()

    End Sub


    ''' <summary>
    ''' Handles both Excel buttons; the sender decides the filter, the extension and the
    ''' EXPORT_TABLE_TYPE handed to the worker.
    ''' </summary>
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_create_xlsx.Click, btn_create_xls.Click
        Dim years() As Int16 = {}
        Dim resource() As String = {}
        For Each item As CheckedListBoxItem In Me.check_years.CheckedItems
            array_insert(years, CShort(item.Value))
        Next
        For Each item As CheckedListBoxItem In Me.check_data.CheckedItems
            array_insert(resource, CStr(item.Value))
        Next

        Dim saveas As New OpenFileDialog
        Dim FILE_EXT_DESCR As String, ext As String
        Dim TYPE As EXPORT_TABLE_TYPE
        If sender Is Me.btn_create_xlsx Then
            FILE_EXT_DESCR = "MS EXCEL file 2007 - 2010 (*.xlsx)|*.xlsx"
            ext = "xlsx"
            TYPE = EXPORT_TABLE_TYPE.EXCEL_2010
        Else
            FILE_EXT_DESCR = "MS EXCEL file 1997 - 2003 (*.xls)|*.xls"
            ext = "xls"
            TYPE = EXPORT_TABLE_TYPE.EXCEL_2003
        End If
        With saveas
            .RestoreDirectory = True
            .InitialDirectory = FUNCS.last_path
            .Title = "Select import file..."
            .Filter = FILE_EXT_DESCR
            .DefaultExt = ext
            .FileName = FUNCS.export_name & "." & ext
            ' Cancelling leaves the form open and runs nothing.
            If .ShowDialog() = DialogResult.Cancel Then Exit Sub
        End With

        Dim worker As New worker_table_import_years(years, resource)
        worker.file_path = saveas.FileName
        worker.file_type_table = TYPE
        worker.Init()

        ' The active year is reselected only when it was among the checked years; with no active
        ' year this step is skipped.
        If PROJECT.active_year IsNot Nothing Then
            If years.Contains(PROJECT.active_year.year_ID) Then
                Dim re_year As New worker_year_reselect(PROJECT.active_year.year_ID)
                re_year.Init()
            End If
        End If


        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Set by the last mouse-up on either list; the popup items act on it, so it stays Nothing
    ''' until one list has been clicked.
    ''' </summary>
    Private active_check As CheckedListBoxControl
    Private Sub check_all_MouseUp(sender As Object, e As MouseEventArgs) Handles check_years.MouseUp, check_data.MouseUp
        Me.active_check = CType(sender, CheckedListBoxControl)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.pop_up.ShowPopup(Me.active_check.PointToScreen(e.Location))
        End If
    End Sub

    Private Sub pop_btn_check_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_btn_check_none.ItemClick, pop_btn_check_all.ItemClick
        If e.Item Is Me.pop_btn_check_all Then
            Me.active_check.CheckAll()
        ElseIf e.Item Is Me.pop_btn_check_none Then
            Me.active_check.UnCheckAll()
        End If
    End Sub

End Class
