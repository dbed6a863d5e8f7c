''' <summary>Years and entities (J7–J13): add, select, close, copy, remove, add entity, the per-year switches.</summary>
<Collection("app")>
Public Class YearTests
    Inherits OnFormsThread
    ''' <summary>The env override (minimum temperature of the first month) of the active year, or Nothing.</summary>
    Private Shared Property MinTemp As Object
        Get
            ' Rows are matched on the first base month's MONTH_ID alone, not on YEAR, so the value
            ' read is whatever override the in-memory table holds for that month.
            Dim rows = PROJECT.tE_INPUT_MONTHS_env.Select("MONTH_ID = " & BASE.tC_INPUT_MONTHS_env.Rows(0)("MONTH_ID").ToString())
            Return If(rows.Length = 0, Nothing, rows(0)("MIN_TEMP"))
        End Get
        Set(value As Object)
            ' As a data form submits an edit: an accepted override row, and the year marked edited.
            Dim r = PROJECT.tE_INPUT_MONTHS_env.NewRow()
            r("YEAR") = PROJECT.active_year.year_ID : r("MONTH_ID") = BASE.tC_INPUT_MONTHS_env.Rows(0)("MONTH_ID") : r("MIN_TEMP") = value
            PROJECT.tE_INPUT_MONTHS_env.Rows.Add(r)
            ' Accepting the row keeps it from counting as a pending table change, and changed() on
            ' the next line then flags the active year as edited.
            PROJECT.tE_INPUT_MONTHS_env.AcceptChanges()
            PROJECT.active_year.changed()
        End Set
    End Property

    Private Shared Sub Selects(year As Short)
        ' Each selection is followed by Workers.Wait(), so the year is fully loaded before the
        ' next assertion reads its rows or flags.
        PROJECT.year_funcs.Selects(year) : Workers.Wait()
    End Sub

    Private Shared Function RowsInFile(table As String, year As Short) As Integer
        ' Reads from the database file through the project's connection, not the in-memory table,
        ' so the count shows only what selecting, closing or removing has written there.
        Return DATA_BASE.get_datatable("SELECT * FROM " & table & " WHERE YEAR = " & year, PROJECT.sqlce_con, table, Nothing, True).Rows.Count
    End Function

    <Fact>
    Public Sub Add_a_single_year_selects_it_and_a_copy_takes_its_data()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3) : Workers.Wait()
        PROJECT.year_funcs.Add(New Short() {2019}) : Workers.Wait()
        ' Adding exactly one year makes it the active year. Adding several leaves none active, as
        ' the next test checks.
        Assert.Equal(2019S, PROJECT.active_year.year_ID)
        MinTemp = -3.0
        ' The second argument names 2019 as the source, so the new years 2020 and 2021 start with
        ' 2019's override of -3.0.
        PROJECT.year_funcs.Add(New Short() {2020, 2021}, 2019) : Workers.Wait()
        Assert.Equal({2019S, 2020S, 2021S}, PROJECT.years)
        ' A plain year's label is its number as text.
        Assert.Equal("2021", PROJECT.tD_YEAR.Rows.Find(2021S)("LABEL"))
        Selects(2021)
        Assert.Equal(-3.0, MinTemp)
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Select_saves_the_year_left_and_close_keeps_its_edits()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3) : Workers.Wait()
        PROJECT.year_funcs.Add(New Short() {2019, 2020}) : Workers.Wait()
        ' Adding two years selects neither of them.
        Assert.Null(PROJECT.active_year)
        Selects(2019)
        MinTemp = 1.5
        Selects(2020)
        ' 2020 has no override of its own, so 1.5 set on 2019 does not show here.
        Assert.Null(MinTemp)
        MinTemp = 2.5
        PROJECT.year_funcs.Close() : Workers.Wait()
        Assert.Null(PROJECT.active_year)
        ' After Close, the in-memory input table is empty.
        Assert.Equal(0, PROJECT.tE_INPUT_MONTHS.Rows.Count)
        Selects(2020)
        Assert.Equal(2.5, MinTemp)
        Selects(2019)
        Assert.Equal(1.5, MinTemp)
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Copy_overwrites_only_the_chosen_years_and_remove_only_its_own()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3) : Workers.Wait()
        PROJECT.year_funcs.Add(New Short() {2018, 2019, 2020, 2021}) : Workers.Wait()
        For Each y As Short In {2018, 2021, 2019}
            Selects(y)
            ' This gives 2018 → -12, 2021 → -9 and 2019 → -11. The loop ends with 2018 active.
            MinTemp = CDbl(y - 2030)
        Next
        ' 2020 gets 2019's -11 and 2021's -9 is overwritten. 2018 is not a target, so it keeps
        ' -12.
        PROJECT.year_funcs.Copy(2019, New Short() {2020, 2021}) : Workers.Wait()
        Selects(2020)
        Assert.Equal(-11.0, MinTemp)
        Selects(2021)
        Assert.Equal(-11.0, MinTemp)
        Selects(2018)
        Assert.Equal(-12.0, MinTemp)

        ' The active year cannot be removed; another one can, and the rest keep their rows.
        PROJECT.year_funcs.Remove(New Short() {2018}) : Workers.Wait()
        ' 2018 is still active from the loop, so this removal is refused and the message is
        ' checked.
        Assert.Contains("Cannot remove active year.", Workers.Messages.Last())
        Selects(2019)
        PROJECT.year_funcs.Remove(New Short() {2018}) : Workers.Wait()
        Assert.Equal({2019S, 2020S, 2021S}, PROJECT.years)
        Assert.Equal(0, RowsInFile("E_INPUT_MONTHS", 2018))
        Assert.Equal(1, RowsInFile("E_INPUT_MONTHS", 2020))
        Assert.Equal(-11.0, MinTemp)
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Entities_get_a_row_per_year_and_leave_with_their_rows()
        ' Entity mode creates the project from a name and an entity label instead of a numeric ID.
        PROJECT.create("Testland", RUN_MODE.ENTITY, TIER_TYPE.TIER_3, "Region") : Workers.Wait()
        PROJECT.year_funcs.AddEntity(New List(Of Entity) From {New Entity("North")}, False) : Workers.Wait()
        PROJECT.year_funcs.Add(New Short() {2019, 2020}) : Workers.Wait()
        ' North is passed again alongside South, but the assertion below expects a single North
        ' row.
        PROJECT.year_funcs.AddEntity(New List(Of Entity) From {New Entity("North"), New Entity("South")}, True, New Short() {2019, 2020}) : Workers.Wait()
        Assert.Equal({"North", "South"}, PROJECT.tD_Entity.Rows.Cast(Of DataRow).Select(Function(r) r("ENTITY_NAME")))
        ' The entity-years get IDs 4038 and 4040 beside the plain years. 4040 is labelled "South ~
        ' 2020" and keeps 2020 as ACTUAL_YEAR.
        Assert.Equal({2019S, 2020S, 4038S, 4040S}, PROJECT.years)
        Assert.Equal("South ~ 2020", PROJECT.tD_YEAR.Rows.Find(4040S)("LABEL"))
        Assert.Equal(2020S, PROJECT.tD_YEAR.Rows.Find(4040S)("ACTUAL_YEAR"))

        ' Remove Year lists calendar years and greys the active entity-year's own.
        Selects(4040)
        Dim main As New frm_main()
        main.Show()
        Dim remove = DirectCast(FORMS.load_form(GetType(frm_remove), Nothing, New Object() {}, main.menu_year_remove.Name), frm_remove) : Workers.Wait()
        ' The dialog lists 2019 and 2020. 2020 is disabled because it is the actual year of the
        ' active entity-year 4040.
        Assert.Equal({True, False}, remove.check_years.Items.Select(Function(i) i.Enabled))
        Workers.Click(remove.pop_btn_check_all)
        ' Check-all leaves the disabled item unchecked.
        Assert.Equal({True, False}, remove.check_years.Items.Select(Function(i) i.CheckState = Windows.Forms.CheckState.Checked))
        remove.Close()

        Selects(4038)
        MinTemp = 9.0
        ' Selecting 2019 moves away from 4038, so its 9.0 override is saved. That makes the file
        ' count of zero after removal meaningful.
        Selects(2019)
        ' The entity-years are removed together with entity 2. This is allowed because 2019, not
        ' an entity-year, is active.
        PROJECT.year_funcs.RemoveEntity(New Short() {4038, 4040}, New Short() {2}) : Workers.Wait()
        Assert.Equal({"North"}, PROJECT.tD_Entity.Rows.Cast(Of DataRow).Select(Function(r) r("ENTITY_NAME")))
        Assert.Equal({2019S, 2020S}, PROJECT.years)
        Assert.Equal(0, RowsInFile("E_INPUT_MONTHS", 4038))
        Workers.CloseMain(main)
    End Sub

    <Fact>
    Public Sub Switches_are_kept_per_year_and_apply_for_all_years_writes_every_year()
        Dim saved = Path.Combine(Path.GetTempPath(), "year_switches.cop")
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3) : Workers.Wait()
        PROJECT.year_funcs.Add(New Short() {2018, 2019, 2020}) : Workers.Wait()
        Selects(2019)
        Using panel As New status_panel()
            panel.Enabled = True
            panel.refresh_status()
            panel.checkbox_ac.Checked = True
            Selects(2018)
            ' The AC switch set while 2019 was active applies only to 2019.
            Assert.False(PROJECT.active_year.ac_effect)
            Selects(2019)
            Assert.True(PROJECT.active_year.ac_effect)

            panel.refresh_status()
            PROJECT.save_as(saved) : Workers.Wait()
            Threading.Thread.Sleep(1100)
            ' Turning on all-years after a save must mark the project changed again.
            panel.checkbox_all_years.Checked = True
            Assert.True(PROJECT.has_changes)
            panel.checkbox_lube_oil.Checked = True
        End Using
        For Each y As Short In {2018, 2020}
            Selects(y)
            Assert.True(PROJECT.active_year.lube_effect)
            ' 2018 had AC off before, so its being on now shows that the all-years mode wrote the
            ' current switches to every year.
            Assert.True(PROJECT.active_year.ac_effect)
        Next
        PROJECT.year_funcs.change_flags(True) : Workers.Wait()
        Assert.True(PROJECT.active_year.no_evap)
        Selects(2019)
        ' 2020 is reselected after visiting 2019 to show that the no_evap flag was stored, not
        ' only held on the active object.
        Selects(2020)
        Assert.True(PROJECT.active_year.no_evap)
        PROJECT.close() : Workers.Wait()
        File.Delete(saved) : SETTINGS.remove_mru_item(saved)
    End Sub

    <Fact>
    Public Sub Add_year_with_every_year_taken_adds_nothing()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3) : Workers.Wait()
        ' Every year the base table offers is added, so the add dialog has nothing left to choose.
        Dim all = BASE.tA_YEAR.AsEnumerable().Select(Function(r) Convert.ToInt16(r("YEAR_ID"))).ToArray()
        PROJECT.year_funcs.Add(all) : Workers.Wait()
        Using f = DirectCast(FORMS.load_form(GetType(frm_year_add), Nothing), frm_year_add)
            f.btn_ok.PerformClick() : Workers.Wait()
        End Using
        ' Confirming the empty dialog must not add -1 as a year.
        Assert.DoesNotContain(-1S, PROJECT.years)
        PROJECT.close() : Workers.Wait()
    End Sub
End Class
