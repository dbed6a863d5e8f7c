' Lets the user choose years from a checked list and export factor data for those years to an
' Excel 97-2003 or 2007-2010 workbook. On load, re_calc fills the list from tD_YEAR with every
' year checked. Either export button collects the checked years and every pollutant ID from
' tA_POLLUTANT, asks for a file name, passes them to worker_table_export_years with
' EXPORT_TYPE.FACTORS, and closes the form. A right-click on the list opens a popup that checks or
' unchecks all items in the list that was clicked.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraBars
Imports System.Globalization
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Public Class frm_exchange_export_factors
    ''' <summary>
    ''' Set on every mouse-up over the list, so the popup handlers always act on the list that
    ''' opened the popup.
    ''' </summary>
    Private active_check As CheckedListBoxControl

#Region "Form & tools"
    Private Sub frm_data_export_factors_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        group_years.Text = properties.EntityLabel
        Dim tinfo As TextInfo = New CultureInfo("en-US", False).TextInfo
        re_calc(True)
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the list and keeps checked states by year value. For example, if 2010 and 2012 were
    ''' checked, only those come back checked. When first_call is True, every year is checked.
    ''' </summary>
    Friend Sub re_calc(Optional ByVal first_call As Boolean = False)
        check_years.BeginUpdate()
        Dim dr As DataRow
        Dim dr_item As CheckedListBoxItem
        Dim checked_list As New Hashtable()
        checked_list.Add(-1, -1)
        For Each dr_item In check_years.CheckedItems
            checked_list.Add(dr_item.Value, dr_item.Value)
        Next

        ' The checked values must be captured before this Clear, or every previous selection is
        ' lost.
        check_years.Items.Clear()
        For Each dr In tD_YEAR.Select("", "YEAR ASC")
            'get each entity from reference table
            check_years.Items.Add(dr("YEAR"), dr("LABEL").ToString, IIf(checked_list.ContainsKey(dr("YEAR")) Or first_call, CheckState.Checked, CheckState.Unchecked), True)
        Next
        check_years.EndUpdate()
    End Sub

#Region "Controls"

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_create_xls.Click, btn_create_xlsx.Click
        'get active items
        Dim chosen_years(-1) As Short
        Dim chosen_pollutants(-1) As Short
        ' If nothing is checked, chosen_years stays empty and is still passed to the worker.
        For Each dr_item As CheckedListBoxItem In check_years.CheckedItems
            array_insert(chosen_years, CShort(dr_item.Value))
        Next

        ' Pollutants are not chosen by the user: every row is taken, sorted by ORDER.
        For Each dr As DataRow In tA_POLLUTANT.Select("", "ORDER ASC")
            array_insert(chosen_pollutants, CShort(dr("POLLUTANT_ID")))
        Next

        ' choose xls or xlsx file
        Dim save_file As New SaveFileDialog()
        Dim file_type As String
        Dim file_extension As String
        Dim export_file_type As EXPORT_TABLE_TYPE
        ' Both buttons share this handler, so the sender decides the file format.
        If sender Is btn_create_xlsx Then
            file_type = "MS EXCEL file 2007 - 2010" & " (*.xlsx)|*.xlsx"
            file_extension = "xlsx"
            export_file_type = EXPORT_TABLE_TYPE.EXCEL_2010

        Else
            file_type = "MS EXCEL file 1997 - 2003" & " (*.xls)|*.xls"
            file_extension = "xls"
            export_file_type = EXPORT_TABLE_TYPE.EXCEL_2003

        End If
        With save_file
            .RestoreDirectory = True
            .InitialDirectory = last_path
            .Title = "Save export as..."
            .Filter = file_type
            .DefaultExt = file_extension
            .FileName = export_name & "." & file_extension
            ' Cancelling returns before any export starts, and the form stays open.
            If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End With

        ' init exchange worker
        Dim exchange_worker As New worker_table_export_years(EXPORT_TYPE.FACTORS, chosen_years, chosen_pollutants)
        exchange_worker.file_path = save_file.FileName   'get file name from dialog
        exchange_worker.file_type_table = export_file_type   'init export excel type
        ' file_path and file_type_table are set above, before Init.
        exchange_worker.Init()

        ' close form
        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub check_all_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles check_years.MouseUp
        active_check = DirectCast(sender, CheckedListBoxControl)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            pop_up.ShowPopup(active_check.PointToScreen(e.Location()))
        End If
    End Sub

    Private Sub pop_btn_check_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_btn_check_all.ItemClick, pop_btn_check_none.ItemClick
        If e.Item Is pop_btn_check_all Then
            active_check.CheckAll()
        ElseIf e.Item Is pop_btn_check_none Then
            active_check.UnCheckAll()
        End If
    End Sub
#End Region
End Class
