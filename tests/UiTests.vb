Imports System.Windows.Forms

''' <summary>
''' The main window as the user sees it: its menu strip, the forms its items open, and a validated
''' form. Each test makes its own main window (hidden in console mode) and closes any project.
''' </summary>
<Collection("app")>
Public Class UiTests
    Inherits OnFormsThread
    ''' <summary>The menu strip item shown for a path of captions, e.g. "Year", "Add Year".</summary>
    Private Shared Function Item(main As frm_main, ParamArray path As String()) As ToolStripMenuItem
        Dim items = main.MainMenuStrip.Items
        Dim found As ToolStripMenuItem = Nothing
        For Each caption In path
            found = items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = caption)
            items = found.DropDownItems
        Next
        Return found
    End Function

    Private Shared Function NewMain() As frm_main
        Dim main As New frm_main()
        main.Show()
        Return main
    End Function

    <Fact>
    Public Sub Menus_follow_the_project_from_none_to_an_active_year()
        Dim main = NewMain()
        Try
            MAIN_FORM.review_menu()
            Assert.True(Item(main, "File", "Create").Enabled)
            Assert.False(Item(main, "File", "Close").Enabled)
            Assert.False(Item(main, "Year").Enabled)
            Assert.False(Item(main, "Exchange").Enabled)
            Assert.True(Item(main, "About").Enabled)
            Assert.False(Item(main, "DATABASE").Available)

            PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3, "Year") : Workers.Wait()
            Assert.False(Item(main, "File", "Create").Enabled)
            Assert.True(Item(main, "Year", "Add Year").Enabled)
            Assert.False(Item(main, "Year", "Select").Enabled)
            Assert.False(Item(main, "Properties").Enabled)
            Assert.False(Item(main, "Exchange").Enabled)

            PROJECT.year_funcs.Add(New Short() {2020, 2021}) : Workers.Wait()
            Assert.True(Item(main, "Exchange").Enabled)
            Assert.True(Item(main, "Year", "Select").Enabled)
            Assert.False(Item(main, "Vehicles").Enabled)

            PROJECT.year_funcs.Selects(2020) : Workers.Wait()
            Assert.True(Item(main, "Vehicles").Enabled)
            Assert.True(Item(main, "Year", "Close").Enabled)
            Assert.True(Item(main, "Year", "Copy Year").Enabled)
            ' Factors and results wait for the year's calculation.
            Assert.False(Item(main, "Factors").Enabled)
            Assert.False(Item(main, "Results").Enabled)
        Finally
            Workers.CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub Create_refuses_an_empty_custom_name_and_creates_a_named_one()
        Dim main = NewMain()
        Try
            ' Opened on its own: a child of the hidden main window would not load.
            Dim form = DirectCast(FORMS.load_form(GetType(frm_file_create), Nothing), frm_file_create)
            ' A cleared continent leaves the country list unfiltered instead of breaking the dialog.
            form.combo_continent.EditValue = Nothing
            form.check_custom_country.Checked = True
            form.btn_ok.PerformClick()
            Workers.Wait()
            Assert.False(form.IsDisposed)
            Assert.False(PROJECT.is_opened)

            form.text_country_name.Text = "Testland"
            form.btn_ok.PerformClick()
            Workers.Wait()
            Assert.True(form.IsDisposed)
            Assert.Equal("Testland", PROJECT.properties.Name)
        Finally
            Workers.CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub A_form_that_fails_to_open_is_reported_not_thrown()
        ' With no project the form's constructor fails on the missing active year.
        Workers.Messages.Clear()
        Assert.Null(FORMS.load_form(GetType(frm_params_mildeg), Nothing))
        Workers.Wait()
        Assert.Contains(Workers.Messages, Function(m) m.StartsWith("There was an error while loading form."))
    End Sub

    <Fact>
    Public Sub About_menu_opens_preferences_and_hands_help_to_the_opener()
        Dim main = NewMain()
        Dim bin = Path.Combine(Path.GetTempPath(), "ui_opener_" & Guid.NewGuid().ToString("N"))
        Dim opened = Path.Combine(bin, "opened")
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        Try
            Item(main, "About", "Preferences").PerformClick()
            Assert.Single(main.MdiChildren.OfType(Of frm_preferences)())

            ' A stand-in for the system's opener records the address it is given.
            Directory.CreateDirectory(bin)
            File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & opened & """" & vbLf)
            Process.Start("chmod", "+x " & Path.Combine(bin, "xdg-open")).WaitForExit()
            Environment.SetEnvironmentVariable("PATH", bin & ":" & oldPath)
            Item(main, "About", "Online Help").PerformClick()
            Dim start = DateTime.Now
            While Not File.Exists(opened) AndAlso (DateTime.Now - start).TotalSeconds < 10
                Threading.Thread.Sleep(50)
            End While
            Assert.Equal("http://copert.pelrebex.com/", File.ReadAllText(opened).Trim())
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
            Workers.CloseMain(main)
        End Try
    End Sub
End Class
