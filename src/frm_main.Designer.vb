Partial Class frm_main
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_main))
        Me.bar_manager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.main_menu = New DevExpress.XtraBars.Bar()
        Me.menu_file = New DevExpress.XtraBars.BarSubItem()
        Me.menu_file_create = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_file_wizard = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_file_open = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_file_open_recent = New DevExpress.XtraBars.BarSubItem()
        Me.menu_file_open_recent_clear = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_file_rename = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_file_save = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_file_save_as = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_file_close = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_file_exit = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_year = New DevExpress.XtraBars.BarSubItem()
        Me.menu_year_add_entity = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_entity_copy = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_remove_entity = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_year_add = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_year_copy = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_year_remove = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_year_select = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_year_close = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_properties = New DevExpress.XtraBars.BarSubItem()
        Me.menu_properties_env = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_properties_trip = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_fuel = New DevExpress.XtraBars.BarSubItem()
        Me.menu_fuel_specs = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_fuel_specs_advanced = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_fuel_lube_specs = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_fuel_consum = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_fuel_rvp = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_fuel_etbe_content = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_fuel_frame = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles = New DevExpress.XtraBars.BarSubItem()
        Me.menu_vehicles_stock = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_activity = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_circulation = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_evaporation = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_driving = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_axles = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_scr = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_ac = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_tech_share = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_blend_share = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_bifuel_share = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_vehicles_CO2_correction = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors = New DevExpress.XtraBars.BarSubItem()
        Me.menu_factors_hot = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors_cold = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors_evap = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors_beta = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors_ac = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors_mildeg = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors_lube = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors_fueleffect = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_results = New DevExpress.XtraBars.BarSubItem()
        Me.menu_results_total = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_results_factors_total = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_results_nmvoc = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_results_energy = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params = New DevExpress.XtraBars.BarSubItem()
        Me.menu_params_hot = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_cold = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_ac = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_mildeg = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_lube = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_nmvoc = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_ch4_cold = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_n2onh3 = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_share_NO2_NOx = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_EC_OM_PM = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_paramas_beta_correction = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_params_eff = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_exchange = New DevExpress.XtraBars.BarSubItem()
        Me.menu_exchange_export_input = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_exchange_export_factors = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_exchange_export_results = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_exchange_export_breakdown = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_exchange_import = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_exchange_export_CRF = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_exchange_export_NFR = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_timeseries = New DevExpress.XtraBars.BarSubItem()
        Me.menu_timeseries_emissions = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_timeseries_factors = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_timeseries_energy = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_about = New DevExpress.XtraBars.BarSubItem()
        Me.menu_about_updates = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_about_error = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_about_help = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_about_about = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_database = New DevExpress.XtraBars.BarSubItem()
        Me.menu_database_import = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_factors_hot_base = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_database_md5 = New DevExpress.XtraBars.BarButtonItem()
        Me.label_new_version = New DevExpress.XtraBars.BarStaticItem()
        Me.status_bar = New DevExpress.XtraBars.Bar()
        Me.label_status = New DevExpress.XtraBars.BarStaticItem()
        Me.progress_status = New DevExpress.XtraBars.BarEditItem()
        Me.progress_repository = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.btn_cancel = New DevExpress.XtraBars.BarButtonItem()
        Me.bar_dock_controller = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.dock_manager = New COPERT.CopertDock.dock_manager(Me.components)
        Me.dock_status = New COPERT.CopertDock.dock_panel()
        Me.dock_panel_container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.status_panel = New COPERT.status_panel()
        Me.menu_energy = New DevExpress.XtraBars.BarSubItem()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.progress_repository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bar_dock_controller, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dock_manager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.dock_status.SuspendLayout()
        Me.dock_panel_container.SuspendLayout()
        Me.SuspendLayout()
        '
        'bar_manager
        '
        Me.bar_manager.AllowCustomization = False
        Me.bar_manager.AllowItemAnimatedHighlighting = False
        Me.bar_manager.AllowMoveBarOnToolbar = False
        Me.bar_manager.AllowQuickCustomization = False
        Me.bar_manager.AllowShowToolbarsPopup = False
        Me.bar_manager.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.main_menu, Me.status_bar})
        Me.bar_manager.Controller = Me.bar_dock_controller
        Me.bar_manager.DockControls.Add(Me.barDockControlTop)
        Me.bar_manager.DockControls.Add(Me.barDockControlBottom)
        Me.bar_manager.DockControls.Add(Me.barDockControlLeft)
        Me.bar_manager.DockControls.Add(Me.barDockControlRight)
        Me.bar_manager.DockManager = Me.dock_manager
        Me.bar_manager.Form = Me
        Me.bar_manager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.menu_file, Me.menu_database, Me.menu_database_import, Me.menu_file_create, Me.menu_file_open, Me.menu_file_close, Me.menu_file_exit, Me.menu_params, Me.progress_status, Me.label_status, Me.menu_year, Me.menu_year_add, Me.menu_year_remove, Me.menu_year_copy, Me.menu_year_select, Me.menu_vehicles_stock, Me.btn_cancel, Me.menu_params_hot, Me.menu_about, Me.menu_about_about, Me.menu_vehicles_activity, Me.menu_vehicles, Me.menu_file_save, Me.menu_file_save_as, Me.menu_file_open_recent, Me.menu_factors, Me.menu_results, Me.menu_factors_hot, Me.menu_factors_cold, Me.menu_factors_evap, Me.menu_params_cold, Me.menu_factors_lube, Me.menu_year_close, Me.menu_file_open_recent_clear, Me.menu_vehicles_circulation, Me.menu_vehicles_evaporation, Me.menu_vehicles_ac, Me.menu_fuel_specs_advanced, Me.menu_params_mildeg, Me.menu_params_nmvoc, Me.menu_factors_mildeg, Me.menu_factors_fueleffect, Me.menu_factors_ac, Me.menu_results_total, Me.menu_timeseries_emissions, Me.menu_factors_hot_base, Me.menu_vehicles_driving, Me.menu_params_share_NO2_NOx, Me.menu_params_EC_OM_PM, Me.menu_params_ch4_cold, Me.menu_properties_env, Me.menu_factors_beta, Me.menu_params_n2onh3, Me.menu_vehicles_tech_share, Me.menu_vehicles_blend_share, Me.menu_params_ac, Me.menu_fuel_specs, Me.menu_vehicles_CO2_correction, Me.menu_results_factors_total, Me.menu_timeseries_factors, Me.menu_results_nmvoc, Me.menu_fuel, Me.menu_vehicles_bifuel_share, Me.menu_fuel_consum, Me.menu_about_updates, Me.menu_properties, Me.menu_properties_trip, Me.menu_fuel_lube_specs, Me.menu_fuel_rvp, Me.menu_vehicles_axles, Me.menu_energy, Me.menu_timeseries, Me.menu_paramas_beta_correction, Me.menu_exchange, Me.menu_exchange_export_input, Me.menu_exchange_import, Me.menu_about_error, Me.menu_exchange_export_CRF, Me.menu_exchange_export_NFR, Me.menu_file_rename, Me.menu_exchange_export_results, Me.menu_exchange_export_factors, Me.menu_file_wizard, Me.menu_params_lube, Me.menu_database_md5, Me.menu_about_help, Me.menu_results_energy, Me.label_new_version, Me.menu_year_add_entity, Me.menu_entity_copy, Me.menu_remove_entity, Me.menu_vehicles_scr, Me.menu_fuel_etbe_content, Me.menu_fuel_frame, Me.menu_params_eff, Me.menu_timeseries_energy, Me.menu_exchange_export_breakdown, Me.menu_about_preferences})
        Me.bar_manager.MainMenu = Me.main_menu
        Me.bar_manager.MaxItemId = 131
        Me.bar_manager.PopupMenuAlignment = DevExpress.XtraBars.PopupMenuAlignment.Right
        Me.bar_manager.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.progress_repository})
        Me.bar_manager.StatusBar = Me.status_bar
        '
        'main_menu
        '
        Me.main_menu.BarAppearance.Disabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.main_menu.BarAppearance.Disabled.Options.UseFont = True
        Me.main_menu.BarItemHorzIndent = 9
        Me.main_menu.BarItemVertIndent = 12
        Me.main_menu.BarName = "Main menu"
        Me.main_menu.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Top
        Me.main_menu.DockCol = 0
        Me.main_menu.DockRow = 0
        Me.main_menu.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.main_menu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_year, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_properties), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_fuel), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_results), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_exchange, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_timeseries), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_about, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_database), New DevExpress.XtraBars.LinkPersistInfo(Me.label_new_version)})
        Me.main_menu.OptionsBar.AllowQuickCustomization = False
        Me.main_menu.OptionsBar.AutoPopupMode = DevExpress.XtraBars.BarAutoPopupMode.All
        Me.main_menu.OptionsBar.DisableClose = True
        Me.main_menu.OptionsBar.DisableCustomization = True
        Me.main_menu.OptionsBar.DrawDragBorder = False
        Me.main_menu.OptionsBar.RotateWhenVertical = False
        Me.main_menu.OptionsBar.UseWholeRow = True
        Me.main_menu.Text = "Main menu"
        '
        'menu_file
        '
        Me.menu_file.Caption = "File"
        Me.menu_file.Id = 0
        Me.menu_file.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.KeyTip, Me.menu_file_create, "", False, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "", ""), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file_wizard), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file_open, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file_open_recent), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file_rename, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file_save, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file_save_as), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.KeyTip, Me.menu_file_close, "", True, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "", ""), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file_exit)})
        Me.menu_file.Name = "menu_file"
        '
        'menu_file_create
        '
        Me.menu_file_create.Caption = "Create"
        Me.menu_file_create.Id = 3
        Me.menu_file_create.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N)
        Me.menu_file_create.Name = "menu_file_create"
        Me.menu_file_create.ShortcutKeyDisplayString = "Ctrl+N"
        '
        'menu_file_wizard
        '
        Me.menu_file_wizard.Caption = "Create with Wizard"
        Me.menu_file_wizard.Id = 116
        Me.menu_file_wizard.Name = "menu_file_wizard"
        '
        'menu_file_open
        '
        Me.menu_file_open.Caption = "Open..."
        Me.menu_file_open.Id = 4
        Me.menu_file_open.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O)
        Me.menu_file_open.Name = "menu_file_open"
        Me.menu_file_open.ShortcutKeyDisplayString = "Ctrl+O"
        '
        'menu_file_open_recent
        '
        Me.menu_file_open_recent.Caption = "Open recent file"
        Me.menu_file_open_recent.Id = 32
        Me.menu_file_open_recent.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_file_open_recent_clear, True)})
        Me.menu_file_open_recent.Name = "menu_file_open_recent"
        '
        'menu_file_open_recent_clear
        '
        Me.menu_file_open_recent_clear.Caption = "Emprty recent filelist"
        Me.menu_file_open_recent_clear.Id = 44
        Me.menu_file_open_recent_clear.Name = "menu_file_open_recent_clear"
        '
        'menu_file_rename
        '
        Me.menu_file_rename.Caption = "Rename"
        Me.menu_file_rename.Id = 112
        Me.menu_file_rename.Name = "menu_file_rename"
        '
        'menu_file_save
        '
        Me.menu_file_save.Caption = "Save..."
        Me.menu_file_save.Id = 30
        Me.menu_file_save.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S)
        Me.menu_file_save.Name = "menu_file_save"
        Me.menu_file_save.ShortcutKeyDisplayString = "Ctrl+S"
        '
        'menu_file_save_as
        '
        Me.menu_file_save_as.Caption = "Save as..."
        Me.menu_file_save_as.Id = 31
        Me.menu_file_save_as.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys))
        Me.menu_file_save_as.Name = "menu_file_save_as"
        Me.menu_file_save_as.ShortcutKeyDisplayString = "Ctrl+Shift+S"
        '
        'menu_file_close
        '
        Me.menu_file_close.Caption = "Close"
        Me.menu_file_close.Id = 5
        Me.menu_file_close.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W)
        Me.menu_file_close.Name = "menu_file_close"
        Me.menu_file_close.ShortcutKeyDisplayString = "Ctrl+W"
        '
        'menu_file_exit
        '
        Me.menu_file_exit.Caption = "Exit"
        Me.menu_file_exit.Id = 6
        Me.menu_file_exit.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q)
        Me.menu_file_exit.Name = "menu_file_exit"
        Me.menu_file_exit.ShortcutKeyDisplayString = "Ctrl+Q"
        '
        'menu_year
        '
        Me.menu_year.Caption = "Year"
        Me.menu_year.Id = 15
        Me.menu_year.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_year_add_entity, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_entity_copy), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_remove_entity), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.KeyTip, Me.menu_year_add, "", True, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "CTRL+Y, CTRL+A", ""), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.KeyTip, Me.menu_year_copy, "", False, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "CTRL+Y, CTRL+C", ""), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.KeyTip, Me.menu_year_remove, "", False, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "CTRL+Y, CTRL+R", ""), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.KeyTip, Me.menu_year_select, "", True, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "", ""), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.KeyTip, Me.menu_year_close, "", False, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "CTRL+Y, CTRL+W", "")})
        Me.menu_year.Name = "menu_year"
        '
        'menu_year_add_entity
        '
        Me.menu_year_add_entity.Caption = "Add Entity"
        Me.menu_year_add_entity.Id = 122
        Me.menu_year_add_entity.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E)
        Me.menu_year_add_entity.Name = "menu_year_add_entity"
        Me.menu_year_add_entity.ShortcutKeyDisplayString = "Ctrl+E"
        '
        'menu_entity_copy
        '
        Me.menu_entity_copy.Caption = "Copy Entity"
        Me.menu_entity_copy.Id = 123
        Me.menu_entity_copy.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P)
        Me.menu_entity_copy.Name = "menu_entity_copy"
        Me.menu_entity_copy.ShortcutKeyDisplayString = "Ctrl+P"
        '
        'menu_remove_entity
        '
        Me.menu_remove_entity.Caption = "Remove Entity"
        Me.menu_remove_entity.Id = 124
        Me.menu_remove_entity.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.U)
        Me.menu_remove_entity.Name = "menu_remove_entity"
        Me.menu_remove_entity.ShortcutKeyDisplayString = "Ctrl+U"
        '
        'menu_year_add
        '
        Me.menu_year_add.Caption = "Add Year"
        Me.menu_year_add.Id = 16
        Me.menu_year_add.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y)
        Me.menu_year_add.Name = "menu_year_add"
        Me.menu_year_add.ShortcutKeyDisplayString = "Ctrl+Y"
        '
        'menu_year_copy
        '
        Me.menu_year_copy.Caption = "Copy Year"
        Me.menu_year_copy.Id = 18
        Me.menu_year_copy.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T)
        Me.menu_year_copy.Name = "menu_year_copy"
        Me.menu_year_copy.ShortcutKeyDisplayString = "Ctrl+T"
        '
        'menu_year_remove
        '
        Me.menu_year_remove.Caption = "Remove Year"
        Me.menu_year_remove.Id = 17
        Me.menu_year_remove.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R)
        Me.menu_year_remove.Name = "menu_year_remove"
        Me.menu_year_remove.ShortcutKeyDisplayString = "Ctrl+R"
        '
        'menu_year_select
        '
        Me.menu_year_select.Caption = "Select"
        Me.menu_year_select.Id = 19
        Me.menu_year_select.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D)
        Me.menu_year_select.Name = "menu_year_select"
        Me.menu_year_select.ShortcutKeyDisplayString = "Ctrl+D"
        '
        'menu_year_close
        '
        Me.menu_year_close.Caption = "Close"
        Me.menu_year_close.Id = 43
        Me.menu_year_close.Name = "menu_year_close"
        '
        'menu_properties
        '
        Me.menu_properties.Caption = "Properties"
        Me.menu_properties.Id = 91
        Me.menu_properties.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_properties_env), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_properties_trip)})
        Me.menu_properties.Name = "menu_properties"
        '
        'menu_properties_env
        '
        Me.menu_properties_env.Caption = "Environmental Information"
        Me.menu_properties_env.Id = 70
        Me.menu_properties_env.Name = "menu_properties_env"
        '
        'menu_properties_trip
        '
        Me.menu_properties_trip.Caption = "Trip Characteristics"
        Me.menu_properties_trip.Id = 92
        Me.menu_properties_trip.Name = "menu_properties_trip"
        '
        'menu_fuel
        '
        Me.menu_fuel.Caption = "Fuel"
        Me.menu_fuel.Id = 85
        Me.menu_fuel.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_fuel_specs), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_fuel_specs_advanced), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_fuel_lube_specs), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_fuel_consum, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_fuel_rvp), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_fuel_etbe_content), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_fuel_frame)})
        Me.menu_fuel.Name = "menu_fuel"
        '
        'menu_fuel_specs
        '
        Me.menu_fuel_specs.Caption = "Specifications"
        Me.menu_fuel_specs.Id = 77
        Me.menu_fuel_specs.Name = "menu_fuel_specs"
        '
        'menu_fuel_specs_advanced
        '
        Me.menu_fuel_specs_advanced.Caption = "Advanced Specifications"
        Me.menu_fuel_specs_advanced.Id = 48
        Me.menu_fuel_specs_advanced.Name = "menu_fuel_specs_advanced"
        '
        'menu_fuel_lube_specs
        '
        Me.menu_fuel_lube_specs.Caption = "Lubricants Specifications"
        Me.menu_fuel_lube_specs.Id = 93
        Me.menu_fuel_lube_specs.Name = "menu_fuel_lube_specs"
        '
        'menu_fuel_consum
        '
        Me.menu_fuel_consum.Caption = "Statistical Consumption"
        Me.menu_fuel_consum.Id = 88
        Me.menu_fuel_consum.Name = "menu_fuel_consum"
        '
        'menu_fuel_rvp
        '
        Me.menu_fuel_rvp.Caption = "Reid Vapor Pressure"
        Me.menu_fuel_rvp.Id = 94
        Me.menu_fuel_rvp.Name = "menu_fuel_rvp"
        '
        'menu_fuel_etbe_content
        '
        Me.menu_fuel_etbe_content.Caption = "Share of ETBE in Bioethanol"
        Me.menu_fuel_etbe_content.Id = 126
        Me.menu_fuel_etbe_content.Name = "menu_fuel_etbe_content"
        '
        'menu_fuel_frame
        '
        Me.menu_fuel_frame.Caption = "Share of FAME in Biodiesel"
        Me.menu_fuel_frame.Id = 127
        Me.menu_fuel_frame.Name = "menu_fuel_frame"
        '
        'menu_vehicles
        '
        Me.menu_vehicles.Caption = "Vehicles"
        Me.menu_vehicles.Id = 29
        Me.menu_vehicles.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.KeyTip, Me.menu_vehicles_stock, "", False, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "", ""), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_activity, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_circulation), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_evaporation), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_driving, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_axles), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_scr), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_ac), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_tech_share, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_blend_share), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_bifuel_share), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_vehicles_CO2_correction, True)})
        Me.menu_vehicles.Name = "menu_vehicles"
        '
        'menu_vehicles_stock
        '
        Me.menu_vehicles_stock.Caption = "Stock Configuration"
        Me.menu_vehicles_stock.Id = 21
        Me.menu_vehicles_stock.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F, System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V)
        Me.menu_vehicles_stock.Name = "menu_vehicles_stock"
        '
        'menu_vehicles_activity
        '
        Me.menu_vehicles_activity.Caption = "Stock && Activity Data"
        Me.menu_vehicles_activity.Id = 28
        Me.menu_vehicles_activity.Name = "menu_vehicles_activity"
        '
        'menu_vehicles_circulation
        '
        Me.menu_vehicles_circulation.Caption = "Circulation Data"
        Me.menu_vehicles_circulation.Id = 45
        Me.menu_vehicles_circulation.Name = "menu_vehicles_circulation"
        '
        'menu_vehicles_evaporation
        '
        Me.menu_vehicles_evaporation.Caption = "Fuel Evaporation Data"
        Me.menu_vehicles_evaporation.Id = 46
        Me.menu_vehicles_evaporation.Name = "menu_vehicles_evaporation"
        '
        'menu_vehicles_driving
        '
        Me.menu_vehicles_driving.Caption = "Driving Conditions"
        Me.menu_vehicles_driving.Id = 63
        Me.menu_vehicles_driving.Name = "menu_vehicles_driving"
        '
        'menu_vehicles_axles
        '
        Me.menu_vehicles_axles.Caption = "Axles Number"
        Me.menu_vehicles_axles.Id = 95
        Me.menu_vehicles_axles.Name = "menu_vehicles_axles"
        '
        'menu_vehicles_scr
        '
        Me.menu_vehicles_scr.Caption = "SCR Usage"
        Me.menu_vehicles_scr.Id = 125
        Me.menu_vehicles_scr.Name = "menu_vehicles_scr"
        '
        'menu_vehicles_ac
        '
        Me.menu_vehicles_ac.Caption = "A/C Usage"
        Me.menu_vehicles_ac.Id = 47
        Me.menu_vehicles_ac.Name = "menu_vehicles_ac"
        '
        'menu_vehicles_tech_share
        '
        Me.menu_vehicles_tech_share.Caption = "Technology Share"
        Me.menu_vehicles_tech_share.Id = 74
        Me.menu_vehicles_tech_share.Name = "menu_vehicles_tech_share"
        '
        'menu_vehicles_blend_share
        '
        Me.menu_vehicles_blend_share.Caption = "Blend Share"
        Me.menu_vehicles_blend_share.Id = 75
        Me.menu_vehicles_blend_share.Name = "menu_vehicles_blend_share"
        '
        'menu_vehicles_bifuel_share
        '
        Me.menu_vehicles_bifuel_share.Caption = "Bifuel Share"
        Me.menu_vehicles_bifuel_share.Id = 87
        Me.menu_vehicles_bifuel_share.Name = "menu_vehicles_bifuel_share"
        '
        'menu_vehicles_CO2_correction
        '
        Me.menu_vehicles_CO2_correction.Caption = "CO2 Correction"
        Me.menu_vehicles_CO2_correction.Id = 78
        Me.menu_vehicles_CO2_correction.Name = "menu_vehicles_CO2_correction"
        '
        'menu_factors
        '
        Me.menu_factors.Caption = "Factors"
        Me.menu_factors.Id = 33
        Me.menu_factors.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_hot), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_cold), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_evap), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_beta), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_ac, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_mildeg), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_lube), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_fueleffect)})
        Me.menu_factors.Name = "menu_factors"
        '
        'menu_factors_hot
        '
        Me.menu_factors_hot.Caption = "Hot"
        Me.menu_factors_hot.Id = 35
        Me.menu_factors_hot.Name = "menu_factors_hot"
        '
        'menu_factors_cold
        '
        Me.menu_factors_cold.Caption = "Cold"
        Me.menu_factors_cold.Id = 36
        Me.menu_factors_cold.Name = "menu_factors_cold"
        '
        'menu_factors_evap
        '
        Me.menu_factors_evap.Caption = "Evaporation"
        Me.menu_factors_evap.Id = 37
        Me.menu_factors_evap.Name = "menu_factors_evap"
        '
        'menu_factors_beta
        '
        Me.menu_factors_beta.Caption = "Beta"
        Me.menu_factors_beta.Id = 71
        Me.menu_factors_beta.Name = "menu_factors_beta"
        '
        'menu_factors_ac
        '
        Me.menu_factors_ac.Caption = "A/C"
        Me.menu_factors_ac.Id = 53
        Me.menu_factors_ac.Name = "menu_factors_ac"
        '
        'menu_factors_mildeg
        '
        Me.menu_factors_mildeg.Caption = "Mileage Degradation"
        Me.menu_factors_mildeg.Id = 51
        Me.menu_factors_mildeg.Name = "menu_factors_mildeg"
        '
        'menu_factors_lube
        '
        Me.menu_factors_lube.Caption = "Lubricant"
        Me.menu_factors_lube.Id = 41
        Me.menu_factors_lube.Name = "menu_factors_lube"
        '
        'menu_factors_fueleffect
        '
        Me.menu_factors_fueleffect.Caption = "Fuel Effect"
        Me.menu_factors_fueleffect.Id = 52
        Me.menu_factors_fueleffect.Name = "menu_factors_fueleffect"
        '
        'menu_results
        '
        Me.menu_results.Caption = "Results"
        Me.menu_results.Id = 34
        Me.menu_results.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_results_total), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_results_factors_total), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_results_nmvoc, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_results_energy, True)})
        Me.menu_results.Name = "menu_results"
        '
        'menu_results_total
        '
        Me.menu_results_total.Caption = "Total Emissions"
        Me.menu_results_total.Id = 54
        Me.menu_results_total.Name = "menu_results_total"
        '
        'menu_results_factors_total
        '
        Me.menu_results_factors_total.Caption = "Implied Emission Factors"
        Me.menu_results_factors_total.Id = 79
        Me.menu_results_factors_total.Name = "menu_results_factors_total"
        '
        'menu_results_nmvoc
        '
        Me.menu_results_nmvoc.Caption = "NMVOC Speciation"
        Me.menu_results_nmvoc.Id = 81
        Me.menu_results_nmvoc.Name = "menu_results_nmvoc"
        '
        'menu_results_energy
        '
        Me.menu_results_energy.Caption = "Energy && GHG breakdown"
        Me.menu_results_energy.Id = 120
        Me.menu_results_energy.Name = "menu_results_energy"
        '
        'menu_params
        '
        Me.menu_params.Caption = "Parameters"
        Me.menu_params.Id = 7
        Me.menu_params.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_hot), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_cold), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_ac, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_mildeg), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_lube), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_nmvoc, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_ch4_cold), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_n2onh3), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_share_NO2_NOx), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_EC_OM_PM), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_paramas_beta_correction), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_params_eff)})
        Me.menu_params.Name = "menu_params"
        '
        'menu_params_hot
        '
        Me.menu_params_hot.Caption = "Hot"
        Me.menu_params_hot.Id = 25
        Me.menu_params_hot.Name = "menu_params_hot"
        '
        'menu_params_cold
        '
        Me.menu_params_cold.Caption = "Cold"
        Me.menu_params_cold.Id = 38
        Me.menu_params_cold.Name = "menu_params_cold"
        '
        'menu_params_ac
        '
        Me.menu_params_ac.Caption = "A/C"
        Me.menu_params_ac.Id = 76
        Me.menu_params_ac.Name = "menu_params_ac"
        '
        'menu_params_mildeg
        '
        Me.menu_params_mildeg.Caption = "Mileage Degradation"
        Me.menu_params_mildeg.Id = 49
        Me.menu_params_mildeg.Name = "menu_params_mildeg"
        '
        'menu_params_lube
        '
        Me.menu_params_lube.Caption = "Lubricant Consumption"
        Me.menu_params_lube.Id = 117
        Me.menu_params_lube.Name = "menu_params_lube"
        '
        'menu_params_nmvoc
        '
        Me.menu_params_nmvoc.Caption = "NMVOC"
        Me.menu_params_nmvoc.Id = 50
        Me.menu_params_nmvoc.Name = "menu_params_nmvoc"
        '
        'menu_params_ch4_cold
        '
        Me.menu_params_ch4_cold.Caption = "CH4 Cold"
        Me.menu_params_ch4_cold.Id = 68
        Me.menu_params_ch4_cold.Name = "menu_params_ch4_cold"
        '
        'menu_params_n2onh3
        '
        Me.menu_params_n2onh3.Caption = "Parameters for NH3 && N2O"
        Me.menu_params_n2onh3.Id = 73
        Me.menu_params_n2onh3.Name = "menu_params_n2onh3"
        '
        'menu_params_share_NO2_NOx
        '
        Me.menu_params_share_NO2_NOx.Caption = "Share of NO2 over NOx"
        Me.menu_params_share_NO2_NOx.Id = 64
        Me.menu_params_share_NO2_NOx.Name = "menu_params_share_NO2_NOx"
        '
        'menu_params_EC_OM_PM
        '
        Me.menu_params_EC_OM_PM.Caption = "Share of EC && OM over PM"
        Me.menu_params_EC_OM_PM.Id = 65
        Me.menu_params_EC_OM_PM.Name = "menu_params_EC_OM_PM"
        '
        'menu_paramas_beta_correction
        '
        Me.menu_paramas_beta_correction.Caption = "Beta Correction Factor"
        Me.menu_paramas_beta_correction.Id = 102
        Me.menu_paramas_beta_correction.Name = "menu_paramas_beta_correction"
        '
        'menu_params_eff
        '
        Me.menu_params_eff.Caption = "Vehicle performance improvement"
        Me.menu_params_eff.Id = 128
        Me.menu_params_eff.Name = "menu_params_eff"
        '
        'menu_exchange
        '
        Me.menu_exchange.Caption = "Exchange"
        Me.menu_exchange.Id = 103
        Me.menu_exchange.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_exchange_export_input), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_exchange_export_factors), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_exchange_export_results), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_exchange_export_breakdown), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_exchange_import, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_exchange_export_CRF), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_exchange_export_NFR)})
        Me.menu_exchange.Name = "menu_exchange"
        '
        'menu_exchange_export_input
        '
        Me.menu_exchange_export_input.Caption = "Export Input Structure (EXCEL File)"
        Me.menu_exchange_export_input.Id = 104
        Me.menu_exchange_export_input.Name = "menu_exchange_export_input"
        '
        'menu_exchange_export_factors
        '
        Me.menu_exchange_export_factors.Caption = "Export Factors (Excel File)"
        Me.menu_exchange_export_factors.Id = 115
        Me.menu_exchange_export_factors.Name = "menu_exchange_export_factors"
        '
        'menu_exchange_export_results
        '
        Me.menu_exchange_export_results.Caption = "Export Results (Excel File)"
        Me.menu_exchange_export_results.Id = 114
        Me.menu_exchange_export_results.Name = "menu_exchange_export_results"
        '
        'menu_exchange_export_breakdown
        '
        Me.menu_exchange_export_breakdown.Caption = "Export Energy && GHG breakdown (Excel File)"
        Me.menu_exchange_export_breakdown.Id = 130
        Me.menu_exchange_export_breakdown.Name = "menu_exchange_export_breakdown"
        '
        'menu_exchange_import
        '
        Me.menu_exchange_import.Caption = "Import Input Data (EXCEL File)"
        Me.menu_exchange_import.Id = 105
        Me.menu_exchange_import.Name = "menu_exchange_import"
        '
        'menu_exchange_export_CRF
        '
        Me.menu_exchange_export_CRF.Caption = "Export CRF (Excel File)"
        Me.menu_exchange_export_CRF.Id = 109
        Me.menu_exchange_export_CRF.Name = "menu_exchange_export_CRF"
        '
        'menu_exchange_export_NFR
        '
        Me.menu_exchange_export_NFR.Caption = "Export NFR (EXCEL File)"
        Me.menu_exchange_export_NFR.Id = 110
        Me.menu_exchange_export_NFR.Name = "menu_exchange_export_NFR"
        '
        'menu_timeseries
        '
        Me.menu_timeseries.Caption = "Timeseries Results"
        Me.menu_timeseries.Id = 101
        Me.menu_timeseries.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_timeseries_emissions), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_timeseries_factors), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_timeseries_energy)})
        Me.menu_timeseries.Name = "menu_timeseries"
        '
        'menu_timeseries_emissions
        '
        Me.menu_timeseries_emissions.Caption = "Total Emissions"
        Me.menu_timeseries_emissions.Id = 55
        Me.menu_timeseries_emissions.Name = "menu_timeseries_emissions"
        '
        'menu_timeseries_factors
        '
        Me.menu_timeseries_factors.Caption = "Implied Emission Factors"
        Me.menu_timeseries_factors.Id = 80
        Me.menu_timeseries_factors.Name = "menu_timeseries_factors"
        '
        'menu_timeseries_energy
        '
        Me.menu_timeseries_energy.Caption = "Energy && GHG breakdown"
        Me.menu_timeseries_energy.Id = 129
        Me.menu_timeseries_energy.Name = "menu_timeseries_energy"
        Me.menu_timeseries_energy.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'menu_about
        '
        Me.menu_about.Caption = "About"
        Me.menu_about.Id = 26
        Me.menu_about.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_about_preferences), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_about_updates, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_about_error), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_about_help, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_about_about)})
        Me.menu_about.Name = "menu_about"
        '
        'menu_about_updates
        '
        Me.menu_about_updates.Caption = "Check for updates"
        Me.menu_about_updates.Id = 90
        Me.menu_about_updates.Name = "menu_about_updates"
        '
        'menu_about_error
        '
        Me.menu_about_error.Caption = "Send error report"
        Me.menu_about_error.Id = 106
        Me.menu_about_error.Name = "menu_about_error"
        '
        'menu_about_help
        '
        Me.menu_about_help.Caption = "Online Help"
        Me.menu_about_help.Id = 119
        Me.menu_about_help.Name = "menu_about_help"
        '
        'menu_about_about
        '
        Me.menu_about_about.Caption = "About"
        Me.menu_about_about.Id = 27
        Me.menu_about_about.Name = "menu_about_about"
        '
        'menu_database
        '
        Me.menu_database.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.menu_database.Caption = "DATABASE"
        Me.menu_database.Id = 1
        Me.menu_database.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_database_import), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_factors_hot_base), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_database_md5)})
        Me.menu_database.Name = "menu_database"
        '
        'menu_database_import
        '
        Me.menu_database_import.Caption = "Import"
        Me.menu_database_import.Id = 2
        Me.menu_database_import.Name = "menu_database_import"
        '
        'menu_factors_hot_base
        '
        Me.menu_factors_hot_base.Caption = "Hot Base"
        Me.menu_factors_hot_base.Id = 60
        Me.menu_factors_hot_base.Name = "menu_factors_hot_base"
        '
        'menu_database_md5
        '
        Me.menu_database_md5.Caption = "MD5"
        Me.menu_database_md5.Id = 118
        Me.menu_database_md5.Name = "menu_database_md5"
        '
        'label_new_version
        '
        Me.label_new_version.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.label_new_version.Caption = "New version avaliable !   "
        Me.label_new_version.Id = 121
        Me.label_new_version.ItemAppearance.Normal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_new_version.ItemAppearance.Normal.ForeColor = System.Drawing.Color.Red
        Me.label_new_version.ItemAppearance.Normal.Options.UseFont = True
        Me.label_new_version.ItemAppearance.Normal.Options.UseForeColor = True
        Me.label_new_version.Name = "label_new_version"
        '
        'status_bar
        '
        Me.status_bar.BarName = "Status bar"
        Me.status_bar.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.status_bar.DockCol = 0
        Me.status_bar.DockRow = 0
        Me.status_bar.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.status_bar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.label_status), New DevExpress.XtraBars.LinkPersistInfo(Me.progress_status), New DevExpress.XtraBars.LinkPersistInfo(Me.btn_cancel)})
        Me.status_bar.OptionsBar.AllowQuickCustomization = False
        Me.status_bar.OptionsBar.DrawDragBorder = False
        Me.status_bar.OptionsBar.UseWholeRow = True
        Me.status_bar.Text = "Status bar"
        '
        'label_status
        '
        Me.label_status.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.label_status.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_status.Caption = "label_status"
        Me.label_status.Id = 11
        Me.label_status.Name = "label_status"
        '
        'progress_status
        '
        Me.progress_status.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.progress_status.Edit = Me.progress_repository
        Me.progress_status.EditWidth = 100
        Me.progress_status.Id = 9
        Me.progress_status.Name = "progress_status"
        Me.progress_status.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'progress_repository
        '
        Me.progress_repository.AllowFocused = False
        Me.progress_repository.Name = "progress_repository"
        Me.progress_repository.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Broken
        '
        'btn_cancel
        '
        Me.btn_cancel.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.btn_cancel.Caption = "Cancel"
        Me.btn_cancel.Enabled = False
        Me.btn_cancel.Id = 22
        Me.btn_cancel.Name = "btn_cancel"
        '
        'bar_dock_controller
        '
        Me.bar_dock_controller.AppearancesDocking.ActiveTab.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bar_dock_controller.AppearancesDocking.ActiveTab.Options.UseFont = True
        Me.bar_dock_controller.AppearancesDocking.ActiveTab.Options.UseTextOptions = True
        Me.bar_dock_controller.AppearancesDocking.ActiveTab.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.bar_dock_controller.AppearancesDocking.FloatFormCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bar_dock_controller.AppearancesDocking.FloatFormCaption.Options.UseFont = True
        Me.bar_dock_controller.AppearancesDocking.FloatFormCaption.Options.UseTextOptions = True
        Me.bar_dock_controller.AppearancesDocking.FloatFormCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.bar_dock_controller.AppearancesDocking.FloatFormCaptionActive.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bar_dock_controller.AppearancesDocking.FloatFormCaptionActive.Options.UseFont = True
        Me.bar_dock_controller.AppearancesDocking.FloatFormCaptionActive.Options.UseTextOptions = True
        Me.bar_dock_controller.AppearancesDocking.FloatFormCaptionActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.bar_dock_controller.AppearancesDocking.Panel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bar_dock_controller.AppearancesDocking.Panel.Options.UseFont = True
        Me.bar_dock_controller.AppearancesDocking.Panel.Options.UseTextOptions = True
        Me.bar_dock_controller.AppearancesDocking.Panel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.bar_dock_controller.AppearancesDocking.PanelCaption.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bar_dock_controller.AppearancesDocking.PanelCaption.ForeColor = System.Drawing.Color.Black
        Me.bar_dock_controller.AppearancesDocking.PanelCaption.Options.UseFont = True
        Me.bar_dock_controller.AppearancesDocking.PanelCaption.Options.UseForeColor = True
        Me.bar_dock_controller.AppearancesDocking.PanelCaption.Options.UseTextOptions = True
        Me.bar_dock_controller.AppearancesDocking.PanelCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.bar_dock_controller.AppearancesDocking.PanelCaptionActive.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bar_dock_controller.AppearancesDocking.PanelCaptionActive.Options.UseFont = True
        Me.bar_dock_controller.AppearancesDocking.PanelCaptionActive.Options.UseTextOptions = True
        Me.bar_dock_controller.AppearancesDocking.PanelCaptionActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.bar_dock_controller.PropertiesBar.AllowLinkLighting = False
        Me.bar_dock_controller.PropertiesBar.DefaultGlyphSize = New System.Drawing.Size(16, 16)
        Me.bar_dock_controller.PropertiesBar.DefaultLargeGlyphSize = New System.Drawing.Size(32, 32)
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.bar_manager
        Me.barDockControlTop.Size = New System.Drawing.Size(1206, 40)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 565)
        Me.barDockControlBottom.Manager = Me.bar_manager
        Me.barDockControlBottom.Size = New System.Drawing.Size(1206, 25)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 40)
        Me.barDockControlLeft.Manager = Me.bar_manager
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 525)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1206, 40)
        Me.barDockControlRight.Manager = Me.bar_manager
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 525)
        '
        'dock_manager
        '
        Me.dock_manager.Controller = Me.bar_dock_controller
        Me.dock_manager.DockingOptions.FloatOnDblClick = False
        Me.dock_manager.DockingOptions.HideImmediatelyOnAutoHide = True
        Me.dock_manager.DockingOptions.ShowCloseButton = False
        Me.dock_manager.DockingOptions.ShowMaximizeButton = False
        Me.dock_manager.Form = Me
        Me.dock_manager.MenuManager = Me.bar_manager
        Me.dock_manager.RootPanels.AddRange(New DevExpress.XtraBars.Docking.DockPanel() {Me.dock_status})
        Me.dock_manager.TopZIndexControls.AddRange(New String() {"DevExpress.XtraBars.BarDockControl", "DevExpress.XtraBars.StandaloneBarDockControl", "System.Windows.Forms.StatusBar", "System.Windows.Forms.MenuStrip", "System.Windows.Forms.StatusStrip", "DevExpress.XtraBars.Ribbon.RibbonStatusBar", "DevExpress.XtraBars.Ribbon.RibbonControl", "DevExpress.XtraBars.Navigation.OfficeNavigationBar", "DevExpress.XtraBars.Navigation.TileNavPane"})
        Me.dock_manager.ValidateDockPanelOnDeactivate = False
        Me.dock_manager.ValidateFloatFormChildrenOnDeactivate = False
        Me.dock_manager.ValidateFormChildrenOnDeactivate = False
        '
        'dock_status
        '
        Me.dock_status.Controls.Add(Me.dock_panel_container)
        Me.dock_status.Dock = DevExpress.XtraBars.Docking.DockingStyle.Right
        Me.dock_status.DockVertical = DevExpress.Utils.DefaultBoolean.[False]
        Me.dock_status.Footer = "Footer"
        Me.dock_status.ID = New System.Guid("2b082c05-9863-44e4-a44c-33c620620be1")
        Me.dock_status.Location = New System.Drawing.Point(985, 40)
        Me.dock_status.Name = "dock_status"
        Me.dock_status.Options.AllowDockAsTabbedDocument = False
        Me.dock_status.Options.AllowDockBottom = False
        Me.dock_status.Options.AllowDockFill = False
        Me.dock_status.Options.AllowDockTop = False
        Me.dock_status.Options.AllowFloating = False
        Me.dock_status.Options.FloatOnDblClick = False
        Me.dock_status.Options.ShowMaximizeButton = False
        Me.dock_status.OriginalSize = New System.Drawing.Size(221, 473)
        Me.dock_status.SavedSizeFactor = 0R
        Me.dock_status.Size = New System.Drawing.Size(221, 525)
        Me.dock_status.Text = "Status"
        '
        'dock_panel_container
        '
        Me.dock_panel_container.Controls.Add(Me.status_panel)
        Me.dock_panel_container.Location = New System.Drawing.Point(5, 24)
        Me.dock_panel_container.Name = "dock_panel_container"
        Me.dock_panel_container.Size = New System.Drawing.Size(212, 497)
        Me.dock_panel_container.TabIndex = 0
        '
        'status_panel
        '
        Me.status_panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.status_panel.Enabled = False
        Me.status_panel.Location = New System.Drawing.Point(0, 0)
        Me.status_panel.Name = "status_panel"
        Me.status_panel.Size = New System.Drawing.Size(212, 497)
        Me.status_panel.TabIndex = 0
        '
        'menu_energy
        '
        Me.menu_energy.Caption = "Energy"
        Me.menu_energy.Id = 96
        Me.menu_energy.Name = "menu_energy"
        '
        'frm_main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1206, 590)
        Me.Controls.Add(Me.dock_status)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "frm_main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "COPERT"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.progress_repository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bar_dock_controller, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dock_manager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.dock_status.ResumeLayout(False)
        Me.dock_panel_container.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
