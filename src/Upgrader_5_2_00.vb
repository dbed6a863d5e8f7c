''' <summary>
''' Upgrades a user database to version 5.2.0. It reshapes NMVOC and fuel-effect columns, adds ETBE
''' content and non-exhaust emission tables, and widens the H_ENERGY_FUEL key by pollutant. It then
''' records the version in D_PROJECT. The steps run once, in this order, on a database already at
''' the previous schema.
''' </summary>
Public Class Upgrader_5_2_00
    Inherits UpgraderAbstract

    Public Overrides Function Upgrade() As VersionObj

        Dim version As New VersionObj("5.2.0")

        UpdateENmvocParamsAfter()

        CreateEFuelEtbeContentAfter()

        CreateHnonexhaustemissionsAfter()

        UpdateHEneryFuelTableAfter()

        UpdateCParamsFuelEffectTableAfter()

        ' Both the edit date and COPERT_VER are written, so the project row reflects this upgrade.
        SetEqualVersion(version.VerString)

        Return version
    End Function

    Private Sub UpdateENmvocParamsAfter()
        ' Changes the evap column names
        ExecSql("ALTER TABLE [E_PARAMS_NMVOC] DROP COLUMN [EVAP]")
        ' The old EVAP values are dropped, not copied, so both new columns start as NULL on every
        ' row.
        ExecSql("ALTER TABLE [E_PARAMS_NMVOC] ADD [EVAP_ETHANOL] float NULL")
        ExecSql("ALTER TABLE [E_PARAMS_NMVOC] ADD [EVAP_ETHER] float NULL")
    End Sub

    Private Sub CreateEFuelEtbeContentAfter()
        ExecSql("CREATE TABLE [E_FUEL_ETBE_CONTENT] ([YEAR] smallint NOT NULL, [ETBE_CONTENT] float NULL)")
        ExecSql("ALTER TABLE [E_FUEL_ETBE_CONTENT] ADD CONSTRAINT [PK_E_FUEL_ETBE_CONTENT] PRIMARY KEY ([YEAR])")
    End Sub

    Private Sub CreateHnonexhaustemissionsAfter()
        ' The four-part key allows one total per year, vehicle, pollutant and non-exhaust source.
        ExecSql("CREATE TABLE [H_NON_EXHAUST_EMISSIONS] ([YEAR] smallint NOT NULL, [VEH_ID] smallint NOT NULL, [POLLUTANT_ID] smallint NOT NULL, [NON_EXHAUST_ID] smallint NOT NULL, [TL_EMISSIONS] float NULL)")
        ExecSql("ALTER TABLE [H_NON_EXHAUST_EMISSIONS] ADD CONSTRAINT [PK_H_NON_EXHAUST_EMISSIONS] PRIMARY KEY ([YEAR], [VEH_ID], [POLLUTANT_ID], [NON_EXHAUST_ID])")
    End Sub

    Private Sub UpdateHEneryFuelTableAfter()
        ' The column must exist as NOT NULL before it can join a primary key; DEFAULT 5 fills
        ' existing rows so the ALTER succeeds.
        ExecSql("ALTER TABLE [H_ENERGY_FUEL] ADD [POLLUTANT_ID] smallint NOT NULL DEFAULT 5")
        ' The old key is dropped before the wider key is added, because a table holds only one
        ' primary key.
        ExecSql("ALTER TABLE [H_ENERGY_FUEL] DROP CONSTRAINT [PK_H_ENERGY_FUEL]")
        ' With POLLUTANT_ID in the key, a year, vehicle and fuel combination can hold one row per
        ' pollutant.
        ExecSql("ALTER TABLE [H_ENERGY_FUEL] ADD CONSTRAINT [PK_H_ENERGY_FUEL] PRIMARY KEY ([YEAR], [VEH_ID], [FUEL_FOSSILBIO_ID], [POLLUTANT_ID])")
        ' Every row, old or new, ends with POLLUTANT_ID 5.
        ExecSql("UPDATE [H_ENERGY_FUEL] SET [POLLUTANT_ID] = 5")
    End Sub

    ''' <summary>
    ''' The dropped GAS_BENZENE values are not kept anywhere.
    ''' </summary>
    Private Sub UpdateCParamsFuelEffectTableAfter()
        ' Changes column removed
        ExecSql("ALTER TABLE [E_PARAMS_FUEL_EFFECT] DROP COLUMN [GAS_BENZENE]")
    End Sub
End Class
