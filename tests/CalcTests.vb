''' <summary>
''' The calculation jobs (energy balance, year and all-years runs, factor overrides) on a project made
''' from the shipped baseline, then the rules they rest on.
''' </summary>
<Collection("app")>
Public Class CalcTests
    Inherits OnFormsThread
    ''' <summary>
    ''' These are the prefixes of the per-mode columns. Every mode loop below builds names such as
    ''' "R_HOT_FACTOR", "H_EMISSIONS", "OP_SHARE" or "PK_MIL_DEG_FACTOR" from them, so a table
    ''' without one of these columns makes the row indexer throw.
    ''' </summary>
    Private Shared ReadOnly modes As String() = {"OP", "PK", "R", "H"}

    ''' <summary>A new project with 2020 and 2021, the given vehicles (all when none) in both; 2020 active.</summary>
    Private Shared Sub NewProject(ParamArray vehicles As Short())
        ' With no arguments, vehicles is an empty array, not Nothing, because a ParamArray always
        ' receives an array.
        Workers.NewProject({2020S, 2021S}, vehicles)
    End Sub

    ''' <summary>Writes a value of the active year into a project table, as the input grids leave it.</summary>
    Private Shared Sub SetValue(table As DataTable, key As Object(), column As String, value As Object)
        Dim r = table.Rows.Find(key)
        If r Is Nothing Then
            r = table.NewRow()
            r("YEAR") = PROJECT.active_year.year_ID
            For i = 0 To key.Length - 1
                r(table.PrimaryKey(i)) = key(i)
            Next
            table.Rows.Add(r)
        End If
        r(column) = value
        ' AcceptChanges leaves the row Unchanged, so the written value counts as committed data
        ' rather than a pending edit for any code that looks at RowState or GetChanges.
        r.AcceptChanges()
    End Sub

    ''' <summary>The LPG bifuel car runs 40% of its mileage on LPG.</summary>
    Private Shared Sub SetBifuelShares()
        ' Vehicles 9 and 20009 get identical rows, and the two shares sum to 1 (0.6 + 0.4). 20009
        ' is also the vehicle whose hot CO the first calculation test expects above zero.
        For Each veh As Short In {9, 20009}
            SetValue(PROJECT.tE_INPUT_VEHICLES_BIFUELS, {veh, CShort(2), CShort(4)}, "1_BIFUEL_PERC", 0.6)
            SetValue(PROJECT.tE_INPUT_VEHICLES_BIFUELS, {veh, CShort(2), CShort(4)}, "2_BIFUEL_PERC", 0.4)
        Next
    End Sub

    ''' <summary>The sum over the driving modes of a results row (0 without a row).</summary>
    Private Shared Function Total(row As DataRow) As Double
        If row Is Nothing Then Return 0
        ' A DBNull mode counts as 0, so a partly filled row still totals: OP 1.5, PK DBNull, R 2
        ' and H 0.5 give 4.
        Return modes.Sum(Function(m) If(IsDBNull(row(m & "_EMISSIONS")), 0.0, CDbl(row(m & "_EMISSIONS"))))
    End Function

    Private Shared Function Total(emission As EMISSIONS, veh As Short, pollutant As POLLUTANTS) As Double
        ' The key values must follow tH_EMISSIONS' key order: emission type, vehicle, pollutant.
        ' The enums are passed as they are.
        Return Total(PROJECT.tH_EMISSIONS.Rows.Find({emission, veh, pollutant}))
    End Function

    ''' <summary>Energy use (EC, TJ) of the active year's vehicles on one fuel.</summary>
    Private Shared Function FuelUse(fuel As FUELS) As Double
        ' The filter fixes only the pollutant, so a vehicle's rows of every emission type add up.
        ' Each row's vehicle is built from its VEH_ID to compare the fuel.
        Return PROJECT.tH_EMISSIONS.Select("POLLUTANT_ID = 5").Where(Function(r) New vehicle(r("VEH_ID")).fuel.id = fuel).Sum(Function(r) Total(r))
    End Function

    Private Shared Function Consumption(fuelPrimaryId As Short) As Double
        ' A fuel id without a row makes Find return Nothing, and the indexer then throws. The
        ' Object cell is converted to Double implicitly.
        Return BASE.tC_PARAMS_FUEL_SPECS.Rows.Find(fuelPrimaryId)("FUEL_CONSUMPTION")
    End Function

    <Fact>
    Public Sub Calculate_emissions_gives_a_result_on_every_path()
        NewProject()
        ' The shares must be in place before calc_year, or the bifuel vehicle 20009 has no hot CO
        ' to check below.
        SetBifuelShares()
        With PROJECT.active_year
            ' These switches are needed for the A/C, lubricant and SCR rows to be above zero.
            ' mil_deg_type and fuel_year are what fill tF_CF_MIL_DEG and tF_CF_FUEL_EFFECTS, which
            ' are checked further down.
            .ac_effect = True : .lube_effect = True : .scr_co2_effect = True
            .mil_deg_type = MILDEG_EFFECT.WITHOUT_IM_EEFECT : .fuel_year = FUEL_YEARS._2005
        End With
        Assert.False(PROJECT.active_year.has_ran)
        ' calc_year only starts the work; Workers.Wait must return before any result table or
        ' Messages is read.
        PROJECT.calc_year() : Workers.Wait()
        ' An empty Messages is how these tests tell that no job reported an error.
        Assert.Empty(Workers.Messages)
        ' The Factors and Results menus follow this.
        Assert.True(PROJECT.active_year.has_ran)

        ' Hot (each equation, per-mode rows of the van, slopes and loads of the truck and bus, the
        ' LPG part of the bifuel car), cold, evaporation (car and motorcycle), A/C, lubricant, SCR.
        For Each k In {(EMISSIONS.HOT, 1, POLLUTANTS.CO), (EMISSIONS.HOT, 3, POLLUTANTS.NOx), (EMISSIONS.HOT, 5, POLLUTANTS.NOx),
                       (EMISSIONS.HOT, 1, POLLUTANTS.VOC), (EMISSIONS.HOT, 3, POLLUTANTS.TSP), (EMISSIONS.HOT, 6, POLLUTANTS.EC),
                       (EMISSIONS.HOT, 7, POLLUTANTS.EC), (EMISSIONS.HOT, 1, POLLUTANTS.CH4), (EMISSIONS.HOT, 20009, POLLUTANTS.CO),
                       (EMISSIONS.HOT, 3, POLLUTANTS.N2O), (EMISSIONS.HOT, 1, POLLUTANTS.NH3), (EMISSIONS.HOT, 6, POLLUTANTS.N2O),
                       (EMISSIONS.HOT, 3, POLLUTANTS.NO2), (EMISSIONS.HOT, 3, POLLUTANTS.BC), (EMISSIONS.HOT, 3, POLLUTANTS.OM),
                       (EMISSIONS.HOT, 1, POLLUTANTS.NMVOC), (EMISSIONS.HOT, 3, POLLUTANTS.CO2), (EMISSIONS.HOT, 3, POLLUTANTS.SO2),
                       (EMISSIONS.HOT, 1, POLLUTANTS.Pb), (EMISSIONS.COLD, 1, POLLUTANTS.CO), (EMISSIONS.COLD, 3, POLLUTANTS.PM25),
                       (EMISSIONS.COLD, 1, POLLUTANTS.CH4), (EMISSIONS.COLD, 1, POLLUTANTS.N2O), (EMISSIONS.COLD, 5, POLLUTANTS.CO2),
                       (EMISSIONS.EVAP, 1, POLLUTANTS.VOC), (EMISSIONS.EVAP, 8, POLLUTANTS.NMVOC), (EMISSIONS.AC, 2, POLLUTANTS.CO2),
                       (EMISSIONS.LUBE, 6, POLLUTANTS.LC), (EMISSIONS.LUBE, 6, POLLUTANTS.CO2), (EMISSIONS.SCR, 7, POLLUTANTS.CO2),
                       (EMISSIONS.TYRE, 7, POLLUTANTS.PM10), (EMISSIONS.BRAKE_WEAR, 8, POLLUTANTS.Copper),
                       (EMISSIONS.ROAD_ABRASION, 5, POLLUTANTS.TSP)}
            ' The message names the failing emission type, vehicle and pollutant, because all
            ' cases share one assertion.
            Assert.True(Total(k.Item1, CShort(k.Item2), k.Item3) > 0, $"{k.Item1} {k.Item2} {k.Item3}")
        Next
        ' Mileage degradation and fuel effect of the Euro 3 petrol car, NMVOC species, the ETBE and FAME
        ' parts of CO2, the aggregated results.
        Assert.True(PROJECT.tF_CF_MIL_DEG.Rows.Find({CShort(1), POLLUTANTS.CO})("OP_MIL_DEG_FACTOR") > 1.1)
        ' The precision of 3 means the fuel effect must differ from 1 after rounding to three
        ' decimals, for example 1.0004 would count as equal.
        Assert.NotEqual(1.0, CDbl(PROJECT.tF_CF_FUEL_EFFECTS.Rows.Find({CShort(1), POLLUTANTS.CO})("FUEL_EFFECTS_FACTOR")), 3)
        Assert.True(PROJECT.tF_CF_BETA_VEH.Select("VEH_ID = 3 AND BETA_FACTOR_VEH > 0").Length = 60)
        ' There is at least one positive NMVOC row for vehicle 1 per row of the tA_NMVOC species
        ' table.
        Assert.True(PROJECT.tH_NMVOC.Select("VEH_ID = 1 AND TL_NMVOC > 0").Length >= BASE.tA_NMVOC.Rows.Count)
        For Each part In {FUELS_FOSSILBIO.ETBE, FUELS_FOSSILBIO.FAME, FUELS_FOSSILBIO.BIOETHANOL, FUELS_FOSSILBIO.LUBE, FUELS_FOSSILBIO.SCR}
            ' part.ToString puts the failing fuel part into the message.
            Assert.True(PROJECT.tH_ENERGY_BREAKDOWN.Select("POLLUTANT_ID = 11 AND FUEL_FOSSILBIO_ID = " & part).Sum(Function(r) Total(r)) > 0, part.ToString)
        Next
        Assert.True(PROJECT.tI_EMISSIONS.Select("YEAR = 2020 AND EMISSION_ID = 1 AND POLLUTANT_ID = 1").Sum(Function(r) Total(r)) > 0)
        ' Every test shares the one started program of the "app" collection, so each one closes
        ' its project and waits before the next begins.
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Energy_balance_brings_the_fuel_use_to_the_statistical_consumption()
        NewProject()
        ' Copy takes a separate snapshot of the fleet inputs to compare against once the balance
        ' has run.
        Dim mileage = PROJECT.tE_INPUT_VEHICLES_fleet.Copy()
        PROJECT.active_year.fuel_balance = True
        PROJECT.calc_fuel_balanced() : Workers.Wait()
        Assert.Empty(Workers.Messages)
        ' There are exactly six rows of fuel results after the balance.
        Assert.Equal(6, PROJECT.tH_FUEL.Rows.Count)
        Assert.True(PROJECT.tH_FUEL_BALANCE.Rows.Find(CShort(3))("MILEAGE_FB") > 0)
        ' The user's inputs are left as they were.
        Assert.Equal(mileage.Rows.Count, PROJECT.tE_INPUT_VEHICLES_fleet.Rows.Count)

        PROJECT.calc_year() : Workers.Wait()
        Assert.Empty(Workers.Messages)
        ' The fuel use must match the summed consumption of fuel ids 1 and 5 within 0.1%: with 100
        ' and 20, it must lie between 119.88 and 120.12.
        Assert.InRange(FuelUse(FUELS.PETROL) / (Consumption(1) + Consumption(5)), 0.999, 1.001)
        Assert.InRange(FuelUse(FUELS.DIESEL) / (Consumption(2) + Consumption(6)), 0.999, 1.001)
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Calculate_all_years_fills_every_year_and_cancel_restores_the_state_before()
        NewProject(1, 3)
        ' After an all-years run, the active year is back at the first year, 2020.
        PROJECT.calc_all_years() : Workers.Wait()
        Assert.Empty(Workers.Messages)
        Assert.Equal(2020, PROJECT.active_year.year_ID)
        Dim co = Function(y As Integer) PROJECT.tI_EMISSIONS.Select("EMISSION_ID = 1 AND POLLUTANT_ID = 1 AND YEAR = " & y).Sum(Function(r) Total(r))
        Dim before = co(2020)
        Assert.True(before > 0 AndAlso co(2021) > 0)

        ' Twice the stock, then a run cancelled once it has reached 2021: 2020 keeps its results.
        SetValue(PROJECT.tE_INPUT_VEHICLES_fleet, {CShort(1)}, "POPULATION", 2 * CDbl(BASE.tC_INPUT_VEHICLES.Rows.Find(CShort(1))("POPULATION")))
        ' There is no Wait here: the loop below drives the chain itself, so that it can cancel
        ' part way through.
        PROJECT.calc_all_years()
        ' The loop polls until the job chain is gone. DoEvents lets the worker's completion events
        ' run on this forms thread, and Sleep(1) keeps the loop from spinning.
        Do While PROJECT.workerChain IsNot Nothing
            Dim w = VARS.backworker
            ' active_year? guards the moment when no year is active. A Nothing comparison counts
            ' as False in If, so no cancel is sent then.
            If PROJECT.active_year?.year_ID = 2021 AndAlso w IsNot Nothing AndAlso w.IsBusy Then w.CancelAsync()
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop
        Workers.Wait()
        Assert.Equal(2020, PROJECT.active_year.year_ID)
        ' This must equal before, not twice it: nothing computed with the doubled stock during the
        ' cancelled run survives.
        Assert.Equal(before, co(2020))
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub A_factor_override_is_used_by_the_next_run_and_kept_on_save()
        NewProject(1)
        PROJECT.calc_year() : Workers.Wait()
        Dim hot = Total(EMISSIONS.HOT, 1, POLLUTANTS.CO)
        ' Factors > Hot shows the car's CO factors; the rural one is tripled and applied.
        Dim main As New Windows.Forms.Form With {.IsMdiContainer = True}
        main.Show()
        Dim form = FORMS.load_form(GetType(frm_factors_hot), main)
        Dim grid = CType(form.Controls.Find("copert_grid", True)(0), copert_grid)
        ' There is one row because the project holds only vehicle 1.
        Assert.Equal(1, grid.grid_view.RowCount)
        Dim factor = CDbl(grid.grid_view.GetRowCellValue(0, "R_HOT_FACTOR"))
        Assert.Equal(CDbl(PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(1), POLLUTANTS.CO})("R_HOT_FACTOR")), factor)
        ' Tripling the rural factor leaves the hot, urban-peak and highway factors as they were.
        grid.grid_view.SetRowCellValue(0, grid.grid_view.Columns("R_HOT_FACTOR"), 3 * factor)
        CType(form.Controls.Find("btn_ok", True)(0), Windows.Forms.Button).PerformClick()
        main.Close()
        ' The rural emission is read from the run before the override.
        Dim rural = CDbl(PROJECT.tH_EMISSIONS.Rows.Find({EMISSIONS.HOT, CShort(1), POLLUTANTS.CO})("R_EMISSIONS"))
        PROJECT.calc_year() : Workers.Wait()
        ' Emissions scale with the factor (see the per-mode check further down), so tripling the
        ' rural factor adds twice the old rural part: hot 10 and rural 4 give 18.
        Assert.Equal(hot + 2 * rural, Total(EMISSIONS.HOT, 1, POLLUTANTS.CO), 6)

        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "calc_override.cop")
        PROJECT.save_as(path) : Workers.Wait()
        PROJECT.close() : Workers.Wait()
        ' Reopening the saved project and selecting 2020 again shows that the override is stored
        ' in the .cop, not only held in memory.
        PROJECT.open(path) : Workers.Wait()
        PROJECT.year_funcs.Selects(2020) : Workers.Wait()
        PROJECT.calc_year() : Workers.Wait()
        Assert.Equal(hot + 2 * rural, Total(EMISSIONS.HOT, 1, POLLUTANTS.CO), 6)
        PROJECT.close() : Workers.Wait()
    End Sub
    <Fact>
    Public Sub Hot_factors_follow_their_equation_within_the_speed_limits_and_emissions_the_mode_shares()
        NewProject(1)
        ' Both speeds lie outside the 10 to 130 range, at 5 and 150, so the clamped values 10 and
        ' 130 are what the curves below are evaluated at.
        SetValue(PROJECT.tE_INPUT_VEHICLES_share, {CShort(1)}, "OP_SPEED", 5.0)
        SetValue(PROJECT.tE_INPUT_VEHICLES_share, {CShort(1)}, "H_SPEED", 150.0)
        PROJECT.calc_year() : Workers.Wait()
        Dim curves As New Dictionary(Of POLLUTANTS, Func(Of Double, Double)) From {
            {POLLUTANTS.CO, Function(v) 2 - 0.03 * v + 0.0002 * v * v},
            {POLLUTANTS.NOx, Function(v) (0.12 - 0.0005 * v + 0.000004 * v * v) / (1 + 0.02 * v + 0.0001 * v * v)},
            {POLLUTANTS.VOC, Function(v) 0.5 * v ^ -0.6}, {POLLUTANTS.PM, Function(v) 0.004 - 0.0006 * Math.Log(v)},
            {POLLUTANTS.EC, Function(v) 3.6 - 0.048 * v + 0.00032 * v * v}, {POLLUTANTS.CH4, Function(v) 60 * Math.Exp(-0.02 * v)}}
        ' Speeds below MIN_SPEED (10) and above MAX_SPEED (130) are brought into the range.
        Dim speeds As New Dictionary(Of String, Double) From {{"OP", 10}, {"PK", 15}, {"R", 65}, {"H", 130}}
        ' The expected values come from the baseline row, because NewProject leaves vehicle 1's
        ' stock, mileage and shares as they are in the baseline.
        Dim input = BASE.tC_INPUT_VEHICLES.Rows.Find(CShort(1))
        For Each c In curves
            Dim factor = PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(1), c.Key})
            For Each m In modes
                ' Each pollutant's factor must equal its curve at the mode's expected speed to
                ' nine decimals: at the highway speed of 130, CO is 2 - 3.9 + 3.38 = 1.48.
                Assert.Equal(c.Value(speeds(m)), CDbl(factor(m & "_HOT_FACTOR")), 9)
            Next
        Next
        ' A mode's hot emission is its factor times stock, mileage and the mode's share (kg).
        Dim co = PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(1), POLLUTANTS.CO})
        Dim hot = PROJECT.tH_EMISSIONS.Rows.Find({EMISSIONS.HOT, CShort(1), POLLUTANTS.CO})
        For Each m In modes
            ' A factor of 1.2 with stock 1000, mileage 10000 and share 0.3 gives 1.2 × 1000 ×
            ' 10000 × 0.3 / 1000 = 3600.
            Assert.Equal(co(m & "_HOT_FACTOR") * input("POPULATION") * input("MILEAGE") * input(m & "_SHARE") / 1000, CDbl(hot(m & "_EMISSIONS")), 3)
        Next

        ' Twice the stock gives twice the hot, cold, evaporative and non-exhaust emissions.
        Dim paths = {(EMISSIONS.HOT, POLLUTANTS.CO), (EMISSIONS.COLD, POLLUTANTS.CO), (EMISSIONS.EVAP, POLLUTANTS.VOC), (EMISSIONS.TYRE, POLLUTANTS.PM10)}
        ' These values are taken after the first run, so the ratio below compares two runs that
        ' differ only in stock.
        Dim before = paths.Select(Function(p) Total(p.Item1, 1, p.Item2)).ToArray()
        SetValue(PROJECT.tE_INPUT_VEHICLES_fleet, {CShort(1)}, "POPULATION", 2 * CDbl(input("POPULATION")))
        PROJECT.calc_year() : Workers.Wait()
        For i = 0 To paths.Length - 1
            ' The ratio must be exactly 2 to nine decimals, so each of these paths must be linear
            ' in the stock.
            Assert.Equal(2.0, Total(paths(i).Item1, 1, paths(i).Item2) / before(i), 9)
        Next
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub The_year_switches_turn_their_paths_on_and_off()
        NewProject(1, 2, 6)
        ' Type-approval data of the Euro 6 petrol car's registrations 2015-2020 for the CO2 correction.
        For y As Short = 2015 To 2020
            For Each c In {("SHARE_REG", 1 / 6), ("CAPACITY", 1400.0), ("MASS", 1250.0), ("CO2_TA", 120.0)}
                SetValue(PROJECT.tE_INPUT_CO2_CORRECTION, {CShort(2), y}, c.Item1, c.Item2)
            Next
        Next
        PROJECT.calc_year() : Workers.Wait()
        ' This is the rural EC factor of vehicle 2 before the CO2 correction is switched on. It is
        ' the base for the ratio checked after the second run.
        Dim fc = CDbl(PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(2), POLLUTANTS.EC})("R_HOT_FACTOR"))
        Dim on_paths = {(EMISSIONS.AC, CShort(1), POLLUTANTS.EC), (EMISSIONS.LUBE, CShort(6), POLLUTANTS.CO2), (EMISSIONS.SCR, CShort(6), POLLUTANTS.CO2)}
        ' With the year's default switches, A/C, lubricant and SCR give zero, while evaporation is
        ' on.
        Assert.All(on_paths, Sub(p) Assert.Equal(0.0, Total(p.Item1, p.Item2, p.Item3)))
        Assert.True(Total(EMISSIONS.EVAP, 1, POLLUTANTS.VOC) > 0)
        Assert.Equal(0, PROJECT.tF_CF_FUEL_EFFECTS.Rows.Count)

        With PROJECT.active_year
            ' no_evap turns evaporation off, and the other settings turn the A/C, lubricant, SCR
            ' and fuel-effect paths on.
            .ac_effect = True : .lube_effect = True : .scr_co2_effect = True : .no_evap = True : .fuel_year = FUEL_YEARS._2009
            .co2_effect = True
        End With
        PROJECT.calc_year() : Workers.Wait()
        ' The CO2 correction must lower the rural EC factor by between 10% and 50%.
        Assert.InRange(CDbl(PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(2), POLLUTANTS.EC})("R_HOT_FACTOR")) / fc, 0.5, 0.9)
        Assert.All(on_paths, Sub(p) Assert.True(Total(p.Item1, p.Item2, p.Item3) > 0, p.ToString()))
        Assert.Equal(0.0, Total(EMISSIONS.EVAP, 1, POLLUTANTS.VOC))
        Assert.Equal(4, PROJECT.tF_CF_FUEL_EFFECTS.Select("VEH_ID = 1").Length)
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Mileage_degradation_fuel_effect_slope_and_load_scale_the_hot_factor()
        NewProject(1, 6)
        PROJECT.calc_year() : Workers.Wait()
        ' ItemArray copies the values into a new array, so the next run cannot change this
        ' baseline.
        Dim co = PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(1), POLLUTANTS.CO}).ItemArray
        Dim fc = PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(6), POLLUTANTS.EC}).ItemArray

        ' The truck drives rural roads at +2% (row x1.4 against x1.1 on the level) and highways at
        ' full load (x1.25).
        PROJECT.active_year.mil_deg_type = MILDEG_EFFECT.WITHOUT_IM_EEFECT
        PROJECT.active_year.fuel_year = FUEL_YEARS._2005
        SetValue(PROJECT.tE_INPUT_VEHICLES_sloap_load, {CShort(6)}, "R_SLOPE_ID", CShort(5))
        SetValue(PROJECT.tE_INPUT_VEHICLES_sloap_load, {CShort(6)}, "H_LOAD", 0.9)
        PROJECT.calc_year() : Workers.Wait()
        Dim degradation = PROJECT.tF_CF_MIL_DEG.Rows.Find({CShort(1), POLLUTANTS.CO})
        Dim fuel_effect = CDbl(PROJECT.tF_CF_FUEL_EFFECTS.Rows.Find({CShort(1), POLLUTANTS.CO})("FUEL_EFFECTS_FACTOR"))
        Dim co2 = PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(1), POLLUTANTS.CO})
        Dim fc2 = PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(6), POLLUTANTS.EC})
        For Each m In modes
            ' One ordinal from the new row indexes both old arrays, which holds only while the
            ' table keeps its column order between runs.
            Dim i = co2.Table.Columns(m & "_HOT_FACTOR").Ordinal
            Assert.True(degradation(m & "_MIL_DEG_FACTOR") > 1)
            ' The hot factor is the unadjusted one times the mode's degradation factor times the
            ' fuel effect.
            Assert.Equal(co(i) * degradation(m & "_MIL_DEG_FACTOR") * fuel_effect, CDbl(co2(i)), 9)
            ' Only the truck's rural and highway factors change: a rural factor of 2.2 becomes 2.2
            ' × 1.4 / 1.1 = 2.8, and the urban modes keep their value.
            Assert.Equal(fc(i) * If(m = "R", 1.4 / 1.1, If(m = "H", 1.25 / 1.1, 1)), CDbl(fc2(i)), 9)
        Next
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub NMVOC_species_are_written_only_where_there_is_NMVOC()
        NewProject(6)
        PROJECT.calc_year() : Workers.Wait()
        Assert.Empty(Workers.Messages)
        ' The truck has hot NMVOC but no cold-start and no evaporation rows.
        Assert.True(Total(EMISSIONS.HOT, 6, POLLUTANTS.NMVOC) > 0)
        ' Find returns Nothing when there is no row, which is what the test needs for cold start
        ' and evaporation.
        Assert.Null(PROJECT.tH_EMISSIONS.Rows.Find({EMISSIONS.COLD, CShort(6), POLLUTANTS.NMVOC}))
        Assert.Null(PROJECT.tH_EMISSIONS.Rows.Find({EMISSIONS.EVAP, CShort(6), POLLUTANTS.NMVOC}))
        ' These two checks on the species table mirror the Find checks above: rows of emission
        ' type 1 only.
        Assert.NotEmpty(PROJECT.tH_NMVOC.Select("VEH_ID = 6 AND EMISSION_ID = 1"))
        Assert.Empty(PROJECT.tH_NMVOC.Select("VEH_ID = 6 AND EMISSION_ID IN (2, 3)"))
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Mileage_degradation_limit_of_one_pollutant_leaves_the_others_alone()
        NewProject(1)
        PROJECT.active_year.mil_deg_type = MILDEG_EFFECT.WITHOUT_IM_EEFECT
        ' CO (the car's first degradation row) stops at 50000 km; NOx and VOC keep 160000 km.
        SetValue(PROJECT.tE_PARAMS_MILDEG, {CShort(1), CShort(POLLUTANTS.CO)}, "MAX_MIL", 50000.0)
        PROJECT.calc_year() : Workers.Wait()
        Assert.Empty(Workers.Messages)
        Dim co = PROJECT.tF_CF_MIL_DEG.Rows.Find({CShort(1), POLLUTANTS.CO})
        For Each pollutant In {POLLUTANTS.NOx, POLLUTANTS.VOC}
            Dim other = PROJECT.tF_CF_MIL_DEG.Rows.Find({CShort(1), pollutant})
            For Each m In modes
                ' The comparison is strict in each of the four modes, so the lower CO cap must
                ' keep CO's factor below those of NOx and VOC, which keep the higher cap.
                Assert.True(CDbl(other(m & "_MIL_DEG_FACTOR")) > CDbl(co(m & "_MIL_DEG_FACTOR")), $"{pollutant} {m}")
            Next
        Next
        PROJECT.close() : Workers.Wait()
    End Sub
End Class
