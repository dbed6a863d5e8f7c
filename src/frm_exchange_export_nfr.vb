' Lets the user pick years and an Excel file, then exports NFR data for each checked year. ReCalc
' rebuilds the year checklist from PROJECT.tD_YEAR, keeping earlier ticks and ticking every year
' on load. The browse button stores the chosen path in file_path. The export button reads that
' path and runs one worker_export_NFR per checked year, passing the file, the year and the
' toggle_apply state.
Imports System.IO
Imports DevExpress.XtraEditors

Public Class frm_exchange_export_nfr
    ''' <summary>
    ''' Set by btn_browse_Click and read by btn_import_Click, so a file must be browsed before
    ''' exporting.
    ''' </summary>
    Dim file_path As String

    Private Sub frm_exchange_export_nfr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ReCalc(True)
    End Sub
    Friend Sub ReCalc(Optional ByVal first_call As Boolean = False)
        ' Suspends repainting so the clear-and-refill below redraws only once, at EndUpdate.
        check_years.BeginUpdate()
        Dim _row As DataRow
        ' Checked values are copied out before Items.Clear wipes them, so a year such as 2018 that
        ' was ticked stays ticked after the rebuild.
        Dim _checked_items As Hashtable = New Hashtable()
        _checked_items.Add(-1, -1)
        For Each _checked_item As Controls.CheckedListBoxItem In check_years.CheckedItems
            _checked_items.Add(_checked_item.Value, _checked_item.Value)
        Next
        check_years.Items.Clear()
        For Each _row In PROJECT.tD_YEAR.Select("", "YEAR ASC")
            check_years.Items.Add(_row.Item("YEAR"), _row.Item("LABEL").ToString, IIf(_checked_items.ContainsKey(_row.Item("YEAR")) Or first_call, CheckState.Checked, CheckState.Unchecked), True)
        Next
        check_years.EndUpdate()
    End Sub

    Private Sub btn_browse_Click(sender As Object, e As EventArgs) Handles btn_browse.Click
        Dim dlg_file As New OpenFileDialog
        With dlg_file
            .FileName = ""
            .RestoreDirectory = True
            .InitialDirectory = FUNCS.last_path
            .Title = "Select NFR Excel file"
            .Filter = "MS Excel Workbook (*.xls, *.xlsx)|*.xls; *.xlsx"
            .DefaultExt = "xls"
            .FilterIndex = 1

            If .ShowDialog() = DialogResult.Cancel Then Return
        End With
        file_path = dlg_file.FileName
        ' Rejects an empty path or a bare extension name, as in "C:\data\.xls", whose file name is
        ' just ".xls".
        If file_path = "" Or Path.GetFileName(file_path).ToLower = ".xls" Or Path.GetFileName(file_path).ToLower = ".xlsx" Then
            XtraMessageBox.Show("Please select a proper filename.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            file_path = ""
        End If
        Me.btn_browse.EditValue = file_path
    End Sub

    Private Sub btn_import_Click(sender As Object, e As EventArgs) Handles btn_import.Click
        Dim class_exp As worker_export_NFR
        Dim _selected_years(-1) As Short
        For Each _checked_item As Object In check_years.CheckedItems
            FUNCS.array_insert(_selected_years, CShort(_checked_item.Value))
        Next
        ' The checks run inside the loop, so an invalid later year or a missing file returns after
        ' earlier years were already exported.
        For Each year In _selected_years
            If Not PROJECT.years.Contains(year) Then
                XtraMessageBox.Show("Please select at a valid COPERT year to export data.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            If Not File.Exists(file_path) Then
                XtraMessageBox.Show("Please select at a valid NFR export file.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            class_exp = New worker_export_NFR(file_path, year, toggle_apply.Checked)
            class_exp.Init()
        Next
        ' Reached only once every checked year has been exported; with no years checked it closes
        ' without exporting.
        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub
End Class
