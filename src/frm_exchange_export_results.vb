''' <summary>
''' Lets the user choose years, driving modes, pollutants and emission kinds from four checked
''' lists, then passes the checked values to a table export worker that writes an Excel file. Load
''' fills the lists and calls re_calc to build the year list. The button handler gathers every
''' checked value and asks for a file path. Right-clicking a list opens a popup whose commands check
''' or uncheck every item of the list last clicked, which is kept in active_check.
''' </summary>
Public Class frm_exchange_export_results

    ''' <summary>
    ''' Set on mouse-up in any of the four lists; stays Nothing until a list has been clicked.
    ''' </summary>
    Private active_check As DevExpress.XtraEditors.CheckedListBoxControl

    Private Sub frm_data_export_results_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        group_years.Text = properties.EntityLabel

        Dim ti As Globalization.TextInfo = New Globalization.CultureInfo("en-US", False).TextInfo

        ' Pollutant ID 4 is left out, and the rest are listed by name.
        For Each pol As DataRow In tA_POLLUTANT.Select("POLLUTANT_ID <> 4", "NAME ASC")
            check_data.Items.Add(pol("POLLUTANT_ID"), pol("NAME").ToString, CheckState.Unchecked, True)
        Next

        check_modes.Items.Add(MODES.PEAK, "Urban Peak", CheckState.Unchecked, True)
        check_modes.Items.Add(MODES.OFF_PEAK, "Urban Off Peak", CheckState.Unchecked, True)
        check_modes.Items.Add(MODES.RURAL, "Rural", CheckState.Unchecked, True)
        check_modes.Items.Add(MODES.HIGHWAY, "Highway", CheckState.Unchecked, True)
        ' 32767S, the largest Short value, is the value of the checked "Total" entry added after
        ' the four modes.
        check_modes.Items.Add(32767S, "Total", CheckState.Checked, True)

        ' Every EMISSIONS value except NONE gets an item, named by finding its row by primary key
        ' in tA_EMISSION.
        For Each em In [Enum].GetValues(GetType(EMISSIONS)).Cast(Of EMISSIONS).Where(Function(v) (Not v.Equals(EMISSIONS.NONE)))
            check_emissions.Items.Add(em, tA_EMISSION.Rows.Find(em).Item("NAME"), CheckState.Checked, True)
        Next
        check_emissions.Items.Add(32767S, "Total", CheckState.Checked, True)


        re_calc(True)
    End Sub

    Friend Sub re_calc(Optional first_call As Boolean = False)
        ' BeginUpdate and EndUpdate hold back redraws while the list is cleared and refilled.
        check_years.BeginUpdate()
        Dim h As New Hashtable
        ' Checked years are saved before clearing, so a rebuild keeps them; Hashtable.Add throws
        ' on a duplicate key.
        h.Add(-1, -1)
        For Each y As DevExpress.XtraEditors.Controls.CheckedListBoxItem In check_years.CheckedItems
            h.Add(y.Value, y.Value)
        Next
        check_years.Items.Clear()

        Dim r As DataRow
        For Each r In tD_YEAR.Select("", "YEAR ASC")
            ' The first call checks every year. Later calls check only years that were checked
            ' before, so a year newly added to tD_YEAR starts unchecked.
            check_years.Items.Add(r("YEAR"), r("LABEL").ToString, IIf(h.ContainsKey(r("YEAR")) Or first_call, CheckState.Checked, CheckState.Unchecked), True)
        Next
        check_years.EndUpdate()
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_create_xls.Click, btn_create_xlsx.Click
        Dim ch As DevExpress.XtraEditors.Controls.CheckedListBoxItem

        ' Each array starts empty and array_insert fills it in the order of the checked items.
        Dim years() As Short = {}
        Dim modes() As Short = {}
        Dim pollutants() As Short = {}
        Dim emissions() As Short = {}


        For Each ch In check_years.CheckedItems
            array_insert(years, ch.Value)
        Next
        For Each ch In check_modes.CheckedItems
            array_insert(modes, ch.Value)
        Next
        For Each ch In check_data.CheckedItems
            array_insert(pollutants, ch.Value)
        Next
        For Each ch In check_emissions.CheckedItems
            array_insert(emissions, ch.Value)
        Next

        Dim d_save As New SaveFileDialog
        Dim filter, ext As String
        Dim con_type As EXPORT_TABLE_TYPE
        ' The clicked button sets the file filter, the extension and the export table type.
        If sender Is btn_create_xlsx Then
            filter = "MS EXCEL file 2007 - 2010 (*.xlsx)|*.xlsx"
            ext = "xlsx"
            con_type = EXPORT_TABLE_TYPE.EXCEL_2010
        Else
            filter = "MS EXCEL file 1997 - 2003 (*.xls)|*.xls"
            ext = "xls"
            con_type = EXPORT_TABLE_TYPE.EXCEL_2003
        End If
        With d_save
            .RestoreDirectory = True
            .InitialDirectory = last_path
            .Title = "Save export as..."
            .Filter = filter
            .DefaultExt = ext
            .FileName = export_name & "." & ext
            ' The worker is built and started and the form closes only when the dialog was not
            ' cancelled; on cancel the form stays open.
            If Not .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Dim worker As New worker_table_export_years(EXPORT_TYPE.EMISSIONS, years, pollutants, modes, emissions)
                worker.file_path = d_save.FileName
                worker.file_type_table = con_type
                worker.Init()
                Me.Close()
            End If
        End With
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub check_all_MouseUp(sender As Object, e As MouseEventArgs) Handles check_years.MouseUp, check_modes.MouseUp, check_data.MouseUp, check_emissions.MouseUp
        active_check = sender
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The click point is changed to screen coordinates so the popup opens under the
            ' cursor.
            pop_up.ShowPopup(active_check.PointToScreen(e.Location))
        End If
    End Sub

    Private Sub pop_btn_check_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_btn_check_none.ItemClick, pop_btn_check_all.ItemClick
        If e.Item Is pop_btn_check_all Then
            active_check.CheckAll()
        ElseIf e.Item Is pop_btn_check_none Then
            active_check.UnCheckAll()
        End If
    End Sub
End Class
