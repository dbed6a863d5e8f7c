' Export form that shows two checked lists, one of years from the project's year table and one of
' CRF entries from the base CRF table. It then asks for an input Excel workbook and an output
' path, and passes the chosen values to worker_export_CRF, whose Init runs before the form closes.
' One right-click menu checks or unchecks whichever list was last clicked.
Imports System.IO
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Public Class frm_exchange_export_crf


    ''' <summary>
    ''' The list that last received a mouse-up. The MouseUp handler sets it and the popup handler
    ''' reads it, so the popup acts on the list that was right-clicked.
    ''' </summary>
    Private active_check As CheckedListBoxControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        group_years.Text = PROJECT.properties.EntityLabel

        Dim crf_column As COLUMN
        Dim uCulture As New System.Globalization.CultureInfo("en-US", False)
        Dim text_info As System.Globalization.TextInfo = uCulture.TextInfo

        ' Each CRF row becomes an unchecked item whose value is CRF_ID and whose label is the
        ' ColumnName of a COLUMN built from the row's NAME.
        For Each ROW In BASE.tA_CRF.Rows
            crf_column = New COLUMN(ROW("NAME").ToString, True)
            check_data.Items.Add(ROW("CRF_ID"), crf_column.ColumnName, CheckState.Unchecked, True)
        Next
        ' Passing True makes every year start checked on first display.
        re_calc(True)

    End Sub


    ''' <summary>
    ''' Rebuilds the year list and keeps the user's checks. The values of the checked items go into
    ''' a hashtable, then the list is cleared and refilled from tD_YEAR sorted by YEAR. For example,
    ''' if 2010 and 2012 were checked and the table now holds 2010 to 2013, only those two stay
    ''' checked and 2013 is added unchecked; with first_call set, all four are checked.
    ''' </summary>
    Friend Sub re_calc(Optional first_call As Boolean = False)
        ' BeginUpdate/EndUpdate stop the list from repainting while it is cleared and refilled.
        check_years.BeginUpdate()
        Dim row As DataRow
        Dim item As CheckedListBoxItem
        Dim tb As New Hashtable
        tb.Add(-1, -1)
        For Each item In check_years.CheckedItems
            tb.Add(item.Value, item.Value)
        Next
        check_years.Items.Clear()
        For Each row In PROJECT.tD_YEAR.Select("", "YEAR ASC")
            check_years.Items.Add(row("YEAR"), row("LABEL").ToString, IIf(tb.ContainsKey(row("YEAR")) Or first_call, CheckState.Checked, CheckState.Unchecked), True)
        Next
        check_years.EndUpdate()
    End Sub

    ''' <summary>
    ''' Collects the checked year values and CRF ids as Short arrays. Both arrays are passed on even
    ''' when empty.
    ''' </summary>
    Private Sub btn_import_Click(sender As Object, e As EventArgs) Handles btn_import.Click

        Dim item As CheckedListBoxItem
        Dim years() As Short = {}
        Dim lists() As Short = {}
        Dim worker As worker_export_CRF
        For Each item In check_years.CheckedItems
            array_insert(years, CShort(item.Value))
        Next
        For Each item In check_data.CheckedItems
            array_insert(lists, CShort(item.Value))
        Next

        Dim input As String
        Dim oFileDialog As New OpenFileDialog
        With oFileDialog
            .FileName = ""
            .RestoreDirectory = True
            .InitialDirectory = last_path
            .Title = "Select CRF Excel file"
            .Filter = "MS EXCEL file 2007 - 2010 (*.xlsx)|*.xlsx"
            .DefaultExt = "xls"
            .FilterIndex = 1
            If .ShowDialog = DialogResult.Cancel Then
                Return
            End If
        End With
        input = oFileDialog.FileName
        If input = "" Or Path.GetFileName(input).ToLower = ".xls" Then
            XtraMessageBox.Show("Please select a proper filename.", MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim dialogFilter As String
        Dim extensions As String
        Dim file_type_table As EXPORT_TABLE_TYPE

        dialogFilter = "MS EXCEL file 2007 - 2010 (*.xlsx)|*.xlsx"
        extensions = "xlsx"
        file_type_table = EXPORT_TABLE_TYPE.EXCEL_2010

        ' The output name defaults to export_name with the xlsx extension, in the same starting
        ' folder as the input dialog.
        Dim saveFileDialog As New SaveFileDialog
        With saveFileDialog
            .RestoreDirectory = True
            .InitialDirectory = last_path
            .Title = "Export CRF to..."
            .Filter = dialogFilter
            .DefaultExt = extensions
            .FileName = export_name & "." & extensions
            If .ShowDialog = DialogResult.Cancel Then
                Return
            End If
        End With

        ' The worker gets the years, CRF ids, input workbook and toggle state. Its output path and
        ' table type must be set before Init, and the form closes as soon as Init returns.
        worker = New worker_export_CRF(years, lists, input, toggle_apply.Checked)
        worker.file_path = saveFileDialog.FileName
        worker.file_type_table = file_type_table
        worker.Init()
        Me.Close()

    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub check_all_MouseUp(sender As Object, e As MouseEventArgs) Handles check_years.MouseUp, check_data.MouseUp
        active_check = sender
        If e.Button = Windows.Forms.MouseButtons.Right Then
            pop_up.ShowPopup(active_check.PointToScreen(e.Location))
        End If
    End Sub

    ''' <summary>
    ''' Acts on active_check, which is only set once a list has had a mouse-up, so the menu always
    ''' targets the list it opened over.
    ''' </summary>
    Private Sub pop_btn_check_ItemClick(sender As Object, e As ItemClickEventArgs) Handles pop_btn_check_all.ItemClick, pop_btn_check_none.ItemClick
        If e.Item Is pop_btn_check_all Then
            active_check.CheckAll()
        ElseIf e.Item Is pop_btn_check_none Then
            active_check.UnCheckAll()
        End If

    End Sub


End Class
