''' <summary>Project files (J2–J6): create, rename, open, save, upgrade, and the checks on opening.</summary>
<Collection("app")>
Public Class ProjectTests
    Inherits OnFormsThread
    Implements IDisposable
    ''' <summary>
    ''' Shared, so Dispose can reach the files made through the shared SavedProject as well. It is
    ''' cleared after each test's cleanup.
    ''' </summary>
    Private Shared ReadOnly made As New List(Of String)

    Private Shared Function TempCop() As String
        ' The "N" format gives 32 hex digits without hyphens, so every call gives a new file name.
        made.Add(Path.Combine(Path.GetTempPath(), "proj_" & Guid.NewGuid().ToString("N") & ".cop"))
        Return made.Last()
    End Function

    ''' <summary>The files a test made leave the disk and the recent list.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In made
            ' Opening a file puts it at the top of the recent list, so it is removed there too.
            ' File.Delete does not throw for a path that was never written.
            SETTINGS.remove_mru_item(f)
            File.Delete(f)
        Next
        made.Clear()
    End Sub

    ''' <summary>A saved Year-mode project with the years given and nothing open afterwards.</summary>
    Friend Shared Function SavedProject(ParamArray years() As Short) As String
        Dim cop = TempCop()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3) : Workers.Wait()
        ' With no years given, the project keeps none, since create starts with an empty year
        ' list.
        If years.Length > 0 Then PROJECT.year_funcs.Add(years) : Workers.Wait()
        PROJECT.save_as(cop) : Workers.Wait()
        ' The project is closed so the caller can open the file itself.
        PROJECT.close() : Workers.Wait()
        Return cop
    End Function

    ''' <summary>Runs SQL on the database inside a .cop, as an older or foreign program would have left it.</summary>
    Private Shared Sub Rewrite(cop As String, ParamArray sqls() As String)
        Dim dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Using z = Ionic.Zip.ZipFile.Read(cop)
            z.ExtractAll(dir)
        End Using
        ' The project database is the copuser.saf entry, opened here as a SQL Server CE file.
        Using con As New System.Data.SqlServerCe.SqlCeConnection("Data Source=" & Path.Combine(dir, "copuser.saf"))
            con.Open()
            For Each s In sqls
                Using cmd As New System.Data.SqlServerCe.SqlCeCommand(s, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' The old archive is deleted and a new one is written holding only the rewritten
        ' copuser.saf at its root, the same single entry a saved project has.
        File.Delete(cop)
        Using z As New Ionic.Zip.ZipFile()
            z.AddFile(Path.Combine(dir, "copuser.saf"), "/")
            z.Save(cop)
        End Using
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function Opened(cop As String) As Boolean
        ' Clearing first lets checks such as Messages.Single see only what this open reported.
        Workers.Messages.Clear()
        PROJECT.open(cop) : Workers.Wait()
        Return PROJECT.is_opened
    End Function

    <Fact>
    Public Sub Create_save_as_close_and_drop_open_keep_everything()
        Dim cop = TempCop()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3) : Workers.Wait()
        Assert.True(PROJECT.is_opened)
        Assert.Empty(PROJECT.years)
        PROJECT.year_funcs.Add(New Short() {2020, 2021}) : Workers.Wait()
        PROJECT.year_funcs.Selects(2020) : Workers.Wait()
        Dim env = PROJECT.tE_INPUT_MONTHS_env.NewRow()
        env("YEAR") = 2020S : env("MONTH_ID") = BASE.tC_INPUT_MONTHS_env.Rows(0)("MONTH_ID") : env("MIN_TEMP") = -7.5
        PROJECT.tE_INPUT_MONTHS_env.Rows.Add(env)
        Dim res = PROJECT.tI_EMISSIONS.NewRow()
        For Each c In {"YEAR", "EMISSION_ID", "CATEGORY_ID", "FUEL_LABEL_ID", "SEGMENT_ID", "POLLUTANT_ID"}
            res(c) = If(c = "YEAR", 2020S, 1S)
        Next
        res("OP_EMISSIONS") = 4.25
        PROJECT.tI_EMISSIONS.Rows.Add(res)
        ' AcceptChanges marks the rows added by hand as unchanged before the save.
        PROJECT.tE_DATASET.AcceptChanges() : PROJECT.tI_DATASET.AcceptChanges()
        PROJECT.save_as(cop) : Workers.Wait()
        ' While the project is open, its file stays locked. close releases the lock.
        Assert.True(FILE_FOLD.file_is_inuse(cop))
        PROJECT.close() : Workers.Wait()
        Assert.False(PROJECT.is_opened)
        Assert.False(FILE_FOLD.file_is_inuse(cop))
        Using z = Ionic.Zip.ZipFile.Read(cop)
            Assert.Equal({"copuser.saf"}, z.Entries.Select(Function(x) x.FileName))
        End Using

        ' Opened the way the main window takes a dropped file.
        Dim drop As New Windows.Forms.DataObject(Windows.Forms.DataFormats.FileDrop, New String() {cop})
        ' GetUninitializedObject makes a frm_main without running its constructor. The non-public
        ' drop handler is then invoked through reflection with a file-drop DataObject.
        Dim main = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(frm_main))
        GetType(frm_main).GetMethod("frm_main_DragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(main, {Nothing, New Windows.Forms.DragEventArgs(drop, 0, 0, 0, Windows.Forms.DragDropEffects.Copy, Windows.Forms.DragDropEffects.Copy)})
        Workers.Wait()
        Assert.Equal(117S, PROJECT.properties.CountryId)
        Assert.Equal(RUN_MODE.YEAR, PROJECT.properties.RUN_MODE)
        Assert.Equal({2020S, 2021S}, PROJECT.years)
        Assert.Equal(cop, SETTINGS.get_mru_list()(0))
        Assert.True(FILE_FOLD.file_is_inuse(cop))
        Assert.Equal(4.25, PROJECT.tI_EMISSIONS.Select("YEAR = 2020")(0)("OP_EMISSIONS"))
        PROJECT.year_funcs.Selects(2020) : Workers.Wait()
        Assert.Equal(-7.5, PROJECT.tE_INPUT_MONTHS_env.Rows(0)("MIN_TEMP"))
        ' A save refused because another program holds the target keeps the dates and the lock.
        Dim edited = PROJECT.properties.DateEdited, held = TempCop()
        Using hold = File.Open(held, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
            PROJECT.save_as(held) : Workers.Wait()
        End Using
        Assert.Contains(Workers.Messages, Function(m) m.Contains("already in use"))
        Workers.Messages.Clear()
        Assert.Equal(edited, PROJECT.properties.DateEdited)
        Assert.True(FILE_FOLD.file_is_inuse(cop))
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Rename_to_a_custom_name_is_saved()
        Dim cop = SavedProject()
        PROJECT.open(cop) : Workers.Wait()
        ' With a project open, frm_file_create acts as the rename dialog.
        Using f As New frm_file_create()
            f.Show()
            Assert.Equal("Rename Project", f.Text)
            f.check_custom_country.Checked = True
            f.text_country_name.Text = "Testland"
            f.btn_ok.PerformClick()
        End Using
        PROJECT.save() : Workers.Wait()
        PROJECT.close() : Workers.Wait()
        PROJECT.open(cop) : Workers.Wait()
        ' A custom name is stored with CountryId -1.
        Assert.Equal(-1S, PROJECT.properties.CountryId)
        Assert.Equal("Testland", PROJECT.properties.Name)
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Opening_a_5_4_36_project_upgrades_it()
        Dim cop = SavedProject(2020)
        ' The layout before 5.4.52: no energy breakdown table, the fuel energy and other-fossil tables.
        Rewrite(cop, "DROP TABLE [H_ENERGY_BREAKDOWN]",
                "CREATE TABLE [H_ENERGY_FUEL] ([YEAR] smallint NOT NULL)",
                "CREATE TABLE [H_EMISSIONS_OTHERFOSSIL] ([YEAR] smallint NOT NULL)",
                "UPDATE D_PROJECT SET COPERT_VER = '5.4.36'",
                "DELETE FROM E_INPUT_VEHICLES_TECHS WHERE VEH_ID = 4",
                "INSERT INTO E_INPUT_VEHICLES_TECHS VALUES (2020, 4, 0, 1, NULL)")
        Assert.True(Opened(cop))
        Assert.Equal("5.4.52", PROJECT.properties.CopertVersion)
        Assert.True(DATA_BASE.table_exists("H_ENERGY_BREAKDOWN", PROJECT.sqlce_con))
        Assert.False(DATA_BASE.table_exists("H_ENERGY_FUEL", PROJECT.sqlce_con))
        Assert.False(DATA_BASE.table_exists("H_EMISSIONS_OTHERFOSSIL", PROJECT.sqlce_con))
        ' Vehicle 4 defines one technology: the share left in slot 2 moves to slot 1, even when slot 1 held 0.
        Dim techs = DATA_BASE.get_datatable("SELECT [1_TECH_PERC], [2_TECH_PERC] FROM E_INPUT_VEHICLES_TECHS WHERE YEAR = 2020 AND VEH_ID = 4", PROJECT.sqlce_con, "T", Nothing, False)
        ' The row inserted before the upgrade held 0 in slot 1 and 1 in slot 2. After the upgrade,
        ' slot 1 holds 1.0 and slot 2 is null.
        Assert.Equal(1.0, CDbl(techs.Rows(0)(0)))
        Assert.Equal(DBNull.Value, techs.Rows(0)(1))
        ' A project with a single year opens with it selected.
        Assert.Equal(2020S, PROJECT.active_year.year_ID)
        PROJECT.close() : Workers.Wait()
    End Sub

    <Fact>
    Public Sub Open_refuses_unsafe_newer_and_demo_files()
        Dim cop = SavedProject()
        Dim evil = TempCop()
        Using z As New Ionic.Zip.ZipFile()
            ' The entry name climbs out of the folder it would be extracted into. The open must
            ' refuse it before writing anything beside the working path.
            z.AddEntry("../copuser.saf", "x")
            z.Save(evil)
        End Using
        Assert.False(Opened(evil))
        Assert.Contains("Please select a proper COPERT filename.", Workers.Messages.Single())
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(VARS.WOKING_PATH), "copuser.saf")))

        Rewrite(cop, "UPDATE D_PROJECT SET COPERT_VER = '9.0.0'")
        Assert.False(Opened(cop))
        Assert.Contains("Cannot open project from earlier version.", Workers.Messages.Single())
        ' A refused open does not lock the file.
        Assert.False(FILE_FOLD.file_is_inuse(cop))

        Rewrite(cop, "UPDATE D_PROJECT SET COPERT_VER = '5.0.1000'")
        Assert.False(Opened(cop))
        Assert.Contains("Cannot open project from demo version.", Workers.Messages.Single())
    End Sub

    <Fact>
    Public Sub Cancel_stops_a_running_open()
        Dim cop = SavedProject(2020)
        ' The handler cancels the background worker when a table load is reported, and ?. skips
        ' the call when there is no worker. Removing it in Finally lets the second open succeed.
        Dim cancel As DATA_BASE.event_table_loadEventHandler = Sub(s, e) VARS.backworker?.CancelAsync()
        AddHandler DATA_BASE.event_table_load, cancel
        Try
            Assert.False(Opened(cop))
        Finally
            RemoveHandler DATA_BASE.event_table_load, cancel
        End Try
        ' A cancelled open releases the file, so it can be opened again at once.
        Assert.False(FILE_FOLD.file_is_inuse(cop))
        Assert.True(Opened(cop))
        PROJECT.close() : Workers.Wait()
    End Sub
End Class
