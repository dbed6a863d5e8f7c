' Defines the base class for schema upgrade steps against a SQL Server Compact user database. The
' constructor opens one connection, and every helper reuses it. Subclasses implement Upgrade with
' ExecSql, GetData and SetData. Dispose closes the connection, so callers invoke it after Upgrade.
Imports System.Data.SqlServerCe
Imports ErikEJ.SqlCe

Public MustInherit Class UpgraderAbstract
    Private ReadOnly _sqlConUser As SqlCeConnection

    Public MustOverride Function Upgrade() As VersionObj

    Public Sub New()
        DATA_BASE.open_connection(_sqlConUser, VARS.WOKING_PATH & "\copuser.saf", "YOUR_DB_PASSWORD")
    End Sub

    Protected Function GetData(sql As String) As DataTable
        Return DATA_BASE.get_datatable(sql, _sqlConUser, "DATA", Nothing, False)
    End Function

    Protected Sub ExecSql(sql As String)
        DATA_BASE.exec_sql(sql, _sqlConUser)
    End Sub

    ''' <summary>
    ''' When empyBefore is True, the destination table is emptied first, so the bulk copy replaces
    ''' rows rather than appending them; the DataTable's TableName must equal the destination table
    ''' name.
    ''' </summary>
    Protected Sub SetData(dataTable As DataTable, Optional empyBefore As Boolean = True)
        Using SqlCeBulkCopy As New SqlCeBulkCopy(_sqlConUser)
        If empyBefore Then
            ExecSql("DELETE FROM " & dataTable.TableName)
        End If
        SqlCeBulkCopy.DestinationTableName = dataTable.TableName
        SqlCeBulkCopy.WriteToServer(dataTable)
        End Using
    End Sub

    Protected Sub SetEqualVersion(versionString As String)
        ExecSql("UPDATE D_PROJECT SET DATE_EDITED = GETDATE()")
        ' Single quotes are doubled so that a version string containing one stays a valid SQL
        ' literal.
        ExecSql("UPDATE D_PROJECT SET COPERT_VER = '" & Replace(versionString, "'", "''") & "'")
    End Sub

    Protected Sub ClearVehicles()
        Dim dt = GetData("SELECT VEH_ID FROM E_VEHICLES GROUP BY VEH_ID")

        Dim toClear As New List(Of Short)()

        For Each r As DataRow In dt.Rows
            ' A VEH_ID is queued for clearing only when BASE.tB_VEHICLES has no row with that key.
            Dim row = BASE.tB_VEHICLES.Rows.Find(r("VEH_ID"))
            If row Is Nothing Then
                toClear.Add(CShort(r("VEH_ID")))
            End If
        Next

        ' When every id is known, the schema query and the deletes are skipped.
        If toClear.Count = 0 Then
            Exit Sub
        End If

        Dim dt2 = GetData("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME = 'VEH_ID'")

        For Each rr As DataRow In dt2.Rows
            ' Every table with a VEH_ID column gets the delete; for example, ids 7 and 9 produce
            ' "WHERE VEH_ID IN(7,9)".
            ExecSql("DELETE FROM [" & rr("TABLE_NAME") & "] WHERE VEH_ID IN(" & String.Join(",", toClear) & ")")
        Next

        dt.Dispose()
    End Sub

    Public Sub Dispose()
        DATA_BASE.close_connection(_sqlConUser)
    End Sub
End Class
