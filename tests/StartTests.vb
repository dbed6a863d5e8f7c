<Collection("app")>
Public Class StartTests
    Inherits OnFormsThread
    <Fact>
    Public Sub Start_loads_the_baseline_with_its_keys()
        Assert.True(BASE.tA_COUNTRY.Rows.Count >= 117)
        Assert.Equal({"VEH_ID"}, BASE.tB_VEHICLES.PrimaryKey.Select(Function(c) c.ColumnName))
        Assert.IsType(Of Short)(BASE.tB_VEHICLES.Rows(0)("VEH_ID"))
        ' Rows made at start-up from the fleet: one blend row per vehicle whose fuel has blends.
        Assert.True(BASE.tC_INPUT_VEHICLES_BLENDS.Rows.Count > 0)
        ' The split parts the grids edit, and the scratch table made in the working copy.
        Assert.True(BASE.tC_INPUT_VEHICLES_fleet.Rows.Count > 0)
        Assert.True(DATA_BASE.table_exists("H_FUEL_BALANCE", BASE.sqlce_con))
    End Sub
End Class
