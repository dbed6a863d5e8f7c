' Rebuilds E_INPUT_VEHICLES_BLENDS, then stamps the project as version 5.3.11. All rows are read
' into memory first, because after the DROP that copy is the only source for the reinsert. The
' table is recreated without the blend id columns and keyed on year and vehicle. Each stored
' fossil-bio share is replaced by its complement before the rows are written back.
Imports System.Data

Public Class Upgrader_5_3_11
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        Dim returnVersionObj As New VersionObj("5.3.11")
        Update_E_INPUT_VEHICLES_BLENDS()
        SetEqualVersion(returnVersionObj.VerString)
        Return returnVersionObj
    End Function

    Private Sub Update_E_INPUT_VEHICLES_BLENDS()
        Dim dt_E_INPUT_VEHICLES_BLENDS As DataTable = GetData("SELECT * FROM E_INPUT_VEHICLES_BLENDS")
        dt_E_INPUT_VEHICLES_BLENDS.TableName = "E_INPUT_VEHICLES_BLENDS"
        ExecSql("DROP TABLE [E_INPUT_VEHICLES_BLENDS]")
        ExecSql("
            CREATE TABLE [E_INPUT_VEHICLES_BLENDS] (
                [YEAR] smallint NOT NULL
            , [VEH_ID] smallint NOT NULL
            , [1_FOSSILBIO_PERC] float NULL
            , [2_FOSSILBIO_PERC] float NULL
            , [1_BLEND_PERC] float NULL
            , [2_BLEND_PERC] float NULL
            )
        ")
        ExecSql("ALTER TABLE [E_INPUT_VEHICLES_BLENDS] ADD CONSTRAINT [PK_E_INPUT_VEHICLES_BLENDS] PRIMARY KEY ([YEAR],[VEH_ID])")

        dt_E_INPUT_VEHICLES_BLENDS.Columns.Remove("1_BLEND_ID")
        dt_E_INPUT_VEHICLES_BLENDS.Columns.Remove("2_BLEND_ID")
        ' Moving the two share columns to ordinals 2 and 3 matches the positions they take in the
        ' new CREATE TABLE.
        dt_E_INPUT_VEHICLES_BLENDS.Columns("1_FOSSILBIO_PERC").SetOrdinal(2)
        dt_E_INPUT_VEHICLES_BLENDS.Columns("2_FOSSILBIO_PERC").SetOrdinal(3)
        For Each dr As DataRow In dt_E_INPUT_VEHICLES_BLENDS.Rows
            If dr("1_FOSSILBIO_PERC") IsNot DBNull.Value Then
                ' Stores the complement of the share, so 0.2 becomes 0.8; null shares stay null.
                dr("1_FOSSILBIO_PERC") = 1 - CDbl(dr("1_FOSSILBIO_PERC"))
            End If
            If dr("2_FOSSILBIO_PERC") IsNot DBNull.Value Then
                dr("2_FOSSILBIO_PERC") = 1 - CDbl(dr("2_FOSSILBIO_PERC"))
            End If
        Next
        dt_E_INPUT_VEHICLES_BLENDS.AcceptChanges()

        SetData(dt_E_INPUT_VEHICLES_BLENDS, True)
        dt_E_INPUT_VEHICLES_BLENDS.Dispose()
    End Sub

End Class
