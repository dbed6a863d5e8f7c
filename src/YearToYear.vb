' Copies per-fuel consumption values from the in-memory project table into the E_PARAMS_FUEL_SPECS
' table of the copuser.saf database in the working path, once for each year given to the
' constructor. It then stamps those years in the project year table. The constructor only stores
' the year list and the flag. update_fuel_specs does all the work over one connection, which it
' opens at its start and disposes in its Finally block.
Imports System.Data.SqlServerCe

Public Class YearToYear

    ''' <summary>
    ''' Years whose database rows are brought in line with the project consumption table; an empty
    ''' array leaves both the database and the year table untouched.
    ''' </summary>
    Private _yearsActualToAdd() As Short
    ''' <summary>
    ''' Written as-is into FUEL_BALANCE of each year row that update_fuel_specs finds.
    ''' </summary>
    Private _applyFuelConsumption As Boolean
    Sub New(yearsActualToAdd() As Short, applyFuelConsumption As Boolean)
        Me._yearsActualToAdd = yearsActualToAdd
        Me._applyFuelConsumption = applyFuelConsumption
    End Sub
    Sub update_fuel_specs()
        Dim fuel_primary_ids() As Short = {}
        '***********************************
        Dim d3, d As DataRow
        Dim connection As SqlCeConnection = Nothing

        Try
        DATA_BASE.open_connection(connection, VARS.WOKING_PATH & "\copuser.saf", "DATABASE_PASSWORD")

        ' Fuel ids come from the base table, so fuels missing from the project consumption table
        ' are still visited and their stored rows removed.
        For Each r In BASE.tA_FUEL_PRIMARY.Rows
            FUNCS.array_insert(fuel_primary_ids, r("FUEL_PRIMARY_ID"))
        Next

        For Each year As Short In _yearsActualToAdd
            'insert in database row
            For Each fuel_primary_id As Short In fuel_primary_ids
                '***********************************
                d3 = PROJECT.tE_PARAMS_FUEL_SPECS_consum.Rows.Find({fuel_primary_id})
                Dim command_year = New SqlCeCommand("SELECT * FROM E_PARAMS_FUEL_SPECS WHERE YEAR = @year AND FUEL_PRIMARY_ID = @fuel_primary_id", connection)
                command_year.Parameters.AddWithValue("@year", year)
                command_year.Parameters.AddWithValue("@fuel_primary_id", fuel_primary_id)
                ' The scrollable result set is used only for HasRows, which chooses UPDATE over
                ' INSERT so an existing year and fuel pair is overwritten rather than duplicated.
                Dim reader_year = command_year.ExecuteResultSet(ResultSetOptions.Scrollable)
                '***********************************
                If Not d3 Is Nothing Then
                    If reader_year.HasRows Then
                        Dim command_update = New SqlCeCommand("UPDATE E_PARAMS_FUEL_SPECS SET FUEL_CONSUMPTION = @fuel_consumption WHERE YEAR = @year AND FUEL_PRIMARY_ID = @fuel_primary_id", connection)
                        command_update.Parameters.AddWithValue("@fuel_consumption", d3("FUEL_CONSUMPTION"))
                        command_update.Parameters.AddWithValue("@year", year)
                        command_update.Parameters.AddWithValue("@fuel_primary_id", fuel_primary_id)
                        command_update.ExecuteNonQuery()
                    Else
                        Dim command_update = New SqlCeCommand("INSERT INTO E_PARAMS_FUEL_SPECS (YEAR,FUEL_PRIMARY_ID,FUEL_CONSUMPTION) VALUES (@year,@fuel_primary_id,@fuel_consumption)", connection)
                        command_update.Parameters.AddWithValue("@year", year)
                        command_update.Parameters.AddWithValue("@fuel_primary_id", fuel_primary_id)
                        command_update.Parameters.AddWithValue("@fuel_consumption", d3("FUEL_CONSUMPTION"))
                        command_update.ExecuteNonQuery()
                    End If
                Else
                    ' With no project consumption for this fuel, any stored row for this year is
                    ' deleted, so the database follows the project table.
                    If reader_year.HasRows Then
                        Dim command_update = New SqlCeCommand("DELETE FROM E_PARAMS_FUEL_SPECS WHERE YEAR = @year AND FUEL_PRIMARY_ID = @fuel_primary_id", connection)
                        command_update.Parameters.AddWithValue("@year", year)
                        command_update.Parameters.AddWithValue("@fuel_primary_id", fuel_primary_id)
                        command_update.ExecuteNonQuery()
                    End If

                End If
                ' Disposed on each pass so the nested loops don't leave one open reader per year
                ' and fuel.
                reader_year.Dispose()
                command_year.Dispose()
            Next

            d = PROJECT.tD_YEAR.Rows.Find({year})
            If Not d Is Nothing Then
                d("FUEL_BALANCE") = Me._applyFuelConsumption
                d("DATE_EDITED") = Now
                ' AcceptChanges commits every pending change in tD_YEAR, not only this row, and
                ' leaves the table Unchanged.
                PROJECT.tD_YEAR.AcceptChanges()
            End If

        Next

        Finally
            If connection IsNot Nothing Then connection.Dispose()
        End Try
    End Sub

End Class
