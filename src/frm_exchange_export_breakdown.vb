' Dialog that collects an energy-breakdown export selection (years, four pollutants, road modes
' and emission types) and hands it to an export worker that writes an Excel file. Load fills the
' four checked lists and calls re_calc to build the year list. The create buttons read the checked
' values back as Int16 arrays, ask for a file name and start the export. A right-click popup
' checks or unchecks every item in whichever list was last clicked, which it finds through the
' shared active_check field.
Imports DevExpress
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.Globalization

Public Class frm_exchange_export_breakdown
    ''' <summary>
    ''' Set by the MouseUp handler and read by the popup handler, so the popup always acts on the
    ''' list the user last clicked.
    ''' </summary>
    Private active_check As XtraEditors.CheckedListBoxControl

    Private Sub frm_data_export_results_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        group_years.Text = PROJECT.properties.EntityLabel

        Dim info As TextInfo = New CultureInfo("en-US", False).TextInfo

        ' Turns the four pollutant enum values into Int16s and joins them with commas, so the
        ' filter reads "POLLUTANT_ID IN (a,b,c,d)" with rows sorted by name.
        Dim rows As DataRow() = tA_POLLUTANT.Select(String.Concat("POLLUTANT_ID IN (", String.Join(",", {POLLUTANTS.EC, POLLUTANTS.CO2, POLLUTANTS.CH4, POLLUTANTS.N2O}.ToList().ConvertAll(Of Int16)(Function(x As POLLUTANTS) Int16.Parse(x)).ToList()), ")"), "NAME ASC")

        For Each Row As DataRow In rows
            Me.check_data.Items.Add(Row("POLLUTANT_ID"), Row("NAME").ToString(), CheckState.Unchecked, True)
        Next

        Me.check_modes.Items.Add(MODES.PEAK, "Urban Peak", CheckState.Unchecked, True)
        Me.check_modes.Items.Add(MODES.OFF_PEAK, "Urban Off Peak", CheckState.Unchecked, True)
        Me.check_modes.Items.Add(MODES.RURAL, "Rural", CheckState.Unchecked, True)
        Me.check_modes.Items.Add(MODES.HIGHWAY, "Highway", CheckState.Unchecked, True)
        ' The Total item carries Int16.MaxValue as its value and starts checked, so by default the
        ' export gets this value in its modes array.
        Me.check_modes.Items.Add(Int16.MaxValue, "Total", CheckState.Checked, True)

        ' Every EMISSIONS value except NONE is listed, with its display name found by primary key
        ' in tA_EMISSION.
        For Each emission As EMISSIONS In CType([Enum].GetValues(GetType(EMISSIONS)), EMISSIONS()).Where(Function(em As EMISSIONS) Not em.Equals(EMISSIONS.NONE))
            Me.check_emissions.Items.Add(emission, BASE.tA_EMISSION.Rows.Find(emission)("NAME"), CheckState.Unchecked, True)
        Next
        Me.check_emissions.Items.Add(Int16.MaxValue, "Total", CheckState.Checked, True)

        re_calc(True)
    End Sub

    ''' <summary>
    ''' Rebuilds the year list from tD_YEAR and keeps the user's checks. For example, if 2010 and
    ''' 2020 are checked and 2030 has been added to the table, 2010 and 2020 stay checked and 2030
    ''' comes in unchecked. On the first call every year is checked.
    ''' </summary>
    Friend Sub re_calc(Optional first_call As Boolean = False)
        ' Repainting is suspended while the list is cleared and refilled.
        check_years.BeginUpdate()

        ' Keyed by the checked year values and seeded with a -1 entry.
        Dim chek_tab As New Hashtable
        chek_tab.Add(-1, -1)
        Dim it As CheckedListBoxItem
        For Each it In check_years.CheckedItems
            chek_tab.Add(CType(it, ListBoxItem).Value, CType(it, ListBoxItem).Value)
        Next

        check_years.Items.Clear()
        Dim row As DataRow
        For Each row In tD_YEAR.Select("", "YEAR ASC")
            check_years.Items.Add(row("YEAR"), row("LABEL").ToString(), CType(IIf(chek_tab.ContainsKey(row("YEAR")) Or first_call, CheckState.Checked, CheckState.Unchecked), CheckState), True)
        Next

        check_years.EndUpdate()
    End Sub

    ''' <summary>
    ''' Both create buttons share this handler, and the sender decides whether the file is xlsx or
    ''' xls.
    ''' </summary>
    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_create_xls.Click, btn_create_xlsx.Click
        Dim it As CheckedListBoxItem
        Dim years As Int16() = {}
        ' Each list's checked values are cast to Int16 and added to its own array with
        ' array_insert.
        For Each it In check_years.CheckedItems
            array_insert(years, CShort(CType(it, ListBoxItem).Value))
        Next
        Dim modes As Int16() = {}
        For Each it In check_modes.CheckedItems
            array_insert(modes, CShort(CType(it, ListBoxItem).Value))
        Next
        Dim data As Int16() = {}
        For Each it In check_data.CheckedItems
            array_insert(data, CShort(CType(it, ListBoxItem).Value))
        Next
        Dim emissions As Int16() = {}
        For Each it In check_emissions.CheckedItems
            array_insert(emissions, CShort(CType(it, ListBoxItem).Value))
        Next

        Dim xsf As New SaveFileDialog

        Dim filter As String, extension As String
        Dim type As EXPORT_TABLE_TYPE
        If sender Is btn_create_xlsx Then
            filter = "MS EXCEL file 2007 - 2010 (*.xlsx)|*.xlsx"
            extension = "xlsx"
            type = EXPORT_TABLE_TYPE.EXCEL_2010
        Else
            filter = "MS EXCEL file 1997 - 2003 (*.xls)|*.xls"
            extension = "xls"
            type = EXPORT_TABLE_TYPE.EXCEL_2003
        End If

        With xsf
            .RestoreDirectory = True
            .InitialDirectory = FUNCS.last_path
            .Title = "Save export as..."
            .Filter = filter
            .DefaultExt = extension
            .FileName = export_name & "." & extension
        End With

        ' On Cancel the dialog stays open and nothing is exported.
        If xsf.ShowDialog() = DialogResult.Cancel Then Return

        ' The path and format are set on the worker before Init is called.
        Dim btd_exp As New worker_table_export_years(EXPORT_TYPE.ENERGY_BREAKDOWN, years, data, modes, emissions)
        btd_exp.file_path = xsf.FileName
        btd_exp.file_type_table = type
        btd_exp.Init()

        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub check_all_MouseUp(sender As Object, e As MouseEventArgs) Handles check_years.MouseUp, check_data.MouseUp, check_modes.MouseUp, check_emissions.MouseUp
        ' Any mouse button records the list; only the right button opens the popup.
        active_check = DirectCast(sender, CheckedListBoxControl)
        If e.Button = MouseButtons.Right Then Me.pop_up.ShowPopup(active_check.PointToScreen(e.Location))
    End Sub

    Private Sub pop_btn_check_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_btn_check_all.ItemClick, pop_btn_check_none.ItemClick
        If e.Item Is pop_btn_check_all Then
            active_check.CheckAll()
        ElseIf e.Item Is pop_btn_check_none Then
            active_check.UnCheckAll()
        End If
    End Sub
End Class
