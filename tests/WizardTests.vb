Imports System.Windows.Forms

''' <summary>The New Run Wizard (J31) and AutoRun (J36), each from the main window as the user starts them.</summary>
<Collection("app")>
Public Class WizardTests
    Inherits OnFormsThread

    Private Shared Function NewMain() As frm_main
        If PROJECT.is_opened Then PROJECT.close() : Workers.Wait()
        Dim main As New frm_main()
        ' The first Show keeps the window hidden in console mode; children load only in a shown one.
        main.Show() : main.Show()
        Workers.Messages.Clear()
        Return main
    End Function

    Private Shared Function MenusEnabled(main As frm_main) As Boolean()
        Return main.MainMenuStrip.Items.OfType(Of ToolStripMenuItem)().Select(Function(i) i.Enabled).Distinct().ToArray()
    End Function

    ''' <summary>The CO of a year over all driving modes, as the results hold it.</summary>
    Private Shared Function CO(year As Short) As Double
        Return PROJECT.tI_EMISSIONS.Select("YEAR = " & year & " AND POLLUTANT_ID = 1").
            Sum(Function(r) {"OP", "PK", "R", "H"}.Sum(Function(m) If(IsDBNull(r(m & "_EMISSIONS")), 0.0, CDbl(r(m & "_EMISSIONS")))))
    End Function

    <Fact>
    Public Sub The_wizard_opens_its_steps_in_order_up_to_the_total_emissions()
        Dim main = NewMain()
        Try
            PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3, "Year") : Workers.Wait()
            main.MainMenuStrip.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "File").
                DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Create with Wizard").PerformClick()
            Dim wizard = main.MdiChildren.OfType(Of frm_wizard_create)().Single()
            Assert.Equal({False}, MenusEnabled(main))
            Dim stepForm = Function() CType(GetType(frm_wizard_create).GetField("form", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(wizard), Form)
            Dim ok = Sub() CType(stepForm().Controls.Find("btn_ok", True)(0), Button).PerformClick()

            ' Adding no year keeps the wizard at its first step; the step's button opens it again.
            wizard.btn_next.PerformClick()
            CType(stepForm(), frm_year_add).btn_cancel.PerformClick()
            wizard.btn_next.PerformClick()
            Assert.Null(stepForm())
            Assert.Equal({"Please add at least one Year."}, Workers.Messages)
            ' A click on the checked button unchecks it.
            Dim first = wizard.ui_buttons_1.Buttons(0).Properties
            Assert.True(first.Checked)
            first.Checked = False
            CType(stepForm(), frm_year_add).combo_year.EditValue = 2020S
            ok() : Workers.Wait()

            For Each t In {GetType(frm_year_select), GetType(frm_properties_env), GetType(frm_fuel_specs), GetType(frm_fuel_lube_specs), GetType(frm_fuel_consum),
                           GetType(frm_vehicles_stock), GetType(frm_vehicles_activity), GetType(frm_vehicles_circulation)}
                wizard.btn_next.PerformClick()
                Assert.IsType(t, stepForm())
                If t Is GetType(frm_fuel_consum) Then CType(stepForm(), frm_fuel_consum).toggle_apply.Checked = True
                If t Is GetType(frm_vehicles_stock) Then CType(stepForm(), frm_vehicles_stock).btn_check_all.PerformClick()
                ok() : Workers.Wait()
            Next
            Assert.Equal(2020S, PROJECT.active_year.year_ID)
            Assert.True(PROJECT.tE_VEHICLES.Rows.Count > 0)

            ' Energy balance and calculation open no window; the last step shows the total emissions.
            wizard.btn_next.PerformClick() : Workers.Wait()
            Assert.True(PROJECT.tH_FUEL_BALANCE.Rows.Count > 0)
            wizard.btn_next.PerformClick() : Workers.Wait()
            Assert.True(PROJECT.active_year.has_ran)
            Assert.True(CO(2020) > 0)
            wizard.btn_next.PerformClick()
            Assert.IsType(Of frm_emissions)(stepForm())
            Assert.False(wizard.btn_next.Enabled)
            Assert.Empty(Workers.Messages.Skip(1))

            Assert.Equal({False}, MenusEnabled(main))
            wizard.btn_close.PerformClick()
            Assert.Contains(True, MenusEnabled(main))
        Finally
            Workers.CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub AutoRun_recalculates_every_project_of_the_AutoRun_folder_and_saves_it_in_place()
        Dim main = NewMain()
        ' The Desktop the program reads is a folder of this test's own.
        Dim desktop = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "desk_" & Guid.NewGuid().ToString("N"))).FullName
        Dim files = {"a", "b"}.Select(Function(n) Path.Combine(Directory.CreateDirectory(Path.Combine(desktop, "AutoRun")).FullName, n & ".cop")).ToArray()
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop)
        Try
            ' Each project is calculated and saved, then its stock changes and it is saved without a new run.
            Dim stale As New Dictionary(Of String, Double)
            For i = 0 To 1
                PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3, "Year") : Workers.Wait()
                PROJECT.year_funcs.Add(New Short() {2020}) : Workers.Wait()
                PROJECT.year_funcs.Selects(2020) : Workers.Wait()
                PROJECT.vehicle_funcs.select_vehicles(New Short() {1, 3}, True, True) : Workers.Wait()
                PROJECT.calc_year() : Workers.Wait()
                stale(files(i)) = CO(2020)
                Dim veh = CShort(1 + 2 * i)
                Dim r = PROJECT.tE_INPUT_VEHICLES_fleet.Rows.Find(veh)
                If r Is Nothing Then
                    r = PROJECT.tE_INPUT_VEHICLES_fleet.NewRow()
                    r("YEAR") = 2020S : r("VEH_ID") = veh
                    PROJECT.tE_INPUT_VEHICLES_fleet.Rows.Add(r)
                End If
                r("POPULATION") = 3 * CDbl(BASE.tC_INPUT_VEHICLES.Rows.Find(veh)("POPULATION")) : r.AcceptChanges()
                PROJECT.save_as(files(i)) : Workers.Wait()
                PROJECT.close() : Workers.Wait()
            Next

            ' Ctrl+Shift+W in the main window opens AutoRun.
            Dim keyDown = GetType(frm_main).GetMethod("frm_main_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each k In {Keys.ControlKey, Keys.ShiftKey, Keys.W}
                keyDown.Invoke(main, {main, New KeyEventArgs(k)})
            Next
            Dim autorun = Application.OpenForms.OfType(Of AutoRun)().Single()
            Workers.Messages.Clear()
            autorun.AutoRunNoFuel.PerformClick() : Workers.Wait()
            Assert.Equal(1, Workers.Messages.Count)
            Assert.False(PROJECT.is_opened)

            For Each f In files
                PROJECT.open(f) : Workers.Wait()
                Dim co2020 = CO(2020)
                Assert.NotEqual(stale(f), co2020, 3)
                Assert.False(PROJECT.active_year.fuel_balance)
                ' What AutoRun saved is what a run of the saved inputs gives.
                PROJECT.year_funcs.Selects(2020) : Workers.Wait()
                PROJECT.calc_year() : Workers.Wait()
                Assert.Equal(CO(2020), co2020, 6)
                PROJECT.close() : Workers.Wait()
            Next

            ' With the fuel balance every year is balanced on its statistical consumption.
            Workers.Messages.Clear()
            autorun.AutoRunFuel.PerformClick() : Workers.Wait()
            Assert.Equal(1, Workers.Messages.Count)
            For Each f In files
                PROJECT.open(f) : Workers.Wait()
                Assert.True(PROJECT.active_year.fuel_balance)
                Assert.True(PROJECT.tH_FUEL_BALANCE.Rows.Count > 0)
                PROJECT.close() : Workers.Wait()
            Next
            autorun.Close()
        Finally
            Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Nothing)
            Workers.CloseMain(main)
            For Each f In files
                SETTINGS.remove_mru_item(f)
            Next
            Directory.Delete(desktop, True)
        End Try
    End Sub
End Class
