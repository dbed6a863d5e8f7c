' Keeps undo and redo snapshots of a copert_grid's data table. Each add_history copies the whole
' table into DATASET_UNDO as a table named by its step number, and stores the selected cell range
' in DATASET_CELL under the same name. Undo and redo replace the table's rows with the
' neighbouring snapshot, restore a selection, and bracket the work with copert_grid's
' BeginHistory, sync_changes and EndHistory calls. The constructor calls reset, which stores
' snapshot 1 as the baseline that can never be undone.
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid

Public Class grid_undo
    Implements IDisposable

    Private copert_grid As copert_grid

    Private grid_control As DevExpress.XtraGrid.GridControl
    Private grid_view As BandedGridView

    Private DATASET_UNDO As DataSet
    Private DATASET_CELL As DataSet

    ''' <summary>
    ''' Chosen once in the constructor: project_table when it exists, otherwise baseline_table.
    ''' </summary>
    Private used_table As DataTable

    ''' <summary>
    ''' The 1-based number of the snapshot currently shown. Snapshots are named "1" through the
    ''' count with no gaps.
    ''' </summary>
    Private current_history As Integer

    Public Sub New(ByRef copertgrid As copert_grid)
        copert_grid = copertgrid
        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view

        If copert_grid.project_table Is Nothing Then
            used_table = copert_grid.baseline_table
        Else
            used_table = copert_grid.project_table
        End If

        reset()
    End Sub

    Public Sub add_history()
        ' Recording after an undo first drops the redo snapshots, so names stay contiguous. For
        ' example, with 5 snapshots at step 3, tables 4 and 5 are removed and the new snapshot
        ' becomes 4.
        clear_future()

        Dim table_local As DataTable = used_table.Clone
        ' Clone copies only the schema, and merge_rows then fills the copy with the current rows.
        merge_rows(table_local, used_table.Select)
        table_local.TableName = (current_history + 1).ToString
        DATASET_UNDO.Tables.Add(table_local)

        DATASET_UNDO.DataSetName = (current_history + 1).ToString

        Dim cells() As DevExpress.XtraGrid.Views.Base.GridCell = grid_view.GetSelectedCells

        table_local = New DataTable((current_history + 1).ToString)
        table_local.Columns.Add("FIRST_ROW", GetType(Integer))
        table_local.Columns.Add("FIRST_COL", GetType(String))
        table_local.Columns.Add("LAST_ROW", GetType(Integer))
        table_local.Columns.Add("LAST_COL", GetType(String))
        table_local.Columns.Add("FOCUS_ROW", GetType(Integer))
        table_local.Columns.Add("FOCUS_COL", GetType(String))
        ' Only the first and last selected cells and the focus are kept. With an empty selection
        ' the table stays empty, and restoring it only clears the selection.
        If cells.Length > 0 Then
            Dim newrow As DataRow = table_local.NewRow
            newrow("FIRST_ROW") = cells.First.RowHandle
            newrow("FIRST_COL") = cells.First.Column.FieldName
            newrow("LAST_ROW") = cells.Last.RowHandle
            newrow("LAST_COL") = cells.Last.Column.FieldName
            newrow("FOCUS_ROW") = grid_view.FocusedRowHandle
            If grid_view.FocusedColumn IsNot Nothing Then
                newrow("FOCUS_COL") = grid_view.FocusedColumn.FieldName
            End If
            table_local.Rows.Add(newrow)
        End If
        table_local.AcceptChanges()
        DATASET_CELL.Tables.Add(table_local)

        current_history += 1

        copert_grid.undo_redo_state()
    End Sub

    Public Sub reset()
        current_history = 0

        DATASET_UNDO = New DataSet("0")
        DATASET_CELL = New DataSet("0")

        add_history()
    End Sub

    Private Sub clear_future()
        If has_history_redo() Then
            ' The snapshot names run from 1 to the table count, so this loop covers exactly the
            ' steps after the current one.
            For i As Integer = current_history + 1 To total_history()
                If DATASET_UNDO.Tables.Contains(i.ToString) Then
                    DATASET_UNDO.Tables.Remove(i.ToString)
                End If
                If DATASET_CELL.Tables.Contains(i.ToString) Then
                    DATASET_CELL.Tables.Remove(i.ToString)
                End If
            Next
            GC.Collect()
        End If
    End Sub

    Public Sub undo()
        change(history_direction.UNDO)
    End Sub

    Public Sub redo()
        change(history_direction.REDO)
    End Sub

    Private Enum history_direction
        UNDO = -1
        REDO = 1
    End Enum

    Private Sub change(direction As history_direction)
        ' Needs at least two snapshots. Undo also needs a current step above 1, and redo needs a
        ' current step below the count.
        If Not has_history() Then
            Exit Sub
        End If

        If direction = history_direction.UNDO Then
            If Not has_history_undo() Then
                Exit Sub
            End If
        End If

        If direction = history_direction.REDO Then
            If Not has_history_redo() Then
                Exit Sub
            End If
        End If

        copert_grid.BeginHistory()

        'datatable with 'direction'
        used_table.Clear()
        used_table.AcceptChanges()

        merge_rows(used_table, DATASET_UNDO.Tables((current_history + CInt(direction)).ToString).Select)
        DATASET_UNDO.DataSetName = (current_history + CInt(direction)).ToString
        copert_grid.sync_changes()

        ' The selection always comes from the later of the two steps. For example, an undo from 4
        ' to 3 and a redo from 3 to 4 both use the cells stored with snapshot 4.
        Dim celltable As DataTable = DATASET_CELL.Tables((current_history + If(direction = history_direction.REDO, 1, 0)).ToString)
        DATASET_CELL.DataSetName = (current_history + CInt(direction)).ToString

        grid_view.EndDataUpdate()
        grid_view.BeginSelection()
        grid_view.ClearSelection()
        If celltable.Rows.Count > 0 Then
            Dim cellrow As DataRow = celltable.Rows(0)
            grid_view.SelectCells(Convert.ToInt32(cellrow("FIRST_ROW")), grid_view.Columns(cellrow("FIRST_COL")), CInt(cellrow("LAST_ROW")), grid_view.Columns(cellrow("LAST_COL")))
            grid_view.FocusedRowHandle = cellrow("FOCUS_ROW")
            grid_view.FocusedColumn = grid_view.Columns(cellrow("FOCUS_COL"))
        End If
        grid_view.EndSelection()
        grid_view.BeginDataUpdate()

        ' The enum values -1 and 1 move the pointer by one step.
        current_history += direction

        copert_grid.EndHistory(False)

        copert_grid.undo_redo_state()

    End Sub

    Private ReadOnly Property total_history() As Integer
        Get
            Return DATASET_UNDO.Tables.Count
        End Get
    End Property

    Private ReadOnly Property has_history() As Boolean
        Get
            Return total_history() > 1
        End Get
    End Property

    Public ReadOnly Property has_history_undo() As Boolean
        Get
            Return has_history() AndAlso current_history > 1
        End Get
    End Property

    Public ReadOnly Property has_history_redo() As Boolean
        Get
            Return has_history() AndAlso current_history < total_history()
        End Get
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the two history datasets are released. The grid and its table belong to
                ' copert_grid.
                DATASET_UNDO.Dispose()
                DATASET_UNDO = Nothing

                DATASET_CELL.Dispose()
                DATASET_CELL = Nothing
            End If

            GC.Collect()

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
