''' <summary>
''' Wraps one project year. Its D_YEAR row supplies the label, actual year, entity and timestamps,
''' and its E_INPUT_YEARS row holds the run settings for that year. The constructor looks up both
''' rows and creates the input row if it is missing. Each setting setter writes its column, calls
''' AcceptChanges so nothing is left pending, and calls changed() only when the value really
''' differs, which stamps DATE_EDITED. Whether a run is due is found by comparing DATE_EDITED with
''' DATE_LAST_RUN and DATE_LAST_FUEL, which just_ran and just_ran_fuel set to that same stamp. Some
''' setters also reset project tables: mil_deg_type rebuilds or clears tE_PARAMS_MILDEG, and
''' switching fuel_balance off clears the fuel tables.
''' </summary>
Public Class year
    Private ReadOnly dataRowYear As DataRow
    Private ReadOnly dataRowYearInput As DataRow
    Private ReadOnly yearId As Short

    Public Sub New(ByVal yearId As Short)
        ' The check against BASE.tA_YEAR applies only in year mode; in both modes a D_YEAR row for
        ' the id must exist, since the found row is used without a null test.
        If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR AndAlso BASE.tA_YEAR.Rows.Find(yearId) Is Nothing Then
            Throw New Exception("This year does not exist")
        End If
        Me.yearId = yearId
        dataRowYear = PROJECT.tD_YEAR.Rows.Find(Me.yearId)
        dataRowYear.AcceptChanges()
        dataRowYearInput = PROJECT.tE_INPUT_YEARS.Rows.Find(Me.yearId)
        ' The input row is created and accepted here, so every setter below can rely on
        ' dataRowYearInput being present.
        If dataRowYearInput Is Nothing Then
            dataRowYearInput = PROJECT.tE_INPUT_YEARS.NewRow
            dataRowYearInput("YEAR") = Me.yearId
            PROJECT.tE_INPUT_YEARS.Rows.Add(dataRowYearInput)
        End If
        dataRowYearInput.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Reads every D_YEAR row, not only this year's; in entity mode keys 6036 and 8048 that both
    ''' hold ACTUAL_YEAR 2012 give a single 2012.
    ''' </summary>
    Public ReadOnly Property distinct_years As Short()
        Get
            Dim years As Short() = New Short(-1) {}
            For Each year As Short In PROJECT.tD_YEAR.AsEnumerable.Select(Function(row) row.Field(Of Short)("ACTUAL_YEAR")).Distinct
                array_insert(years, year)
            Next
            Return years
        End Get
    End Property
    ''' <summary>
    ''' Returns -1 when ENTITY_ID is DBNull, which is how year-mode rows are written by
    ''' add_years_to_base.
    ''' </summary>
    Public ReadOnly Property entity_ID As Short
        Get
            If dataRowYear("ENTITY_ID") IsNot DBNull.Value Then
                Return Convert.ToInt16(dataRowYear("ENTITY_ID"))
            Else
                Return -1
            End If
        End Get

    End Property
    Public ReadOnly Property year_ID As Short
        Get
            Return yearId
        End Get
    End Property
    Public ReadOnly Property label As String
        Get
            Return Convert.ToString(dataRowYear("LABEL"))
        End Get
    End Property
    Public ReadOnly Property year_actual As Short
        Get
            Return Convert.ToInt16(dataRowYear("ACTUAL_YEAR"))
        End Get
    End Property
    ''' <summary>
    ''' A DBNull date comes back as Nothing, which for DateTime is DateTime.MinValue; the setters
    ''' below turn Nothing back into DBNull, so MinValue round-trips as "not set".
    ''' </summary>
    Public ReadOnly Property date_added As DateTime
        Get
            If dataRowYear("DATE_ADDED") IsNot DBNull.Value Then
                Return Convert.ToDateTime(dataRowYear("DATE_ADDED"))
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Property date_last_run_fuel As DateTime
        Get
            If dataRowYear("DATE_LAST_FUEL") IsNot DBNull.Value Then
                Return Convert.ToDateTime(dataRowYear("DATE_LAST_FUEL"))
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As DateTime)
            If value = Nothing Then
                dataRowYear("DATE_LAST_FUEL") = DBNull.Value
            Else
                dataRowYear("DATE_LAST_FUEL") = value
            End If
            dataRowYear.AcceptChanges()
        End Set
    End Property
    Public Property date_last_run As DateTime
        Get
            If dataRowYear("DATE_LAST_RUN") IsNot DBNull.Value Then
                Return Convert.ToDateTime(dataRowYear("DATE_LAST_RUN"))
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As DateTime)
            If value = Nothing Then
                dataRowYear("DATE_LAST_RUN") = DBNull.Value
            Else
                dataRowYear("DATE_LAST_RUN") = value
            End If
            dataRowYear.AcceptChanges()
        End Set
    End Property
    Public Property date_edited As DateTime
        Get
            If dataRowYear("DATE_EDITED") IsNot DBNull.Value Then
                Return Convert.ToDateTime(dataRowYear("DATE_EDITED"))
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As DateTime)
            If value = Nothing Then
                dataRowYear("DATE_EDITED") = DBNull.Value
            Else
                dataRowYear("DATE_EDITED") = value
            End If
            dataRowYear.AcceptChanges()
        End Set
    End Property
    ''' <summary>
    ''' Defaults to FUEL_YEARS._1996 when the column is empty; a stored value is read as Int16 and
    ''' converted to the enum.
    ''' </summary>
    Public Property fuel_year As FUEL_YEARS
        Get
            If dataRowYearInput("FUEL_YEAR") IsNot DBNull.Value Then
                Return Convert.ToInt16(dataRowYearInput("FUEL_YEAR"))
            Else
                Return FUEL_YEARS._1996
            End If
        End Get
        Set(ByVal value As FUEL_YEARS)
            ' Because comparison happens only when the column is set, the first assignment always
            ' writes and marks the year changed, even when it assigns the default value; every
            ' setting setter below follows this pattern.
            If dataRowYearInput("FUEL_YEAR") Is DBNull.Value OrElse value <> Convert.ToInt16(dataRowYearInput("FUEL_YEAR")) Then
                dataRowYearInput("FUEL_YEAR") = value
                dataRowYearInput.AcceptChanges()
                changed()
            End If
        End Set
    End Property
    Public Property mil_deg_type As MILDEG_EFFECT
        Get
            If dataRowYearInput("MIL_DEG_TYPE") IsNot DBNull.Value Then
                ' Unlike the other getters, this one returns the stored column value without
                ' converting it.
                Return dataRowYearInput("MIL_DEG_TYPE")
            Else
                Return MILDEG_EFFECT.NO_EFFECT
            End If
        End Get
        Set(ByVal value As MILDEG_EFFECT)

            If dataRowYearInput("MIL_DEG_TYPE") Is DBNull.Value OrElse value <> Convert.ToInt16(dataRowYearInput("MIL_DEG_TYPE")) Then

                Dim milDegType As MILDEG_EFFECT = value
                dataRowYearInput("MIL_DEG_TYPE") = milDegType
                dataRowYearInput.AcceptChanges()

                ' NO_EFFECT clears the whole tE_PARAMS_MILDEG table, not only the rows for this
                ' year.
                If milDegType = MILDEG_EFFECT.NO_EFFECT Then


                    PROJECT.tE_PARAMS_MILDEG.Clear()
                Else

                    Dim tRow, row As DataRow
                    ' Parameter rows come from BASE.tB_PARAMS_MILDEG_VALUES for the chosen type.
                    ' Each is matched in tE_PARAMS_MILDEG by vehicle and pollutant only, so an
                    ' existing row for that pair is overwritten and restamped with this year.
                    Dim vals() As DataRow = BASE.tB_PARAMS_MILDEG_VALUES.Select("MILDEG_ID = " & CInt(milDegType))
                    For i As Integer = 0 To vals.Length - 1
                        tRow = vals(i)
                        row = PROJECT.tE_PARAMS_MILDEG.Rows.Find({tRow("VEH_ID"), _
                                                                  tRow("POLLUTANT_ID")})
                        If row Is Nothing Then
                            row = PROJECT.tE_PARAMS_MILDEG.NewRow
                        End If
                        row("YEAR") = yearId
                        row("POLLUTANT_ID") = tRow("POLLUTANT_ID")
                        row("VEH_ID") = tRow("VEH_ID")
                        row("KM19_AM") = tRow("KM19_AM")
                        row("KM19_BM") = tRow("KM19_BM")
                        row("KM63_AM") = tRow("KM63_AM")
                        row("KM63_BM") = tRow("KM63_BM")
                        row("MAX_MIL") = tRow("MAX_MIL")
                        If row.RowState = DataRowState.Detached Then
                            PROJECT.tE_PARAMS_MILDEG.Rows.Add(row)
                        End If
                    Next
                End If
                PROJECT.tE_PARAMS_MILDEG.AcceptChanges()
                changed()
            End If
        End Set
    End Property
    Public Property lube_effect As Boolean
        Get
            If dataRowYearInput("LUBE_EFFECT") IsNot DBNull.Value Then
                Return Convert.ToBoolean(dataRowYearInput("LUBE_EFFECT"))
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If dataRowYearInput("LUBE_EFFECT") Is DBNull.Value OrElse value <> Convert.ToBoolean(dataRowYearInput("LUBE_EFFECT")) Then
                dataRowYearInput("LUBE_EFFECT") = value
                dataRowYearInput.AcceptChanges()
                changed()
            End If
        End Set
    End Property
    Public Property scr_co2_effect As Boolean
        Get
            If dataRowYearInput("SCR_CO2_EFFECT") IsNot DBNull.Value Then
                Return Convert.ToBoolean(dataRowYearInput("SCR_CO2_EFFECT"))
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If dataRowYearInput("SCR_CO2_EFFECT") Is DBNull.Value OrElse value <> Convert.ToBoolean(dataRowYearInput("SCR_CO2_EFFECT")) Then
                dataRowYearInput("SCR_CO2_EFFECT") = value
                dataRowYearInput.AcceptChanges()
                changed()
            End If
        End Set
    End Property


    Public Property ac_effect As Boolean
        Get
            If dataRowYearInput("AC_EFFECT") IsNot DBNull.Value Then
                Return Convert.ToBoolean(dataRowYearInput("AC_EFFECT"))
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If dataRowYearInput("AC_EFFECT") Is DBNull.Value OrElse value <> Convert.ToBoolean(dataRowYearInput("AC_EFFECT")) Then
                dataRowYearInput("AC_EFFECT") = value
                dataRowYearInput.AcceptChanges()
                changed()
            End If
        End Set
    End Property
    Public Property no_evap As Boolean
        Get
            If dataRowYearInput("NO_EVAP") IsNot DBNull.Value Then
                Return Convert.ToBoolean(dataRowYearInput("NO_EVAP"))
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If dataRowYearInput("NO_EVAP") Is DBNull.Value OrElse value <> Convert.ToBoolean(dataRowYearInput("NO_EVAP")) Then
                dataRowYearInput("NO_EVAP") = value
                dataRowYearInput.AcceptChanges()
                changed()
            End If
        End Set
    End Property
    Public Property co2_effect As Boolean
        Get
            If dataRowYearInput("CO2_EFFECT") IsNot DBNull.Value Then
                Return Convert.ToBoolean(dataRowYearInput("CO2_EFFECT"))
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If dataRowYearInput("CO2_EFFECT") Is DBNull.Value OrElse value <> Convert.ToBoolean(dataRowYearInput("CO2_EFFECT")) Then
                dataRowYearInput("CO2_EFFECT") = value
                dataRowYearInput.AcceptChanges()
                changed()
            End If
        End Set
    End Property
    Public Property fuel_balance As Boolean
        Get
            If dataRowYearInput("FUEL_BALANCE") IsNot DBNull.Value Then
                Return Convert.ToBoolean(dataRowYearInput("FUEL_BALANCE"))
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If dataRowYearInput("FUEL_BALANCE") Is DBNull.Value OrElse value <> Convert.ToBoolean(dataRowYearInput("FUEL_BALANCE")) Then
                dataRowYearInput("FUEL_BALANCE") = value
                dataRowYearInput.AcceptChanges()
                ' Switching fuel balance off empties tH_FUEL and tH_FUEL_BALANCE completely;
                ' switching it on leaves both tables as they are.
                If Not value Then
                    PROJECT.tH_FUEL.Clear()
                    PROJECT.tH_FUEL_BALANCE.Clear()
                End If
                changed()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The dates are compared as text down to the second, so sub-second differences are ignored;
    ''' after just_ran both sides match, and a changed() call within the same second still leaves
    ''' this False.
    ''' </summary>
    Public ReadOnly Property has_changes_torun_fuel As Boolean
        Get
            Return Not date_edited.ToString("yyyy MM dd HH:mm:ss").Equals(date_last_run_fuel.ToString("yyyy MM dd HH:mm:ss"))
        End Get
    End Property
    Public ReadOnly Property has_changes_torun As Boolean
        Get
            Return Not date_edited.ToString("yyyy MM dd HH:mm:ss").Equals(date_last_run.ToString("yyyy MM dd HH:mm:ss"))
        End Get
    End Property
    ''' <summary>
    ''' An unset DATE_LAST_FUEL reads as MinValue, so this stays False until just_ran_fuel or
    ''' just_ran stamps it.
    ''' </summary>
    Public ReadOnly Property has_ran_fuel As Boolean
        Get
            Return Not date_last_run_fuel.ToString("yyyy MM dd HH:mm:ss").Equals(DateTime.MinValue.ToString("yyyy MM dd HH:mm:ss"))
        End Get
    End Property
    Public ReadOnly Property has_ran As Boolean
        Get
            Return Not date_last_run.ToString("yyyy MM dd HH:mm:ss").Equals(DateTime.MinValue.ToString("yyyy MM dd HH:mm:ss"))
        End Get
    End Property
    ''' <summary>
    ''' Stamps DATE_EDITED with the current time, then notifies PROJECT and refreshes the main menu
    ''' through review_menu(False).
    ''' </summary>
    Sub changed()
        date_edited = Now
        PROJECT.Changed()
        MAIN_FORM.review_menu(False)
    End Sub
    ''' <summary>
    ''' Setting the fuel stamp equal to the new DATE_EDITED makes has_changes_torun_fuel False,
    ''' while DATE_LAST_RUN keeps its old value.
    ''' </summary>
    Sub just_ran_fuel()
        date_edited = Now
        date_last_run_fuel = date_edited
    End Sub
    ''' <summary>
    ''' A full run stamps all three dates with one value, so both has_changes_torun and
    ''' has_changes_torun_fuel become False.
    ''' </summary>
    Sub just_ran()
        date_edited = Now
        date_last_run_fuel = date_edited
        date_last_run = date_edited
    End Sub

    ''' <summary>
    ''' Reads L_TRIP through row_funcs from the first BASE.tC_INPUT_TRIP row and the project table,
    ''' asking for the Original row version; the result does not depend on this year's id, and
    ''' t_trip works the same way for T_TRIP.
    ''' </summary>
    Public ReadOnly Property l_trip As Double
        Get
            Return Convert.ToDouble(PROJECT.row_funcs.get_proj_value(BASE.tC_INPUT_TRIP.Rows(0), PROJECT.tE_INPUT_TRIP, "L_TRIP", DataRowVersion.Original))
        End Get
    End Property
    Public ReadOnly Property t_trip As Double
        Get
            Return Convert.ToDouble(PROJECT.row_funcs.get_proj_value(BASE.tC_INPUT_TRIP.Rows(0), PROJECT.tE_INPUT_TRIP, "T_TRIP", DataRowVersion.Original))
        End Get
    End Property

End Class
