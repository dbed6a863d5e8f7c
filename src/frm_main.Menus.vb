' Connects the main window's menu bar, a few bar items and two hidden keyboard shortcuts to the
' rest of the application. Most handlers only pass a form type to FORMS.load_form with this window
' as owner, so how child windows are created, reused and placed is decided there and not here. The
' project lifecycle items (open, save, save as, close, exit) call PROJECT directly. Close and exit
' first ask about unsaved changes and pass an AFTER_SAVE value that names the step to follow a
' save. The key handler collects key codes in the shared currentKeys list to detect two three-key
' combinations. One database item builds a release description file on the desktop from a setup
' package, reading the package's version through the Windows Installer COM interface in
' get_msi_version.
Imports COPERT.CONSTANTS
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports System.IO

Partial Public Class frm_main
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Each KeyDown adds its code to currentKeys, a field that outlives this call. A combination
    ''' therefore matches whatever order its keys arrive in, and other keys pressed in between do
    ''' not stop it. Intersect yields distinct items, so auto-repeat adding ControlKey many times
    ''' never pushes the count past what the lists need.
    ''' </summary>
    Private Sub frm_main_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Holding Ctrl or Shift reports the key codes ControlKey and ShiftKey, not the Control and
        ' Shift modifier flags, which is why those members fill these lists. Example: Ctrl, then
        ' Shift, then Q adds three codes. Their intersection with this list has 3 items, equal to
        ' its Count of 3, so the compare window opens.
        Dim CompareKeys As New List(Of Keys) From {Keys.ControlKey, Keys.ShiftKey, Keys.Q}
        Dim AutoRunKeys As New List(Of Keys) From {Keys.ControlKey, Keys.ShiftKey, Keys.W}

        currentKeys.Add(e.KeyCode)

        'compare
        '*******************************************
        If currentKeys.Intersect(CompareKeys).Count() = CompareKeys.Count Then
            ' The list is emptied before the window is shown so the same held keys cannot match
            ' again on the next KeyDown and open another copy. Both checks read the same list, so
            ' this also resets any progress toward the W combination.
            currentKeys.Clear()
            ' A new instance is created on every match, so repeating the combination opens another
            ' window rather than bringing an earlier one forward.
            Dim f As New CompareTool
            f.Show()
        End If
        '*******************************************

        'autorun
        '**================================================================================
        If currentKeys.Intersect(AutoRunKeys).Count() = AutoRunKeys.Count Then
            ' This is the same reset as for the compare combination. Both combinations share
            ' ControlKey and ShiftKey, so the third key that arrives after them decides which
            ' window opens.
            currentKeys.Clear()
            Dim f As New AutoRun
            f.Show()
        End If
        '**================================================================================

    End Sub

    '======================================================================================================


    'MENU

    'FILE
    '**************************************************************************************************
    'file/create
    Private Sub menu_file_create_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_create.ItemClick
        ' The menu handlers here open windows through FORMS.load_form, giving the form type and
        ' this form as owner. Items whose window needs no context from the menu pass Nothing and
        ' an empty name for the remaining arguments.
        FORMS.load_form(GetType(frm_file_create), Me, Nothing, "", Nothing)
    End Sub

    'file/open
    Private Sub menu_file_open_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_open.ItemClick
        ' An empty path is passed, so choosing which project file to open is left to PROJECT.open.
        PROJECT.open("")
    End Sub

    'file/clear recent
    Private Sub menu_file_open_recent_clear_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_open_recent_clear.ItemClick

        ' The recent-projects setting is removed before the menu is rebuilt, so whatever
        ' review_menu reads from settings already lacks the list.
        SETTINGS.remove(SETTINGS_OPTIONS.MRU_LIST)
        MAIN_FORM.review_menu(False)

    End Sub

    'file/rename/save as
    Private Sub menu_file_open_rename_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_rename.ItemClick
        ' Rename opens the same form type as file/create with identical arguments, so nothing
        ' passed here lets that form tell the two items apart.
        FORMS.load_form(GetType(frm_file_create), Me, Nothing, "", Nothing)
    End Sub

    'file/save
    '**********************************************************************************************
    Private Sub menu_file_save_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_save.ItemClick
        ' AFTER_SAVE.NONE asks for a plain save with no follow-up step. The close and exit
        ' handlers below pass other values.
        PROJECT.save(AFTER_SAVE.NONE)
    End Sub

    'file/save as
    '*****************************************************************************************************
    Private Sub menu_file_save_as_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_save_as.ItemClick
        ' As with open, an empty path leaves the choice of target file to PROJECT.save_as.
        PROJECT.save_as("")
    End Sub

    'file/close
    '***********************************************************************************************************
    Private Sub menu_file_close_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_close.ItemClick
        'close project if exists
        If Me.MdiChildren.Length > 0 Then
            ' The project is not closed while any MDI child window is still open; the user must
            ' close those first and choose the menu item again.
            XtraMessageBox.Show("Please close all forms first.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' The prompt appears only when a project is open and has unsaved changes; otherwise
            ' control goes straight to PROJECT.close. AndAlso means has_changes is not read when
            ' no project is open.
            If PROJECT.is_opened AndAlso PROJECT.has_changes Then
                Dim res = XtraMessageBox.Show("Do you want to save changes you made to the project?", VARS.MSGBOX_TITLE, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If res = Windows.Forms.DialogResult.Yes Then
                    ' On Yes, PROJECT.close is not called here. The handler returns right after
                    ' the save, which receives CLOSE_PROJECT as the step to follow it.
                    PROJECT.save(AFTER_SAVE.CLOSE_PROJECT)
                    Exit Sub
                ElseIf res = Windows.Forms.DialogResult.Cancel Then
                    ' Cancel leaves the project open and untouched. No is the only answer that
                    ' falls through to the close below, which then runs without saving.
                    Exit Sub
                End If
            End If
            PROJECT.close()
        End If
    End Sub

    'file/exit
    '*************************************************************************************************
    Private Sub menu_file_exit_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_exit.ItemClick

        ' This is the same prompt as in file/close, but without the open-child-window check. On
        ' Yes the save is given CLOSE_APP, so the step after it is ending the application rather
        ' than only closing the project.
        If PROJECT.is_opened AndAlso PROJECT.has_changes Then
            Dim res = XtraMessageBox.Show("Do you want to save changes you made to the project?", VARS.MSGBOX_TITLE, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If res = Windows.Forms.DialogResult.Yes Then
                PROJECT.save(AFTER_SAVE.CLOSE_APP)
                Exit Sub
            ElseIf res = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If
        ' Reached when nothing is unsaved or the user answered No; the application ends without a
        ' save.
        FUNCS.end_app()

    End Sub

    'EXCHANGE
    '**********************************************************************************************************************

    'exchange/export/input
    '**************************************************************************************************
    Private Sub menu_exchange_export_input_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_exchange_export_input.ItemClick
        ' Each export kind below has its own form type. None of these calls passes context, so the
        ' exported project or year is not chosen by the menu.
        FORMS.load_form(GetType(frm_exchange_export_input), Me, Nothing, "", Nothing)
    End Sub

    'exchange/export/results
    '***************************************************************************************************
    Private Sub menu_exchange_export_results_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_exchange_export_results.ItemClick
        FORMS.load_form(GetType(frm_exchange_export_results), Me, Nothing, "", Nothing)
    End Sub

    'exchange/export/breakdown
    '**************************************************************************************************
    Private Sub menu_exchange_export_breakdown_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_exchange_export_breakdown.ItemClick
        FORMS.load_form(GetType(frm_exchange_export_breakdown), Me, Nothing, "", Nothing)
    End Sub

    'exchange/export/factors
    '************************************************************************************************
    Private Sub menu_exchange_export_factors_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_exchange_export_factors.ItemClick
        FORMS.load_form(GetType(frm_exchange_export_factors), Me, Nothing, "", Nothing)
    End Sub

    'exchnage/import
    '********************************************************************************************************
    Private Sub menu_exchange_import_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_exchange_import.ItemClick
        ' The single import item opens frm_exchange_import_input, which is the counterpart of the
        ' export/input form type above.
        FORMS.load_form(GetType(frm_exchange_import_input), Me, Nothing, "", Nothing)
    End Sub

    'exchange/export/crf
    '*******************************************************************************************************
    Private Sub menu_exchange_export_CRF_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_exchange_export_CRF.ItemClick
        FORMS.load_form(GetType(frm_exchange_export_crf), Me, Nothing, "", Nothing)
    End Sub

    'exchange/export/nfr
    '*******************************************************************************************************
    Private Sub menu_exchange_export_NFR_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_exchange_export_NFR.ItemClick
        FORMS.load_form(GetType(frm_exchange_export_nfr), Me, Nothing, "", Nothing)
    End Sub


    'exchange/wizard
    '**************************************************************************************************************
    Private Sub menu_exchange_wizard_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_file_wizard.ItemClick
        ' This handler is attached to the item named menu_file_wizard, which is the item to look
        ' for in the designer even though the nearby comment files it under exchange.
        FORMS.load_form(GetType(frm_wizard_create), Me, Nothing, "", Nothing)
    End Sub

    'YEAR
    '**********************************************************************************************************************************************

    'year/add
    '**************************************************************************************************
    Private Sub menu_year_add_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_year_add.ItemClick
        FORMS.load_form(GetType(frm_year_add), Me, Nothing, "", Nothing)
    End Sub

    'year/select
    '****************************************************************************************************
    Private Sub menu_year_select_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_year_select.ItemClick
        FORMS.load_form(GetType(frm_year_select), Me, Nothing, "", Nothing)
    End Sub

    'year/copy
    '*****************************************************************************************************
    Private Sub menu_year_copy_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_year_copy.ItemClick
        ' frm_copy serves both year/copy and entity/copy. The only argument that differs between
        ' them is the clicked item's Name, passed fourth. Renaming either item in the designer
        ' changes that string and so changes what frm_copy receives.
        FORMS.load_form(GetType(frm_copy), Me, New Object() {}, e.Item.Name, Nothing)
    End Sub

    'year/remove
    '******************************************************************************************************
    Private Sub menu_year_remove_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_year_remove.ItemClick
        ' frm_remove is shared with entity/remove in the same way as frm_copy, so the item Name is
        ' again the only argument that differs. An empty Object array is passed here instead of
        ' Nothing.
        FORMS.load_form(GetType(frm_remove), Me, New Object() {}, e.Item.Name, Nothing)
    End Sub

    'year/close
    '*******************************************************************************************************
    Private Sub menu_year_close_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_year_close.ItemClick
        ' Closing a year goes straight to PROJECT.year_funcs with no form and no confirmation in
        ' this handler.
        PROJECT.year_funcs.Close()
    End Sub

    'ENTITY
    '*************************************************************************************************************************************************

    'entity/add
    '**************************************************************************************************
    Private Sub menu_year_add_entity_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_year_add_entity.ItemClick
        ' The entity-add form also receives the item Name, like the copy and remove items, though
        ' no other item opens this form type here.
        FORMS.load_form(GetType(frm_year_add_entity), Me, New Object() {}, e.Item.Name, Nothing)
    End Sub

    'entity/copy
    '****************************************************************************************************
    Private Sub menu_entity_copy_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_entity_copy.ItemClick
        ' This is the same call as year/copy apart from the Name carried by e.Item, here the
        ' entity copy item's name.
        FORMS.load_form(GetType(frm_copy), Me, New Object() {}, e.Item.Name, Nothing)
    End Sub

    'entity/remove
    '******************************************************************************************************
    Private Sub menu_remove_entity_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_remove_entity.ItemClick
        ' This matches year/remove except for the item Name, which is what lets frm_remove receive
        ' a different value for entities.
        FORMS.load_form(GetType(frm_remove), Me, New Object() {}, e.Item.Name, Nothing)
    End Sub

    'PROPERTIES
    '*******************************************************************************************************************************************

    'props/environment
    '***********************************************************************************************************
    Private Sub menu_properties_env_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_properties_env.ItemClick
        ' The properties, fuel, vehicles, params and factors items each open a distinct form type
        ' with no context arguments. Adding a new item of this kind only needs a handler of the
        ' same shape.
        FORMS.load_form(GetType(frm_properties_env), Me, Nothing, "", Nothing)
    End Sub

    'props/trip
    '*********************************************************************************************************************
    Private Sub menu_properties_trip_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_properties_trip.ItemClick
        FORMS.load_form(GetType(frm_properties_trip), Me, Nothing, "", Nothing)
    End Sub

    'FUEL
    '********************************************************************************************************************************************

    'fuel/specs
    '*******************************************************************************************************
    Private Sub menu_fuel_specs_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_fuel_specs.ItemClick
        ' The basic and advanced fuel specification items open two separate form types rather than
        ' one form with a mode argument.
        FORMS.load_form(GetType(frm_fuel_specs), Me, Nothing, "", Nothing)
    End Sub

    'fuel/specs_advanced
    '**************************************************************************************************
    Private Sub menu_fuel_specs_advanced_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_fuel_specs_advanced.ItemClick
        FORMS.load_form(GetType(frm_fuel_specs_advanced), Me, Nothing, "", Nothing)
    End Sub

    'fuel/lube_specs
    '*******************************************************************************************************
    Private Sub menu_fuel_lube_specs_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_fuel_lube_specs.ItemClick
        FORMS.load_form(GetType(frm_fuel_lube_specs), Me, Nothing, "", Nothing)
    End Sub

    'fuel/rvp
    '**************************************************************************************************************
    Private Sub menu_fuel_rvp_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_fuel_rvp.ItemClick
        FORMS.load_form(GetType(frm_fuel_rvp), Me, Nothing, "", Nothing)
    End Sub

    'fuel/consumption
    '***********************************************************************************************************************
    Private Sub menu_fuel_consum_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_fuel_consum.ItemClick
        FORMS.load_form(GetType(frm_fuel_consum), Me, Nothing, "", Nothing)
    End Sub

    'fuel/etbe_content
    '***********************************************************************************************************************
    Private Sub menu_fuel_etbe_content_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_fuel_etbe_content.ItemClick
        ' The etbe_content item opens frm_fuel_share_etbe. It is the form type, not the menu name,
        ' that decides which window appears.
        FORMS.load_form(GetType(frm_fuel_share_etbe), Me, Nothing, "", Nothing)
    End Sub

    'VEHICLES
    '****************************************************************************************************************************************

    'vehicles/stock
    '********************************************************************************************************
    Private Sub menu_vehicles_stock_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_stock.ItemClick
        ' Stock is the first of the vehicles items. None of them passes a year or entity, so what
        ' these forms show is not chosen by this call.
        FORMS.load_form(GetType(frm_vehicles_stock), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/activity
    '*************************************************************************************************************
    Private Sub menu_vehicles_activity_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_activity.ItemClick
        FORMS.load_form(GetType(frm_vehicles_activity), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/circulation
    '***************************************************************************************************************************************
    Private Sub menu_vehicles_circulation_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_circulation.ItemClick
        FORMS.load_form(GetType(frm_vehicles_circulation), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/evap
    '**********************************************************************************************************
    Private Sub menu_vehicles_evap_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_evaporation.ItemClick
        FORMS.load_form(GetType(frm_vehicles_evaporation), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/driving
    '**********************************************************************************************************
    Private Sub menu_vehicles_driving_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_driving.ItemClick
        FORMS.load_form(GetType(frm_vehicles_driving), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/axles
    '*********************************************************************************************************
    Private Sub menu_vehicles_axles_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_axles.ItemClick
        FORMS.load_form(GetType(frm_vehicles_axles), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/ac
    '*********************************************************************************************************
    Private Sub menu_vehicles_ac_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_ac.ItemClick
        FORMS.load_form(GetType(frm_vehicles_ac), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/vehiclt technology share
    '****************************************************************************************************************
    Private Sub menu_vehicles_vehicle_tech_share_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_tech_share.ItemClick
        ' Technology share, blend share and bifuel share are three separate form types, each
        ' opened with the same empty arguments.
        FORMS.load_form(GetType(frm_vehicles_tech_share), Me, Nothing, "", Nothing)
    End Sub

    'vehicle/blend share
    '*****************************************************************************************************************
    Private Sub menu_vehicles_blend_share_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_blend_share.ItemClick
        FORMS.load_form(GetType(frm_vehicles_blend_share), Me, Nothing, "", Nothing)
    End Sub

    'vehicle/bifuel share
    '*****************************************************************************************************************
    Private Sub menu_vehicles_bifuel_share_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_bifuel_share.ItemClick
        FORMS.load_form(GetType(frm_vehicles_bifuel_share), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/CO2 correction formula
    '***************************************************************************************************************
    Private Sub menu_vehicles_CO2_correction_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_CO2_correction.ItemClick
        FORMS.load_form(GetType(frm_vehicles_CO2_correction), Me, Nothing, "", Nothing)
    End Sub

    'vehicles/scr
    '****************************************************************************************************************************
    Private Sub menu_vehicles_scr_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_vehicles_scr.ItemClick
        ' The scr item opens frm_scr_usage, whose name differs in pattern from the other vehicles
        ' forms but is loaded the same way.
        FORMS.load_form(GetType(frm_scr_usage), Me, Nothing, "", Nothing)
    End Sub

    'PARAMS
    '****************************************************************************************************************************************

    'params/hot
    '*****************************************************************
    Private Sub menu_params_hot_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_hot.ItemClick
        ' The params items follow the same one-item-one-form pattern as the vehicles group.
        FORMS.load_form(GetType(frm_params_hot), Me, Nothing, "", Nothing)
    End Sub

    'params/cold
    '*******************************************************************
    Private Sub menu_params_cold_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_cold.ItemClick
        FORMS.load_form(GetType(frm_params_cold), Me, Nothing, "", Nothing)
    End Sub

    'params/nmvoc
    '*******************************************************************
    Private Sub menu_params_nmvoc_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_nmvoc.ItemClick
        FORMS.load_form(GetType(frm_params_nmvoc), Me, Nothing, "", Nothing)
    End Sub


    'params/ac
    '*******************************************************************
    Private Sub menu_params_ac_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_ac.ItemClick
        FORMS.load_form(GetType(frm_params_ac), Me, Nothing, "", Nothing)
    End Sub

    'params/mildeg
    '*******************************************************************
    Private Sub menu_params_mildeg_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_mildeg.ItemClick
        FORMS.load_form(GetType(frm_params_mildeg), Me, Nothing, "", Nothing)
    End Sub

    'params/lube
    '*******************************************************************
    Private Sub menu_params_lube_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_lube.ItemClick
        FORMS.load_form(GetType(frm_params_lube), Me, Nothing, "", Nothing)
    End Sub

    'params/ch4 cold
    '*******************************************************************
    Private Sub menu_params_ch4_cold_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_ch4_cold.ItemClick
        FORMS.load_form(GetType(frm_params_CH4_cold), Me, Nothing, "", Nothing)
    End Sub

    'params/n2onh3
    '*******************************************************************
    Private Sub menu_params_n2onh3_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_n2onh3.ItemClick
        FORMS.load_form(GetType(frm_params_n2onh3), Me, Nothing, "", Nothing)
    End Sub

    'params/no2/nox
    '*******************************************************************
    Private Sub menu_params_share_NO2_NOx_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_share_NO2_NOx.ItemClick
        FORMS.load_form(GetType(frm_params_NO2_NOx), Me, Nothing, "", Nothing)
    End Sub

    'params/OM/PM
    '*******************************************************************
    Private Sub menu_params_EC_OM_PM_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_EC_OM_PM.ItemClick
        FORMS.load_form(GetType(frm_params_EC_OM_PM), Me, Nothing, "", Nothing)
    End Sub

    'params/beta correction
    '*******************************************************************
    Private Sub menu_paramas_beta_correction_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_paramas_beta_correction.ItemClick
        ' The handler name keeps the spelling menu_paramas_beta_correction, matching the item it
        ' handles. Renaming one without the other breaks the Handles clause at compile time.
        FORMS.load_form(GetType(frm_params_beta_cor), Me, Nothing, "", Nothing)
    End Sub

    'params/eff
    '********************************************************************
    Private Sub menu_params_eff_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_params_eff.ItemClick
        FORMS.load_form(GetType(frm_params_eff), Me, Nothing, "", Nothing)
    End Sub

    'FACTORS
    '*****************************************************************************************************************************************

    'factors/hot
    '********************************************************************
    Private Sub menu_factors_hot_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_hot.ItemClick
        ' The factors items each open their own form type. The base hot factors item further down
        ' opens a different form type from this one.
        FORMS.load_form(GetType(frm_factors_hot), Me, Nothing, "", Nothing)
    End Sub

    'factors/cold
    '********************************************************************
    Private Sub menu_factors_cold_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_cold.ItemClick
        FORMS.load_form(GetType(frm_factors_cold), Me, Nothing, "", Nothing)
    End Sub

    'factors/evap
    '********************************************************************
    Private Sub menu_factors_evap_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_evap.ItemClick
        FORMS.load_form(GetType(frm_factors_evap), Me, Nothing, "", Nothing)
    End Sub

    'factors/ac
    '********************************************************************
    Private Sub menu_factors_ac_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_ac.ItemClick
        FORMS.load_form(GetType(frm_factors_ac), Me, Nothing, "", Nothing)
    End Sub

    'factors/lube
    '********************************************************************
    Private Sub menu_factors_lube_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_lube.ItemClick
        FORMS.load_form(GetType(frm_factors_lube), Me, Nothing, "", Nothing)
    End Sub

    'factors/mildeeg
    '********************************************************************
    Private Sub menu_factors_mildeg_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_mildeg.ItemClick
        FORMS.load_form(GetType(frm_factors_mildeg), Me, Nothing, "", Nothing)
    End Sub

    'factors/beta
    '********************************************************************
    Private Sub menu_factors_beta_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_beta.ItemClick
        FORMS.load_form(GetType(frm_factors_beta), Me, Nothing, "", Nothing)
    End Sub

    'factors/fuel effect
    '********************************************************************
    Private Sub menu_factors_fueleffect_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_fueleffect.ItemClick
        FORMS.load_form(GetType(frm_factors_fueleffect), Me, Nothing, "", Nothing)
    End Sub

    'RESULTS
    '***********************************************************************************************************************************************
    Private Sub menu_results_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_results_total.ItemClick, menu_results_factors_total.ItemClick,
                                                                                                                               menu_results_energy.ItemClick,
                                                                                                                               menu_results_nmvoc.ItemClick,
                                                                                                                               menu_timeseries_factors.ItemClick,
                                                                                                                               menu_timeseries_emissions.ItemClick,
                                                                                                                               menu_timeseries_energy.ItemClick
        ' Seven items share this handler and the single frm_emissions form type. e.Item.Name is
        ' the only argument that differs between them. A new results item must be added to the
        ' Handles list, and its Name must mean something to frm_emissions.
        FORMS.load_form(GetType(frm_emissions), Me, New Object() {}, e.Item.Name, Nothing)
    End Sub

    'PREFERENCES
    '****************************************************************************************************************
    Private Sub menu_about_preferences_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_about_preferences.ItemClick
        ' Preferences opens with no arguments, the same as the other single-purpose windows.
        FORMS.load_form(GetType(frm_preferences), Me, Nothing, "", Nothing)
    End Sub

    'ABOUT
    '***************************************************************************************************************
    'updates
    Private Sub menu_about_updates_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_about_updates.ItemClick
        ' label_new_version at the end of this file opens this same form type.
        FORMS.load_form(GetType(frm_updates), Me, Nothing, "", Nothing)
    End Sub

    'error
    Private Sub menu_about_error_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_about_error.ItemClick
        FORMS.load_form(GetType(frm_error), Me, Nothing, "", Nothing)
    End Sub

    'help
    Private Sub menu_about_help_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_about_help.ItemClick
        ' The address is held in one local so both launch paths below open the same page.
        Dim url As String = "http://copert.pelrebex.com/"
        ' Process.Start with an address goes through the shell, which opens it in the user's
        ' default browser. Mono's shell finds no opener for an address, so there xdg-open gets it.
        If Environment.OSVersion.Platform = PlatformID.Unix Then System.Diagnostics.Process.Start("xdg-open", url) Else System.Diagnostics.Process.Start(url)
    End Sub

    'about
    Private Sub menu_about_about_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_about_about.ItemClick
        FORMS.load_form(GetType(frm_about), Me, Nothing, "", Nothing)
    End Sub

    'DATABASE
    '*****************************************************************************************************************

    'database/impoort new
    Private Sub menu_database_import_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_database_import.ItemClick
        ' Database import uses FrmImport, named in a different style from the frm_ forms but
        ' loaded through the same call.
        FORMS.load_form(GetType(FrmImport), Me, Nothing, "", Nothing)
    End Sub

    'FrmFactors_Hot_Base
    '************************************************************************************************************
    Private Sub menu_factors_hot_base_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_factors_hot_base.ItemClick
        ' This is a separate form type from frm_factors_hot, reached from its own item.
        FORMS.load_form(GetType(frm_factors_hot_base), Me, Nothing, "", Nothing)
    End Sub

    'MD5
    Private Sub menu_database_md5_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_database_md5.ItemClick

        ' Base address under which the copied installer is expected to be published. The
        ' installer's file name is appended to it when the download line is written.
        Dim WebsiteAdress = "http://pelrebex.com/copert_developing_do_not_delete_this_folder/"
        Dim MsiName As String
        ' The starting point is the process's current directory, not the executable's folder, so
        ' the result depends on how the program was launched.
        Dim base_path As String = Directory.GetCurrentDirectory()
        ' The path climbs four parent levels. Example: starting from X\A\B\C\D, the parents are
        ' X\A\B\C, then X\A\B, then X\A, then X, so the result is X.
        Dim updateXMLPath As String = Directory.GetParent(Directory.GetParent(Directory.GetParent(Directory.GetParent(base_path).FullName).FullName).FullName).FullName
        ' Paths here are joined with literal backslashes. Continuing the example, the setup folder
        ' is X\SETUP\ and the package read below is X\SETUP\Release\COPERT_v.msi.
        Dim seupDirectory As String = updateXMLPath & "\SETUP\"
        ' The desktop copy is named after the package's ProductVersion. Example: a version of
        ' 5.1.1 gives COPERT_v5.1.1.msi. This read happens before the busy flag is set and outside
        ' the Try, so a failure here leaves is_busy untouched.
        MsiName = "COPERT_v" & get_msi_version(seupDirectory & "Release\COPERT_v.msi") & ".msi"

        ' The busy flag is set only for the writing and copying steps. The Finally block clears it
        ' again even when one of them throws.
        MAIN_FORM.is_busy = True
        Dim objWriter As StreamWriter = Nothing
        Try
        ' Append is False, so each run replaces any earlier copert5.html on the desktop instead of
        ' adding to it.
        objWriter = New StreamWriter(My.Computer.FileSystem.SpecialDirectories.Desktop & "\copert5.html", False)
        ' The version is read a second time by a separate COM session rather than reusing the
        ' value already folded into MsiName.
        objWriter.WriteLine(get_msi_version(seupDirectory & "Release\COPERT_v.msi"))
        ' Each part is read from Now separately and written without zero padding. A time of
        ' 9:05:03 ends the line as 9.5.3. A clock tick between reads could mix parts from two
        ' moments.
        objWriter.WriteLine(Now.Year & "." & Now.Month & "." & Now.Day & "." & Now.Hour & "." & Now.Minute & "." & Now.Second)
        ' Overwrite is True, so an existing desktop file with the same versioned name is replaced
        ' without a prompt.
        File.Copy(seupDirectory & "Release\COPERT_v.msi", My.Computer.FileSystem.SpecialDirectories.Desktop & "\" & MsiName, True)
        ' The download line is the base address followed by the versioned name, the same name
        ' given to the desktop copy above.
        objWriter.WriteLine(WebsiteAdress & MsiName)
        ' The hash is taken from the Release package, the file that was just copied under the
        ' versioned name.
        objWriter.WriteLine(FUNCS.get_file_md5(seupDirectory & "Release\COPERT_v.msi"))
        ' The full text of the version HTML file from the setup folder is written last, after the
        ' four single-value lines.
        objWriter.WriteLine(File.ReadAllText(seupDirectory & "copert5_version.html"))
        Finally
            ' Closing the writer flushes its buffered lines. When a step above throws, the lines
            ' written before it still reach the file.
            If objWriter IsNot Nothing Then objWriter.Close()
            MAIN_FORM.is_busy = False
        End Try

    End Sub

    ''' <summary>
    ''' Opens an installer package through the Windows Installer automation interface and returns
    ''' the Value of its ProductVersion property as text. The caller uses the result both inside a
    ''' file name and as a line of the output file.
    ''' </summary>
    Private Function get_msi_version(ByVal path As String) As String
        ' The type is found by ProgID at run time rather than by a compile-time reference. If no
        ' such ProgID is registered, GetTypeFromProgID returns Nothing and CreateInstance throws.
        Dim installerType As Type = Type.GetTypeFromProgID("WindowsInstaller.Installer")
        Dim installer As WindowsInstaller.Installer = CType(Activator.CreateInstance(installerType), WindowsInstaller.Installer)

        ' Open mode 0 is the read-only database mode, so the package file is not modified.
        Dim database As WindowsInstaller.Database = installer.OpenDatabase(path, 0)
        ' Windows Installer SQL needs backquotes around table and column names such as Property
        ' and Value.
        Dim view As WindowsInstaller.View = database.OpenView("SELECT `Value` FROM `Property` WHERE `Property`='ProductVersion'")
        Dim record As WindowsInstaller.Record = Nothing
        ' The view has no parameter markers, so an empty record is passed to Execute.
        view.Execute(record)

        ' Fetch returns the next matching row, or Nothing once there are none. The ProductVersion
        ' property is a single row, so one call is enough. A package without that property leaves
        ' record as Nothing, and reading it on the next line throws.
        record = view.Fetch()
        ' Record fields are numbered from 1, so field 1 is the single Value column selected above.
        Dim result As String = record(1).ToString()
        view.Close()
        ' The COM references are released explicitly instead of waiting for garbage collection.
        ' The package is then not held by the wrappers when the caller copies the same file.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(record)
        System.Runtime.InteropServices.Marshal.ReleaseComObject(view)
        System.Runtime.InteropServices.Marshal.ReleaseComObject(database)
        System.Runtime.InteropServices.Marshal.ReleaseComObject(installer)
        Return result
    End Function

    Private Sub menu_fuel_frame_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_fuel_frame.ItemClick
        ' This item opens frm_fuel_share_fame with no context arguments, like the other fuel
        ' items.
        FORMS.load_form(GetType(frm_fuel_share_fame), Me, Nothing, "", Nothing)
    End Sub

    Private Sub btn_cancel_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btn_cancel.ItemClick
        ' The outer check avoids calling IsBusy on a missing worker, and the inner one sends a
        ' cancel request only while the worker is running.
        If VARS.backworker IsNot Nothing Then
            If VARS.backworker.IsBusy Then
                ' CancelAsync only sets CancellationPending; the worker's own code must check that
                ' flag and stop. It throws if the worker was created without
                ' WorkerSupportsCancellation.
                VARS.backworker.CancelAsync()
                ' The button is disabled so repeated clicks send no further requests. Nothing in
                ' this handler enables it again.
                btn_cancel.Enabled = False
            End If
        End If
    End Sub

    Private Sub label_new_version_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles label_new_version.ItemClick
        ' The new-version label opens the same form type as the about/updates menu item.
        FORMS.load_form(GetType(frm_updates), Me, Nothing, "", Nothing)
    End Sub

End Class
