' Keeps the main window's menus, side panel width, status panel and title bar in step with the
' open project, the settings and the debug flag. Everything goes through the shared frm_main_obj
' reference, so nothing happens until that form is assigned. review_menu is the entry point: it
' rebuilds the recent-files submenu and sets every menu's enabled state inside one bar-manager
' update, then recolours submenus, applies the stored panel width, refreshes the status panel and
' sets the title. Clicking a recent-file entry either opens that project or offers to drop a
' missing path and refresh the menus again. is_busy switches the wait cursor on and off.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Friend Class MAIN_FORM
    ''' <summary>
    ''' Main form instance that every routine here reads and writes; while it is Nothing,
    ''' review_menu and menu_refresh return without doing anything.
    ''' </summary>
    Friend Shared frm_main_obj As frm_main

    ''' <summary>
    ''' Passing force as True refreshes even while the project is in wizard mode, which is otherwise
    ''' skipped.
    ''' </summary>
    Friend Shared Sub review_menu(Optional force As Boolean = False)

        If frm_main_obj Is Nothing Then Exit Sub

        If Not force AndAlso PROJECT.is_wiz Then Exit Sub ' when it's wizard, we don't care about menu

        menu_refresh()

        Dim panel_width As Short
        ' The stored width is applied only if it parses as a Short above 30. For example "250"
        ' sets the panel to 250, while "20", "abc" or a value past the Short range leaves the
        ' current width alone.
        Dim panel_width_val = SETTINGS.read(SETTINGS_OPTIONS.PANEL_SIZE)
        If Short.TryParse(panel_width_val, panel_width) Then
            If panel_width > 30 Then
                frm_main_obj.dock_panel_container.Panel.Width = panel_width
            End If
        End If

        frm_main_obj.status_panel.refresh_status()

        title_refresh()

    End Sub

    Private Shared Sub menu_refresh()

        If frm_main_obj Is Nothing Then Exit Sub

        ' BeginUpdate and EndUpdate batch the many Enabled, Visibility and caption changes into
        ' one layout pass; an exception before EndUpdate would leave the bar manager in update
        ' mode.
        frm_main_obj.bar_manager.BeginUpdate()

        ' keep mru list up to date
        Call refresh_mru_list()

        ' enable/disable menuitems
        frm_main_obj.menu_file.Enabled = True

        ' Create, open and open-recent are offered only when no project is open, and the
        ' project-specific items only when one is.
        frm_main_obj.menu_file_create.Enabled = Not PROJECT.is_opened
        frm_main_obj.menu_file_wizard.Enabled = PROJECT.is_opened
        frm_main_obj.menu_file_open.Enabled = Not PROJECT.is_opened
        frm_main_obj.menu_file_open_recent.Enabled = Not PROJECT.is_opened AndAlso SETTINGS.get_mru_list.Length > 0
        frm_main_obj.menu_file_rename.Enabled = PROJECT.is_opened
        frm_main_obj.menu_file_save.Enabled = PROJECT.is_opened AndAlso PROJECT.has_changes
        frm_main_obj.menu_file_save_as.Enabled = PROJECT.is_opened
        frm_main_obj.menu_file_close.Enabled = PROJECT.is_opened
        frm_main_obj.menu_file_exit.Enabled = True

        frm_main_obj.menu_exchange.Enabled = PROJECT.is_opened AndAlso PROJECT.has_years

        frm_main_obj.menu_year.Enabled = PROJECT.is_opened

        frm_main_obj.menu_year.Caption = If(PROJECT.is_opened, PROJECT.properties.EntityLabel, "Year")
        ' Adding is allowed in year mode while fewer years exist than the MIN_YEAR to MAX_YEAR
        ' span holds, or whenever the project has entities. For example, a span of 2000 to 2050
        ' allows up to 51 years.
        frm_main_obj.menu_year_add.Enabled = (PROJECT.is_opened AndAlso PROJECT.years.Length < BASE.MAX_YEAR - BASE.MIN_YEAR + 1 AndAlso PROJECT.properties.RUN_MODE = RUN_MODE.YEAR) Or (PROJECT.is_opened AndAlso PROJECT.has_entities)

        frm_main_obj.menu_year_select.Enabled = PROJECT.is_opened AndAlso PROJECT.has_years AndAlso (PROJECT.years.Length > 1 OrElse PROJECT.active_year Is Nothing) ' enable only if there are more than one year or no active year

        frm_main_obj.menu_year_copy.Enabled = PROJECT.is_opened AndAlso PROJECT.has_years AndAlso PROJECT.years.Length > 1 AndAlso Not PROJECT.active_year Is Nothing AndAlso (PROJECT.properties.RUN_MODE = RUN_MODE.YEAR)
        frm_main_obj.menu_year_remove.Enabled = PROJECT.is_opened AndAlso ((PROJECT.properties.RUN_MODE = RUN_MODE.YEAR AndAlso PROJECT.has_years) OrElse (PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY AndAlso PROJECT.has_entities))
        frm_main_obj.menu_entity_copy.Enabled = (PROJECT.is_opened AndAlso PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY AndAlso PROJECT.has_entities AndAlso Not PROJECT.active_year Is Nothing)
        frm_main_obj.menu_remove_entity.Enabled = PROJECT.is_opened AndAlso PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY AndAlso PROJECT.has_entities AndAlso Not PROJECT.active_year Is Nothing
        frm_main_obj.menu_year_close.Enabled = PROJECT.is_opened AndAlso Not PROJECT.active_year Is Nothing
        ' Adding an entity is offered only when the project's entity label is something other than
        ' "Year".
        frm_main_obj.menu_year_add_entity.Enabled = PROJECT.is_opened AndAlso Not PROJECT.properties.EntityLabel.Equals("Year")

        frm_main_obj.menu_properties.Enabled = PROJECT.is_opened AndAlso PROJECT.active_year IsNot Nothing
        ' Tier-dependent items are hidden, not disabled, for tier 2 projects; see tier_VISIBILITY.
        frm_main_obj.menu_properties_trip.Visibility = tier_VISIBILITY

        frm_main_obj.menu_fuel.Enabled = PROJECT.is_opened AndAlso PROJECT.active_year IsNot Nothing
        frm_main_obj.menu_fuel_specs.Visibility = tier_VISIBILITY
        frm_main_obj.menu_fuel_specs_advanced.Visibility = tier_VISIBILITY
        frm_main_obj.menu_fuel_lube_specs.Visibility = tier_VISIBILITY
        frm_main_obj.menu_fuel_rvp.Visibility = tier_VISIBILITY

        frm_main_obj.menu_vehicles.Enabled = PROJECT.is_opened AndAlso PROJECT.active_year IsNot Nothing

        frm_main_obj.menu_vehicles_circulation.Visibility = tier_VISIBILITY
        frm_main_obj.menu_vehicles_evaporation.Visibility = tier_VISIBILITY
        frm_main_obj.menu_vehicles_driving.Visibility = tier_VISIBILITY
        frm_main_obj.menu_vehicles_axles.Visibility = tier_VISIBILITY
        frm_main_obj.menu_vehicles_ac.Visibility = tier_VISIBILITY
        frm_main_obj.menu_vehicles_tech_share.Visibility = tier_VISIBILITY
        frm_main_obj.menu_vehicles_blend_share.Visibility = tier_VISIBILITY
        frm_main_obj.menu_vehicles_bifuel_share.Visibility = tier_VISIBILITY
        frm_main_obj.menu_vehicles_CO2_correction.Visibility = tier_VISIBILITY

        frm_main_obj.menu_params.Enabled = PROJECT.is_opened AndAlso PROJECT.active_year IsNot Nothing
        frm_main_obj.menu_params.Visibility = tier_VISIBILITY

        ' Factors and results need an active year that has already been run.
        frm_main_obj.menu_factors.Enabled = PROJECT.is_opened AndAlso PROJECT.active_year IsNot Nothing AndAlso PROJECT.active_year.has_ran
        frm_main_obj.menu_factors.Visibility = tier_VISIBILITY

        frm_main_obj.menu_results.Enabled = PROJECT.is_opened AndAlso PROJECT.active_year IsNot Nothing AndAlso PROJECT.active_year.has_ran
        frm_main_obj.menu_results_energy.Visibility = tier_VISIBILITY

        frm_main_obj.menu_timeseries.Enabled = PROJECT.is_opened AndAlso PROJECT.has_years

        frm_main_obj.menu_about.Enabled = True
        frm_main_obj.menu_database.Enabled = True
        frm_main_obj.menu_database.Visibility = DEBUG_VISIBILITY

        ' Must follow all the Enabled assignments above, because sync_submenus chooses colours
        ' from the Enabled values just set.
        Call sync_submenus()

        frm_main_obj.bar_manager.EndUpdate()

    End Sub

    ''' <summary>
    ''' Walks the top-level menu bar and its direct child submenus and sets their text colour from
    ''' their Enabled state. Only BarSubItem links are touched; buttons and deeper levels keep their
    ''' own appearance.
    ''' </summary>
    Private Shared Sub sync_submenus()
        For Each item In frm_main_obj.main_menu.ItemLinks

            If TypeOf item IsNot BarSubItemLink OrElse TypeOf item.Item IsNot BarSubItem Then Continue For
            Dim firstlevel_bsi As BarSubItem = item.Item

            ' A disabled top-level submenu is forced to dark grey. An enabled one turns
            ' UseForeColor off, so the assigned black is not used and the default colour shows
            ' instead.
            If firstlevel_bsi.Enabled = False Then
                firstlevel_bsi.ItemAppearance.Normal.ForeColor = Color.DarkGray
                firstlevel_bsi.ItemAppearance.Normal.Options.UseForeColor = True
            Else
                firstlevel_bsi.ItemAppearance.Normal.ForeColor = Color.Black
                firstlevel_bsi.ItemAppearance.Normal.Options.UseForeColor = False
            End If

            For Each subitem In firstlevel_bsi.ItemLinks
                If TypeOf subitem IsNot BarSubItemLink OrElse TypeOf subitem.Item IsNot BarSubItem Then Continue For
                Dim secondlevel_bsi As BarSubItem = subitem.Item

                ' For second-level submenus, every appearance state in both the bar and in-menu
                ' sets is forced to one colour, so hovering or pressing does not change the text
                ' from black or dark grey.
                secondlevel_bsi.ItemAppearance.Normal.Options.UseForeColor = True
                secondlevel_bsi.ItemAppearance.Hovered.Options.UseForeColor = True
                secondlevel_bsi.ItemAppearance.Pressed.Options.UseForeColor = True
                secondlevel_bsi.ItemAppearance.Disabled.Options.UseForeColor = True
                secondlevel_bsi.ItemInMenuAppearance.Normal.Options.UseForeColor = True
                secondlevel_bsi.ItemInMenuAppearance.Hovered.Options.UseForeColor = True
                secondlevel_bsi.ItemInMenuAppearance.Pressed.Options.UseForeColor = True
                secondlevel_bsi.ItemInMenuAppearance.Disabled.Options.UseForeColor = True

                If secondlevel_bsi.Enabled = True Then
                    secondlevel_bsi.ItemAppearance.Normal.ForeColor = Color.Black
                    secondlevel_bsi.ItemInMenuAppearance.Normal.ForeColor = Color.Black
                    secondlevel_bsi.ItemAppearance.Hovered.ForeColor = Color.Black
                    secondlevel_bsi.ItemInMenuAppearance.Hovered.ForeColor = Color.Black
                    secondlevel_bsi.ItemAppearance.Pressed.ForeColor = Color.Black
                    secondlevel_bsi.ItemInMenuAppearance.Pressed.ForeColor = Color.Black
                    secondlevel_bsi.ItemAppearance.Disabled.ForeColor = Color.Black
                    secondlevel_bsi.ItemInMenuAppearance.Disabled.ForeColor = Color.Black
                Else
                    secondlevel_bsi.ItemAppearance.Normal.ForeColor = Color.DarkGray
                    secondlevel_bsi.ItemInMenuAppearance.Normal.ForeColor = Color.DarkGray
                    secondlevel_bsi.ItemAppearance.Hovered.ForeColor = Color.DarkGray
                    secondlevel_bsi.ItemInMenuAppearance.Hovered.ForeColor = Color.DarkGray
                    secondlevel_bsi.ItemAppearance.Pressed.ForeColor = Color.DarkGray
                    secondlevel_bsi.ItemInMenuAppearance.Pressed.ForeColor = Color.DarkGray
                    secondlevel_bsi.ItemAppearance.Disabled.ForeColor = Color.DarkGray
                    secondlevel_bsi.ItemInMenuAppearance.Disabled.ForeColor = Color.DarkGray
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Builds the title as the base caption, then " - " and the project file name, or " (New
    ''' Project)" when there is no save path, with "*" in front when there are unsaved changes. For
    ''' example, a changed project saved at C:\data\run1.x gives "*" + base + " - run1.x".
    ''' </summary>
    Private Shared Sub title_refresh()
        Dim old_title = frm_main_obj.Text
        Dim new_title = "COPERT"

        If PROJECT.is_opened Then
            new_title += " - "
            If PROJECT.save_path = "" Then
                new_title += " (New Project)"
            Else
                new_title += System.IO.Path.GetFileName(PROJECT.save_path)
            End If
            If PROJECT.has_changes Then new_title = "*" + new_title
        End If

        ' The form text is written only when the computed title differs from the current one.
        If Not old_title = new_title Then frm_main_obj.Text = new_title
    End Sub

    Private Shared ReadOnly Property DEBUG_VISIBILITY As BarItemVisibility
        Get
            ' Debug-only menu items are shown only when VARS.IN_DEBUG_MODE is set.
            If VARS.IN_DEBUG_MODE Then
                Return BarItemVisibility.Always
            Else
                Return BarItemVisibility.Never
            End If
        End Get
    End Property

    Private Shared ReadOnly Property tier_VISIBILITY As BarItemVisibility
        Get
            ' Tier items are hidden only when an open project is tier 2. With no project open they
            ' stay visible, and their parent menus are disabled anyway.
            If PROJECT.is_opened AndAlso PROJECT.properties.TIER_TYPE = TIER_TYPE.TIER_2 Then
                Return BarItemVisibility.Never
            Else
                Return BarItemVisibility.Always
            End If
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the recent-files submenu from SETTINGS.get_mru_list. Generated entries carry their
    ''' path in Tag; an item without a Tag is kept and used as the insertion point.
    ''' </summary>
    Private Shared Sub refresh_mru_list()
        Dim mru_items = SETTINGS.get_mru_list

        Dim new_mru_caption As String

        Dim firstItemLink As BarButtonItemLink = Nothing

        Dim namelimit As Integer = 100

        ' Runs backwards so RemoveAt does not shift links that have not been visited yet. Because
        ' the loop ends at index 0, firstItemLink is the lowest untagged button link. If none
        ' exists it stays Nothing and is passed to InsertItem as is.
        For i = frm_main_obj.menu_file_open_recent.ItemLinks.Count - 1 To 0 Step -1
            Dim bil As Object = frm_main_obj.menu_file_open_recent.ItemLinks.Item(i)
            If TypeOf bil IsNot BarButtonItemLink OrElse TypeOf bil.Item IsNot BarButtonItem Then Continue For

            Dim bi As BarButtonItem = bil.Item
            If Not bi.Tag Is Nothing Then
                frm_main_obj.menu_file_open_recent.ItemLinks.RemoveAt(i)
                frm_main_obj.bar_manager.Items.Remove(bi)
            Else
                firstItemLink = bil
            End If
        Next

        ' Old entries are already gone at this point, so an empty list leaves only the untagged
        ' items, and the submenu is disabled. menu_refresh later sets the same state again.
        If mru_items.Length = 0 Then
            frm_main_obj.menu_file_open_recent.Enabled = False
            Return
        End If

        Dim index = 0

        For Each mru_path In mru_items
            new_mru_caption = mru_path

            ' Paths longer than 210 characters keep their first and last 100 characters around " .
            ' . . ". For example, a 250-character path becomes a 207-character caption.
            If new_mru_caption.Length > namelimit * 2 + 10 Then
                new_mru_caption = new_mru_caption.Substring(0, namelimit) + " . . . " + new_mru_caption.Substring(new_mru_caption.Length - namelimit)
            End If
            ' Numbers entries from 1 in list order, giving captions such as "1 : C:\data\run1.x".
            new_mru_caption = CStr(index + 1) + " : " + new_mru_caption

            Dim bb As New BarButtonItem(frm_main_obj.bar_manager, new_mru_caption)
            ' Tag keeps the full, untruncated path, which both the click handler and the removal
            ' pass above depend on.
            bb.Tag = mru_path
            ' Every new button goes in front of the same anchor link, so the entries keep the
            ' list's order above it.
            frm_main_obj.menu_file_open_recent.InsertItem(firstItemLink, bb)
            AddHandler bb.ItemClick, AddressOf menu_btn_mru_ItemClick
            index += 1
        Next

    End Sub

    Private Shared Sub menu_btn_mru_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim f_pathname As String = e.Item.Tag.ToString

        ' A missing file is never opened. The user can remove it from the stored list, and
        ' menu_refresh then rebuilds the submenu without it.
        If Not My.Computer.FileSystem.FileExists(f_pathname) Then
            Dim res = XtraMessageBox.Show("Cannot find selected file path." + vbNewLine +
                vbNewLine +
                "Do you want to remove it from the list?",
                VARS.MSGBOX_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Information)

            If res = DialogResult.Yes Then
                SETTINGS.remove_mru_item(f_pathname)
                Call menu_refresh()
            End If

            Exit Sub
        End If

        If Not e.Item.Tag Is Nothing Then
            PROJECT.open(f_pathname)
        End If
    End Sub


    ''' <summary>
    ''' Backing field for is_busy.
    ''' </summary>
    Private Shared is_busy_form As Boolean
    Public Shared Property is_busy() As Boolean
        Get
            Return is_busy_form
        End Get
        Set(ByVal value As Boolean)
            ' Setting the value it already has does nothing, so repeated calls do not reset the
            ' cursor.
            If is_busy_form = value Then Exit Property

            If value AndAlso Not is_busy_form Then
                Cursor.Current = Cursors.WaitCursor
            ElseIf Not value AndAlso is_busy_form Then
                Cursor.Current = Cursors.Arrow
            End If
            is_busy_form = value
            ' Application.UseWaitCursor shows the wait cursor on all open forms; Cursor.Current
            ' covers the current cursor right away.
            Application.UseWaitCursor = value
        End Set
    End Property

    Private Shared Function get_bar_control(bar As Bar) As DevExpress.XtraBars.Controls.CustomBarControl
        Dim bc = bar.GetType.GetProperty("BarControl", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Return TryCast(bc.GetValue(bar, Nothing), DevExpress.XtraBars.Controls.CustomBarControl)
    End Function

End Class
