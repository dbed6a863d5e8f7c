' Adds read-only unbound columns to the banded grid view that a copert_grid owns, and formats each
' one by its type. add_default_unbounds walks the columns that already exist. For each one whose
' COLUMN reports IS_VEH_ID, it asks add_unbound for the vehicle columns, and also for the tech
' columns when the baseline TABLE has show_techs set. add_unbound returns any column already
' present under the same field name, so repeated passes add nothing new.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid

Friend Class grid_unbounds

    Dim copert_grid As copert_grid
    Dim grid_control As DevExpress.XtraGrid.GridControl
    Dim grid_view As BandedGridView

#Region "ini"

    ''' <summary>
    ''' Caches the grid control and view of the given copert_grid, which both methods below use.
    ''' </summary>
    Public Sub New(ByRef copertgrid As copert_grid)
        copert_grid = copertgrid
        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view
    End Sub

#End Region


#Region "handlers"


    Friend Function add_unbound(ByVal column_name As String, ByVal unbound_type As DevExpress.Data.UnboundColumnType) As BandedGridColumn

        ' An existing column is returned as it is, without the formatting below. Duplicate names
        ' in veh_cols and a second default pass therefore add no columns.
        If Not grid_view.Columns(column_name) Is Nothing Then Return grid_view.Columns(column_name) 'exist
        Dim col As New COLUMN(column_name, True)
        Dim new_column As BandedGridColumn = grid_view.Columns.AddField(column_name)
        With new_column
            .Caption = col.get_caption_full_unit("")
            .UnboundType = unbound_type
            .OptionsColumn.ReadOnly = True
            .OptionsColumn.AllowEdit = False
            .Visible = True
        End With


        ' String unbound columns get string format, columns flagged IS_PERC get percent and all
        ' others get decimal, each with precision 2.
        If unbound_type = DevExpress.Data.UnboundColumnType.String Then
            copert_grid.format_columns(New String() {column_name}, NUM_FORMAT.STRN, PERCISION._2) 'to show veh text by default
        ElseIf col.IS_PERC Then
            copert_grid.format_columns(New String() {column_name}, NUM_FORMAT.PERC, PERCISION._2)
        Else
            copert_grid.format_columns(New String() {column_name}, NUM_FORMAT.DECM, PERCISION._2)
        End If


        Return new_column

    End Function

    Public Sub add_default_unbounds()

        Dim tbl As New TABLE(copert_grid.baseline_table)
        Dim col As COLUMN
        ' Counts down from the original last index. Columns that add_unbound appends land past
        ' that index, so they are never revisited, and the indices of earlier columns stay
        ' unchanged.
        For i As Integer = grid_view.Columns.Count - 1 To 0 Step -1

            col = New COLUMN(grid_view.Columns(i).FieldName, True)

            If col.IS_VEH_ID Then
                For Each s In col.veh_cols
                    add_unbound(s, DevExpress.Data.UnboundColumnType.String)
                Next
                If tbl.show_techs Then
                    For Each s In col.tech_cols
                        add_unbound(s, DevExpress.Data.UnboundColumnType.String)
                    Next
                End If
            End If

        Next


    End Sub

#End Region

End Class
