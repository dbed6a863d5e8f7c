Partial Class frm_main
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents menu_vehicles_evaporation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_vehicles_ac As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_fuel_specs_advanced As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_mildeg As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_nmvoc As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_factors_mildeg As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_factors_fueleffect As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_factors_ac As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_results_total As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_timeseries_emissions As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_factors_hot_base As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_vehicles_driving As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_share_NO2_NOx As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_EC_OM_PM As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_ch4_cold As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_properties_env As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_factors_beta As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_n2onh3 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents status_panel As status_panel
    Friend WithEvents dock_manager As CopertDock.dock_manager
    Friend WithEvents menu_vehicles_tech_share As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_vehicles_blend_share As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_ac As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_fuel_specs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_vehicles_CO2_correction As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_results_factors_total As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_timeseries_factors As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_results_nmvoc As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_fuel As DevExpress.XtraBars.BarSubItem
    Friend WithEvents menu_vehicles_bifuel_share As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_fuel_consum As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_about_updates As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_properties As DevExpress.XtraBars.BarSubItem
    Friend WithEvents menu_properties_trip As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_fuel_lube_specs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_fuel_rvp As DevExpress.XtraBars.BarButtonItem
End Class
