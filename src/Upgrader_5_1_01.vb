''' <summary>
''' Upgrades a user database to version 5.1.1. It runs a fixed sequence of schema statements and
''' then stamps the version into D_PROJECT. Each statement assumes the schema left by the previous
''' release: a CREATE TABLE fails if the table already exists, and an ADD fails if the column is
''' already there.
''' </summary>
Public Class Upgrader_5_1_01
    Inherits UpgraderAbstract

    Public Overrides Function Upgrade() As VersionObj
        Dim version As New VersionObj("5.1.1")

        UpdateExistingTables()

        CreateNewEntityTable()
        CreateNewSrcTableAfter()

        UpdateEInputTableAfter()

        UpdateEco2InputTableAfter()

        ' Sets the other version to the same version.
        SetEqualVersion(version.VerString)

        Return version
    End Function

    Private Sub UpdateExistingTables()
        ' The fuel blends table is dropped and recreated rather than altered, so any rows it held
        ' are lost; the new key is YEAR, FUEL_ID, SEGMENT_ID.
        ExecSql("DROP TABLE E_PARAMS_DEFAULT_FUELBLENDS")
        ExecSql("CREATE TABLE E_PARAMS_DEFAULT_FUELBLENDS ([YEAR] smallint NOT NULL, [FUEL_ID] smallint NOT NULL, [SEGMENT_ID] smallint NOT NULL, [1_BLEND_ID] smallint NULL, [2_BLEND_ID] smallint NULL, [BLEND_PERC] float NULL)")
        ExecSql("ALTER TABLE [E_PARAMS_DEFAULT_FUELBLENDS] ADD CONSTRAINT [PK_E_PARAMS_DEFAULT_FUELBLENDS] PRIMARY KEY ([YEAR], [FUEL_ID], [SEGMENT_ID])")
    End Sub

    Private Sub CreateNewEntityTable()
        ExecSql("CREATE TABLE [D_ENTITY] ([ENTITY_ID] smallint NOT NULL, [ENTITY_NAME] nvarchar(100) NOT NULL)")
        ExecSql("ALTER TABLE [D_ENTITY] ADD CONSTRAINT [PK_D_ENTITY] PRIMARY KEY ([ENTITY_ID])")
        ' The new D_YEAR columns here and below are nullable, so existing year rows stay valid
        ' without a value.
        ExecSql("ALTER TABLE [D_YEAR] ADD [ENTITY_ID] smallint NULL")
    End Sub

    Private Sub CreateNewSrcTableAfter()
        ' E_SRC_PARAMS allows one row per year and vehicle, enforced by the primary key added
        ' next.
        ExecSql("CREATE TABLE [E_SRC_PARAMS] ([YEAR] smallint NOT NULL, [VEH_ID] smallint NOT NULL, [SER_UC_PERC] float NULL)")
        ExecSql("ALTER TABLE [E_SRC_PARAMS] ADD CONSTRAINT [PK_E_SRC_PARAMS] PRIMARY KEY ([YEAR], [VEH_ID])")
        ExecSql("ALTER TABLE [D_YEAR] ADD [SRC_CO2_EFFECT] bit NULL")
    End Sub

    Private Sub UpdateEInputTableAfter()
        ' MILEAGE_NEW starts as NULL on every existing input row.
        ExecSql("ALTER TABLE [E_INPUT_VEHICLES] ADD [MILEAGE_NEW] float NULL")
    End Sub

    Private Sub UpdateEco2InputTableAfter()
        ExecSql("ALTER TABLE [E_INPUT_CO2_CORRECTION] ADD [TIME_EFFECT] float NULL")
    End Sub
End Class
