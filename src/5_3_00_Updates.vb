''' <summary>
''' Moves a database from the 5.3.0 layout up through 5.3.26, with one UpgraderAbstract subclass per
''' version step. Each Upgrade applies its table changes through ExecSql, then calls SetEqualVersion
''' with the step's version string and returns that VersionObj. Steps that rebuild a table first
''' read its rows with GetData, because the DROP that follows would lose them. They then recreate
''' the table with its key, rename DataTable columns to the new schema and pass the rows to SetData.
''' Several steps act on columns or tables that another step here created or named, such as
''' E_FUEL_FAME, H_FUEL_BALANCE and E_INPUT_YEARS.
''' </summary>
Public Class Upgrader_5_3_26
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Makes no table change; this step only records 5.3.26 as the version.
    ''' </summary>
    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.3.26")

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function
End Class

Public Class Upgrader_5_3_16
     Inherits UpgraderAbstract

   Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.3.16")

        'Table Updates
        Update_E_FUEL_FAME()

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function


    ''' <summary>
    ''' Rebuilds E_FUEL_FAME so that its energy column is named FENERGY_CONTENT while its rows are
    ''' kept; the snapshot in dt must be taken before the DROP below.
    ''' </summary>
    Private Sub Update_E_FUEL_FAME()
        Dim dt As DataTable = GetData("SELECT * FROM E_FUEL_FAME")
        dt.TableName = "E_FUEL_FAME"

        ExecSql("DROP TABLE [E_FUEL_FAME]")
        ExecSql("
            CREATE TABLE [E_FUEL_FAME] (
                [YEAR] smallint NOT NULL
              , [FAME] float NULL
              , [FAME_VALUE] float NULL
              , [FENERGY_CONTENT] float NULL
            )
        ")
        ExecSql("ALTER TABLE [E_FUEL_FAME] ADD CONSTRAINT [PK_E_FUEL_FAME] PRIMARY KEY ([YEAR])")

        ' Each rename is conditional, so the step accepts whichever old column names the table
        ' has; Upgrader_5_3_00 creates this column as ENERGY_CONTENT.
        If dt.Columns.Contains("ENERGY_CONTENT") Then
            dt.Columns("ENERGY_CONTENT").ColumnName = "FENERGY_CONTENT"
        End If
        ' OTHER and VALUE are alternative old names; for example, a table with YEAR, FAME, OTHER
        ' and VALUE ends up with YEAR, FAME, FAME_VALUE and FENERGY_CONTENT, which are the
        ' recreated table's columns.
        If dt.Columns.Contains("OTHER") Then
            dt.Columns("OTHER").ColumnName = "FAME_VALUE"
        End If
        If dt.Columns.Contains("VALUE") Then
            dt.Columns("VALUE").ColumnName = "FENERGY_CONTENT"
        End If

        ' Clears pending row state only after all renames are done, then passes the snapshot to
        ' SetData.
        dt.AcceptChanges()
        SetData(dt, True)
        dt.Dispose()
    End Sub

End Class

Public Class Upgrader_5_3_14
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.3.14")

        'Table Updates
        Update_H_FUEL_BALANCE()

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function

    ''' <summary>
    ''' Adds the _FB suffix to the H_FUEL_BALANCE value columns and renames FLEET_MILEAGE_NEW, which
    ''' Upgrader_5_3_00 adds, to FLEET_MILEAGE_FB, by rebuilding the table and copying the rows
    ''' back.
    ''' </summary>
    Private Sub Update_H_FUEL_BALANCE()
        Dim dt As DataTable = GetData("SELECT * FROM H_FUEL_BALANCE")
        dt.TableName = "H_FUEL_BALANCE"

        ExecSql("DROP TABLE [H_FUEL_BALANCE]")
        ExecSql("
            CREATE TABLE [H_FUEL_BALANCE] (
              [YEAR] smallint NOT NULL
            , [VEH_ID] smallint NOT NULL
            , [1_BLEND_PERC_FB] float NULL
            , [2_BLEND_PERC_FB] float NULL
            , [1_FOSSILBIO_PERC_FB] float NULL
            , [2_FOSSILBIO_PERC_FB] float NULL
            , [1_BIFUEL_PERC_FB] float NULL
            , [2_BIFUEL_PERC_FB] float NULL
            , [MILEAGE_FB] float NULL
            , [FLEET_MILEAGE_FB] float NULL
            )
        ")

        ExecSql("ALTER TABLE [H_FUEL_BALANCE] ADD CONSTRAINT [PK_H_FUEL_BALANCE] PRIMARY KEY ([YEAR],[VEH_ID])")

        ' These renames are unconditional, so all eight old column names must exist in the
        ' snapshot; a missing one makes dt.Columns return Nothing and the rename throw after the
        ' table has already been dropped.
        dt.Columns("1_BLEND_PERC").ColumnName = "1_BLEND_PERC_FB"
        dt.Columns("2_BLEND_PERC").ColumnName = "2_BLEND_PERC_FB"
        dt.Columns("1_FOSSILBIO_PERC").ColumnName = "1_FOSSILBIO_PERC_FB"
        dt.Columns("2_FOSSILBIO_PERC").ColumnName = "2_FOSSILBIO_PERC_FB"
        dt.Columns("1_BIFUEL_PERC").ColumnName = "1_BIFUEL_PERC_FB"
        dt.Columns("2_BIFUEL_PERC").ColumnName = "2_BIFUEL_PERC_FB"

        dt.Columns("MILEAGE").ColumnName = "MILEAGE_FB"
        dt.Columns("FLEET_MILEAGE_NEW").ColumnName = "FLEET_MILEAGE_FB"

        dt.AcceptChanges()
        SetData(dt, True)
        dt.Dispose()
    End Sub

End Class

Public Class Upgrader_5_3_13
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.3.13")

        'Table Updates
        Update_H_FUEL_BALANCE()

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function

    ''' <summary>
    ''' Replaces each fossil share with its complement in place, so 0.2 becomes 0.8 and 1 becomes 0,
    ''' while null cells stay null. It uses the unsuffixed column names that Upgrader_5_3_14
    ''' renames.
    ''' </summary>
    Private Sub Update_H_FUEL_BALANCE()
        Dim dt As DataTable = GetData("SELECT * FROM H_FUEL_BALANCE")
        dt.TableName = "H_FUEL_BALANCE"

        For Each dr As DataRow In dt.Rows
            If dr("1_FOSSILBIO_PERC") IsNot DBNull.Value Then
                dr("1_FOSSILBIO_PERC") = 1 - CDbl(dr("1_FOSSILBIO_PERC"))
            End If
            If dr("2_FOSSILBIO_PERC") IsNot DBNull.Value Then
                dr("2_FOSSILBIO_PERC") = 1 - CDbl(dr("2_FOSSILBIO_PERC"))
            End If
        Next

        ' No DROP happens here: the table keeps its schema, and only the edited rows are handed to
        ' SetData.
        dt.AcceptChanges()
        SetData(dt, True)
        dt.Dispose()
    End Sub

End Class

Public Class Upgrader_5_3_09
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.3.9")

        'Table Updates
        Update_E_INPUT_YEARS()

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function

    ''' <summary>
    ''' Adds the NO_EVAP flag column, and existing rows get NULL in it; Upgrader_5_4_30 later turns
    ''' those NULLs into 0.
    ''' </summary>
    Private Sub Update_E_INPUT_YEARS()
        ExecSql("ALTER TABLE [E_INPUT_YEARS] ADD COLUMN [NO_EVAP] bit NULL")
    End Sub

End Class

Public Class Upgrader_5_3_10
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.3.10")

        'Table Updates
        Update_E_INPUT_YEARS()

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function

    ''' <summary>
    ''' Repairs a column spelled NO_EAVP. When it exists, the table gets a NO_EVAP column in its
    ''' place and the old values are carried over through the dt snapshot; when it does not exist,
    ''' nothing changes.
    ''' </summary>
    Private Sub Update_E_INPUT_YEARS()
        Dim dt As DataTable = GetData("SELECT * FROM E_INPUT_YEARS")
        If dt.Columns.Contains("NO_EAVP") Then
            ExecSql("ALTER TABLE [E_INPUT_YEARS] DROP COLUMN [NO_EAVP]")
            ExecSql("ALTER TABLE [E_INPUT_YEARS] ADD COLUMN [NO_EVAP] bit NULL")

            dt.TableName = "E_INPUT_YEARS"
            dt.Columns("NO_EAVP").ColumnName = "NO_EVAP"
            ' Empties the table before the snapshot, with NO_EAVP renamed to match the new NO_EVAP
            ' column, is handed to SetData.
            ExecSql("DELETE FROM E_INPUT_YEARS")
            SetData(dt, True)
        End If
        dt.Dispose()
    End Sub

End Class

Public Class Upgrader_5_3_01
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.3.1")

        'D_YEAR Update
        Update_D_YEAR()

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function

    ''' <summary>
    ''' Moves seven per-year settings out of D_YEAR into a new E_INPUT_YEARS table keyed by YEAR.
    ''' </summary>
    Private Sub Update_D_YEAR()
        ' The SELECT lists exactly YEAR and the seven moved columns, so the columns of dt line up
        ' with E_INPUT_YEARS without renaming; it has to run before the DROP COLUMN statements
        ' remove the data.
        Dim dt As DataTable = GetData("SELECT YEAR, MIL_DEG_TYPE, LUBE_EFFECT, AC_EFFECT, FUEL_BALANCE, FUEL_YEAR, CO2_EFFECT, SRC_CO2_EFFECT FROM D_YEAR")

        ExecSql("ALTER TABLE [D_YEAR] DROP COLUMN [MIL_DEG_TYPE]")
        ExecSql("ALTER TABLE [D_YEAR] DROP COLUMN [LUBE_EFFECT]")
        ExecSql("ALTER TABLE [D_YEAR] DROP COLUMN [AC_EFFECT]")
        ExecSql("ALTER TABLE [D_YEAR] DROP COLUMN [FUEL_BALANCE]")
        ExecSql("ALTER TABLE [D_YEAR] DROP COLUMN [FUEL_YEAR]")
        ExecSql("ALTER TABLE [D_YEAR] DROP COLUMN [CO2_EFFECT]")
        ExecSql("ALTER TABLE [D_YEAR] DROP COLUMN [SRC_CO2_EFFECT]")

        ' SRC_CO2_EFFECT keeps this spelling here; Upgrader_5_4_30 checks for this name and
        ' renames it to SCR_CO2_EFFECT.
        ExecSql("CREATE TABLE [E_INPUT_YEARS] (
              [YEAR] smallint NOT NULL
            , [MIL_DEG_TYPE] smallint NULL
            , [LUBE_EFFECT] bit NULL
            , [AC_EFFECT] bit NULL
            , [FUEL_BALANCE] bit NULL
            , [FUEL_YEAR] smallint NULL
            , [CO2_EFFECT] bit NULL
            , [SRC_CO2_EFFECT] bit NULL
            )            
        ")
        ExecSql("ALTER TABLE [E_INPUT_YEARS] ADD CONSTRAINT [PK_E_INPUT_YEARS] PRIMARY KEY ([YEAR])")
        dt.TableName = "E_INPUT_YEARS"

        SetData(dt, True)
        dt.Dispose()
    End Sub

End Class

Public Class Upgrader_5_3_00
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only adds columns and creates E_FUEL_FAME; no existing data is read or rewritten in this
    ''' step.
    ''' </summary>
    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.3.0")

        'APP_SCHEMA Updates            
        UpdateDprojectTableAfter()
        UpdateEinputvehiclesTableAfter()
        UpdateHfuelbalanceTableAfter()
        CreateEfuelfameTableAfter()

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function

    Private Sub UpdateDprojectTableAfter()
        ExecSql("ALTER TABLE [D_PROJECT] ADD [ALL_YEARS] bit NULL")
    End Sub

    Private Sub UpdateEinputvehiclesTableAfter()
        ExecSql("ALTER TABLE [E_INPUT_VEHICLES] ADD [FLEET_MILEAGE_NEW] float NULL")
    End Sub

    Private Sub UpdateHfuelbalanceTableAfter()
        ' FLEET_MILEAGE_NEW on H_FUEL_BALANCE is the column that Upgrader_5_3_14 renames to
        ' FLEET_MILEAGE_FB.
        ExecSql("ALTER TABLE [H_FUEL_BALANCE] ADD [FLEET_MILEAGE_NEW] float NULL")
    End Sub

    ''' <summary>
    ''' Creates E_FUEL_FAME with an ENERGY_CONTENT column, which is the name Upgrader_5_3_16 renames
    ''' to FENERGY_CONTENT.
    ''' </summary>
    Private Sub CreateEfuelfameTableAfter()
        ExecSql("CREATE TABLE [E_FUEL_FAME] ([YEAR] smallint NOT NULL, [FAME] float NULL, [FAME_VALUE] float NULL, [ENERGY_CONTENT] float NULL)")
        ExecSql("ALTER TABLE [E_FUEL_FAME] ADD CONSTRAINT [PK_E_FUEL_FAME] PRIMARY KEY ([YEAR])")
    End Sub

End Class
