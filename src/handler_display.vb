' Painting and display handlers for the banded grid view. RowCellStyle applies colours in a fixed
' order: read-only gray, focused-row tint, project-data markers, empty-cell gray, then selection
' or error colours, with later steps overriding earlier ones. CustomColumnDisplayText turns ID
' values into names from their lookup tables and appends a fuel suffix for bifuel vehicles when
' that display is enabled. Custom-draw handlers paint gradients on the group panel and footer,
' hide headers while the grid has no rows and centre a message on an empty grid. They also outline
' bifuel vehicle rows, and a manual column resize is copied to columns whose cells are all
' selected.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid

Friend Class handler_display

    Private copert_grid As copert_grid
    Private grid_control As GridControl
    Private grid_view As BandedGridView


#Region "handlers"

    Public Sub New(ByRef copertgrid As copert_grid)
        copert_grid = copertgrid
        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view
    End Sub


    'STYLES==================================================================================

    Friend Sub grid_view_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs)

        Dim row = grid_view.GetDataRow(e.RowHandle)
        Dim project_row As DataRow = Nothing

        ' Read-only cells outside the focused row turn light gray. The focused row then gets its
        ' own tint below, whether or not the cell is read-only.
        If e.Column.ReadOnly Then
            If Not e.RowHandle = grid_view.FocusedRowHandle Then ''state1=   readonly state2= not readonly not selected
                e.Appearance.BackColor = Color.LightGray
            End If
        End If

        If e.RowHandle = grid_view.FocusedRowHandle Then ''state3= readonly state4=not selected
            e.Appearance.BackColor = Color.FromArgb(&HFFEAEAEA)
        End If

        If Not e.Column.ReadOnly Then
            ' With a project table, markers depend on the state of the matching project row.
            ' Without one, baseline rows that were changed in place get a background and red text.
            If Not copert_grid.project_table Is Nothing Then ' only for project table <> basetable

                project_row = copert_grid.get_project_row(row)

                If Not project_row Is Nothing Then

                    ' colour in red cell who contains project data 

                    If project_row.Table.Columns.Contains(e.Column.FieldName) Then
                        ' An Added project row has no Original version, so any non-null value
                        ' turns red. For Modified rows, a non-null original value gives an
                        ' AntiqueWhite background and a value that differs from the original turns
                        ' red. Unchanged rows get the background only when the cell holds a value.
                        If (project_row.RowState = DataRowState.Added) Then
                            If (Not project_row(e.Column.FieldName) Is DBNull.Value) Then
                                e.Appearance.ForeColor = Color.Red
                            End If
                        Else
                            If Not project_row.RowState = DataRowState.Unchanged Then
                                If (Not project_row(e.Column.FieldName, DataRowVersion.Original) Is DBNull.Value) Then
                                    e.Appearance.BackColor = Color.AntiqueWhite
                                End If


                                ' Compares boxed values with Equals. For example, an original
                                ' Double 2.5 against a current 2.5 is equal and keeps the default
                                ' text colour, while an original DBNull against a current 2.5
                                ' turns the text red.
                                If Not project_row(e.Column.FieldName, DataRowVersion.Original).Equals(project_row(e.Column.FieldName)) Then
                                    e.Appearance.ForeColor = Color.Red
                                End If
                            Else
                                If Not project_row(e.Column.FieldName) Is DBNull.Value Then
                                    e.Appearance.BackColor = Color.AntiqueWhite
                                End If
                            End If
                        End If
                    End If


                End If

            Else

                If row.RowState = DataRowState.Modified Then
                    e.Appearance.BackColor = Color.AntiqueWhite
                    e.Appearance.ForeColor = Color.Red
                End If

            End If
        End If


        ' colour in gray empty not readonly cells
        If Not e.Column.ReadOnly Then
            ' Lookup-edit columns are excluded. For any other editable cell, a null or empty value
            ' paints the cell Gray, overriding the project background set above.
            If Not TypeOf e.Column.ColumnEdit Is RepositoryItemGridLookUpEdit Then
                If e.CellValue Is DBNull.Value OrElse String.IsNullOrEmpty(CStr(e.CellValue)) Then
                    e.Appearance.BackColor = Color.Gray
                End If
            End If
        End If

        ' colour when cells selected
        If grid_view.IsCellSelected(e.RowHandle, e.Column) Then
            ' Selection is checked last, so it wins: selected cells turn blue, or light pink when
            ' the row has errors. Unselected cells of a row with errors turn red with white text.
            If Not row.HasErrors Then
                e.Appearance.BackColor = Color.FromArgb(&HFFC1D3FE)
            Else
                e.Appearance.BackColor = Color.LightPink
            End If
        Else

            If row.HasErrors Then
                e.Appearance.BackColor = Color.Red
                e.Appearance.ForeColor = Color.White
            End If

        End If


    End Sub

    Friend Sub grid_view_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)

        Dim column_name As String = e.Column.FieldName
        Dim col As New COLUMN(e.Column.FieldName, False)
        ' Only ID columns other than VEH_ID are translated, and only numeric, non-null values.
        ' Anything else is displayed as empty text.
        If col.IS_ID AndAlso Not col.IS_VEH_ID Then
            If e.Value IsNot DBNull.Value AndAlso IsNumeric(e.Value) Then

                Dim bifuel_suffix As String = ""
                ' The ID is looked up by primary key in the table that get_table_id returns for
                ' this column.
                Dim ta_row As DataRow = col.get_table_id.Rows.Find(e.Value)

                ' The fuel suffix applies only to FUEL_LABEL_ID, when show_bifuel_vehs is on and
                ' the baseline has VEH_ID. The vehicle is reached through the baseline row at the
                ' list source index.
                If copert_grid.show_bifuel_vehs AndAlso column_name.Equals("FUEL_LABEL_ID") AndAlso copert_grid.baseline_table.Columns.Contains("VEH_ID") Then

                    Dim b_row As DataRow = copert_grid.get_base_row(e.ListSourceRowIndex) 'get row from table  
                    Dim v_row As DataRow = BASE.tB_VEHICLES.Rows.Find(b_row("VEH_ID"))

                    Dim type As BIFUEL_TYPE = PROJECT.bifuel_funcs.get_type(v_row)

                    ' For any bifuel type, the suffix is the separator plus the name of the fuel
                    ' that get_fuel returns. A SECONDARY vehicle takes its fuel label from the
                    ' vehicle referenced in its 1_VEH_ID column, so it shows that label followed
                    ' by its own fuel name.
                    If type <> BIFUEL_TYPE.NO Then
                        bifuel_suffix = PROJECT.bifuel_funcs.BifuelSeparator & BASE.tA_FUEL.Rows.Find(PROJECT.bifuel_funcs.get_fuel(v_row))("NAME")
                        If type = BIFUEL_TYPE.SECONDARY Then
                            v_row = BASE.tB_VEHICLES.Rows.Find(v_row("1_VEH_ID"))
                            ta_row = col.get_table_id.Rows.Find(v_row("FUEL_LABEL_ID"))
                        End If
                    End If

                End If

                If Not ta_row Is Nothing Then
                    ' The name comes from the lookup row's column named by copert_grid.id_to_name.
                    ' A missing lookup row shows as empty text.
                    e.DisplayText = ta_row(copert_grid.id_to_name) & bifuel_suffix
                Else
                    e.DisplayText = ""

                End If
            Else
                e.DisplayText = ""
            End If
        End If

        ' Only null values in bound columns are replaced with empty_cell_text; unbound columns
        ' keep the text set earlier.
        If e.Value Is DBNull.Value AndAlso Not TypeOf e.Value Is Boolean AndAlso e.Column.UnboundType = DevExpress.Data.UnboundColumnType.Bound Then
            e.DisplayText = copert_grid.empty_cell_text
        End If


    End Sub

    Friend Sub grid_view_CustomDrawGroupPanel(ByVal sender As Object, ByVal e As CustomDrawEventArgs)
        ' Draw the default background.
        Dim grad_brush As Brush = e.Cache.GetGradientBrush(e.Bounds, Color.FromArgb(&HFFEBECEF), Color.WhiteSmoke, LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(grad_brush, e.Bounds)
        ' Draw borders.
        Dim clr As Color = Color.FromArgb(&HFFCECED7)
        ControlPaint.DrawBorder(e.Graphics, e.Bounds, clr, ButtonBorderStyle.Solid)
        ' Specify that no further painting is required.
        e.Handled = True
    End Sub

    Friend Sub grid_view_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As ColumnHeaderCustomDrawEventArgs)
        ' While there are no rows, marking the event handled suppresses header painting and leaves
        ' the area to the empty-grid message. With rows present, default painting runs.
        e.Handled = grid_view.RowCount = 0
    End Sub

    Friend Sub grid_view_CustomDrawBandHeader(ByVal sender As Object, ByVal e As BandHeaderCustomDrawEventArgs)
        e.Handled = grid_view.RowCount = 0
    End Sub


    Friend Sub grid_view_CustomDrawEmptyForeground(ByVal sender As Object, ByVal e As CustomDrawEventArgs)
        ' When rows exist, the text is empty and nothing visible is drawn. Each font, brush and
        ' format object created here is disposed after drawing.
        Dim text As String = If(grid_view.RowCount = 0, copert_grid.empty_rows_text, "")
        Dim sf As New StringFormat()
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        Dim ff As New FontFamily("Arial")
        Dim f As New Font(ff, 16, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim text_brush As New SolidBrush(Color.FromArgb(0, 0, 0))
        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.DrawString(text, f, text_brush, e.Bounds, sf)
        text_brush.Dispose()
        f.Dispose()
        ff.Dispose()
        sf.Dispose()

    End Sub

    Friend Sub grid_view_ColumnWidthChanged(ByVal sender As Object, ByVal e As ColumnEventArgs)

        ' Width changes made while copert_grid.did_auto_width is set are not copied to other
        ' columns.
        If copert_grid.did_auto_width Then Return
        Dim current_column As BandedGridColumn
        Dim rr As Integer
        Dim allsel As Boolean
        ' Another visible column takes the new width only if its cell is selected in every row.
        ' For example, with three rows, a column with two selected cells keeps its width. With
        ' zero rows every other visible column qualifies.
        For c As Integer = 0 To grid_view.VisibleColumns.Count - 1
            current_column = grid_view.GetVisibleColumn(c)
            If Not current_column Is e.Column Then
                allsel = True
                For r As Integer = 0 To grid_view.RowCount - 1
                    If Not grid_view.IsCellSelected(r, current_column) Then
                        allsel = False
                        Exit For
                    End If
                Next
                If allsel Then
                    current_column.Width = e.Column.Width
                End If
            End If
        Next


    End Sub

    'DRAWS==================================================================================
    Friend Sub grid_view_CustomDrawFooter(ByVal sender As Object, ByVal e As RowObjectCustomDrawEventArgs)
        Dim grad_brush As Brush = e.Cache.GetGradientBrush(e.Bounds, Color.FromArgb(&HFFEBECEF), Color.WhiteSmoke, LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(grad_brush, e.Bounds)
        ' Draw borders.
        Dim clr As Color = Color.FromArgb(&HFFCECED7)
        ControlPaint.DrawBorder(e.Graphics, e.Bounds, clr, ButtonBorderStyle.Solid)
        ' Draw the custom text.
        Dim rect As Rectangle = New Rectangle(New Point(10, e.Bounds.Y + 2), New Size(e.Bounds.Width, e.Bounds.Height))
        ' The text box starts 10 pixels from the left and 2 below the footer top. It holds the row
        ' count and sort on one line and the filter on the next, drawn in bold, and Handled stops
        ' the default footer.
        Dim strFormat As StringFormat = e.Appearance.TextOptions.GetStringFormat()
        strFormat.Alignment = StringAlignment.Near
        strFormat.LineAlignment = StringAlignment.Near
        Dim text As String = "Rows : " & copert_grid.grid_view.RowCount & "       -       Sort : " & copert_grid.sort & vbNewLine & "Filter : " & copert_grid.filter
        Using bold_font As New Font(e.Appearance.Font, FontStyle.Bold)
            e.Appearance.DrawString(e.Cache, text, rect, bold_font, strFormat)
        End Using
        e.Handled = True
    End Sub


    Friend Sub grid_view_CustomDrawCell(ByVal sender As Object, ByVal e As RowCellCustomDrawEventArgs)

        Dim border_brush = System.Drawing.Brushes.Gray
        Dim row As DataRow = Nothing
        Dim type As BIFUEL_TYPE = BIFUEL_TYPE.NO

        ' When bifuel display is off, every cell uses default painting.
        If Not copert_grid.show_bifuel_vehs Then Return

        ' Converts the view row handle to a data source index and reads baseline_table.Rows at
        ' that index, so the view's data source must list rows in baseline_table order.
        row = copert_grid.baseline_table.Rows(grid_view.ViewRowHandleToDataSourceIndex(e.RowHandle))
        type = PROJECT.bifuel_funcs.get_type(row("VEH_ID"))

        ' Rows that are neither PRIMARY nor SECONDARY keep default painting.
        If type <> BIFUEL_TYPE.PRIMARY AndAlso type <> BIFUEL_TYPE.SECONDARY Then Exit Sub


        ' Fills the background one pixel beyond each edge, then draws the cell's editor content
        ' through the control's editor helper. The border lines below are painted on top of it.
        e.Appearance.FillRectangle(e.Cache, New Rectangle(e.Bounds.X - 1, e.Bounds.Y - 1, e.Bounds.Width + 2, e.Bounds.Height + 2))
        CType(grid_control, DevExpress.XtraGrid.Helpers.IViewController).EditorHelper.DrawCellEdit(New DevExpress.XtraGrid.Views.Grid.Drawing.GridViewDrawArgs(e.Cache,
             TryCast(grid_view.GetViewInfo(), GridViewInfo), e.Bounds), TryCast(e.Cell, GridCellInfo).Editor, TryCast(e.Cell, GridCellInfo).ViewInfo,
             e.Appearance, TryCast(e.Cell, GridCellInfo).CellValueRect.Location)


        ' PRIMARY rows get a one-pixel gray line on the top edge and SECONDARY rows on the bottom
        ' edge. The first and last visible columns add left and right lines, so a primary row
        ' directly above its secondary appears boxed as a pair.
        If type = BIFUEL_TYPE.PRIMARY Then
            e.Graphics.FillRectangle(border_brush, New Rectangle(e.Bounds.X - 1, e.Bounds.Y - 1, e.Bounds.Width + 3, 1))
        End If

        If type = BIFUEL_TYPE.SECONDARY Then
            e.Graphics.FillRectangle(border_brush, New Rectangle(e.Bounds.X - 1, e.Bounds.Bottom, e.Bounds.Width + 3, 1))
        End If

        If e.Column.VisibleIndex = 0 Then
            e.Graphics.FillRectangle(border_brush, New Rectangle(e.Bounds.X - 1, e.Bounds.Y - 1, 1, e.Bounds.Height + 2))
        End If

        If e.Column.VisibleIndex = grid_view.VisibleColumns.Count - 1 Then
            e.Graphics.FillRectangle(border_brush, New Rectangle(e.Bounds.X + e.Bounds.Width, e.Bounds.Y - 1, 1, e.Bounds.Height + 2))
        End If


        ' Handled stops the grid from painting over the custom cell.
        e.Handled = True

    End Sub


    'FOCUS===========================================================

    Friend Sub grid_view_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs)

    End Sub


    Friend Sub grid_control_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)

        Dim view As GridViewInfo = Nothing
        Dim row_info As GridRowInfo = Nothing
        Dim rect As New Rectangle()
        Dim line_pen As Pen = Nothing

        Dim row As DataRow = Nothing
        Dim type As BIFUEL_TYPE = BIFUEL_TYPE.NO

    End Sub


#End Region

End Class
