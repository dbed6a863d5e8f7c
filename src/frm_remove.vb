' Lets the user remove either years or entities from the project, depending on whether the form's
' Tag matches the year-removal menu item's name. On load the handler picks the mode and captions,
' then re_calc fills one checked list from the year table, the active year's distinct calendar
' years, or the entity table, disabling the active item. Remove converts the ticked values into
' year IDs for the project's year functions and closes the form, while a right-click menu ticks or
' clears the whole list.
Imports System.Windows.Forms
Public Class frm_remove


    ''' <summary>
    ''' True only when the Tag equals the year-removal menu item's name; otherwise the dialog
    ''' removes entities.
    ''' </summary>
    Private is_remove_year As Boolean

    Private Sub frm_year_copy_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If Me.Tag = MAIN_FORM.frm_main_obj.menu_year_remove.Name Then is_remove_year = True


        If is_remove_year Then
            Me.Text = "Remove Year"
            group_years.Text = "Remove year(s)"
        Else
            Me.Text = "Remove Entity"
            group_years.Text = "Remove " & PROJECT.properties.EntityLabel
        End If

        btn_ok.Text = "Remove"

        ' re_calc runs after the mode flag is set because the flag decides which source fills the
        ' list in the non-year run mode.
        re_calc()

    End Sub

    ''' <summary>
    ''' Rebuilds the list without losing the user's ticks: the checked values are gathered first,
    ''' and each new item whose value is among them comes back checked. The column is also sized to
    ''' the widest label.
    ''' </summary>
    Friend Sub re_calc()

        Dim row As DataRow
        Dim item As DevExpress.XtraEditors.Controls.CheckedListBoxItem
        Dim years_selected As Hashtable


        Dim text_width As Integer = 0

        check_years.BeginUpdate()

        years_selected = New Hashtable
        years_selected.Add(-1, -1)

        For Each item In Me.check_years.CheckedItems

            years_selected.Add(item.Value, item.Value)

        Next

        check_years.Items.Clear()

        If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then

            For Each row In PROJECT.tD_YEAR.Rows
                ' The last argument sets Enabled, so the active year's row cannot be ticked; with
                ' no active year, every row stays enabled.
                check_years.Items.Add(
                    row("YEAR"),
                    row("LABEL").ToString,
                    IIf(years_selected.ContainsKey(row("YEAR")), CheckState.Checked, CheckState.Unchecked),
                    (PROJECT.active_year Is Nothing OrElse
                     Not PROJECT.active_year.year_ID.Equals(row("YEAR"))))


                ' Each label is measured in the list's font so the column can fit the longest one.
                Dim g As System.Drawing.Graphics = check_years.CreateGraphics()
                Dim size As System.Drawing.SizeF
                size = g.MeasureString(row("LABEL").ToString, New Font("Tahoma", 8.25))
                If text_width < size.Width Then text_width = size.Width
            Next
        Else
            If is_remove_year Then
                ' In this mode the list holds the active year's calendar years, so active_year
                ' must be set, and its actual year is disabled.
                For Each year As Short In PROJECT.active_year.distinct_years

                    check_years.Items.Add(
                        year,
                        year.ToString,
                        IIf(years_selected.ContainsKey(year), CheckState.Checked, CheckState.Unchecked),
                         Not PROJECT.active_year.year_actual.Equals(year))

                    Dim g As System.Drawing.Graphics = check_years.CreateGraphics()
                    Dim size As System.Drawing.SizeF
                    size = g.MeasureString(year.ToString, New Font("Tahoma", 8.25))
                    If text_width < size.Width Then text_width = size.Width
                Next year
            Else
                For Each row_entity As DataRow In PROJECT.tD_Entity.Rows

                    check_years.Items.Add(
                        row_entity("ENTITY_ID"),
                        row_entity("ENTITY_NAME").ToString,
                        IIf(years_selected.ContainsKey(row_entity("ENTITY_ID")), CheckState.Checked, CheckState.Unchecked),
                        (row_entity("ENTITY_ID") <> PROJECT.active_year.entity_ID))

                    Dim g As System.Drawing.Graphics = check_years.CreateGraphics()
                    Dim size As System.Drawing.SizeF
                    size = g.MeasureString(row_entity("ENTITY_NAME").ToString, New Font("Tahoma", 8.25))
                    If text_width < size.Width Then text_width = size.Width

                Next
            End If
        End If

        ' Adds room for the check box beyond the text, e.g. a widest label of 60 pixels gives a
        ' 95-pixel column.
        check_years.ColumnWidth = text_width + 35

        check_years.EndUpdate()

    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click

        Dim years_selected As Short() = {}
        Dim item As DevExpress.XtraEditors.Controls.CheckedListBoxItem

        If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then

            For Each item In Me.check_years.CheckedItems
                ' In year mode the ticked values are already year IDs and are passed straight to
                ' Remove.
                array_insert(years_selected, CShort(item.Value))
            Next

            PROJECT.year_funcs.Remove(years_selected, False)

        Else

            ' entity_years keeps the ticked values themselves, while years_selected collects the
            ' YEAR of every tD_YEAR row whose ACTUAL_YEAR or ENTITY_ID matches one, so both arrays
            ' reach RemoveEntity.
            Dim entity_years As Short() = {}
            For Each item In Me.check_years.CheckedItems

                array_insert(entity_years, CShort(item.Value))

                Dim entity_rows As DataRow()

                If is_remove_year Then
                    ' The filter is built by joining the value's text, so it relies on values
                    ' being numeric.
                    entity_rows = PROJECT.tD_YEAR.Select("ACTUAL_YEAR = " & item.Value)
                Else
                    entity_rows = PROJECT.tD_YEAR.Select("ENTITY_ID = " & item.Value)
                End If

                If Not entity_rows Is Nothing Then
                    If entity_rows.Count > 0 Then
                        For Each row As DataRow In entity_rows
                            array_insert(years_selected, CShort(row("YEAR")))
                        Next
                    End If
                End If
            Next

            PROJECT.year_funcs.RemoveEntity(years_selected, entity_years)
        End If

        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub check_years_to_MouseUp(sender As Object, e As MouseEventArgs) Handles check_years.MouseUp

        If e.Button = MouseButtons.Right Then
            ' The click point is relative to the list and is converted to screen coordinates for
            ' the popup.
            pop_up.ShowPopup(check_years.PointToScreen(e.Location))
        End If

    End Sub


    ''' <summary>
    ''' One handler serves both menu items and tells them apart by e.Item.
    ''' </summary>
    Private Sub pop_btn_check_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles pop_btn_check_none.ItemClick, pop_btn_check_all.ItemClick

        If e.Item Is pop_btn_check_all Then
            check_years.CheckAll()

            If Not PROJECT.active_year Is Nothing Then
                ' CheckAll also ticks the active item, so it is unticked again: the one item
                ' re_calc disabled (its year, calendar year or entity, whatever the list holds).
                Dim active_item As DevExpress.XtraEditors.Controls.CheckedListBoxItem = check_years.Items.Where(Function(x) Not x.Enabled).FirstOrDefault
                If active_item IsNot Nothing Then active_item.CheckState = CheckState.Unchecked
            End If
        ElseIf e.Item Is pop_btn_check_none Then
            ' Clearing needs no exception for the disabled item, since leaving it unticked is what
            ' is wanted.
            check_years.UnCheckAll()
        End If

    End Sub
End Class
