''' <summary>
''' The data forms (Properties, Fuel, Vehicles, Parameters) and the grid tools, run through the
''' forms and copert_grid as a user runs them: type into a cell, Apply, change year, save and
''' reopen; then the rules they rest on.
''' </summary>
<Collection("app")>
Public Class GridTests
    Inherits OnFormsThread
    Implements IDisposable

    ''' <summary>
    ''' The MDI parent for every form this class opens. xUnit builds a new instance for each test
    ''' and disposes it afterwards, so each test starts with a host of its own and no open children.
    ''' </summary>
    Private ReadOnly host As New Windows.Forms.Form With {.IsMdiContainer = True}
    ''' <summary>
    ''' A scratch folder for saved projects and exported files. Names are fixed, such as env.cop and
    ''' activity.csv, so a later run writes over the files of an earlier one.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "grid_tests")

    ''' <summary>A project with the years 2020 and 2021, 2020 active, the whole fleet selected.</summary>
    Public Sub New()
        ' CreateDirectory does nothing when the folder already exists, so repeated runs need no
        ' check.
        Directory.CreateDirectory(dir)
        host.Show()
        ' The tests below rest on this project's baseline values. Examples are 12 environment
        ' rows, a MAX_TEMP of 11 on row handle 2, and vehicle 2 included before the stock test
        ' removes it.
        Workers.NewProject({2020S, 2021S})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The children are disposed before the host that owns them.
        For Each f In host.MdiChildren
            f.Dispose()
        Next
        host.Dispose()
        ' Answer is set to OK before close, so any question Workers raises while the project
        ' closes gets OK.
        Workers.Answer = Windows.Forms.DialogResult.OK
        ' close runs in the background, and Wait blocks until it ends so the next test does not
        ' build its project over this one.
        PROJECT.close() : Workers.Wait()
    End Sub

    ''' <summary>
    ''' load_form loads the form's data in the background, so the Wait is needed before the returned
    ''' form's grid holds any rows.
    ''' </summary>
    Private Function Open(Of T As Windows.Forms.Form)() As T
        Dim f = FORMS.load_form(GetType(T), host) : Workers.Wait()
        Return DirectCast(f, T)
    End Function

    ''' <summary>
    ''' get_copert_grid returns an object whose GridControl sits inside the copert_grid, so its
    ''' Parent is cast back to reach the grid's own methods. The Hashtable passed is always new and
    ''' empty.
    ''' </summary>
    Private Shared Function Grid(f As Windows.Forms.Form) As copert_grid
        Return DirectCast(FORMS.get_copert_grid(f, New Hashtable).GridControl.Parent, copert_grid)
    End Function

    ''' <summary>
    ''' Returns the handle of the first row whose field equals value. First throws when nothing
    ''' matches, so a missing vehicle fails the test here. Equals on boxed values also compares
    ''' their types, so value must have the column's type: CShort(2) matches VEH_ID, but an Integer
    ''' 2 would match no row.
    ''' </summary>
    Private Shared Function Row(g As copert_grid, field As String, value As Object) As Integer
        Return Enumerable.Range(0, g.grid_view.RowCount).First(Function(i) g.grid_view.GetDataRow(i)(field).Equals(value))
    End Function

    ''' <summary>Types text into a cell's editor and posts it as Enter does; returns the error the grid shows
    ''' ("" when the value is taken).</summary>
    Private Shared Function TypeIn(g As copert_grid, rowHandle As Integer, field As String, text As String) As String
        ' The first child of grid_control is the DataGridView that holds the editor. The steps
        ' below drive it the way keystrokes would.
        Dim d = DirectCast(g.grid_control.Controls(0), Windows.Forms.DataGridView)
        ' Setting both the focused row and the focused column makes the target cell current before
        ' editing starts.
        g.grid_view.FocusedRowHandle = rowHandle
        g.grid_view.FocusedColumn = g.grid_view.Columns(field)
        ' BeginEdit(True) selects the existing text, so assigning Text replaces the old value
        ' instead of adding to it.
        d.BeginEdit(True)
        d.EditingControl.Text = text
        d.NotifyCurrentCellDirty(True)
        ' PostEditor returns True when the validator takes the value. EndEdit then closes the
        ' editor with that value kept.
        If g.grid_view.PostEditor() Then
            d.EndEdit()
            Return ""
        End If
        ' When the value is refused, the grid's message is on the cell's ErrorText and is read
        ' here. CancelEdit then puts the old value back, and EndEdit leaves edit mode so the next
        ' TypeIn can begin a fresh edit.
        Dim message = d.CurrentCell.ErrorText
        d.CancelEdit()
        d.EndEdit()
        Return message
    End Function

    ''' <summary>
    ''' Focus goes to the top-left cell (r1, f1), then the rectangle up to (r2, f2) is selected.
    ''' Paste, copy and reset start from the focused cell and act on the selection.
    ''' </summary>
    Private Shared Sub SelectCells(g As copert_grid, r1 As Integer, f1 As String, r2 As Integer, f2 As String)
        g.grid_view.ClearSelection()
        g.grid_view.FocusedRowHandle = r1
        g.grid_view.FocusedColumn = g.grid_view.Columns(f1)
        g.grid_view.SelectCells(r1, g.grid_view.Columns(f1), r2, g.grid_view.Columns(f2))
    End Sub

    ''' <summary>
    ''' Returns display text, so the grid's formatting shows up in the assertions: thousand
    ''' separators as in "180,000" and fractions as percents as in "50%".
    ''' </summary>
    Private Shared Function Shown(g As copert_grid, rowHandle As Integer, field As String) As String
        Return g.grid_view.GetRowCellDisplayText(rowHandle, field)
    End Function

    <Fact>
    Public Sub Environment_edit_is_the_years_override_through_year_change_save_and_reopen()
        Dim f = Open(Of frm_properties_env)()
        Dim g = Grid(f)
        ' There are 12 rows. Row handle 2 is the row that Apply stores under the key CShort(3),
        ' which is the key checked a few lines below.
        Assert.Equal(12, g.grid_view.RowCount)
        Assert.Equal("Max Temperature" & vbCrLf & "[°C]", g.grid_view.Columns("MAX_TEMP").Caption)
        Assert.Equal("11", Shown(g, 2, "MAX_TEMP"))
        ' An empty result means the validator took 17.5.
        Assert.Empty(TypeIn(g, 2, "MAX_TEMP", "17.5"))
        Assert.True(g.has_changes())
        ' Apply stores the edit and leaves the form open. OK closes the form afterwards.
        f.btn_apply.PerformClick()
        ' Only the edited row reaches the project table. The reset at the end of this test brings
        ' the table back to 0 rows, so the table holds overrides over the baseline.
        Assert.Equal(17.5, PROJECT.tE_INPUT_MONTHS_env.Rows.Find(CShort(3))("MAX_TEMP"))
        f.btn_ok.PerformClick()

        ' 2021 still shows the baseline 11, so the override belongs only to the year that was
        ' active when it was applied.
        PROJECT.year_funcs.Selects(2021) : Workers.Wait()
        Assert.Equal("11", Shown(Grid(Open(Of frm_properties_env)()), 2, "MAX_TEMP"))
        ' Single works here because OK closed the first form, leaving only the 2021 form open.
        host.MdiChildren.Single().Close()
        Dim file = Path.Combine(dir, "env.cop")
        PROJECT.save_as(file) : Workers.Wait()
        PROJECT.close() : Workers.Wait()
        PROJECT.open(file) : Workers.Wait()
        ' After reopening, 2020 is selected explicitly before its form is read.
        PROJECT.year_funcs.Selects(2020) : Workers.Wait()
        f = Open(Of frm_properties_env)()
        g = Grid(f)
        Assert.Equal("17.5", Shown(g, 2, "MAX_TEMP"))

        ' Reset to default values gives the baseline back and drops the override on OK.
        SelectCells(g, 2, "MAX_TEMP", 2, "MAX_TEMP")
        Click(g.pop_grid_btn_default)
        Assert.Equal("11", Shown(g, 2, "MAX_TEMP"))
        f.btn_ok.PerformClick()
        Assert.Equal(0, PROJECT.tE_INPUT_MONTHS_env.Rows.Count)
    End Sub

    <Fact>
    Public Sub Stock_configuration_sets_the_fleet_every_form_shows_for_one_or_all_years()
        Dim f = Open(Of frm_vehicles_stock)()
        Dim g = Grid(f)
        ' SetRowCellValue writes to the row directly, without the editor or its validator.
        g.grid_view.SetRowCellValue(Row(g, "VEH_ID", CShort(2)), "INCLUDE", False)
        ' With all years checked, the exclusion of vehicle 2 also reaches 2021, which is checked
        ' after the year switch below.
        f.check_all_years.Checked = True
        f.btn_ok.PerformClick() : Workers.Wait()
        Dim activity = Grid(Open(Of frm_vehicles_activity)())
        Assert.DoesNotContain(Enumerable.Range(0, activity.grid_view.RowCount), Function(i) activity.grid_view.GetDataRow(i)("VEH_ID").Equals(CShort(2)))
        ' The activity grid lists only the included vehicles, 8 rows here, and vehicle 2 is not
        ' among them.
        Assert.Equal(8, activity.grid_view.RowCount)
        activity.FindForm().Close()
        PROJECT.year_funcs.Selects(2021) : Workers.Wait()
        ' Find returns Nothing for vehicle 2 in 2021, which shows that check_all_years carried the
        ' exclusion into the other year.
        Assert.Null(PROJECT.tE_VEHICLES.Rows.Find(CShort(2)))
        Assert.NotNull(PROJECT.tE_VEHICLES.Rows.Find(CShort(1)))
        ' Selecting one vehicle with clear_others leaves only that vehicle in the year.
        PROJECT.vehicle_funcs.select_vehicles({CShort(1)}, False, True) : Workers.Wait()
        ' Assert.Equal compares the array and the query element by element, in order.
        Assert.Equal({CShort(1)}, PROJECT.tE_VEHICLES.AsEnumerable().Select(Function(r) r.Field(Of Short)("VEH_ID")))
    End Sub

    <Fact>
    Public Sub Circulation_shares_must_sum_to_one_before_Apply()
        Dim f = Open(Of frm_vehicles_circulation)()
        Dim g = Grid(f)
        Assert.Equal("Urban Peak", g.grid_view.Columns("PK_SHARE").Caption)
        Assert.Equal("Share", DirectCast(g.grid_view.Columns("PK_SHARE"), DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn).OwnerBand.Caption)
        ' MIN_MAX is shown as one text range rather than two numbers.
        Assert.Equal("10 - 130", Shown(g, 0, "MIN_MAX"))
        ' "50%" is taken as 0.5 even though the row's shares no longer sum to 1. The sum check is
        ' a row error and does not refuse the cell.
        Assert.Empty(TypeIn(g, 0, "R_SHARE", "50%"))
        Assert.Equal("Sum of vehicle share must equal to 100%.", g.grid_view.GetDataRow(0).RowError)
        ' Apply is refused while any row error stands, and the pending edit stays in the grid.
        f.btn_apply.PerformClick()
        Assert.Contains("Please correct all errors first.", Workers.Messages)
        Assert.True(g.has_changes())
        ' After this second edit the row error clears, since Apply below succeeds and stores
        ' R_SHARE as 0.5.
        Assert.Empty(TypeIn(g, 0, "H_SHARE", "10"))
        f.btn_apply.PerformClick()
        ' Shares are stored per vehicle, so the stored row is found by the grid row's VEH_ID.
        Assert.Equal(0.5, PROJECT.tE_INPUT_VEHICLES_share.Rows.Find(g.grid_view.GetDataRow(0)("VEH_ID"))("R_SHARE"))
    End Sub

    <Fact>
    Public Sub Fuel_specifications_and_a_parameter_table_store_their_overrides()
        Dim f = Open(Of frm_fuel_specs)()
        Dim g = Grid(f)
        Assert.Equal("Properties", DirectCast(g.grid_view.Columns("DENSITY"), DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn).OwnerBand.Caption)
        Assert.Empty(TypeIn(g, 0, "DENSITY", "750"))
        f.btn_ok.PerformClick()
        ' Rows(0) works because the one edited row is the only row stored.
        Assert.Equal(750.0, PROJECT.tE_PARAMS_FUEL_SPECS_specs.Rows(0)("DENSITY"))

        Dim p = Open(Of frm_params_hot)()
        Dim h = Grid(p)
        ' The guard ensures row handle 0 exists before TypeIn targets it.
        Assert.True(h.grid_view.RowCount > 0)
        Assert.Empty(TypeIn(h, 0, "ALPHA", "2.5"))
        p.btn_ok.PerformClick()
        Assert.Equal(2.5, PROJECT.tE_PARAMS_HOT.Rows(0)("ALPHA"))
    End Sub

    <Fact>
    Public Sub An_edit_of_a_bifuel_car_is_kept_for_its_second_fuel()
        Dim f = Open(Of frm_vehicles_activity)()
        Dim g = Grid(f)
        ' The POPULATION typed on vehicle 9 is then checked in the fleet row keyed 20009, the
        ' second fuel of the test's name.
        Assert.Empty(TypeIn(g, Row(g, "VEH_ID", CShort(9)), "POPULATION", "25000"))
        f.btn_ok.PerformClick()
        Assert.Equal(25000.0, PROJECT.tE_INPUT_VEHICLES_fleet.Rows.Find(CShort(20009))("POPULATION"))

        ' Bifuel Share shows the car once, and its split holds for both halves.
        Dim b = Open(Of frm_vehicles_bifuel_share)()
        Dim s = Grid(b)
        ' A count of 0 shows that 20009 has no row of its own in Bifuel Share.
        Assert.Equal(0, Enumerable.Range(0, s.grid_view.RowCount).Count(Function(i) s.grid_view.GetDataRow(i)("VEH_ID").Equals(CShort(20009))))
        Assert.Empty(TypeIn(s, Row(s, "VEH_ID", CShort(9)), "1_BIFUEL_PERC", "60%"))
        Assert.Empty(TypeIn(s, Row(s, "VEH_ID", CShort(9)), "2_BIFUEL_PERC", "40%"))
        b.btn_ok.PerformClick()
        ' Both values are 0.6, the first-fuel share typed on vehicle 9, so the order in which
        ' Select returns the two rows does not matter.
        Assert.Equal({0.6, 0.6}, PROJECT.tE_INPUT_VEHICLES_BIFUELS.Select("VEH_ID IN (9, 20009)").Select(Function(r) CDbl(r("1_BIFUEL_PERC"))))
    End Sub

    <Fact>
    Public Sub Main_fuels_set_the_blend_shares_of_the_fleet()
        Dim blends = Open(Of frm_vehicles_blend_share)()
        ' The button opens frm_vehicles_blend_share_default as another MDI child, which is found
        ' by type on the next line.
        blends.btn_set_main_fuels.PerformClick() : Workers.Wait()
        Dim main = host.MdiChildren.OfType(Of frm_vehicles_blend_share_default).Single()
        Assert.Equal("E5", main.combo_fuelblends_petrol.Text)
        main.combo_fuelblends_petrol.EditValue = CShort(3)
        ' The main-fuel change is made with no cells of the blend grid selected, which is the case
        ' the undo check below relies on.
        Grid(blends).grid_view.ClearSelection()
        main.btn_ok.PerformClick()
        ' The default blends table has a two-part key, the fuel and 2, so Find takes an array.
        Assert.Equal(CShort(3), PROJECT.tE_PARAMS_DEFAULT_FUELBLENDS.Rows.Find({CShort(FUELS.PETROL), CShort(2)})("1_BLEND_ID"))
        ' The small petrol car now runs on E10 as its first blend: 10% bio.
        Assert.Equal("10%", Shown(Grid(blends), Row(Grid(blends), "VEH_ID", CShort(1)), "1_FOSSILBIO_PERC"))
        ' Undo of the change made with no cells selected gives the E5 share back.
        Grid(blends).undo()
        Assert.Equal("5%", Shown(Grid(blends), Row(Grid(blends), "VEH_ID", CShort(1)), "1_FOSSILBIO_PERC"))
    End Sub

    <Fact>
    Public Sub The_validator_refuses_bad_values_with_its_message()
        Dim g = Grid(Open(Of frm_properties_env)())
        ' The lambda asserts the exact message that TypeIn returns for a refused value.
        Dim refused = Sub(rowHandle As Integer, field As String, text As String, message As String) Assert.Equal(message, TypeIn(g, rowHandle, field, text))
        refused(0, "HUMIDITY", "abc", "Input value was not in correct format.")
        ' HUMIDITY reads a bare number as a percent: "50" below is stored as 0.5, so "150" becomes
        ' 1.5 and falls outside 0 to 1.
        refused(0, "HUMIDITY", "150", "Please insert values between 0 and 1 (0% and 100%).")
        ' The cross-field rule refuses 9, so row 0's maximum temperature is below 9.
        refused(0, "MIN_TEMP", "9", "Minimum temperature cannot be greater than maximum.")
        ' An empty text counts as a null and is refused with its own message.
        refused(0, "HUMIDITY", "", "Null values are not allowed.")
        Assert.Empty(TypeIn(g, 0, "HUMIDITY", "50"))
        Assert.Equal(0.5, g.grid_view.GetDataRow(0)("HUMIDITY"))
        Dim trip = Grid(Open(Of frm_properties_trip)())
        ' validate_cell is called directly with a row, a text and a field. Its result is cast to
        ' Exception to read the message, which shows that it returns the refusal instead of
        ' throwing it.
        Assert.Equal("L Trip values must be between 0 and 20.", CType(trip.validate_cell(trip.grid_view.GetDataRow(0), "25", "L_TRIP"), Exception).Message)
        Dim techs = Grid(Open(Of frm_vehicles_tech_share)())
        ' The cell takes 70, and the row is then marked with the sum error instead.
        Assert.Empty(TypeIn(techs, Row(techs, "VEH_ID", CShort(2)), "1_TECH_PERC", "70"))
        Assert.Equal("Sum of technology share must equal to 100%.", techs.grid_view.GetDataRow(Row(techs, "VEH_ID", CShort(2))).RowError)
        ' An ETBE share typed and left for Apply, as a user clicks it, is refused and not stored.
        Dim etbeForm = Open(Of frm_fuel_share_etbe)()
        Dim etbe = Grid(etbeForm)
        Dim d = DirectCast(etbe.grid_control.Controls(0), Windows.Forms.DataGridView)
        etbe.grid_view.FocusedColumn = etbe.grid_view.Columns("ETBE")
        ' The text is typed but not posted. Focusing Apply before the click makes the grid
        ' validate the pending editor, as a real click would.
        d.Focus() : d.BeginEdit(True) : d.EditingControl.Text = "150%"
        etbeForm.btn_apply.Focus() : etbeForm.btn_apply.PerformClick()
        Assert.Equal("Please insert values between 0 and 1 (0% and 100%).", d.CurrentCell.ErrorText)
        Assert.Equal(0, PROJECT.tE_FUEL_ETBE.Rows.Count)
        ' HideEditor drops the refused editor, so TypeIn can begin a clean edit on the same cell.
        etbe.grid_view.HideEditor()
        Assert.Empty(TypeIn(etbe, 0, "ETBE", "5%"))
        etbeForm.btn_apply.PerformClick()
        Assert.Equal(0.05, PROJECT.tE_FUEL_ETBE.Rows(0)("ETBE"))
        ' The fuel properties of Advanced Specifications are fractions shown as percents.
        Dim advanced = Grid(Open(Of frm_fuel_specs_advanced)())
        Assert.Equal("50%", Shown(advanced, 0, "GAS_E100"))
        Assert.Empty(TypeIn(advanced, 0, "GAS_E100", "45%"))
        ' 45% is stored as 0.45, the same fraction scale on which the baseline's 0.5 shows as 50%.
        Assert.Equal(0.45, advanced.grid_view.GetDataRow(0)("GAS_E100"))
    End Sub

    <Fact>
    Public Sub Paste_of_several_cells_then_undo_redo_and_cancel()
        Dim f = Open(Of frm_vehicles_activity)()
        Dim g = Grid(f)
        ' A two-by-two block, with tabs between cells and line feeds between rows. Pasted from the
        ' focused cell, it fills POPULATION and the next column, MILEAGE, for rows 1 and 2.
        Windows.Forms.Clipboard.SetText("1000" & vbTab & "2000" & vbLf & "3000" & vbTab & "4000" & vbLf)
        SelectCells(g, 1, "POPULATION", 1, "POPULATION")
        Click(g.pop_grid_btn_paste)
        Assert.Equal({"1,000", "2,000", "3,000", "4,000"}, {Shown(g, 1, "POPULATION"), Shown(g, 1, "MILEAGE"), Shown(g, 2, "POPULATION"), Shown(g, 2, "MILEAGE")})
        ' Four cells on two vehicle rows give two stored rows, one per edited row.
        Assert.Equal(2, PROJECT.tE_INPUT_VEHICLES_fleet.Rows.Count)
        ' Undo reverts the whole paste as one step. Row 1 goes back to the baseline 180,000 and no
        ' rows remain stored.
        g.undo()
        Assert.Equal("180,000", Shown(g, 1, "POPULATION"))
        Assert.Equal(0, PROJECT.tE_INPUT_VEHICLES_fleet.Rows.Count)
        g.redo()
        Assert.Equal("3,000", Shown(g, 2, "POPULATION"))
        SelectCells(g, 1, "EURO_ID", 2, "POPULATION")
        Click(g.pop_grid_btn_copy_headers)
        ' Copy with headers quotes the captions, including Stock's line break, and the text cells.
        ' Numbers are written bare and without the display's thousand separator.
        Assert.Equal("""Euro Standard""" & vbTab & """Stock" & vbCrLf & "[n]""" & vbCrLf & """Euro 6""" & vbTab & "1000" & vbCrLf & """Euro 5""" & vbTab & "3000", Windows.Forms.Clipboard.GetText())
        ' A paste onto a read-only column is refused; Cancel changes gives the defaults back.
        SelectCells(g, 1, "EURO_ID", 1, "EURO_ID")
        Click(g.pop_grid_btn_paste)
        ' The refused paste onto EURO_ID leaves the redone 3,000 in place.
        Assert.Equal("3,000", Shown(g, 2, "POPULATION"))
        SelectCells(g, 1, "POPULATION", 2, "MILEAGE")
        Click(g.pop_grid_btn_cancel)
        Assert.Equal("150,000", Shown(g, 2, "POPULATION"))
        ' Cancel on the selection brings back the baseline 150,000. With nothing else edited,
        ' has_changes becomes False.
        Assert.False(g.has_changes())
    End Sub

    <Fact>
    Public Sub Export_to_each_format_imports_back_and_a_bad_file_is_refused()
        Dim f As Windows.Forms.Form = Open(Of frm_vehicles_activity)()
        Dim g = Grid(f)
        Dim r = Row(g, "VEH_ID", CShort(3))
        ' Each worker gets the grid's baseline and project tables and the form's caption. Init
        ' starts the worker and Wait blocks until it ends.
        Dim run = Sub(w As worker_base_imp_exp)
                      w.base_table = g.baseline_table
                      w.proj_table = g.project_table
                      w.form_name = f.Text
                      w.initial_filter = ""
                      w.Init() : Workers.Wait()
                  End Sub
        For Each t In {EXPORT_TABLE_TYPE.EXCEL_2010, EXPORT_TABLE_TYPE.EXCEL_2003, EXPORT_TABLE_TYPE.CSV}
            ' Indexing the extension array by t needs the three enum values to be 0, 1 and 2, in
            ' this order.
            Dim file = Path.Combine(dir, "activity." & {"xlsx", "xls", "csv"}(t))
            Assert.Empty(TypeIn(g, r, "POPULATION", "123456"))
            run(New worker_table_export With {.file_path = file, .file_type_table = t, .export_cols = g.grid_view.VisibleColumns.Select(Function(c) c.FieldName).ToArray()})
            ' The value is overwritten with 1 after the export, so getting 123456 back proves that
            ' the import restored it.
            Assert.Empty(TypeIn(g, r, "POPULATION", "1"))
            run(New worker_table_import With {.file_path = file, .file_type_table = t})
            Assert.Equal(123456.0, g.grid_view.GetDataRow(r)("POPULATION"))
            Assert.Empty(Workers.Messages)
        Next
        Dim csv = Path.Combine(dir, "activity.csv")
        ' In the CSV, text fields are quoted and numbers are written bare.
        Assert.Contains("""Passenger Cars"",""Diesel"",""Medium"",""Euro 5"",123456,16000,110000,", IO.File.ReadAllLines(csv))
        ' Replacing the number with "lots" leaves a value that cannot be parsed, so the import
        ' below ends in an error message.
        IO.File.WriteAllText(csv, IO.File.ReadAllText(csv).Replace("123456", "lots"))
        run(New worker_table_import With {.file_path = csv, .file_type_table = EXPORT_TABLE_TYPE.CSV})
        Assert.Contains(Workers.Messages, Function(m) m.StartsWith("Error while importing."))
        ' Year > Close leaves the forms open; an edited file imported then has no year to go to.
        f = Open(Of frm_properties_env)() : g = Grid(f)
        Assert.Empty(TypeIn(g, 2, "MAX_TEMP", "17.5"))
        run(New worker_table_export With {.file_path = csv, .file_type_table = EXPORT_TABLE_TYPE.CSV, .export_cols = g.grid_view.VisibleColumns.Select(Function(c) c.FieldName).ToArray()})
        ' The pending 17.5 is dropped before the year closes, so the grid shows 11 again.
        g.cancel_changes(False)
        PROJECT.year_funcs.Close() : Workers.Wait()
        Workers.Messages.Clear()
        run(New worker_table_import With {.file_path = csv, .file_type_table = EXPORT_TABLE_TYPE.CSV})
        Assert.Contains(Workers.Messages, Function(m) m.Contains("Please select a valid year."))
        ' The refused import changes nothing in the open form.
        Assert.Equal("11", Shown(g, 2, "MAX_TEMP"))
    End Sub

    <Fact>
    Public Sub Every_data_form_shows_rows_and_takes_back_its_own_export()
        For Each t In {GetType(frm_properties_env), GetType(frm_properties_trip), GetType(frm_fuel_specs), GetType(frm_fuel_specs_advanced), GetType(frm_fuel_lube_specs),
                       GetType(frm_fuel_consum), GetType(frm_fuel_rvp), GetType(frm_fuel_share_etbe), GetType(frm_fuel_share_fame), GetType(frm_vehicles_activity),
                       GetType(frm_vehicles_circulation), GetType(frm_vehicles_evaporation), GetType(frm_vehicles_driving), GetType(frm_vehicles_axles), GetType(frm_scr_usage),
                       GetType(frm_vehicles_ac), GetType(frm_vehicles_tech_share), GetType(frm_vehicles_blend_share), GetType(frm_vehicles_bifuel_share),
                       GetType(frm_vehicles_CO2_correction), GetType(frm_params_hot), GetType(frm_params_cold), GetType(frm_params_ac), GetType(frm_params_mildeg),
                       GetType(frm_params_lube), GetType(frm_params_nmvoc), GetType(frm_params_CH4_cold), GetType(frm_params_n2onh3), GetType(frm_params_NO2_NOx),
                       GetType(frm_params_EC_OM_PM), GetType(frm_params_beta_cor), GetType(frm_params_eff)}
            Dim f = FORMS.load_form(t, host) : Workers.Wait()
            Dim g = Grid(f)
            ' The assertion message names the form that fails.
            Assert.True(g.grid_view.RowCount > 0, t.Name & " shows no rows")
            Dim file = Path.Combine(dir, t.Name & ".csv")
            Dim export As New worker_table_export With {.file_path = file, .file_type_table = EXPORT_TABLE_TYPE.CSV, .base_table = g.baseline_table, .proj_table = g.project_table,
                .form_name = f.Text, .initial_filter = "", .export_cols = g.grid_view.VisibleColumns.Select(Function(c) c.FieldName).ToArray()}
            export.Init() : Workers.Wait()
            Dim import As New worker_table_import With {.file_path = file, .file_type_table = EXPORT_TABLE_TYPE.CSV, .base_table = g.baseline_table, .proj_table = g.project_table}
            import.Init() : Workers.Wait()
            ' The messages are joined into the assertion text, so a failure shows what the import
            ' reported.
            Assert.True(Workers.Messages.Count = 0, t.Name & ": " & String.Join(" ", Workers.Messages))
            ' This drops whatever the import left pending before the form closes and the next form
            ' type loads.
            g.cancel_changes(False)
            f.Close()
        Next
    End Sub
End Class
