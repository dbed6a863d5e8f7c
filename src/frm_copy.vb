' Lets the user pick target years from a checked list and copies all data of the active year into
' them. On load the window is titled by run mode and the list is built by re_calc. OK gathers the
' checked values into an Int16 array and passes them, with the active year ID, to year_funcs.Copy.
' A right-click popup checks all or none of the items.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraBars
Imports System.Drawing
Public Class frm_copy
    Private Sub frm_copy_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then
            Me.Text = "Copy Year"
        Else
            Me.Text = "Copy Entity"
        End If
        Me.group_years.Text = "Copy all data to " & PROJECT.properties.EntityLabel
        re_calc()
    End Sub

#Region "FUNCTIONS"
    Friend Sub re_calc()
        Dim width As Integer = 0
        Me.check_years.BeginUpdate()
        ' Remembers which values are checked so that the rebuild below can restore them.
        Dim checked As New Hashtable
        checked.Add(-1, -1)
        For Each item As CheckedListBoxItem In Me.check_years.CheckedItems
            checked.Add(item.Value, item.Value)
        Next
        Me.check_years.Items.Clear()
        For Each row As DataRow In PROJECT.tD_YEAR.Rows
            ' The last argument disables the item for the active year, so it cannot be ticked by
            ' hand as a copy target.
            Me.check_years.Items.Add(row("YEAR"), _
                                           row("LABEL").ToString, _
                                           IIf(checked.ContainsKey(row("YEAR")), CheckState.Checked, CheckState.Unchecked), _
                                           Not PROJECT.active_year.year_ID.Equals(row("YEAR")))
            ' Each label is measured in Tahoma 8.25 to find the widest one; a widest label of 60
            ' pixels gives a ColumnWidth of 95.
            Using gr As Graphics = Me.check_years.CreateGraphics, fnt As New Font("Tahoma", 8.25)
                Dim text_size As SizeF = gr.MeasureString(row("LABEL").ToString, fnt)
                If width < text_size.Width Then width = text_size.Width
            End Using
        Next
        Me.check_years.ColumnWidth = width + 35
        Me.check_years.EndUpdate()
    End Sub

#End Region


#Region "BUTTONS ACTIONS"
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click
        ' Starts empty and grows by one element for each checked item.
        Dim years() As Int16 = {}
        For Each row As CheckedListBoxItem In check_years.CheckedItems
            array_insert(years, CShort(row.Value))
        Next
        PROJECT.year_funcs.Copy(PROJECT.active_year.year_ID, years)
        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub
#End Region

    Private Sub check_years_to_MouseUp(sender As Object, e As MouseEventArgs) Handles check_years.MouseUp
        If e.Button = MouseButtons.Right Then
            pop_up.ShowPopup(check_years.PointToScreen(e.Location))
        End If
    End Sub

    Private Sub pop_btn_check_ItemClick(sender As Object, e As ItemClickEventArgs) Handles pop_btn_copy_check_all.ItemClick, pop_btn_copy_check_none.ItemClick
        If e.Item Is pop_btn_copy_check_all Then
            ' CheckAll also checks the disabled active-year item, so that item is unchecked again.
            Me.check_years.CheckAll()
            If Not PROJECT.active_year Is Nothing Then
                Me.check_years.Items.Where(Function(x) x.Value = PROJECT.active_year.year_ID).First.CheckState = CheckState.Unchecked
            End If
        ElseIf e.Item Is Me.pop_btn_copy_check_none Then
            Me.check_years.UnCheckAll()
        End If
    End Sub
End Class
