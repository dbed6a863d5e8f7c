''' <summary>
''' Adds ordering columns to a DataTable so its rows can be sorted by the ORDER value of their
''' referenced lookup rows. add_sort_cols picks one of three paths by the table's dataset or name.
''' In base A tables the existing ORDER column is only flagged. C and F dataset tables get an Int16
''' &lt;key&gt;_ORDER column for each primary-key column, flagged through COLUMN.IS_ORDER and then
''' filled by add_order_values. B_VEHICLES gets generated ORDER values built from its vehicle
''' descriptor columns. Flags are stored on the DataColumns themselves, so the COLUMN wrappers
''' created here can be discarded.
''' </summary>
Public Class sorting
    Private data_table As DataTable

    Public Sub New(ByRef data_table As DataTable)
        Me.data_table = data_table
    End Sub

    Public Sub add_sort_cols()
        Dim col, col2 As DataColumn
        Dim col_new_name As String
        Dim col_new As COLUMN

        ' Reference comparison with the shared dataset instances decides which path applies.
        If data_table.DataSet Is BASE.tA_DATASET Then
            For Each col In data_table.Columns
                If Not col.ColumnName.Equals("ORDER") Then Continue For
                col_new = New COLUMN(col)
                col_new.IS_ORDER = True
            Next
        ElseIf data_table.DataSet IsNot Nothing AndAlso (data_table.DataSet Is BASE.tC_DATASET OrElse data_table.DataSet Is PROJECT.tF_DATASET) AndAlso Not data_table.TableName.Equals("F_EF_HOT_BASE") Then
            For Each col In data_table.PrimaryKey
                col_new = New COLUMN(col)
                col_new_name = col.ColumnName & "_ORDER"
                ' Reuses an existing _ORDER column, so repeated calls add no duplicate columns.
                If Not data_table.Columns.Contains(col_new_name) Then
                    col2 = data_table.Columns.Add(col_new_name, GetType(Int16))
                Else
                    col2 = data_table.Columns(col_new_name)
                End If

                col_new = New COLUMN(col2)
                col_new.IS_ORDER = True
            Next

            ' Runs once, after every order column exists.
            add_order_values()
        ElseIf data_table.TableName.Equals("B_VEHICLES") Then
            add_veh_order(data_table)

        End If
    End Sub

    Public Sub add_order_values()
        Dim dt1 As DataTable
        Dim dr, dr2 As DataRow
        Dim col_name As String
        Dim row_state As DataRowState

        Dim start_time As Date = Now

        Dim p_c As New HashSet(Of String)
        ' Only key columns with a matching _ORDER column are filled.
        For Each col In data_table.PrimaryKey
            Dim col2 As New COLUMN(col)
            If data_table.Columns.Contains(col.ColumnName & "_ORDER") Then p_c.Add(col.ColumnName)
        Next


        For Each dr In data_table.Rows
            ' Remembered so that a row that was Unchanged can be accepted again below and the fill
            ' does not appear as a user edit.
            row_state = dr.RowState
            dr.BeginEdit()

            For Each col_name In p_c
                Dim col As New COLUMN(col_name, False)
                ' Only empty order cells are filled; existing values are kept.
                If dr(col_name & "_ORDER") Is DBNull.Value Then
                    dr2 = Nothing
                    ' The lookup table comes from the key column's name through get_table_id and
                    ' is searched with the row's key value.
                    If col.get_table_id IsNot Nothing Then dr2 = col.get_table_id.Rows.Find(dr(col_name))
                    If dr2 IsNot Nothing AndAlso Not dr(col_name & "_ORDER").Equals(dr2("ORDER")) Then dr(col_name & "_ORDER") = dr2("ORDER")
                End If
            Next

            dr.EndEdit()
            ' Re-accepts only rows that were Unchanged and changed here; Added or Modified rows
            ' keep their state.
            If row_state = DataRowState.Unchanged AndAlso dr.RowState <> DataRowState.Unchanged Then dr.AcceptChanges()
        Next
    End Sub

    Private Shared Sub add_veh_order(ByRef data_table As DataTable)
        Dim col As DataColumn
        Dim dr, dr_veh As DataRow
        Dim col_name As String
        Dim orders As String()
        Dim order As Int16

        'CREATE COLUMNS
        Dim col_veh As New COLUMN(data_table.Columns.Item("VEH_ID"))
        ' Expects the table to have VEH_ID and not yet to have ORDER or VEH_ID_ORDER, since both
        ' columns are added unconditionally.
        data_table.Columns.Add("ORDER", GetType(Int16)).ExtendedProperties.Add("IS_ORDER", True)
        data_table.Columns.Add("VEH_ID_ORDER", GetType(Int16)).ExtendedProperties.Add("IS_ORDER", True)
        For Each col_name In col_veh.veh_cols
            If Not data_table.Columns.Contains(col_name & "_ORDER") Then col = data_table.Columns.Add(col_name & "_ORDER", GetType(Int16))
        Next

        'GET VEH ORDER
        For Each dr In data_table.Rows
            For Each col_name In col_veh.veh_cols
                ' A descriptor that is not a column of this table is read from the matching
                ' tB_VEHICLES row instead.
                If Not data_table.Columns.Contains(col_name) Then
                    dr_veh = COPERT.BASE.tB_VEHICLES.Rows.Find(dr("VEH_ID"))
                Else
                    dr_veh = dr
                End If

                Dim col_veh2 As New COLUMN(col_name, False)
                ' Each descriptor value is mapped to its lookup table's ORDER through
                ' get_table_id.
                dr(col_name & "_ORDER") = col_veh2.get_table_id.Rows.Find(dr_veh(col_name))("ORDER")
            Next
        Next

        'SORT COLUMN IN ASCENDING FORMAT
        orders = {}
        For Each col_name In col_veh.veh_cols
            ' Sort keys follow veh_cols order, so CATEGORY_ID_ORDER has the highest priority.
            FUNCS.array_insert(orders, col_name & "_ORDER" & " ASC")
        Next

        'ADD UNIQUE VALUE
        order = 100
        ' Rows in sorted order get 100, 110, 120 and so on; the step of 10 leaves gaps between
        ' neighbours.
        For Each dr In data_table.Select("", String.Join(", ", orders))
            dr("ORDER") = order
            dr("VEH_ID_ORDER") = order
            order += 10
        Next

        'REMOVE UNREQUIRED COLUMNS
        For Each col_name In col_veh.veh_cols
            ' Helper order columns are dropped; ORDER and VEH_ID_ORDER remain.
            If data_table.Columns.Contains(col_name & "_ORDER") Then data_table.Columns.Remove(col_name & "_ORDER")
        Next
        ' Accepts all changes so the generated values are not seen as pending edits.
        data_table.AcceptChanges()
    End Sub

End Class
