''' <summary>
''' The database rules the jobs rest on, through the program's own database calls on the baseline's
''' working copy.
''' </summary>
<Collection("app")>
Public Class DatabaseTests
    Inherits OnFormsThread
    <Fact>
    Public Sub Keys_follow_dropped_and_added_constraints()
        ' drop_contraints hands back the keys it removed, and only that list can rebuild them.
        ' Finally passes it to add_contraints even when the assertion fails, so the shared working
        ' copy keeps its keys for the other tests.
        Dim keys = DATA_BASE.drop_contraints(BASE.sqlce_con)
        Try
            Assert.Empty(DATA_BASE.get_datatable("SELECT * FROM A_YEAR", BASE.sqlce_con, "A_YEAR").PrimaryKey)
        Finally
            DATA_BASE.add_contraints(BASE.sqlce_con, keys)
        End Try
        ' Checked outside the Try against a fresh read, so a restore that silently loses the key
        ' fails here.
        Assert.Equal("YEAR_ID", DATA_BASE.get_datatable("SELECT * FROM A_YEAR", BASE.sqlce_con, "A_YEAR").PrimaryKey.Single().ColumnName)
    End Sub

    <Fact>
    Public Sub Converted_columns_keep_their_type_when_null()
        ' Column A is null in every row, so its Short type can only come from the converted
        ' column's declared type, not from a value.
        Dim t = DATA_BASE.get_datatable("SELECT CONVERT(SMALLINT, NULL) AS A, CONVERT(FLOAT, [VEH_ID]) AS B, CONVERT(BIT, 1) AS C FROM B_VEHICLES", BASE.sqlce_con, "X")
        Assert.Equal({GetType(Short), GetType(Double), GetType(Boolean)}, {t.Columns("A").DataType, t.Columns("B").DataType, t.Columns("C").DataType})
        Assert.Equal(DBNull.Value, t.Rows(0)("A"))
    End Sub

    <Fact>
    Public Sub Bulk_save_writes_unchanged_rows_by_column_name()
        Dim t As New DataTable("H_FUEL_BALANCE")
        t.Columns.Add("NOT_A_COLUMN", GetType(String))
        t.Columns.Add("ACTIVITY_FB", GetType(Double))
        t.Columns.Add("VEH_ID", GetType(Short))
        ' AcceptChanges marks this row Unchanged while the next stays Added. The single row read
        ' back, 2.5, shows only the unchanged one is written. The extra column and the column
        ' order differ from the table, yet values still land by name.
        t.Rows.Add("x", 2.5, 7S)
        t.AcceptChanges()
        t.Rows.Add("y", 1.0, 8S)
        DATA_BASE.bulk_save_table(BASE.sqlce_con, t)
        Dim back = DATA_BASE.get_datatable("SELECT * FROM H_FUEL_BALANCE", BASE.sqlce_con, "H_FUEL_BALANCE")
        ' The table is emptied before the assertion runs, so a failing check does not leave the
        ' row in the working copy.
        DATA_BASE.exec_sql("DELETE FROM H_FUEL_BALANCE", BASE.sqlce_con)
        Assert.Equal(2.5, back.Rows.Cast(Of DataRow).Single()("ACTIVITY_FB"))
    End Sub
End Class
