Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraEditors
Imports System.Runtime.InteropServices
Imports DevExpress.Utils
Imports System.Security.Permissions
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frm_main
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declares the main form's DevExpress menu and status-bar items as Friend WithEvents fields,
    ''' so event handlers in the partial class can attach through Handles clauses and other code in
    ''' the assembly can reach them. Every field except the last is declared without a value, so
    ''' each stays Nothing until an object is assigned to it.
    ''' </summary>
    Friend WithEvents menu_vehicles_axles As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' BarSubItem entries open a submenu of linked items rather than running an action when
    ''' clicked.
    ''' </summary>
    Friend WithEvents menu_energy As DevExpress.XtraBars.BarSubItem
    Friend WithEvents menu_timeseries As DevExpress.XtraBars.BarSubItem
    Friend WithEvents menu_paramas_beta_correction As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_exchange As DevExpress.XtraBars.BarSubItem
    Friend WithEvents menu_exchange_export_input As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_exchange_import As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_about_error As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_exchange_export_CRF As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_exchange_export_NFR As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_file_rename As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_exchange_export_results As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_exchange_export_factors As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_file_wizard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_lube As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_database_md5 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_about_help As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_results_energy As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' A BarStaticItem shows text in the bar without acting as a clickable button.
    ''' </summary>
    Friend WithEvents label_new_version As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents menu_year_add_entity As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_entity_copy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_remove_entity As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_vehicles_scr As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_fuel_etbe_content As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_fuel_frame As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_params_eff As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_timeseries_energy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_exchange_export_breakdown As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' This is the only item given a value in its declaration, so it exists as soon as the form is
    ''' constructed. Because the field is WithEvents, the assignment goes through its generated
    ''' property, so any Handles clause for it is wired at that point. Its Name matches the field
    ''' name.
    ''' </summary>
    Friend WithEvents menu_about_preferences As New DevExpress.XtraBars.BarButtonItem With {.Caption = "Preferences", .Name = "menu_about_preferences"}

End Class
