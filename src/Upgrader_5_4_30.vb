' Brings a database to version 5.4.30: Upgrade runs fourteen table steps in a fixed order, then
' records the version with SetEqualVersion. Most steps first inspect the current schema, through
' INFORMATION_SCHEMA, the presence of a column or the name at column position 1. They act only
' when the old layout is found, so a step that already took effect is skipped. Reshaping steps
' snapshot the rows with GetData, drop and recreate the table with a primary key, adjust the
' DataTable's columns to the new layout and pass the rows to SetData. The vehicle bifuel and tech
' steps also read data from BASE tables.
Imports DevExpress.DataProcessing

Public Class Upgrader_5_4_30
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The version is recorded only after all fourteen steps have returned.
    ''' </summary>
    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.4.30")

        'Table Updates
        Update_E_INPUT_YEARS()
        Update_E_INPUT_VEHICLES()
        Update_E_FUEL_FAME()
        Update_E_FUEL_ETBE()
        Update_E_PARAMS_FUEL_SPECS()
        Update_E_PARAMS_N2ONH3()
        Update_E_PARAMS_MILDEG()
        Update_E_INPUT_VEHICLES_BIFUELS()
        Update_E_INPUT_VEHICLES_TECHS()
        Update_E_PARAMS_SCR()
        Update_H_FUEL_BALANCE()
        Update_H_EMISSIONS_OTHERFOSSIL()
        Update_H_NON_EXHAUST_EMISSIONS()
        Update_E_PARAMS_EFFICIENCY()

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function

    Private Sub Update_E_INPUT_YEARS()
        ' Runs before the schema check, so NULL flags become 0 whether or not the table is
        ' rebuilt, and the snapshot below already carries those zeros.
        ExecSql("UPDATE E_INPUT_YEARS SET NO_EVAP = 0 WHERE NO_EVAP IS NULL")
        Dim dt As DataTable = GetData("SELECT * FROM E_INPUT_YEARS")
        ' The SRC_CO2_EFFECT spelling from Upgrader_5_3_01 marks the old layout; once the column
        ' is renamed to SCR_CO2_EFFECT, the rebuild is skipped on later runs.
        If dt.Columns.Contains("SRC_CO2_EFFECT") Then
            ExecSql("DROP TABLE [E_INPUT_YEARS]")
            ExecSql("            
                CREATE TABLE [E_INPUT_YEARS] (
                      [YEAR] smallint NOT NULL
                    , [MIL_DEG_TYPE] smallint NULL
                    , [LUBE_EFFECT] bit NULL
                    , [AC_EFFECT] bit NULL
                    , [FUEL_BALANCE] bit NULL
                    , [FUEL_YEAR] smallint NULL
                    , [CO2_EFFECT] bit NULL
                    , [SCR_CO2_EFFECT] bit NULL
                    , [NO_EVAP] bit NULL
                )
            ")
            ExecSql("ALTER TABLE [E_INPUT_YEARS] ADD CONSTRAINT [PK_E_INPUT_YEARS] PRIMARY KEY ([YEAR])")

            dt.Columns("SRC_CO2_EFFECT").ColumnName = "SCR_CO2_EFFECT"
            dt.TableName = "E_INPUT_YEARS"
            dt.AcceptChanges()
            SetData(dt, True)
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_E_INPUT_VEHICLES()
        ' An empty result means E_INPUT_VEHICLES has no ACTIVITY column yet, so the column is
        ' added only then, with NULL in existing rows.
        Dim dt As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'E_INPUT_VEHICLES' AND COLUMN_NAME = 'ACTIVITY'")
        If dt.Rows.Count = 0 Then
            ExecSql("ALTER TABLE [E_INPUT_VEHICLES] ADD [ACTIVITY] float NULL")
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_E_FUEL_FAME()
        Dim dt As DataTable = GetData("SELECT * FROM E_FUEL_FAME")
        ' FAME_VALUE exists only in the old layout; after the rebuild it is named
        ' FAME_VALUE_FOSSIL, and this branch no longer runs.
        If dt.Columns.Contains("FAME_VALUE") Then
            ExecSql("DROP TABLE [E_FUEL_FAME]")
            ExecSql("            
                CREATE TABLE [E_FUEL_FAME] (
                    [YEAR] smallint NOT NULL,
                    [FAME] float NULL,
                    [FAME_VALUE_FOSSIL] float NULL,
                    [FAME_VALUE_BIO] float NULL,
                    [FENERGY_CONTENT] float NULL
                )
            ")
            ExecSql("ALTER TABLE [E_FUEL_FAME] ADD CONSTRAINT [PK_E_FUEL_FAME] PRIMARY KEY ([YEAR])")

            dt.Columns("FAME_VALUE").ColumnName = "FAME_VALUE_FOSSIL"
            ' The added column holds DBNull in every copied row.
            dt.Columns.Add("FAME_VALUE_BIO", GetType(Double))

            dt.TableName = "E_FUEL_FAME"
            dt.AcceptChanges()
            SetData(dt, True)
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_E_FUEL_ETBE()
        ' The old table E_FUEL_ETBE_CONTENT is replaced by E_FUEL_ETBE; its existence is the
        ' guard, and because it is dropped below, a rerun skips this step.
        Dim tbl As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'E_FUEL_ETBE_CONTENT'")
        If tbl.Rows.Count > 0 Then
            Dim dt As DataTable = GetData("SELECT * FROM E_FUEL_ETBE_CONTENT")

            ExecSql("DROP TABLE [E_FUEL_ETBE_CONTENT]")
            ExecSql("            
                CREATE TABLE [E_FUEL_ETBE] (
                    [YEAR] smallint NOT NULL,
                    [ETBE] float NULL,
                    [ETBE_VALUE_FOSSIL] float NULL,
                    [ETBE_VALUE_BIO] float NULL,
                    [EENERGY_CONTENT] float NULL
                )
            ")
            ExecSql("ALTER TABLE [E_FUEL_ETBE] ADD CONSTRAINT [PK_E_FUEL_ETBE] PRIMARY KEY ([YEAR])")

            ' ETBE_CONTENT becomes ETBE, and the three added columns give dt the new table's
            ' column names.
            dt.Columns("ETBE_CONTENT").ColumnName = "ETBE"
            dt.Columns.Add("ETBE_VALUE_FOSSIL", GetType(Double))
            dt.Columns.Add("ETBE_VALUE_BIO", GetType(Double))
            dt.Columns.Add("EENERGY_CONTENT", GetType(Double))

            ' Every migrated year gets the same three constants, since the old table holds no
            ' values for these columns.
            For Each dr As DataRow In dt.Rows
                dr("ETBE_VALUE_FOSSIL") = 1.03
                dr("ETBE_VALUE_BIO") = 1.55
                dr("EENERGY_CONTENT") = 36.2
            Next

            dt.TableName = "E_FUEL_ETBE"
            dt.AcceptChanges()
            SetData(dt, True)
            dt.Dispose()
        End If
        tbl.Dispose()
    End Sub

    Private Sub Update_E_PARAMS_FUEL_SPECS()
        ' The count check only avoids issuing a DELETE when no row has FUEL_PRIMARY_ID 12; the
        ' resulting table is the same either way.
        Dim dt As DataTable = GetData("SELECT * FROM [E_PARAMS_FUEL_SPECS] WHERE FUEL_PRIMARY_ID = 12")
        If dt.Rows.Count > 0 Then
            ExecSql("DELETE FROM [E_PARAMS_FUEL_SPECS] WHERE FUEL_PRIMARY_ID = 12")
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_E_PARAMS_N2ONH3()
        Dim dt As DataTable = GetData("SELECT * FROM E_PARAMS_N2ONH3")
        ' Column order is the guard: N2ONH3_ID at position 1 marks the old layout, while the
        ' recreated table has VEH_ID there, so a rerun skips the rebuild. The rows are copied
        ' unchanged under the same column names.
        If dt.Columns(1).ColumnName.Equals("N2ONH3_ID") Then
            ExecSql("DROP TABLE [E_PARAMS_N2ONH3]")
            ExecSql("            
                CREATE TABLE [E_PARAMS_N2ONH3] (
                      [YEAR] smallint NOT NULL
                    , [VEH_ID] smallint NOT NULL  
                    , [POLLUTANT_ID] smallint NOT NULL
                    , [MODE_ID] smallint NOT NULL
                    , [RANGE_ID] smallint NOT NULL
                    , [N2ONH3_ID] smallint NOT NULL
                    , [SULPHUR_MIN] float NULL
                    , [SULPHUR_MAX] float NULL
                    , [BASE_EF] float NULL
                    , [ALPHA] float NULL
                    , [BETA] float NULL
                )
            ")
            ExecSql("ALTER TABLE [E_PARAMS_N2ONH3] ADD CONSTRAINT [PK_E_PARAMS_N2ONH3] PRIMARY KEY ([YEAR],[VEH_ID],[POLLUTANT_ID],[MODE_ID],[RANGE_ID],[N2ONH3_ID])")
            dt.TableName = "E_PARAMS_N2ONH3"
            dt.AcceptChanges()
            SetData(dt, True)
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_E_PARAMS_MILDEG()
        Dim dt As DataTable = GetData("SELECT * FROM E_PARAMS_MILDEG")
        ' Uses the same ordinal guard as the N2ONH3 step: POLLUTANT_ID at position 1 means the old
        ' order, and the new table puts VEH_ID second and keys on YEAR, VEH_ID and POLLUTANT_ID.
        If dt.Columns(1).ColumnName.Equals("POLLUTANT_ID") Then
            ExecSql("DROP TABLE [E_PARAMS_MILDEG]")
            ExecSql("            
               CREATE TABLE [E_PARAMS_MILDEG] (
                      [YEAR] smallint NOT NULL
                    , [VEH_ID] smallint NOT NULL
                    , [POLLUTANT_ID] smallint NOT NULL
                    , [KM19_AM] float NULL
                    , [KM19_BM] float NULL
                    , [KM63_AM] float NULL
                    , [KM63_BM] float NULL
                    , [MAX_MIL] float NULL
                )
            ")
            ExecSql("ALTER TABLE [E_PARAMS_MILDEG] ADD CONSTRAINT [PK_E_PARAMS_MILDEG] PRIMARY KEY ([YEAR],[VEH_ID],[POLLUTANT_ID])")
            dt.TableName = "E_PARAMS_MILDEG"
            dt.AcceptChanges()
            SetData(dt, True)
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_E_INPUT_VEHICLES_BIFUELS()
        Dim dt As DataTable = GetData("SELECT * FROM E_INPUT_VEHICLES_BIFUELS")
        ' A missing 1_FUEL_ID column marks the old layout; the new key adds both fuel IDs to YEAR
        ' and VEH_ID.
        If dt.Columns.Contains("1_FUEL_ID") = False Then
            ExecSql("DROP TABLE [E_INPUT_VEHICLES_BIFUELS]")
            ExecSql("            
                CREATE TABLE [E_INPUT_VEHICLES_BIFUELS] (
                      [YEAR] smallint NOT NULL
                    , [VEH_ID] smallint NOT NULL
                    , [1_FUEL_ID] float NOT NULL
                    , [2_FUEL_ID] float NOT NULL
                    , [1_BIFUEL_PERC] float NULL
                    , [2_BIFUEL_PERC] float NULL
                )
            ")
            ExecSql("ALTER TABLE [E_INPUT_VEHICLES_BIFUELS] ADD CONSTRAINT [PK_E_INPUT_VEHICLES_BIFUELS] PRIMARY KEY ([YEAR],[VEH_ID],[1_FUEL_ID],[2_FUEL_ID])")

            dt.Columns.Add("1_FUEL_ID", GetType(Short))
            dt.Columns.Add("2_FUEL_ID", GetType(Short))
            ' Each row takes its fuel pair from its vehicle in BASE.tB_VEHICLES, found by VEH_ID
            ' through Rows.Find. That table therefore needs VEH_ID as its primary key and must
            ' hold every VEH_ID present here; for a missing vehicle, Find returns Nothing and the
            ' indexing throws.
            For Each dr As DataRow In dt.Rows
                dr("1_FUEL_ID") = BASE.tB_VEHICLES.Rows.Find(dr("VEH_ID"))("1_FUEL_ID")
                dr("2_FUEL_ID") = BASE.tB_VEHICLES.Rows.Find(dr("VEH_ID"))("2_FUEL_ID")
            Next

            dt.TableName = "E_INPUT_VEHICLES_BIFUELS"
            dt.AcceptChanges()
            SetData(dt, True)
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_E_INPUT_VEHICLES_TECHS()
        Dim dt As DataTable = GetData("SELECT * FROM E_INPUT_VEHICLES_TECHS")
        ' The key on YEAR and VEH_ID lets dt.Rows.Find below locate one vehicle's row for one
        ' year. This step has no schema guard and rewrites the table on every run.
        dt.PrimaryKey = New DataColumn() {dt.Columns("YEAR"), dt.Columns("VEH_ID")}

        Dim dtYear As DataTable = GetData("SELECT * FROM D_YEAR")
        dtYear.PrimaryKey = New DataColumn() {dtYear.Columns("YEAR")}

        For Each drYear As DataRow In dtYear.Rows
            ' Only vehicles whose 2_TECH_ID is 14 are adjusted. Default shares come from
            ' BASE.tC_INPUT_VEHICLES_TECHS, looked up by VEH_ID alone, and a vehicle with no
            ' default row or no row for this year is left as it is.
            For Each drVehicle As DataRow In BASE.tB_VEHICLES.Select("[2_TECH_ID] = 14")
                Dim drInputVehiclesTechs As DataRow = BASE.tC_INPUT_VEHICLES_TECHS.Rows.Find(New Object() {drVehicle("VEH_ID")})
                If drInputVehiclesTechs Is Nothing Then
                    Continue For
                End If

                ' Holds the running total of tech shares for one year and vehicle pair, and starts
                ' again at 0 for each pair.
                Dim currentPerc As Double = 0
                Dim dtRow As DataRow = dt.Rows.Find(New Object() {drYear("YEAR"), drVehicle("VEH_ID")})
                If dtRow Is Nothing Then
                    Continue For
                End If

                ' Walks the three tech slots in order. A NULL default clears the slot, and a slot
                ' reached when the total is already 1 or more is set to 0. Otherwise the slot's
                ' own value, or the default when that value is NULL, is added to the total.
                ' Example: values 0.7, 0.5 and 0.3 give totals of 0.7 and then 1.2, so slot 3
                ' becomes 0 while slot 2 keeps 0.5.
                For i As Integer = 1 To 3 Step 1
                    If drInputVehiclesTechs(i & "_TECH_PERC") Is DBNull.Value Then
                        dtRow(i & "_TECH_PERC") = DBNull.Value
                        Continue For
                    ElseIf currentPerc >= 1 Then
                        dtRow(i & "_TECH_PERC") = 0
                    ElseIf dtRow IsNot Nothing AndAlso dtRow(i & "_TECH_PERC") IsNot DBNull.Value Then
                        currentPerc += dtRow(i & "_TECH_PERC")
                    Else
                        ' The default only feeds the running total; the NULL cell in dtRow itself
                        ' stays NULL.
                        currentPerc += drInputVehiclesTechs(i & "_TECH_PERC")
                    End If
                Next
            Next
        Next

        ' Unlike the rebuild steps, this one drops nothing; the adjusted snapshot goes straight to
        ' SetData.
        dt.TableName = "E_INPUT_VEHICLES_TECHS"
        dt.AcceptChanges()
        SetData(dt, True)
        dt.Dispose()
    End Sub

    Private Sub Update_E_PARAMS_SCR()
        ' E_SRC_PARAMS is the old name of E_PARAMS_SCR; because the old table is dropped, checking
        ' for it keeps the scaling below from being applied twice.
        Dim dt As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'E_SRC_PARAMS'")
        If dt.Rows.Count > 0 Then
            Dim dtData As DataTable = GetData("SELECT * FROM E_SRC_PARAMS")
            ExecSql("DROP TABLE [E_SRC_PARAMS]")
            ExecSql("            
               CREATE TABLE [E_PARAMS_SCR] (
                      [YEAR] smallint NOT NULL
                    , [VEH_ID] smallint NOT NULL
                    , [SER_UC_PERC] float NULL
                )
            ")
            ExecSql("ALTER TABLE [E_PARAMS_SCR] ADD CONSTRAINT [PK_E_PARAMS_SCR] PRIMARY KEY ([YEAR],[VEH_ID])")

            ' Converts the stored percentage to a fraction during the copy, so 25 becomes 0.25.
            dtData.Rows.Cast(Of DataRow)().ForEach(
                Sub(r)
                    r("SER_UC_PERC") = r("SER_UC_PERC") / 100
                End Sub
            )

            dtData.TableName = "E_PARAMS_SCR"
            dtData.AcceptChanges()
            SetData(dtData, True)
            dtData.Dispose()
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_H_FUEL_BALANCE()
        Dim dt As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'H_FUEL_BALANCE' AND COLUMN_NAME = 'ACTIVITY_FB'")
        ' Adds ACTIVITY_FB to H_FUEL_BALANCE only when INFORMATION_SCHEMA reports no such column.
        If dt.Rows.Count = 0 Then
            ExecSql("ALTER TABLE [H_FUEL_BALANCE] ADD [ACTIVITY_FB] float NULL")
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_H_EMISSIONS_OTHERFOSSIL()
        Dim dt As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'H_EMISSIONS_OTHERFOSSIL'")
        ' Creates an empty H_EMISSIONS_OTHERFOSSIL table only when it is missing; its TL_EMISSIONS
        ' column is NOT NULL, unlike the value columns of the other tables in this step.
        If dt.Rows.Count = 0 Then
            ExecSql("            
               CREATE TABLE [H_EMISSIONS_OTHERFOSSIL] (
                      [YEAR] smallint NOT NULL
                    , [CATEGORY_ID] smallint NOT NULL  
                    , [FUEL_ID] smallint NOT NULL
                    , [POLLUTANT_ID] smallint NOT NULL
                    , [TL_EMISSIONS] float NOT NULL
                )
            ")
            ExecSql("ALTER TABLE [H_EMISSIONS_OTHERFOSSIL] ADD CONSTRAINT [PK_H_EMISSIONS_OTHERFOSSIL] PRIMARY KEY ([YEAR],[CATEGORY_ID],[FUEL_ID],[POLLUTANT_ID])")
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_H_NON_EXHAUST_EMISSIONS()
        Dim dt As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'H_NON_EXHAUST_EMISSIONS'")
        ' Drops H_NON_EXHAUST_EMISSIONS when it exists; its rows are neither read nor kept.
        If dt.Rows.Count > 0 Then
            ExecSql("DROP TABLE [H_NON_EXHAUST_EMISSIONS]")
        End If
        dt.Dispose()
    End Sub

    Private Sub Update_E_PARAMS_EFFICIENCY()
        Dim dt As DataTable = GetData("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'E_PARAMS_EFFICIENCY'")
        ' Creates the empty E_PARAMS_EFFICIENCY table, keyed by YEAR, VEH_ID and POLLUTANT_ID,
        ' only when it does not exist yet.
        If dt.Rows.Count = 0 Then
            ExecSql("            
               CREATE TABLE [E_PARAMS_EFFICIENCY] (
	                  [YEAR] smallint NOT NULL
                    , [VEH_ID] smallint NOT NULL
                    , [POLLUTANT_ID] smallint NOT NULL
                    , [EFF_IMPROV] float NULL
                )
            ")
            ExecSql("ALTER TABLE [E_PARAMS_EFFICIENCY] ADD CONSTRAINT [PK_E_PARAMS_EFFICIENCY] PRIMARY KEY ([YEAR],[VEH_ID],[POLLUTANT_ID])")
        End If
        dt.Dispose()
    End Sub
End Class
