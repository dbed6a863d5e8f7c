''' <summary>
''' Computes a beta factor for each MONTHS value from the month's average temperature and
''' active_year.l_trip, and upserts it into tF_CF_BETA by month.
''' </summary>
Class calc_factors_beta
    Inherits kernel_base

    Sub New()


    End Sub

    Friend Overrides Sub calc()
        Dim factor As Double

        For Each MONTH_ID As MONTHS In System.Enum.GetValues(GetType(MONTHS))
            Dim month As New month(MONTH_ID)

            ' Linear in temperature, with both the intercept and the slope shifted by l_trip; e.g.
            ' l_trip 0 and temp_avg 10 give 0.6474 - 0.0974 = 0.55.
            factor = 0.6474 - 0.02545 * active_year.l_trip - (0.00974 - 0.000385 * active_year.l_trip) * month.temp_avg
            add_factor(MONTH_ID, factor)

        Next

    End Sub

    Private Sub add_factor(MONTH_ID As MONTHS, factor As Object)

        Dim row As DataRow

        row = tF_CF_BETA.Rows.Find(MONTH_ID)

        If row Is Nothing Then
            row = tF_CF_BETA.NewRow
            row("YEAR") = active_year.year_ID
            row("MONTH_ID") = MONTH_ID
        End If

        row("BETA_FACTOR") = factor

        If row.RowState = DataRowState.Detached Then tF_CF_BETA.Rows.Add(row)

        row.AcceptChanges()

    End Sub


End Class
