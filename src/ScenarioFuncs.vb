''' <summary>
''' Works on the program's shared, globally held scenario tables. It splits a wide input table into
''' column-subset tables named as the source name, a space and a suffix, and rebuilds one table by
''' merging every such subset found in the same DataSet. It also compares a version string with
''' COPERT_VERSION_STRING, hands upgrades to UpgradeControl, and overwrites the tier-2 vehicle
''' tables with fixed speeds and shares. Splitting and joining both depend on that naming pattern
''' and on column names matching exactly.
''' </summary>
Public Class ScenarioFuncs

    ''' <summary>
    ''' Matches the argument by reference against three known tables, so a copy of one matches
    ''' nothing and the call does nothing; on a match it reassigns that table's subset variables.
    ''' </summary>
    Sub split_scenario_tables(dataTable As DataTable)
        'N.B. The column names have to match identically

        If dataTable Is tE_INPUT_MONTHS Then
            tE_INPUT_MONTHS_env = DATA_TABLES.get_columns_from_table(tE_INPUT_MONTHS, "E_INPUT_MONTHS env", "MIN_TEMP", "MAX_TEMP", "HUMIDITY")
            tE_INPUT_MONTHS_rvp = DATA_TABLES.get_columns_from_table(tE_INPUT_MONTHS, "E_INPUT_MONTHS rvp", "RVP")
        End If
        If dataTable Is tE_INPUT_VEHICLES Then
            ' Each subset name is a table name, one space, then a suffix; join_scenario_tables
            ' keys on the text before the first space, so that prefix must equal the TableName of
            ' the table being rebuilt.
            tE_INPUT_VEHICLES_fleet = DATA_TABLES.get_columns_from_table(tE_INPUT_VEHICLES, "E_INPUT_VEHICLES fleet", "POPULATION", "MILEAGE", "FLEET_MILEAGE", "ACTIVITY")

            tE_INPUT_VEHICLES_share = DATA_TABLES.get_columns_from_table(tE_INPUT_VEHICLES, "E_INPUT_VEHICLES share", "PK_SHARE", "OP_SHARE", "R_SHARE", "H_SHARE", "PK_SPEED", "OP_SPEED", "R_SPEED", "H_SPEED")

            tE_INPUT_VEHICLES_evap = DATA_TABLES.get_columns_from_table(tE_INPUT_VEHICLES, "E_INPUT_VEHICLES evap", "FUEL_TANK_SIZE", "CANISTER_SIZE", "FUEL_INJECTION", "EVAP_CONTROL", "OP_SHARE_EVAP", "PK_SHARE_EVAP", "R_SHARE_EVAP", "H_SHARE_EVAP")

            tE_INPUT_VEHICLES_sloap_load = DATA_TABLES.get_columns_from_table(tE_INPUT_VEHICLES, "E_INPUT_VEHICLES sloap_load", "OP_LOAD", "PK_LOAD", "R_LOAD", "H_LOAD", "OP_SLOPE_ID", "PK_SLOPE_ID", "R_SLOPE_ID", "H_SLOPE_ID")

            tE_INPUT_VEHICLES_NO2_NOx = DATA_TABLES.get_columns_from_table(tE_INPUT_VEHICLES, "E_INPUT_VEHICLES NO2_NOx", "RATIO_NO2_NOX")

            tE_INPUT_VEHICLES_EC_OM_PM = DATA_TABLES.get_columns_from_table(tE_INPUT_VEHICLES, "E_INPUT_VEHICLES EC_OM_PM", "RATIO_EC_PM", "RATIO_OM_EC")

            tE_INPUT_VEHICLES_ac = DATA_TABLES.get_columns_from_table(tE_INPUT_VEHICLES, "E_INPUT_VEHICLES ac", "AC_VEHICLES", "AC_VEHICLES_USAGE")

            tE_INPUT_VEHICLES_axles = DATA_TABLES.get_columns_from_table(tE_INPUT_VEHICLES, "E_INPUT_VEHICLES axles", "AXLES_NO")
        End If
        If dataTable Is tE_PARAMS_FUEL_SPECS Then
            tE_PARAMS_FUEL_SPECS_specs = DATA_TABLES.get_columns_from_table(tE_PARAMS_FUEL_SPECS, "E_PARAMS_FUEL_SPECS specs",
                     "ENERGY_CONTENT", "HC_RATIO", "OC_RATIO", "DENSITY", "SULPHUR_CONTENT", "LEAD_CONTENT", "CADMIUM_CONTENT",
                     "COPPER_CONTENT", "CHROMIUM_CONTENT", "NICKEL_CONTENT", "SELENIUM_CONTENT", "ZINC_CONTENT", "MERCURY_CONTENT", "ARSENIC_CONTENT")

            tE_PARAMS_FUEL_SPECS_consum = DATA_TABLES.get_columns_from_table(tE_PARAMS_FUEL_SPECS, "E_PARAMS_FUEL_SPECS consum",
                                                                             "FUEL_CONSUMPTION")

        End If
    End Sub

    ''' <summary>
    ''' Merges every table in dataTableSync's DataSet whose name, up to the first space, equals
    ''' dataTableSync.TableName into an empty clone of the same-named table; with no such table it
    ''' returns a copy of dataTableSync.
    ''' </summary>
    Function join_scenario_tables(ByRef dataTableSync As DataTable) As DataTable
        Dim dataTable1, dataTable As DataTable
        Dim merged = False
        Dim s As String

        'N.B. The columns and the column names have to match identically

        dataTable = New DataTable

        For Each dataTable1 In dataTableSync.DataSet.Tables
            s = dataTable1.TableName
            ' For a sync table named E_INPUT_VEHICLES, "E_INPUT_VEHICLES fleet" and
            ' "E_INPUT_VEHICLES share" match, while "E_INPUT_VEHICLES" itself (no space) and
            ' "E_INPUT_VEHICLES_X fleet" do not.
            If s.IndexOf(" ") > -1 AndAlso s.Split(New Char() {" "c})(0).Equals(dataTableSync.TableName) Then
                If Not merged Then
                    ' The clone holds schema only and is made on the first match alone, so later
                    ' matches accumulate into the same table.
                    dataTable = dataTableSync.DataSet.Tables(dataTableSync.TableName).Clone
                End If
                ' MissingSchemaAction.Error makes the merge throw if a subset has a column the
                ' clone lacks.
                dataTable.Merge(dataTable1, preserveChanges:=False, missingSchemaAction:=MissingSchemaAction.Error)
                merged = True
            End If

        Next
        If Not merged Then
            dataTable = dataTableSync.Copy
        End If
        dataTable.RejectChanges()
        Return dataTable

    End Function

    ''' <summary>
    ''' Returns True only when COPERT_VERSION_STRING is strictly lower than versionCheckStr,
    ''' comparing Major, then Minor, then Build; e.g. with a current 5.2.1, "5.3.0" gives True,
    ''' while "5.1.9" and "5.2.1" give False.
    ''' </summary>
    Function IsOlderVersion(versionCheckStr As String) As Boolean
        Dim versionCheckObj As VersionObj = New VersionObj(COPERT_VERSION_STRING)
        Dim versionOldObj As VersionObj = New VersionObj(versionCheckStr)
        If versionCheckObj.Major < versionOldObj.Major Then
            Return True
        ElseIf versionCheckObj.Major = versionOldObj.Major AndAlso versionCheckObj.Minor < versionOldObj.Minor Then
            Return True
        ElseIf versionCheckObj.Major = versionOldObj.Major AndAlso versionCheckObj.Minor = versionOldObj.Minor AndAlso
             versionCheckObj.Build < versionOldObj.Build Then
            Return True
        End If
        Return False
    End Function

    Sub UpgradeToLatest(versionStr As String)
        Dim versionObj As VersionObj = New VersionObj(versionStr)
        Dim upgradeControl As UpgradeControl = New UpgradeControl(versionObj)
        upgradeControl.Upgrade()
    End Sub

    ''' <summary>
    ''' Overwrites every row of tC_INPUT_VEHICLES and of its share table with the same fixed speeds
    ''' and shares, the four shares summing to 1.0 (0.25 + 0.15 + 0.4 + 0.2).
    ''' </summary>
    Sub load_tier_2_tables()
        Dim row As DataRow
        For Each row In tC_INPUT_VEHICLES.Rows
            row.Item("OP_SPEED") = 35
            row.Item("PK_SPEED") = 12
            row.Item("R_SPEED") = 60
            row.Item("H_SPEED") = 90
            row.Item("OP_SHARE") = 0.25
            row.Item("PK_SHARE") = 0.15
            row.Item("R_SHARE") = 0.4
            row.Item("H_SHARE") = 0.2
        Next
        ' Committing right after the writes makes these defaults the rows' original values, so
        ' they do not show as pending changes.
        tC_INPUT_VEHICLES.AcceptChanges()

        For Each row In tC_INPUT_VEHICLES_share.Rows
            row.Item("OP_SPEED") = 35
            row.Item("PK_SPEED") = 12
            row.Item("R_SPEED") = 60
            row.Item("H_SPEED") = 90
            row.Item("OP_SHARE") = 0.25
            row.Item("PK_SHARE") = 0.15
            row.Item("R_SHARE") = 0.4
            row.Item("H_SHARE") = 0.2
        Next
        tC_INPUT_VEHICLES_share.AcceptChanges()
    End Sub
End Class
