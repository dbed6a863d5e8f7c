''' <summary>
''' Coordinates bulk data changes with the MDI child forms of the main form. begin_data_update
''' freezes each grid and pivot grid placed directly on a child form. end_data_update then syncs and
''' refreshes the grids, asks the known form types to recalculate and runs FORMS.ProcessControls, in
''' that order. The two calls must alternate: the _dataUpdateStarted flag makes a second begin or an
''' unmatched end throw. refresh_data_forms does a lighter refresh and is skipped while an update is
''' open.
''' </summary>
Public Class ControlsFuncs


    Private _dataUpdateStarted As Boolean = False

    Public Sub begin_data_update()

        ' Without a main form, both begin and end return early and leave the flag unchanged, so
        ' the pairing check does not apply.
        If main_form.frm_main_obj Is Nothing Then
            Exit Sub
        End If

        If _dataUpdateStarted Then
            Throw New Exception("EndDataUpdate must be called first.")
        End If

        For Each form_ As Form In main_form.frm_main_obj.MdiChildren
            ' Only controls directly in the form's Controls collection are visited, so grids
            ' nested inside containers are not reached.
            For Each ctrl As Control In form_.Controls
                If TypeOf ctrl Is copert_grid Then CType(ctrl, copert_grid).BeginUpdate()
                If TypeOf ctrl Is DevExpress.XtraPivotGrid.PivotGridControl Then
                    CType(ctrl, DevExpress.XtraPivotGrid.PivotGridControl).BeginUpdate()

                    'anti-freeze
                    ctrl.SuspendLayout()
                    ' A DataSource that is not a BindingSource makes this cast throw, and
                    ' _dataUpdateStarted then stays False.
                    CType(CType(ctrl, DevExpress.XtraPivotGrid.PivotGridControl).DataSource, BindingSource).SuspendBinding()

                End If
            Next
        Next

        ' The flag is set only after every control has been frozen, so an exception above leaves
        ' no update marked open.
        _dataUpdateStarted = True

    End Sub

    Public Sub end_data_update()


        If main_form.frm_main_obj Is Nothing Then
            Exit Sub
        End If

        If _dataUpdateStarted = False Then
            Throw New Exception("BeginDataUpdate must be called first.")
        End If

        For Each form_ As Form In main_form.frm_main_obj.MdiChildren
            For Each ctrl As Control In form_.Controls
                If TypeOf ctrl Is copert_grid Then
                    ' Each grid syncs its pending changes and ends its history before EndUpdate,
                    ' and only then refreshes its filters, sort and enabled elements.
                    CType(ctrl, copert_grid).sync_changes()
                    CType(ctrl, copert_grid).EndHistory(True)
                    CType(ctrl, copert_grid).EndUpdate()
                    CType(ctrl, copert_grid).refresh_filters_datasource(False)
                    CType(ctrl, copert_grid).refresh_sort()
                    CType(ctrl, copert_grid).enabled_elements()
                End If
            Next

        Next


        For Each form_ As Form In main_form.frm_main_obj.MdiChildren
            If TypeOf form_ Is frm_exchange_export_input Then CType(form_, frm_exchange_export_input).re_calc(False)
            If TypeOf form_ Is frm_exchange_export_results Then CType(form_, frm_exchange_export_results).re_calc(False)
            If TypeOf form_ Is frm_exchange_export_factors Then CType(form_, frm_exchange_export_factors).re_calc(False)
            If TypeOf form_ Is frm_year_add Then CType(form_, frm_year_add).re_calc()
            If TypeOf form_ Is frm_year_add_entity Then CType(form_, frm_year_add_entity).re_calc()
            If TypeOf form_ Is frm_year_select Then CType(form_, frm_year_select).re_calc()
            If TypeOf form_ Is frm_wizard_create Then CType(form_, frm_wizard_create).re_calc(Nothing, Nothing)
            If TypeOf form_ Is frm_emissions Then CType(form_, frm_emissions).re_calc()
            If TypeOf form_ Is frm_vehicles_activity Then CType(form_, frm_vehicles_activity).re_calc()
            If TypeOf form_ Is frm_vehicles_blend_share Then CType(form_, frm_vehicles_blend_share).re_calc()
            If TypeOf form_ Is frm_vehicles_bifuel_share Then CType(form_, frm_vehicles_bifuel_share).re_calc()
        Next


        For Each form_ As Form In main_form.frm_main_obj.MdiChildren
            FORMS.ProcessControls(form_)
        Next


        ' The flag is cleared last, so refresh_data_forms stays skipped until the whole pass,
        ' including ProcessControls, has finished.
        _dataUpdateStarted = False

    End Sub

    Public Sub refresh_data_forms()

        If main_form.frm_main_obj Is Nothing Then
            Exit Sub
        End If

        ' Skipped while an update is open, because end_data_update does its own refresh.
        If _dataUpdateStarted Then
            Exit Sub
        End If


        For Each form_ As Form In main_form.frm_main_obj.MdiChildren
            For Each ctrl As Control In form_.Controls
                If TypeOf ctrl Is copert_grid Then

                    CType(ctrl, copert_grid).refresh_filters_datasource(False)

                    ' Grids get only the filter refresh and a layout pass here; unlike in
                    ' end_data_update there is no sync, EndUpdate or sort refresh.
                    CType(CType(ctrl, copert_grid).grid_view, DevExpress.XtraGrid.Views.Grid.GridView). _
                    LayoutChanged()

                End If

                If TypeOf ctrl Is DevExpress.XtraPivotGrid.PivotGridControl Then
                    CType(ctrl, DevExpress.XtraPivotGrid.PivotGridControl).BeginUpdate()

                    'anti-freeze
                    ctrl.SuspendLayout()
                    CType(CType(ctrl, DevExpress.XtraPivotGrid.PivotGridControl).DataSource, BindingSource).SuspendBinding()


                End If
            Next

        Next


        ' This list leaves out frm_year_add_entity and frm_wizard_create, which end_data_update
        ' does recalculate.
        For Each form_ As Form In main_form.frm_main_obj.MdiChildren
            If TypeOf form_ Is frm_exchange_export_input Then CType(form_, frm_exchange_export_input).re_calc(False)
            If TypeOf form_ Is frm_exchange_export_results Then CType(form_, frm_exchange_export_results).re_calc(False)
            If TypeOf form_ Is frm_exchange_export_factors Then CType(form_, frm_exchange_export_factors).re_calc(False)
            If TypeOf form_ Is frm_year_add Then CType(form_, frm_year_add).re_calc()
            If TypeOf form_ Is frm_year_select Then CType(form_, frm_year_select).re_calc()
            If TypeOf form_ Is frm_emissions Then CType(form_, frm_emissions).re_calc()
            If TypeOf form_ Is frm_vehicles_activity Then CType(form_, frm_vehicles_activity).re_calc()
            If TypeOf form_ Is frm_vehicles_blend_share Then CType(form_, frm_vehicles_blend_share).re_calc()
            If TypeOf form_ Is frm_vehicles_bifuel_share Then CType(form_, frm_vehicles_bifuel_share).re_calc()
        Next


    End Sub


    ''' <summary>
    ''' Lets callers check for an open update before calling begin_data_update, which would
    ''' otherwise throw.
    ''' </summary>
    Public ReadOnly Property UpdateStarted As Boolean
        Get
            Return _dataUpdateStarted
        End Get
    End Property

End Class
