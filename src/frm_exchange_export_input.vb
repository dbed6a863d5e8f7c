' Lets the user pick years and INPUT-type data columns and export them to an Excel file. On load,
' the data list is filled from the INPUT rows of _1_COLUMNS and re_calc fills the year list from
' tD_YEAR. The OK handler gathers both checked sets and asks for a save path. It then passes them
' to worker_table_export_years, sets the target file and format, starts it with Init and closes
' the form. A right-click popup checks or unchecks every item in whichever list was last clicked.
Imports System.IO
Imports System.IO.Path
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports COPERT.FUNCS

Public Class frm_exchange_export_input
    Private active_check As CheckedListBoxControl
    Sub New()
        InitializeComponent()

    End Sub
    Private Sub frm_data_export_input_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim new_col As COLUMN

        group_years.Text = properties.EntityLabel
        ' list the columns of type INPUT in their natural order
        For Each dr As DataRow In _1_COLUMNS.Select("[TYPE] = 'INPUT'", "ORDERBY ASC")
            new_col = New COLUMN(dr("COLUMN_NAME").ToString, True)
            With check_data.Items.Add(new_col.ColumnName,
                                        new_col.get_caption_one_row_unit(""),
                                        CheckState.Unchecked, True)
            End With
        Next

        ' On this first call every year starts checked.
        re_calc(True)
    End Sub
    ''' <summary>
    ''' Rebuilds the year list from tD_YEAR sorted by YEAR. Years checked before the rebuild stay
    ''' checked, and new years start unchecked unless first_call is True.
    ''' </summary>
    Friend Sub re_calc(Optional ByVal first_call As Boolean = False)
        Dim selected As New Hashtable()
        selected.Add(-1, -1)

        check_years.BeginUpdate()
        With check_years
            ' keep which rows where checked checked
            For Each item As CheckedListBoxItem In .CheckedItems
                ' Keys are the item values, which came from dr("YEAR"), so the ContainsKey lookup
                ' below matches them by value.
                selected.Add(item.Value, item.Value)
            Next

            .Items.Clear()

            For Each dr As DataRow In tD_YEAR.Select("", "YEAR ASC")
                .Items.Add(dr("YEAR"), dr("LABEL").ToString,
                           IIf(selected.ContainsKey(dr("YEAR")) Or first_call, CheckState.Checked, CheckState.Unchecked), True)
            Next
        End With
        check_years.EndUpdate()
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_create_xls.Click, btn_create_xlsx.Click
        Dim export As worker_table_export_years
        Dim years() As Short = {}

        Dim data() As String = {}
        ' extract the checked years and data
        For Each item As CheckedListBoxItem In check_years.CheckedItems
            array_insert(years, CShort(item.Value))
        Next
        For Each item As CheckedListBoxItem In check_data.CheckedItems
            array_insert(data, CStr(item.Value))
        Next

        ' order data in the natural order (lookup is 'ORDERBY' column in _1_COLUMNS)
        data = (From row As String In data Order By _1_COLUMNS.Rows.Find(row)("ORDERBY")).ToArray

        Dim save As New SaveFileDialog
        Dim Filter As String
        Dim DefaultExt As String
        Dim exp_table_type As EXPORT_TABLE_TYPE

        ' The clicked button decides the file format, filter and extension.
        If sender Is btn_create_xlsx Then
            Filter = "MS EXCEL file 2007 - 2010 (*.xlsx)|*.xlsx"
            DefaultExt = "xlsx"
            exp_table_type = EXPORT_TABLE_TYPE.EXCEL_2010
        Else
            Filter = "MS EXCEL file 1997 - 2003 (*.xls)|*.xls"
            DefaultExt = "xls"
            exp_table_type = EXPORT_TABLE_TYPE.EXCEL_2003
        End If
        With save
            .RestoreDirectory = True
            .InitialDirectory = last_path
            .Title = "Save export as..."
            .Filter = Filter
            .DefaultExt = DefaultExt
            .FileName = export_name & "." & DefaultExt
            ' Cancelling returns before any export is created and leaves the form open.
            If .ShowDialog = DialogResult.Cancel Then Return
        End With
        export = New worker_table_export_years(EXPORT_TYPE.INPUT, years, data)
        ' The file path and table type are set before Init, which starts the export.
        export.file_path = save.FileName
        export.file_type_table = exp_table_type
        export.Init()
        Me.Close()
    End Sub
    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub check_all_MouseUp(sender As Object, e As MouseEventArgs) Handles check_data.MouseUp, check_years.MouseUp
        ' Any mouse button records the list, so the popup items act on the list last clicked.
        active_check = sender
        If e.Button = MouseButtons.Right Then
            pop_up.ShowPopup(active_check.PointToScreen(e.Location))
        End If
    End Sub
    Private Sub pop_btn_check_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_btn_check_all.ItemClick, pop_btn_check_none.ItemClick
        If e.Item Is pop_btn_check_all Then
            active_check.CheckAll()
        ElseIf e.Item Is pop_btn_check_none Then
            active_check.UnCheckAll()
        End If
    End Sub
End Class
