''' <summary>
''' Adds SCR CO2 per mode, derived from the combined COLD, HOT and AC energy consumption.
''' </summary>
Class calc_emissions_SCR
    Inherits calc_emissions_base

#Region "Constructor"
    Sub New(vehicle As vehicle)
        MyBase.New(vehicle, EMISSIONS.SCR)
    End Sub
#End Region
#Region "OVERRIDE FUNCTIONS"


    Friend Overrides Sub calc()
        ' Vehicles without SCR add no emission.
        If Not Me.vehicle.has_scr Then Return
        Dim ECCalc As Double
        Dim EC_List As New List(Of EMISSIONS) From {EMISSIONS.COLD, EMISSIONS.HOT, EMISSIONS.AC}
        For Each mode_i As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
            'sum / avg of EC for all these EMISSIONS. each one loaded from EC
            ECCalc = GetCalcEmissions(EC_List, mode_i, POLLUTANTS.EC) 'cold+hot+ac
            'get the FC is coming from EC * fuel_frac * technology related values.
            'base_value * [scrtechperc] %*fuelconsumption*ac_scr_use*0,26
            Dim ScrPollutantLitres As Double
            ' Example: scrTechPerc 0.5, scrUsage 1, EC 2, energy_perc 1, content 0.04, density 0.8
            ' gives 0.5*(2/0.04)/0.8*0.26 = 8.125.
            ScrPollutantLitres = Me.vehicle.scrTechPerc * Me.vehicle.scrUsage * (ECCalc * Me.vehicle.fuel.fuel_fossil.energy_perc / Me.vehicle.fuel.fuel_fossil.energy_content_TJ_kg) / Me.vehicle.fuel.fuel_fossil.density * 0.26

            'for scr CO2 the bio is always zero and ALWAYS ICEV as mode, so litreFuelBio is always zero => FC = FC + 0 !
            If Me.vehicle.fuel.fuel_bio.exists AndAlso Me.vehicle.fuel.fuel_bio.density > 0 AndAlso Me.vehicle.fuel.fuel_bio.energy_content_TJ_kg > 0 Then
                ' The guards keep a zero density or energy content from causing a division by
                ' zero.
                ScrPollutantLitres += Me.vehicle.scrTechPerc * Me.vehicle.scrUsage * (ECCalc * Me.vehicle.fuel.fuel_bio.energy_perc / Me.vehicle.fuel.fuel_bio.energy_content_TJ_kg) / Me.vehicle.fuel.fuel_bio.density * 0.26
            End If
            'add emission
            ScrPollutantLitres = ScrPollutantLitres * 1000000
            ' The value is scaled by 1e6 before it is added, as in the EC kernel.
            add_emission(mode_i, POLLUTANTS.CO2, ScrPollutantLitres)
        Next

    End Sub
#End Region
End Class
