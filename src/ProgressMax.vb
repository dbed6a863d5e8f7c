Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Maximum of a progress bar: fixed steps plus counts of tables, vehicles or file size for the
''' given task.
''' </summary>
Public Class ProgressMax
    ''' <summary>
    ''' Computes a progress-bar maximum into Value from the task type passed to the constructor.
    ''' Value starts at zero, and one Select Case branch adds a fixed base plus terms read from the
    ''' shared PROJECT (table, vehicle or dataset counts) or from the size of the file at file_path.
    ''' PROJECT must already hold the counts for the task before a ProgressMax is built, since most
    ''' branches read it.
    ''' </summary>
    Public Property Value As Long = 0
    ''' <summary>
    ''' file_path is read only for PROJECT_OPEN and PROJECT_SAVE.
    ''' </summary>
    Public Sub New(ByVal prog_type As PROGRES_TYPE, Optional ByVal file_path As String = "")

        ' Only one branch runs and it adds onto zero, so Value ends up as the sum of that branch's
        ' terms.
        Select Case prog_type
            Case PROGRES_TYPE.VEHICLE_SELECT
                Value += 1
                Value += PROJECT.table_count_with_year
            Case PROGRES_TYPE.ENTITY_ADD
                Value += 1
            Case PROGRES_TYPE.ENTITY_REMOVE
                ' The unary plus has no effect, so this adds 2.
                Value += +2
                Value += PROJECT.table_count_with_year
            Case PROGRES_TYPE.YEAR_ADD
                ' Each table counts 6 steps here. For example, with 10 tables this is 2 + 30 + 30
                ' = 62.
                Value += 2
                Value += 3 * PROJECT.table_count_with_year
                Value += 3 * PROJECT.table_count_with_year
            ' This is the same scaling as YEAR_ADD with one more base step, so 10 tables give 3 +
            ' 30 + 30 = 63.
            Case PROGRES_TYPE.YEAR_SELECT
                Value += 3
                Value += 3 * PROJECT.table_count_with_year
                Value += 3 * PROJECT.table_count_with_year
            Case PROGRES_TYPE.YEAR_RESELECT
                Value += 3
                ' Only one scaled term here, so 10 tables give 3 + 30 = 33.
                Value += 3 * PROJECT.table_count_with_year
            Case PROGRES_TYPE.YEAR_CLOSE
                Value += 1
                Value += 3 * PROJECT.table_count_with_year
                ' The third term counts elements of the datasets_with_year array rather than
                ' tables.
                Value += PROJECT.datasets_with_year.Length
            Case PROGRES_TYPE.YEAR_REMOVE
                Value += 3
                Value += PROJECT.table_count_with_year
            Case PROGRES_TYPE.YEAR_CHANGE_FLAGS
                Value += 1
            Case PROGRES_TYPE.PROJECT_CREATE
                Value += 4
                ' tableCount is used instead of table_count_with_year, so the year filter does not
                ' apply to this total.
                Value += PROJECT.tableCount
            Case PROGRES_TYPE.PROJECT_OPEN
                Value += 4
                ' One step per started 10000 of file size, so a size of 25000 gives 3.
                Value += CInt(Math.Ceiling(FILE_FOLD.get_file_size(file_path) / 10000))
                Value += PROJECT.tableCount
            Case PROGRES_TYPE.PROJECT_SAVE
                Value += 7
                Value += 3 * PROJECT.table_count_with_year
                ' The size rule is the same as in PROJECT_OPEN, rounded up per 10000, and it is
                ' added after 7 + 3 per table.
                Value += CInt(Math.Ceiling(FILE_FOLD.get_file_size(file_path) / 10000))
            ' PROJECT_CALC and PROJECT_CALC_FUEL_BALANCE share one formula, so 20 vehicles give 5
            ' + 20 = 25.
            Case PROGRES_TYPE.PROJECT_CALC
                Value += 5
                Value += PROJECT.vehicle_count
            Case PROGRES_TYPE.PROJECT_CALC_FUEL_BALANCE
                Value += 5
                Value += PROJECT.vehicle_count
            Case PROGRES_TYPE.PROJECT_CLOSE
                Value += 10
            Case PROGRES_TYPE.EXPORT_TABLE
                Value += 3 * PROJECT.table_count_with_year
                Value += 5
            Case PROGRES_TYPE.EXPORT_PIVOT
                Value += 5
            Case PROGRES_TYPE.EXPORT_TABLE_YEARS_INPUT
                Value += 5
            Case PROGRES_TYPE.EXPORT_TABLE_YEARS_RESUTLS
                Value += 5
            Case PROGRES_TYPE.IMPORT_TABLE
                Value += 3 * PROJECT.table_count_with_year
                Value += 3
            Case PROGRES_TYPE.IMPORT_TABLE_YEARS
                Value += 3 * PROJECT.table_count_with_year
                Value += 3
            Case PROGRES_TYPE.IMPORT_COPERT_4
                ' With 10 tables this gives 30 + 29 = 59.
                Value += 3 * PROJECT.table_count_with_year
                Value += 29
            Case PROGRES_TYPE.EXPORT_NFR
                Value += 3 * PROJECT.table_count_with_year
                Value += 15
            Case PROGRES_TYPE.EXPORT_CRF
                Value += 3 * PROJECT.table_count_with_year
                Value += 8
            ' Unlisted types throw instead of producing a bar with a wrong maximum.
            Case Else
                Throw New System.Exception("Invalid progress max type")
        End Select

    End Sub
End Class
