' Builds an ascending sort expression from the baseline table's columns flagged IS_ORDER and
' writes it to copert_grid.sort; reset clears it.
Imports DevExpress.XtraGrid.Views.BandedGrid

Friend Class grid_sort

    Dim copert_grid As copert_grid
    Dim grid_control As DevExpress.XtraGrid.GridControl
    Dim grid_view As BandedGridView

    Friend sort_strings() As String

    Sub New(ByRef copertgrid As copert_grid)

        copert_grid = copertgrid

        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view

        ReDim sort_strings(-1)
    End Sub


    Friend Sub refresh()


        ' The list is rebuilt from empty on every refresh, so repeated calls never duplicate
        ' entries. Order follows the table's column order, for example "A ASC, B ASC".
        ReDim sort_strings(-1)

        For Each dcl As DataColumn In copert_grid.baseline_table.Columns
            Dim col As COLUMN = New COLUMN(dcl, False)

            If col.IS_ORDER Then
                array_insert(sort_strings, dcl.ColumnName & " ASC")
            End If

        Next

        copert_grid.sort = sort_string


    End Sub

    Friend ReadOnly Property sort_string As String
        Get
            Return String.Join(", ", sort_strings)
        End Get

    End Property


    Sub reset()
        copert_grid.sort = ""
    End Sub

End Class
