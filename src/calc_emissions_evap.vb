Imports COPERT.helpers

''' <summary>
''' Evaporative emissions for one vehicle. Nothing is added when the vehicle has no evaporative
''' losses.
''' </summary>
Class calc_emissions_evap : Inherits calc_emissions_base


    Sub New(vehicle As vehicle)
        MyBase.New(vehicle, EMISSIONS.EVAP)
    End Sub

    ''' <summary>
    ''' Compute evaporative emissions factor based on:
    ''' Annual mileage seperated in 2 parts 
    ''' 1. how many kms done with cold start (uninhibited engine) 
    ''' 2. how many kms done with hot start (inhibited engine)
    ''' 
    ''' Each part of the annual mileage are seperated in 2 parts again with fuel injection and without (carburator)
    ''' The two parts of the mileage are expressed as percentages of total yearly milage 
    ''' 
    ''' Formula 3-34 Guidebook B1420 2016 
    ''' </summary>
    ''' 
        
    Friend Overrides Sub calc()

        If Not vehicle.has_evap Then Exit Sub

        Dim beta As Double = 0
        Dim Cold_start As Double

        ' Each month's beta is weighted 1/12, so every month counts equally regardless of its
        ' length.
        For Each month As MONTHS In [Enum].GetValues(GetType(MONTHS))
            Dim _month = New month(month)
            beta += _month.beta / 12
        Next
        ' Cold_start is what is left after the yearly mean beta. For example, a mean beta of 0.3
        ' gives 0.7.
        Cold_start = 1 - beta
        'Annual mileage
        Dim a_mil = vehicle.mileageTotal / (PROJECT.active_year.l_trip * 365)
        ' fuel_injection is used as a share, and the rest counts as carburettor vehicles. Only the
        ' carburettor share is split between hot and warm soak by Cold_start. Fuel-injected
        ' vehicles always use the hot factor.
        Dim Cold_carb As Double = 1 - vehicle.fuel_injection
        '                      COLD                                                                              HOT                                      
        Dim Hot_start_tot = a_mil * (Cold_carb * (Cold_start * get_factor(EVAPS.hot_soak_carb) + (1 - Cold_start) * get_factor(EVAPS.warm_soak_carb)) + (1 - Cold_carb) * get_factor(EVAPS.hot_soak_fi))
        ' Running losses use the same carburettor and fuel-injection weighting as the soak losses
        ' above.
        Dim Hot_running_tot = a_mil * (Cold_carb * (Cold_start * get_factor(EVAPS.hot_running_losses_carb) + (1 - Cold_start) * get_factor(EVAPS.warm_running_losses_carb)) + (1 - Cold_carb) * get_factor(EVAPS.hot_running_losses_fi))

        Dim sum_ As Double


        ' With fuel balance, soak and running losses go to EC and diurnal losses go to VOC as
        ' separate sums. Otherwise all three are summed and written to EC, VOC and NMVOC.
        If is_fuel_balance Then 'Use the new classification using fuel balance
            ' The daily amount is multiplied by 365 days and the population to give the yearly
            ' total for the whole category.
            sum_ = (365 * vehicle.population * (Hot_start_tot + Hot_running_tot))
            For Each emi_mode In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                ' MODES.NONE is skipped. The total is spread over the modes by share_evap_by_mode,
                ' so those shares decide how much of sum_ lands in each mode.
                add_emission(emi_mode, POLLUTANTS.EC, vehicle.share_evap_by_mode(emi_mode) * sum_ * 1.06 * vehicle.fuel.fuel_fossil.energy_content_J_gr * (10 ^ -6)) '[1.06] average percentage of hot emissions per mode
            Next
            sum_ = (365 * vehicle.population * get_factor(EVAPS.diurnal))
            For Each emi_mode In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                add_emission(emi_mode, POLLUTANTS.VOC, vehicle.share_evap_by_mode(emi_mode) * sum_ * 1.06 * vehicle.fuel.fuel_fossil.energy_content_J_gr * (10 ^ -6)) '[1.06] average percentage of hot emissions per mode
            Next
        Else
            sum_ = (365 * vehicle.population * (Hot_start_tot + get_factor(EVAPS.diurnal) + Hot_running_tot))
            For Each emi_mode In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                add_emission(emi_mode, POLLUTANTS.EC, vehicle.share_evap_by_mode(emi_mode) * sum_ * 1.06 * vehicle.fuel.fuel_fossil.energy_content_J_gr * (10 ^ -6)) '[1.06] average percentage of hot emissions per mode
                'COPERT_4
                add_emission(emi_mode, POLLUTANTS.VOC, vehicle.share_evap_by_mode(emi_mode) * sum_)
                add_emission(emi_mode, POLLUTANTS.NMVOC, vehicle.share_evap_by_mode(emi_mode) * sum_)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Blends the uncontrolled and controlled factors by evap_control. For example, evap_control
    ''' 0.25 with uncontrolled 8 and controlled 2 gives 0.75*8 + 0.25*2 = 6.5.
    ''' </summary>
    Private Function get_factor(EVAP_ID As EVAPS) As Double
        Dim row_EF = PROJECT.tF_EF_EVAP.Rows.Find({vehicle.id, EVAP_ID})
        Dim row_proj = PROJECT.row_funcs.get_proj_row(row_EF, PROJECT.tG_EF_EVAP)
        ' The Original row version is read, so pending edits that have not been accepted do not
        ' change the factor.
        Dim EF_cont_factor = CType(PROJECT.row_funcs.get_proj_value(row_EF, row_proj, "CONT_FACTOR", DataRowVersion.Original), Double)
        Dim EF_uncont_factor = CType(PROJECT.row_funcs.get_proj_value(row_EF, row_proj, "UNCONT_FACTOR", DataRowVersion.Original), Double)
        Dim EF_factor = (1 - vehicle.evap_control) * EF_uncont_factor + vehicle.evap_control * EF_cont_factor 'used linear interpolation for the % of use 
        Return EF_factor
    End Function

End Class
