Imports System.Data.SqlServerCe
Imports System.ComponentModel
Public NotInheritable Class PROJECT
    'events
    Public Shared Event eventProcessFinished(sender As Object, e As COPERT.copert_event_args)

    'functions
    Public Shared scenario_funcs As New ScenarioFuncs()
    ''' <summary>
    ''' The helper objects above and below are created once per application domain and shared by
    ''' every caller, because every member of this class is Shared.
    ''' </summary>
    Public Shared controls_funcs As New ControlsFuncs()
    Public Shared year_funcs As New YearFuncs()
    Public Shared vehicle_funcs As New VehicleFuncs()
    Public Shared blend_funcs As New BlendFuncs()
    Public Shared bifuel_funcs As New BifuelFuncs()
    Public Shared tech_funcs As New TechFuncs()
    Public Shared row_funcs As New RowFuncs()

    'project data
    Public Shared active_year As year
    ''' <summary>
    ''' Connection to the working database; is_opened, load_tables, clear and the undo methods all
    ''' go through this one connection.
    ''' </summary>
    Public Shared sqlce_con As SqlCeConnection
    Public Shared properties As project_properties
    Public Shared bulk_outcome As RunWorkerCompletedEventArgs
    Public Shared workerChain As SortedDictionary(Of Integer, worker_base)
    ''' <summary>
    ''' An empty string means the project has no file yet, so save prompts for a path instead of
    ''' writing.
    ''' </summary>
    Public Shared save_path As String = ""
    Public Shared constraint_table As DataTable

    'D tables
    Public Shared tD_Entity As DataTable
    Public Shared tableCount As Integer
    Public Shared tD_DATASET As DataSet
    Public Shared tD_PROJECT As DataTable
    Public Shared tD_YEAR As DataTable

    'E tables
    Public Shared tE_DATASET As DataSet
    Friend Shared tE_FUEL_ETBE As DataTable
    Friend Shared tE_FUEL_FAME As DataTable
    Friend Shared tE_INPUT_MONTHS_env As DataTable
    Friend Shared tE_INPUT_MONTHS_rvp As DataTable
    Public Shared tE_INPUT_CO2_CORRECTION As DataTable
    Public Shared tE_INPUT_VEHICLES_BIFUELS As DataTable
    Public Shared tE_INPUT_VEHICLES_BLENDS As DataTable
    Public Shared tE_INPUT_VEHICLES_TECHS As DataTable
    Public Shared tE_INPUT_MONTHS As DataTable
    Public Shared tE_INPUT_TRIP As DataTable
    Public Shared tE_INPUT_VEHICLES As DataTable
    Public Shared tE_PARAMS_AC As DataTable
    Public Shared tE_PARAMS_CH4_COLD As DataTable
    Public Shared tE_PARAMS_COLD As DataTable
    Public Shared tE_PARAMS_EFFICIENCY As DataTable
    Public Shared tE_PARAMS_FUEL_EFFECT As DataTable
    Public Shared tE_PARAMS_FUEL_SPECS As DataTable
    Public Shared tE_PARAMS_HOT As DataTable
    Public Shared tE_PARAMS_DEFAULT_FUELBLENDS As DataTable
    Public Shared tE_PARAMS_MILDEG As DataTable
    Public Shared tE_PARAMS_N2ONH3 As DataTable
    Public Shared tE_PARAMS_SCR As DataTable
    Public Shared tE_PARAMS_NMVOC As DataTable
    Public Shared tE_PARAMS_BETA_COR As DataTable
    Public Shared tE_VEHICLES As DataTable
    Public Shared tE_INPUT_YEARS As DataTable
    Public Shared tE_INPUT_VEHICLES_fleet As DataTable
    Public Shared tE_INPUT_VEHICLES_share As DataTable
    Public Shared tE_INPUT_VEHICLES_evap As DataTable
    Public Shared tE_INPUT_VEHICLES_sloap_load As DataTable
    Public Shared tE_INPUT_VEHICLES_axles As DataTable
    Public Shared tE_INPUT_VEHICLES_NO2_NOx As DataTable
    Public Shared tE_INPUT_VEHICLES_EC_OM_PM As DataTable
    Public Shared tE_INPUT_VEHICLES_ac As DataTable
    Public Shared tE_PARAMS_FUEL_SPECS_specs As DataTable
    Public Shared tE_PARAMS_FUEL_SPECS_consum As DataTable
    Public Shared tE_PARAMS_LUBE As DataTable
    Public Shared tE_PARAMS_LUBE_SPECS As DataTable

    'F tables
    Public Shared tF_DATASET As DataSet
    Public Shared tF_CF_AC As DataTable
    Public Shared tF_CF_BETA As DataTable
    Public Shared tF_CF_BETA_VEH As DataTable
    Public Shared tF_EF_COLD As DataTable
    Public Shared tF_EF_EVAP As DataTable
    Public Shared tF_CF_FUEL_EFFECTS As DataTable
    Public Shared tF_EF_HOT_BASE As DataTable
    Public Shared tF_EF_HOT_FINAL As DataTable
    Public Shared tF_CF_MIL_DEG As DataTable
    Public Shared tF_EF_LUBE As DataTable


    'G tables
    Public Shared tG_DATASET As DataSet
    Public Shared tG_CF_AC As DataTable
    Public Shared tG_CF_BETA As DataTable
    Public Shared tG_CF_BETA_VEH As DataTable
    Public Shared tG_EF_COLD As DataTable
    Public Shared tG_EF_EVAP As DataTable
    Public Shared tG_CF_FUEL_EFFECTS As DataTable
    Public Shared tG_EF_HOT_BASE As DataTable
    Public Shared tG_EF_HOT_FINAL As DataTable
    Public Shared tG_CF_MIL_DEG As DataTable
    Public Shared tG_EF_LUBE As DataTable

    'H tables
    Public Shared tH_DATASET As DataSet
    Public Shared tH_EMISSIONS As DataTable
    Public Shared tH_ENERGY_BREAKDOWN As DataTable
    Public Shared tH_FUEL As DataTable
    Public Shared tH_FUEL_BALANCE As DataTable
    Public Shared tH_NMVOC As DataTable
    Public Shared tH_NMVOC_TOTAL As DataTable

    'I tables
    Public Shared tI_DATASET As DataSet
    Public Shared tI_EMISSIONS As DataTable

    'undo 
    Private Shared dataset_undo As DataSet
    ''' <summary>
    ''' Snapshot of only the E and G tables, filled by create_undo when a year was active and
    ''' restored by apply_undo(False).
    ''' </summary>
    Private Shared dataset_normal As DataSet


    'ACTIONS
    Public Shared Sub load_tables()


        ' Appended to every yearly query so each E–H table loads its columns but no rows; the D
        ' tables and I_EMISSIONS are queried without it.
        Dim p_sttm = " WHERE 1 = 0 "

        ' DataColumn expression for TL_EMISSIONS: each null part counts as -1 in the test, so a
        ' sum of -4 means all four are null and the result is NULL; otherwise nulls count as 0.
        ' Example: OP=2 and the rest null gives 2-1-1-1 = -1, not -4, so the value is 2+0+0+0 = 2.
        Dim sql_stmt As String = "IIF((ISNULL([OP_EMISSIONS], -1) + ISNULL([PK_EMISSIONS], -1) + ISNULL([R_EMISSIONS], -1) + ISNULL([H_EMISSIONS], -1)) = -4, NULL, "
        sql_stmt &= "(ISNULL([OP_EMISSIONS], 0) + ISNULL([PK_EMISSIONS], 0) + ISNULL([R_EMISSIONS], 0) + ISNULL([H_EMISSIONS], 0)))"

        '#Region "D datasets"

        tD_DATASET = New DataSet("D_DATASET")

        ' D tables are read in full, with no row filter, into the D dataset.
        tD_PROJECT = DATA_BASE.get_datatable("SELECT D_PROJECT.* FROM D_PROJECT", sqlce_con, "D_PROJECT", tD_DATASET, False)

        tD_YEAR = DATA_BASE.get_datatable("SELECT D_YEAR.* FROM D_YEAR", sqlce_con, "D_YEAR", tD_DATASET, False)
        tD_Entity = DATA_BASE.get_datatable("SELECT D_ENTITY.* FROM D_ENTITY", sqlce_con, "D_ENTITY", tD_DATASET, False)

        '#End Region

        '#Region "E datasets"

        tE_DATASET = New DataSet("E_DATASET")
        ' Every E table joins tE_DATASET under its own table name; the undo snapshot relies on
        ' these names being distinct across all datasets.
        tE_INPUT_CO2_CORRECTION = DATA_BASE.get_datatable("SELECT E_INPUT_CO2_CORRECTION.* FROM E_INPUT_CO2_CORRECTION" & p_sttm, sqlce_con, "E_INPUT_CO2_CORRECTION", tE_DATASET, False)
        tE_INPUT_VEHICLES_BIFUELS = DATA_BASE.get_datatable("SELECT E_INPUT_VEHICLES_BIFUELS.* FROM E_INPUT_VEHICLES_BIFUELS" & p_sttm, sqlce_con, "E_INPUT_VEHICLES_BIFUELS", tE_DATASET, False)
        tE_INPUT_VEHICLES_BLENDS = DATA_BASE.get_datatable("SELECT E_INPUT_VEHICLES_BLENDS.* FROM E_INPUT_VEHICLES_BLENDS" & p_sttm, sqlce_con, "E_INPUT_VEHICLES_BLENDS", tE_DATASET, False)
        tE_INPUT_VEHICLES_TECHS = DATA_BASE.get_datatable("SELECT E_INPUT_VEHICLES_TECHS.* FROM E_INPUT_VEHICLES_TECHS" & p_sttm, sqlce_con, "E_INPUT_VEHICLES_TECHS", tE_DATASET, False)
        tE_INPUT_MONTHS = DATA_BASE.get_datatable("SELECT E_INPUT_MONTHS.* FROM E_INPUT_MONTHS" & p_sttm, sqlce_con, "E_INPUT_MONTHS", tE_DATASET, False)
        tE_INPUT_TRIP = DATA_BASE.get_datatable("SELECT E_INPUT_TRIP.* FROM E_INPUT_TRIP" & p_sttm, sqlce_con, "E_INPUT_TRIP", tE_DATASET, False)
        tE_INPUT_VEHICLES = DATA_BASE.get_datatable("SELECT E_INPUT_VEHICLES.* FROM E_INPUT_VEHICLES" & p_sttm, sqlce_con, "E_INPUT_VEHICLES", tE_DATASET, False)
        tE_INPUT_YEARS = DATA_BASE.get_datatable("SELECT E_INPUT_YEARS.* FROM E_INPUT_YEARS" & p_sttm, sqlce_con, "E_INPUT_YEARS", tE_DATASET, False)
        tE_PARAMS_AC = DATA_BASE.get_datatable("SELECT E_PARAMS_AC.* FROM E_PARAMS_AC" & p_sttm, sqlce_con, "E_PARAMS_AC", tE_DATASET, False)
        tE_PARAMS_CH4_COLD = DATA_BASE.get_datatable("SELECT E_PARAMS_CH4_COLD.* FROM E_PARAMS_CH4_COLD" & p_sttm, sqlce_con, "E_PARAMS_CH4_COLD", tE_DATASET, False)
        tE_PARAMS_COLD = DATA_BASE.get_datatable("SELECT E_PARAMS_COLD.* FROM E_PARAMS_COLD" & p_sttm, sqlce_con, "E_PARAMS_COLD", tE_DATASET, False)
        tE_PARAMS_EFFICIENCY = DATA_BASE.get_datatable("SELECT E_PARAMS_EFFICIENCY.* FROM E_PARAMS_EFFICIENCY" & p_sttm, sqlce_con, "E_PARAMS_EFFICIENCY", tE_DATASET, False)
        tE_PARAMS_FUEL_EFFECT = DATA_BASE.get_datatable("SELECT E_PARAMS_FUEL_EFFECT.* FROM E_PARAMS_FUEL_EFFECT" & p_sttm, sqlce_con, "E_PARAMS_FUEL_EFFECT", tE_DATASET, False)
        tE_PARAMS_FUEL_SPECS = DATA_BASE.get_datatable("SELECT E_PARAMS_FUEL_SPECS.* FROM E_PARAMS_FUEL_SPECS" & p_sttm, sqlce_con, "E_PARAMS_FUEL_SPECS", tE_DATASET, False)
        tE_PARAMS_HOT = DATA_BASE.get_datatable("SELECT E_PARAMS_HOT.* FROM E_PARAMS_HOT" & p_sttm, sqlce_con, "E_PARAMS_HOT", tE_DATASET, False)
        tE_PARAMS_LUBE = DATA_BASE.get_datatable("SELECT E_PARAMS_LUBE.* FROM E_PARAMS_LUBE" & p_sttm, sqlce_con, "E_PARAMS_LUBE", tE_DATASET, False)
        tE_PARAMS_LUBE_SPECS = DATA_BASE.get_datatable("SELECT E_PARAMS_LUBE_SPECS.* FROM E_PARAMS_LUBE_SPECS" & p_sttm, sqlce_con, "E_PARAMS_LUBE_SPECS", tE_DATASET, False)
        tE_PARAMS_DEFAULT_FUELBLENDS = DATA_BASE.get_datatable("SELECT E_PARAMS_DEFAULT_FUELBLENDS.* FROM E_PARAMS_DEFAULT_FUELBLENDS" & p_sttm, sqlce_con, "E_PARAMS_DEFAULT_FUELBLENDS", tE_DATASET, False)
        tE_PARAMS_MILDEG = DATA_BASE.get_datatable("SELECT E_PARAMS_MILDEG.* FROM E_PARAMS_MILDEG" & p_sttm, sqlce_con, "E_PARAMS_MILDEG", tE_DATASET, False)
        tE_PARAMS_N2ONH3 = DATA_BASE.get_datatable("SELECT E_PARAMS_N2ONH3.* FROM E_PARAMS_N2ONH3" & p_sttm, sqlce_con, "E_PARAMS_N2ONH3", tE_DATASET, False)
        tE_PARAMS_NMVOC = DATA_BASE.get_datatable("SELECT E_PARAMS_NMVOC.* FROM E_PARAMS_NMVOC" & p_sttm, sqlce_con, "E_PARAMS_NMVOC", tE_DATASET, False)
        tE_PARAMS_BETA_COR = DATA_BASE.get_datatable("SELECT E_PARAMS_BETA_COR.* FROM E_PARAMS_BETA_COR" & p_sttm, sqlce_con, "E_PARAMS_BETA_COR", tE_DATASET, False)
        tE_VEHICLES = DATA_BASE.get_datatable("SELECT E_VEHICLES.* FROM E_VEHICLES" & p_sttm, sqlce_con, "E_VEHICLES", tE_DATASET, False)
        tE_PARAMS_SCR = DATA_BASE.get_datatable("SELECT E_PARAMS_SCR.* FROM E_PARAMS_SCR" & p_sttm, sqlce_con, "E_PARAMS_SCR", tE_DATASET, False)
        tE_FUEL_ETBE = DATA_BASE.get_datatable("SELECT E_FUEL_ETBE.* FROM E_FUEL_ETBE" & p_sttm, sqlce_con, "E_FUEL_ETBE", tE_DATASET, False)
        tE_FUEL_FAME = DATA_BASE.get_datatable("SELECT E_FUEL_FAME.* FROM E_FUEL_FAME" & p_sttm, sqlce_con, "E_FUEL_FAME", tE_DATASET, False)

        '#End Region

        '#Region "F datasets"

        tF_DATASET = New DataSet("F_DATASET")

        tF_CF_AC = DATA_BASE.get_datatable("SELECT F_CF_AC.* FROM F_CF_AC" & p_sttm, sqlce_con, "F_CF_AC", tF_DATASET, False)
        tF_CF_BETA = DATA_BASE.get_datatable("SELECT F_CF_BETA.* FROM F_CF_BETA" & p_sttm, sqlce_con, "F_CF_BETA", tF_DATASET, False)
        tF_CF_BETA_VEH = DATA_BASE.get_datatable("SELECT F_CF_BETA_VEH.* FROM F_CF_BETA_VEH" & p_sttm, sqlce_con, "F_CF_BETA_VEH", tF_DATASET, False)
        tF_CF_FUEL_EFFECTS = DATA_BASE.get_datatable("SELECT F_CF_FUEL_EFFECTS.* FROM F_CF_FUEL_EFFECTS" & p_sttm, sqlce_con, "F_CF_FUEL_EFFECTS", tF_DATASET, False)
        tF_CF_MIL_DEG = DATA_BASE.get_datatable("SELECT F_CF_MIL_DEG.* FROM F_CF_MIL_DEG" & p_sttm, sqlce_con, "F_CF_MIL_DEG", tF_DATASET, False)
        tF_EF_COLD = DATA_BASE.get_datatable("SELECT F_EF_COLD.* FROM F_EF_COLD" & p_sttm, sqlce_con, "F_EF_COLD", tF_DATASET, False)
        tF_EF_EVAP = DATA_BASE.get_datatable("SELECT F_EF_EVAP.* FROM F_EF_EVAP" & p_sttm, sqlce_con, "F_EF_EVAP", tF_DATASET, False)
        tF_EF_HOT_BASE = DATA_BASE.get_datatable("SELECT F_EF_HOT_BASE.* FROM F_EF_HOT_BASE" & p_sttm, sqlce_con, "F_EF_HOT_BASE", tF_DATASET, False)
        tF_EF_HOT_FINAL = DATA_BASE.get_datatable("SELECT F_EF_HOT_FINAL.* FROM F_EF_HOT_FINAL" & p_sttm, sqlce_con, "F_EF_HOT_FINAL", tF_DATASET, False)
        tF_EF_LUBE = DATA_BASE.get_datatable("SELECT F_EF_LUBE.* FROM F_EF_LUBE" & p_sttm, sqlce_con, "F_EF_LUBE", tF_DATASET, False)

        '#End Region

        '#Region "G datasets"

        tG_DATASET = New DataSet("G_DATASET")

        tG_CF_AC = DATA_BASE.get_datatable("SELECT G_CF_AC.* FROM G_CF_AC" & p_sttm, sqlce_con, "G_CF_AC", tG_DATASET, False)
        tG_CF_BETA = DATA_BASE.get_datatable("SELECT G_CF_BETA.* FROM G_CF_BETA" & p_sttm, sqlce_con, "G_CF_BETA", tG_DATASET, False)
        tG_CF_BETA_VEH = DATA_BASE.get_datatable("SELECT G_CF_BETA_VEH.* FROM G_CF_BETA_VEH" & p_sttm, sqlce_con, "G_CF_BETA_VEH", tG_DATASET, False)
        tG_CF_FUEL_EFFECTS = DATA_BASE.get_datatable("SELECT G_CF_FUEL_EFFECTS.* FROM G_CF_FUEL_EFFECTS" & p_sttm, sqlce_con, "G_CF_FUEL_EFFECTS", tG_DATASET, False)
        tG_CF_MIL_DEG = DATA_BASE.get_datatable("SELECT G_CF_MIL_DEG.* FROM G_CF_MIL_DEG" & p_sttm, sqlce_con, "G_CF_MIL_DEG", tG_DATASET, False)
        tG_EF_COLD = DATA_BASE.get_datatable("SELECT G_EF_COLD.* FROM G_EF_COLD" & p_sttm, sqlce_con, "G_EF_COLD", tG_DATASET, False)
        tG_EF_EVAP = DATA_BASE.get_datatable("SELECT G_EF_EVAP.* FROM G_EF_EVAP" & p_sttm, sqlce_con, "G_EF_EVAP", tG_DATASET, False)
        tG_EF_HOT_BASE = DATA_BASE.get_datatable("SELECT G_EF_HOT_BASE.* FROM G_EF_HOT_BASE" & p_sttm, sqlce_con, "G_EF_HOT_BASE", tG_DATASET, False)
        tG_EF_HOT_FINAL = DATA_BASE.get_datatable("SELECT G_EF_HOT_FINAL.* FROM G_EF_HOT_FINAL" & p_sttm, sqlce_con, "G_EF_HOT_FINAL", tG_DATASET, False)
        tG_EF_LUBE = DATA_BASE.get_datatable("SELECT G_EF_LUBE.* FROM G_EF_LUBE" & p_sttm, sqlce_con, "G_EF_LUBE", tG_DATASET, False)

        '#End Region

        '#Region "H datasets"

        tH_DATASET = New DataSet("H_DATASET")

        tH_EMISSIONS = DATA_BASE.get_datatable("SELECT H_EMISSIONS.* FROM H_EMISSIONS" & p_sttm, sqlce_con, "H_EMISSIONS", tH_DATASET, False)
        ' The computed total is added only when the load returned a table, because Columns.Add
        ' would fail on Nothing.
        If Not tH_EMISSIONS Is Nothing Then tH_EMISSIONS.Columns.Add("TL_EMISSIONS", GetType(Double), sql_stmt)
        tH_ENERGY_BREAKDOWN = DATA_BASE.get_datatable("SELECT H_ENERGY_BREAKDOWN.* FROM H_ENERGY_BREAKDOWN" & p_sttm, sqlce_con, "H_ENERGY_BREAKDOWN", tH_DATASET, False)
        If Not tH_ENERGY_BREAKDOWN Is Nothing Then tH_ENERGY_BREAKDOWN.Columns.Add("TL_EMISSIONS", GetType(Double), sql_stmt)
        tH_FUEL = DATA_BASE.get_datatable("SELECT H_FUEL.* FROM H_FUEL" & p_sttm, sqlce_con, "H_FUEL", tH_DATASET, False)
        tH_FUEL_BALANCE = DATA_BASE.get_datatable("SELECT H_FUEL_BALANCE.* FROM H_FUEL_BALANCE" & p_sttm, sqlce_con, "H_FUEL_BALANCE", tH_DATASET, False)
        tH_NMVOC = DATA_BASE.get_datatable("SELECT H_NMVOC.* FROM H_NMVOC" & p_sttm, sqlce_con, "H_NMVOC", tH_DATASET, False)
        tH_NMVOC_TOTAL = DATA_BASE.get_datatable("SELECT H_NMVOC_TOTAL.* FROM H_NMVOC_TOTAL" & p_sttm, sqlce_con, "H_NMVOC_TOTAL", tH_DATASET, False)

        '#End Region

        '#Region "I datasets"

        tI_DATASET = New DataSet("I_DATASET")

        ' Unlike the other yearly tables, I_EMISSIONS is loaded with all of its rows, so
        ' has_timeseiries_results can see stored results straight after loading.
        tI_EMISSIONS = DATA_BASE.get_datatable("SELECT I_EMISSIONS.* FROM I_EMISSIONS", sqlce_con, "I_EMISSIONS", tI_DATASET, False)
        If Not tI_EMISSIONS Is Nothing Then tI_EMISSIONS.Columns.Add("TL_EMISSIONS", GetType(Double), sql_stmt)

        '#End Region
        Dim t_inst As TABLE

        For Each d In datasets_with_year
            For Each t As DataTable In d.Tables
                t_inst = New TABLE(t)
                t_inst.add_extened_properties()
            Next
        Next


    End Sub
    ''' <summary>
    ''' Closes the current project: empties every dataset, forgets the path and properties, closes
    ''' the connection, unlocks the file and puts the UI back in the no-project state.
    ''' </summary>
    Public Shared Sub clear()

        PROJECT.active_year = Nothing

        For Each ds In datasets_with_year
            DATA_TABLES.dataset_clear(ds)
        Next


        DATA_TABLES.dataset_clear(tD_DATASET)


        save_path = ""
        properties = Nothing
        ' The connection is closed before the file lock is released, so the database is no longer
        ' in use when the file is unlocked.
        DATA_BASE.close_connection(sqlce_con)
        FILE_FOLD.file_unlock()
        ' Forces a full collection and waits for finalizers so objects released by the clears
        ' above are finalized before the forms refresh.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        controls_funcs.refresh_data_forms()
        MAIN_FORM.review_menu(False)

    End Sub
    ''' <summary>
    ''' Creates a new project from a numeric country id; the overload below takes a country name
    ''' instead, and both pass the same run mode, tier and entity label to the worker.
    ''' </summary>
    Public Shared Sub create(ByVal country_id As Int16, ByVal run_mode As RUN_MODE, ByVal tier_type As TIER_TYPE, Optional ByVal entity_label As String = "Year")

        Dim worker_project_create As New worker_project_create(country_id, run_mode, tier_type, entity_label)
        worker_project_create.init()

    End Sub
    Public Shared Sub create(ByVal country_name As String, ByVal run_mode As RUN_MODE, ByVal tier_type As TIER_TYPE, Optional ByVal entity_label As String = "Year")

        Dim worker_project_create As New worker_project_create(country_name, run_mode, tier_type, entity_label)
        worker_project_create.init()

    End Sub
    Public Shared Sub close()

        Dim worker_project_close As New worker_project_close
        worker_project_close.init()

    End Sub
    ''' <summary>
    ''' With no path given, asks the user for a file filtered by the application's extension;
    ''' cancelling returns before any worker is created, so the current project is left untouched.
    ''' </summary>
    Public Shared Sub open(Optional file_path As String = "")

        Dim wnd_path As New OpenFileDialog

        If file_path = "" Then

            With wnd_path
                .RestoreDirectory = True
                .InitialDirectory = FUNCS.last_path
                .Title = "Open " & VARS.file_description
                .Filter = VARS.file_description & " (*." & VARS.file_extension & ")|*." & VARS.file_extension
                .DefaultExt = VARS.file_extension
                .FilterIndex = 1
                .FileName = ""

                If .ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

            End With

            file_path = wnd_path.FileName

        End If

        ' The worker receives the chosen path; opening is done entirely by the worker's init.
        Dim worker_project_open As New worker_project_open(file_path)
        worker_project_open.init()

    End Sub
    ''' <summary>
    ''' Writes to save_path when one is set; only a project with no file yet shows the dialog, and
    ''' after_action is passed on to the worker.
    ''' </summary>
    Public Shared Sub save(Optional ByVal after_action As AFTER_SAVE = AFTER_SAVE.NONE)

        Dim file_path As String = save_path

        Dim wnd_path As New SaveFileDialog

        If file_path = "" Then

            With wnd_path
                .RestoreDirectory = True
                .InitialDirectory = FUNCS.last_path
                .Title = "Save file as..."
                .Filter = VARS.file_description & " (*." & VARS.file_extension & ")|*." & VARS.file_extension
                .DefaultExt = VARS.file_extension
                ' The suggested file name comes from properties.Name, so properties must be set
                ' before saving an unsaved project.
                .FileName = PROJECT.properties.Name & "." & VARS.file_extension

                If .ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            End With

            file_path = wnd_path.FileName

        End If

        Dim worker_project_save As New worker_project_save(file_path, after_action)
        worker_project_save.init()

    End Sub
    ''' <summary>
    ''' Always prompts unless a path is passed in, so the project can be written to a new file; it
    ''' never passes an after-save action.
    ''' </summary>
    Public Shared Sub save_as(Optional file_path As String = "")

        Dim wnd_path As New SaveFileDialog

        If file_path = "" Then

            With wnd_path
                .RestoreDirectory = True
                .InitialDirectory = FUNCS.last_path
                .Title = "Save file as..."
                .Filter = VARS.file_description & " (*." & VARS.file_extension & ")|*." & VARS.file_extension
                .DefaultExt = VARS.file_extension
                ' An unsaved project suggests its name, and a saved one suggests its current file
                ' name.
                If save_path = "" Then
                    .FileName = PROJECT.properties.Name & "." & VARS.file_extension
                Else
                    .FileName = IO.Path.GetFileName(save_path)
                End If

                If .ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            End With

            file_path = wnd_path.FileName

        End If

        Dim worker_project_save As New worker_project_save(file_path, AFTER_SAVE.NONE)
        worker_project_save.init()

    End Sub
    ''' <summary>
    ''' Runs the fuel worker once with False, the same argument the second pass of
    ''' calc_entity_fuel_balanced_for_one_year uses.
    ''' </summary>
    Public Shared Sub calc_fuel_balanced()

        Dim worker_project_calc_fuel As New worker_project_calc_fuel(False)
        worker_project_calc_fuel.init()

    End Sub
    Public Shared Sub calc_year()

        Dim worker_project_calc_year As New worker_project_calc_year
        worker_project_calc_year.init()

    End Sub
    ''' <summary>
    ''' Runs the fuel calculation for every year row whose ACTUAL_YEAR matches the active year, in
    ''' two passes: all years with True first, then all years again with False.
    ''' </summary>
    Public Shared Sub calc_entity_fuel_balanced_for_one_year()

        ' Refuses to run while VARS.backworker is set, because each year is selected and
        ' calculated here one after another.
        If VARS.backworker IsNot Nothing Then Throw New Exception("Cannot calculate all years asynchronously.")

        Dim active_year_ID As Int16
        ' -1 marks "no year selected"; create_undo then skips the E/G snapshot, and the final
        ' reselect is skipped too.
        active_year_ID = If(active_year Is Nothing, -1, active_year.year_ID)

        create_undo(active_year_ID)

        ' Captured before the active year is closed, since entities_years reads
        ' active_year.year_actual and fails when no year is selected.
        Dim entity_years As Int16() = entities_years

        year_funcs.Close()

        ' run them first without fuel balance

        For Each year_ID As Int16 In entity_years

            Dim worker_year_select As New worker_year_select(year_ID, True)
            worker_year_select.init()

            Dim worker_project_calc_fuel As New worker_project_calc_fuel(True)
            worker_project_calc_fuel.init()

            year_funcs.Close()

        Next

        ' Second pass over the same years, run only after every year has finished the first pass.
        For Each year_ID As Int16 In entity_years

            Dim worker_year_select As New worker_year_select(year_ID, True)
            worker_year_select.init()

            Dim worker_project_calc_fuel As New worker_project_calc_fuel(False)
            worker_project_calc_fuel.init()

            year_funcs.Close()

        Next

        ' Reselects the year that was active before the run, so the user returns to the same view.
        If active_year_ID > 0 Then year_funcs.Selects(active_year_ID, True)


    End Sub
    ''' <summary>
    ''' Batch run over every year: selects it in autorun mode, runs the fuel and year workers, and
    ''' saves to file_path after each year, so the file holds results for each completed year.
    ''' </summary>
    Public Shared Sub calc_all_years_autorun(ByVal file_path As String, ByVal autorunfuel As Boolean)


        Dim active_year_ID As Int16
        active_year_ID = If(active_year Is Nothing, -1, active_year.year_ID)

        create_undo(active_year_ID)

        year_funcs.Close()

        ' Every year is flagged for fuel balance where the year reads it (E_INPUT_YEARS); a year
        ' never selected gets its row first.
        If autorunfuel Then
            ' The insert runs before the update so that years with no E_INPUT_YEARS row also get
            ' FUEL_BALANCE = 1.
            DATA_BASE.exec_sql("INSERT INTO E_INPUT_YEARS ([YEAR]) SELECT [YEAR] FROM D_YEAR WHERE [YEAR] NOT IN (SELECT [YEAR] FROM E_INPUT_YEARS)", sqlce_con)
            DATA_BASE.exec_sql("UPDATE E_INPUT_YEARS SET FUEL_BALANCE = 1", sqlce_con)
        End If

        ' Iterates the years in tD_YEAR row order; the undo snapshot above was taken before any
        ' year ran.
        For Each year_ID As Int16 In years

            Dim worker_year_select As New worker_year_select(year_ID, True)
            worker_year_select.setAutoRun(True)
            worker_year_select.init()

            Dim worker_project_calc_fuel As New worker_project_calc_fuel(False)
            worker_project_calc_fuel.init()

            Dim worker_project_calc_year As New worker_project_calc_year
            worker_project_calc_year.init()

            Dim worker_project_save As New worker_project_save(file_path, AFTER_SAVE.NONE)
            worker_project_save.init()

            year_funcs.Close()
        Next

        If active_year_ID > 0 Then year_funcs.Selects(active_year_ID, True)

    End Sub
    ''' <summary>
    ''' Runs the fuel and year workers for each year in turn, after one undo snapshot, then
    ''' reselects the year that was active before.
    ''' </summary>
    Public Shared Sub calc_all_years()

        If VARS.backworker IsNot Nothing Then Throw New Exception("Cannot calculate all years asynchronously.")

        Dim active_year_ID As Int16
        active_year_ID = If(active_year Is Nothing, -1, active_year.year_ID)

        create_undo(active_year_ID)

        year_funcs.Close()

        For Each year_ID As Int16 In years

            Dim worker_year_select As New worker_year_select(year_ID, True)
            worker_year_select.init()

            Dim worker_project_calc_fuel As New worker_project_calc_fuel(False)
            worker_project_calc_fuel.init()

            Dim worker_project_calc_year As New worker_project_calc_year
            worker_project_calc_year.init()

            year_funcs.Close()

        Next

        If active_year_ID > 0 Then year_funcs.Selects(active_year_ID, True)


    End Sub
    ''' <summary>
    ''' Stamps the edit time; has_changes compares this with DateSaved, and nothing happens while no
    ''' project is loaded.
    ''' </summary>
    Public Shared Sub Changed()
        If Not properties Is Nothing Then properties.DateEdited = Now
    End Sub
    ''' <summary>
    ''' Raised with Nothing for both sender and arguments, so handlers must not dereference e.
    ''' </summary>
    Public Shared Sub ProcessFinished()
        RaiseEvent eventProcessFinished(Nothing, Nothing)
    End Sub

    'PROPERTIES
    Public Shared ReadOnly Property has_entities As Boolean
        Get
            ' True only when the entity table has been loaded and holds at least one row.
            Dim res = False
            If Not tD_Entity Is Nothing AndAlso tD_Entity.Rows.Count > 0 Then res = True
            Return res
        End Get
    End Property
    Public Shared ReadOnly Property entities_years As Int16()
        Get

            Dim res As Int16() = {}
            ' Matches on ACTUAL_YEAR of the active year, so several YEAR ids sharing one actual
            ' year are all returned; active_year must be set.
            Dim years() As DataRow = tD_YEAR.Select("ACTUAL_YEAR = " & active_year.year_actual)

            If Not years Is Nothing AndAlso years.Count > 0 Then

                For Each r As DataRow In years
                    FUNCS.array_insert(res, CShort(r.Item("YEAR")))
                Next
            End If
            Return res

        End Get
    End Property
    Public Shared ReadOnly Property is_opened As Boolean
        Get
            ' True only when a connection object exists and is in the Open state; a created but
            ' closed connection counts as not opened.
            Return Not sqlce_con Is Nothing AndAlso sqlce_con.State = ConnectionState.Open
        End Get
    End Property
    ''' <summary>
    ''' Collects the YEAR ids in tD_YEAR row order, and returns an empty array when the table has
    ''' not been loaded.
    ''' </summary>
    Public Shared ReadOnly Property years As Int16()
        Get

            Dim res As Int16() = {}

            If tD_YEAR Is Nothing Then
                Return res
            End If

            For Each row As DataRow In tD_YEAR.Rows
                FUNCS.array_insert(res, CShort(row.Item("YEAR")))
            Next

            Return res
        End Get
    End Property
    Public Shared ReadOnly Property next_year_id As Int16
        Get

            ' MAX over an empty table yields DBNull, so the first year gets BASE.MIN_YEAR; with
            ' YEAR values 3 and 5 the next id is 6.
            Dim res = tD_YEAR.Compute("MAX(YEAR)", "")

            If Not res Is DBNull.Value Then
                Return res + 1
            Else
                Return BASE.MIN_YEAR
            End If
        End Get
    End Property
    ''' <summary>
    ''' Labels come back in the same row order as years, so both arrays can be indexed together.
    ''' </summary>
    Public Shared ReadOnly Property year_labels As String()
        Get

            Dim res As String() = {}

            For Each row As DataRow In tD_YEAR.Rows
                FUNCS.array_insert(res, row.Item("LABEL").ToString)
            Next

            Return res

        End Get
    End Property
    Public Shared ReadOnly Property has_years As Boolean
        Get
            ' The row count decides the result; tD_YEAR must be loaded, or Rows throws.
            Return Not PROJECT.years Is Nothing AndAlso tD_YEAR.Rows.Count > 0
        End Get
    End Property
    Public Shared ReadOnly Property has_timeseiries_results As Boolean
        Get
            ' Requires load_tables to have run, since tI_EMISSIONS is dereferenced directly.
            Return tI_EMISSIONS.Rows.Count > 0
        End Get
    End Property
    Public Shared ReadOnly Property has_changes As Boolean
        Get
            ' Both dates are compared to the second, so an edit in the same second as the save
            ' counts as no change.
            Return Not properties.DateEdited.ToString("yyyy MM dd HH:mm:ss").Equals(properties.DateSaved.ToString("yyyy MM dd HH:mm:ss"))
        End Get
    End Property
    ''' <summary>
    ''' Built afresh on each call from the current fields, so after load_tables reassigns them this
    ''' returns the new datasets; before any load, its entries are Nothing.
    ''' </summary>
    Public Shared ReadOnly Property datasets_with_year() As DataSet()
        Get

            Return {tE_DATASET, tF_DATASET, tG_DATASET, tH_DATASET, tI_DATASET}
        End Get
    End Property
    ''' <summary>
    ''' Every dataset, D included; create_undo copies all their tables and apply_undo(True) restores
    ''' them.
    ''' </summary>
    Private Shared ReadOnly Property datasets_undo As DataSet()
        Get
            Return {tD_DATASET, tE_DATASET, tF_DATASET, tG_DATASET, tH_DATASET, tI_DATASET}
        End Get
    End Property
    ''' <summary>
    ''' Only the E and G datasets, the part restored when an undo is declined.
    ''' </summary>
    Private Shared ReadOnly Property datasets_normal As DataSet()
        Get
            Return {tE_DATASET, tG_DATASET}
        End Get
    End Property
    ''' <summary>
    ''' F, H and I; these are left out of datasets_normal, so apply_undo(False) does not restore
    ''' them.
    ''' </summary>
    Public Shared ReadOnly Property datasets_calculated As DataSet()
        Get
            Return {tF_DATASET, tH_DATASET, tI_DATASET}
        End Get
    End Property
    Public Shared ReadOnly Property table_count_with_year As Integer
        Get
            ' Adds up the table counts of the five yearly datasets; D tables are not counted.
            Return datasets_with_year.Sum(Function(x) x.Tables.Count)
        End Get
    End Property
    Public Shared ReadOnly Property vehicle_count As Integer
        Get
            If tE_VEHICLES Is Nothing Then Return 0
            ' OriginalRows counts rows as of the last AcceptChanges, including rows deleted since
            ' and excluding rows added since.
            Return tE_VEHICLES.Select("", "", DataViewRowState.OriginalRows).Length
        End Get
    End Property
    Public Shared ReadOnly Property is_wiz As Boolean
        Get
            ' True while any instance of the creation wizard form is open.
            Return System.Windows.Forms.Application.OpenForms.OfType(Of frm_wizard_create)().Any
        End Get
    End Property

    'UNDO
    Public Shared Sub create_undo(ByVal prev_year_ID As Int16)

        ' Copies every table of all six datasets into one DataSet, so table names must be unique
        ' across them; DataSet.Tables.Add rejects a duplicate name.
        dataset_undo = New DataSet("UNDO")
        ' The previous year id travels with the snapshot, so apply_undo knows whether to reload
        ' data and which year to rebuild.
        dataset_undo.ExtendedProperties.Add("PREV_YEAR_ID", prev_year_ID)

        For Each ds In datasets_undo
            For Each table In ds.Tables
                dataset_undo.Tables.Add(table.Copy)
            Next
        Next

        dataset_normal = New DataSet("NORMAL")
        dataset_normal.ExtendedProperties.Add("PREV_YEAR_ID", prev_year_ID)

        ' With no active year (-1) the E/G snapshot stays empty, and apply_undo(False) then skips
        ' reloading.
        If prev_year_ID > 0 Then

            For Each ds In datasets_normal
                For Each table In ds.Tables
                    dataset_normal.Tables.Add(table.Copy)
                Next
            Next

        End If

        ' The connection is closed so the database file is not in use while it is copied to the
        ' backup file.
        DATA_BASE.close_connection(sqlce_con)

        ' Any old backup is deleted first, because File.Copy without overwrite fails when the
        ' target exists.
        FILE_FOLD.file_delete(VARS.WOKING_PATH & "\copuser_trm.dft")
        System.IO.File.Copy(VARS.WOKING_PATH & "\copuser.saf", VARS.WOKING_PATH & "\copuser_trm.dft")

        ' Reopens the working file, not the backup, so the following calculations write to the
        ' working copy.
        DATA_BASE.open_connection(sqlce_con, VARS.WOKING_PATH & "\copuser.saf", "YOUR_DATABASE_PASSWORD")

    End Sub
    ''' <summary>
    ''' True restores the backup database file and every dataset from dataset_undo; False keeps the
    ''' current file and reloads only the E and G tables from dataset_normal. create_undo must have
    ''' run first, since both snapshots are read and then disposed.
    ''' </summary>
    Public Shared Sub apply_undo(ByVal undo As Boolean)

        If undo Then

            ' The connection is closed before the working file is replaced and reopened once the
            ' backup has been copied back over it.
            DATA_BASE.close_connection(sqlce_con)

            FILE_FOLD.file_delete(VARS.WOKING_PATH & "\copuser.saf")
            System.IO.File.Copy(VARS.WOKING_PATH & "\copuser_trm.dft", VARS.WOKING_PATH & "\copuser.saf")
            FILE_FOLD.file_delete(VARS.WOKING_PATH & "\copuser_trm.dft")

            DATA_BASE.open_connection(sqlce_con, VARS.WOKING_PATH & "\copuser.saf", "YOUR_DATABASE_PASSWORD")

            ' When no year was active there is nothing to reload into memory; only the file is
            ' restored.
            If dataset_undo.ExtendedProperties.Item("PREV_YEAR_ID") > 0 Then

                For Each ds In datasets_undo

                    ' Clear followed by AcceptChanges leaves each table empty with no pending
                    ' changes before the saved rows are merged back.
                    ds.Clear()
                    ds.AcceptChanges()

                    For Each tl_dest In ds.Tables

                        DATA_TABLES.merge_rows(tl_dest, dataset_undo.Tables(tl_dest.TableName).Select)

                    Next
                Next

                ' Fresh properties and a year object are built after the rows are back, so they
                ' are built from the restored tables.
                PROJECT.properties = New project_properties

                PROJECT.active_year = New year(dataset_undo.ExtendedProperties.Item("PREV_YEAR_ID"))

            End If
        Else

            ' Reload happens only when a year was active at snapshot time, matching the condition
            ' under which dataset_normal was filled.
            If dataset_normal.ExtendedProperties.Item("PREV_YEAR_ID") > 0 Then

                For Each ds In datasets_normal

                    ds.Clear()

                    ds.AcceptChanges()

                    For Each tl_dest In ds.Tables

                        DATA_TABLES.merge_rows(tl_dest, dataset_normal.Tables(tl_dest.TableName).Select)

                    Next
                Next

                PROJECT.properties = New project_properties

                PROJECT.active_year = New year(dataset_undo.ExtendedProperties.Item("PREV_YEAR_ID"))

            End If

        End If
        ' Both snapshots are dropped on either path, so has_undo turns False and apply_undo cannot
        ' be applied twice.
        dataset_normal.Dispose()
        dataset_normal = Nothing

        dataset_undo.Dispose()
        dataset_undo = Nothing

    End Sub
    ''' <summary>
    ''' True between create_undo and the next apply_undo.
    ''' </summary>
    Public Shared Function has_undo() As Boolean
        Return Not dataset_undo Is Nothing
    End Function

End Class
