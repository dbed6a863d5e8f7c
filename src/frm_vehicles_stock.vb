' Lets the user choose which vehicles are included by editing the INCLUDE column of the vehicle
' table in the shared grid. The footer shows how many rows have INCLUDE set and the grid's current
' filter. The check buttons set INCLUDE on the filtered rows. OK and Apply accept the edits and
' pass the chosen VEH_IDs to select_vehicles. Closing with pending edits asks whether to discard
' them.
Imports COPERT.BASE
Imports COPERT.TOOLS
Imports System.Windows.Forms
Imports COPERT.FUNCS
Imports COPERT.PROJECT

Friend Class frm_vehicles_stock

    Dim BASE_TABLE As DataTable

    Sub New()
        InitializeComponent()
        BASE_TABLE = tB_VEHICLES
    End Sub

    Sub frm_vehicles_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        copert_grid.base_table = BASE_TABLE
        copert_grid.hide_columns({"1_FUEL_ID", "2_FUEL_ID", "CO2_START", "CO2_END", _
                                "1_VEH_ID", "2_VEH_ID", "IS_COPERT4", "1_TECH_ID", "2_TECH_ID", "3_TECH_ID", "SEC_ID", "SSC_ID", "TEC_ID", "YEAR_IN", _
                                "LUBE_CAT_ID", "LUBE_SPEC_ID"})
        copert_grid.show_import = False
        copert_grid.add_filter("CATEGORY_ID", True)
        ' The footer handler is attached before the data source is applied, so the first draw
        ' already uses the custom footer.
        AddHandler copert_grid.grid_view.CustomDrawFooter, AddressOf grid_view_CustomDrawFooter
        copert_grid.apply_datasource()

    End Sub

    Private Sub grid_view_CustomDrawFooter(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowObjectCustomDrawEventArgs)
        Dim backBrush As Brush = e.Cache.GetGradientBrush(e.Bounds, Color.FromArgb(235, 236, 239), Color.WhiteSmoke, Drawing2D.LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(backBrush, e.Bounds)
        ControlPaint.DrawBorder(e.Graphics, e.Bounds, Color.FromArgb(206, 206, 215), ButtonBorderStyle.Solid)

        ' Text starts 10 pixels from the left and 8 pixels below the top edge of the footer.
        Dim f As New Rectangle(New Point(10, e.Bounds.Y + 8), New Size(e.Bounds.Width, e.Bounds.Height))

        Dim stringFormat As StringFormat = e.Appearance.TextOptions.GetStringFormat()
        stringFormat.Alignment = StringAlignment.Near
        stringFormat.LineAlignment = StringAlignment.Near
        Dim strTotalSelectedVehicles As String
        ' Counts only rows where INCLUDE is true, and returns 0 when no row is included.
        Dim totalVehicles As Integer = CInt(BASE_TABLE.Compute("COUNT([INCLUDE])", "INCLUDE = TRUE"))
        strTotalSelectedVehicles = "Total selected vehicles : " & CStr(totalVehicles) & " - Filter : " & copert_grid.filter
        Using boldFont As New Font(e.Appearance.Font, FontStyle.Bold)
            e.Appearance.DrawString(e.Cache, strTotalSelectedVehicles, f, boldFont, stringFormat)
        End Using

        ' Marks the footer as drawn, so the grid does not paint its default footer over this one.
        e.Handled = True
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim formClosingCanceled As Boolean = False
        ' GetChanges returns Nothing when no row has been edited, so an untouched form closes
        ' without a prompt.
        If BASE_TABLE.GetChanges() IsNot Nothing Then
            Dim resp = DevExpress.XtraEditors.XtraMessageBox.Show("You have made changes in this form." & vbNewLine & _
                                                                  "Are you sure you want to cancel all?", _
                                                                  MSGBOX_TITLE, _
                                                                  MessageBoxButtons.YesNo, _
                                                                  MessageBoxIcon.Question)
            If resp = DialogResult.Yes Then
                BASE_TABLE.RejectChanges()
            Else
                formClosingCanceled = True
            End If
        End If
        e.Cancel = formClosingCanceled
    End Sub

    Private Sub btn_check_Click(sender As Object, e As EventArgs) Handles btn_check_all.Click, btn_check_none.Click
        Dim filter As String = ""
        Dim onlySelectedRows As Boolean = True
        ' Both operands of the Or compare True with the sender test, so for either button the
        ' grid's filter is always used. An empty filter makes Select return every row.
        If onlySelectedRows = (sender Is btn_check_all) Or onlySelectedRows = (sender Is btn_check_none) Then
            filter = copert_grid.filter
        End If

        Dim CheckStatus = sender Is btn_check_all
        For Each c_row As DataRow In BASE_TABLE.Select(filter)
            ' Only rows whose value differs are written.
            If c_row.Item("INCLUDE") <> CheckStatus Then
                c_row.Item("INCLUDE") = CheckStatus
            End If
        Next c_row

        copert_grid.grid_control.Refresh()
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        Dim SeletedVehicles() As Short = {}
        If BASE_TABLE.GetChanges() IsNot Nothing Then
            ' Accepting first means a later close finds no changes and does not prompt.
            BASE_TABLE.AcceptChanges()

            ' Each VEH_ID with INCLUDE true is appended in table order. For example, if rows 3 and
            ' 7 are included, the array becomes {3, 7}.
            For Each c_vehicle As DataRow In BASE_TABLE.Select("INCLUDE = TRUE")
                array_insert(SeletedVehicles, CShort(c_vehicle.Item("VEH_ID")))
            Next c_vehicle

            ' Runs only when something changed, so Apply with no edits does not call
            ' select_vehicles.
            PROJECT.vehicle_funcs.select_vehicles(SeletedVehicles, check_all_years.Checked, True)
        End If

        If sender Is btn_ok Then
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Rejecting before closing leaves GetChanges empty, so the closing handler does not ask
        ' again.
        BASE_TABLE.RejectChanges()
        Me.Close()
    End Sub
End Class
