''' <summary>
''' Splits each vehicle's energy consumption (EC) into fossil, bio and alternative-fuel entries in
''' PROJECT.tH_ENERGY_BREAKDOWN, then derives CO2, heavy-metal, N2O and CH4 entries from that split.
''' </summary>
Class calc_emissions_EC
    Inherits calc_emissions_base

#Region "Constructor"
    Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub
#End Region

#Region "OVERRIDE FUNCTIONS"
    ''' <summary>
    ''' These four values are set only for DIESEL and PETROL, from the FAME or ETBE tables. Other
    ''' fuels keep whatever the previous calc left. GetFactor_TJ_gr also reads
    ''' altbioEnergyContent_MJ_kg.
    ''' </summary>
    Private shareBioAlt As Double
    Private grFosCo2pergrAltbio As Double
    Private grBioCo2pergrAltbio As Double
    Private altbioEnergyContent_MJ_kg As Double
    ''' <summary>
    ''' Per-emission EC totals for this vehicle, summed over all fossil/bio entries, in energy and
    ''' in mass. Rebuilt on every calc.
    ''' </summary>
    Private tH_EB_TOTAL As DataTable
    Friend Overrides Sub calc()
        ' A fuel-balance run writes no breakdown rows at all.
        If is_fuel_balance Then Return
        Dim baseRow As DataRow
        Dim projRow As DataRow

        'prepare Alt and Bio Data for the next steps - biogas is for CNG only, so it's always FOSSIL
        If Me.vehicle.fuel.id = FUELS.DIESEL Then
            ' Only the first row of the base table is used as the reference.
            baseRow = BASE.tC_FUEL_FAME.Rows(0)
            projRow = PROJECT.row_funcs.get_proj_row(baseRow, PROJECT.tE_FUEL_FAME) 'get the respective row in the EMISSION table!

            shareBioAlt = PROJECT.row_funcs.get_proj_value(baseRow, projRow, "FAME", DataRowVersion.Original) 'get the share of the current VEHICLE
            grFosCo2pergrAltbio = PROJECT.row_funcs.get_proj_value(baseRow, projRow, "FAME_VALUE_FOSSIL", DataRowVersion.Original)
            grBioCo2pergrAltbio = PROJECT.row_funcs.get_proj_value(baseRow, projRow, "FAME_VALUE_BIO", DataRowVersion.Original)
            altbioEnergyContent_MJ_kg = PROJECT.row_funcs.get_proj_value(baseRow, projRow, "FENERGY_CONTENT", DataRowVersion.Original)
        ElseIf Me.vehicle.fuel.id = FUELS.PETROL Then

            baseRow = BASE.tC_FUEL_ETBE.Rows(0)
            projRow = PROJECT.row_funcs.get_proj_row(baseRow, PROJECT.tE_FUEL_ETBE) 'get the respective row in the EMISSION table!

            shareBioAlt = PROJECT.row_funcs.get_proj_value(baseRow, projRow, "ETBE", DataRowVersion.Original) 'get the share of the current VEHICLE
            grFosCo2pergrAltbio = PROJECT.row_funcs.get_proj_value(baseRow, projRow, "ETBE_VALUE_FOSSIL", DataRowVersion.Original)
            grBioCo2pergrAltbio = PROJECT.row_funcs.get_proj_value(baseRow, projRow, "ETBE_VALUE_BIO", DataRowVersion.Original)
            altbioEnergyContent_MJ_kg = PROJECT.row_funcs.get_proj_value(baseRow, projRow, "EENERGY_CONTENT", DataRowVersion.Original)

        End If

        ' ECBreakDown must run before N2OCH4BreakDown. GetCalcedECPerc reads the EC rows and the
        ' totals in this table that ECBreakDown writes through AddRow.
        tH_EB_TOTAL = New DataTable
        '' CREATE COLUMNS
        tH_EB_TOTAL.Columns.Add("EMISSION_ID", GetType(Int16))
        tH_EB_TOTAL.Columns.Add("OP_EMISSIONS", GetType(Double))
        tH_EB_TOTAL.Columns.Add("PK_EMISSIONS", GetType(Double))
        tH_EB_TOTAL.Columns.Add("R_EMISSIONS", GetType(Double))
        tH_EB_TOTAL.Columns.Add("H_EMISSIONS", GetType(Double))
        'WEIGHTS
        tH_EB_TOTAL.Columns.Add("OP_WEIGHT", GetType(Double))
        tH_EB_TOTAL.Columns.Add("PK_WEIGHT", GetType(Double))
        tH_EB_TOTAL.Columns.Add("R_WEIGHT", GetType(Double))
        tH_EB_TOTAL.Columns.Add("H_WEIGHT", GetType(Double))
        ' The key is required by Rows.Find in AddRow and GetCalcedECPerc.
        tH_EB_TOTAL.PrimaryKey = {tH_EB_TOTAL.Columns("EMISSION_ID")}

        'first get EC
        ECBreakDown()
        'then get emissions for ALL pollutants.
        CO2BreakDown() 'CO2 and heavy metals
        'in the end calculate N20, CH4 breakdown
        N2OCH4BreakDown()

    End Sub


    Private Sub ECBreakDown()
        Dim baseVal As Double?
        Dim EC As Double
        Dim EC_Fossil As Double
        Dim EC_BIO As Double
        Dim FC_Bio As Double
        Dim FC_Alt As Double 'vehicle specific - calculated from EPERC on run-time
        Dim FC_Fossil As Double
        Dim FH_Alt As Double
        Dim FH_Bio As Double

        For Each emissionId As EMISSIONS In [Enum].GetValues(GetType(EMISSIONS)).Cast(Of EMISSIONS).Where(Function(z) Not z.Equals(EMISSIONS.NONE))
            Me.emissionId = emissionId
            ' The AC step is skipped unless the year has the AC effect enabled and the vehicle has
            ' AC. The same gate is repeated in the other breakdowns.
            If emissionId = EMISSIONS.AC AndAlso (Not PROJECT.active_year.ac_effect Or Not vehicle.has_ac) Then
                Continue For
            End If
            For Each modeId As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                'get ec for the active vehicle, emission, mode, pollutant
                baseVal = GetCalcEmissions(emissionId, modeId, POLLUTANTS.EC)
                ' A missing EC value writes no row for that mode.
                If Not baseVal.HasValue Then
                    Continue For
                End If

                'break down ec to fossil and bio for the tH_ENERGY_BREAKDOWN!
                EC_Fossil = baseVal * Me.vehicle.fuel.fuel_fossil.energy_perc
                EC_BIO = 0.0
                If Me.vehicle.fuel.fuel_bio.exists Then
                    EC_BIO = baseVal * Me.vehicle.fuel.fuel_bio.energy_perc
                End If
                EC = EC_Fossil + EC_BIO

                If Me.vehicle.fuel.id = FUELS.PETROL Or Me.vehicle.fuel.id = FUELS.DIESEL Then
                    '' DIVIDE FROM PISTA_CALC_EMISSIONS THE BIO PART BASED ON Esterkriterien.xlsx
                    ''get energy contents
                    ''first in F/A-wends part alt
                    Dim EC_FUEL_ALT As Double = EC_BIO * shareBioAlt / altbioEnergyContent_MJ_kg * 1000 'gr!
                    ' The alt-fuel mass is split into fossil and bio parts by the ratio of their
                    ' CO2 factors. Example: EC_BIO=2, shareBioAlt=0.5, content 25 gives 40 g. With
                    ' factors 1 and 3 that is 10 g fossil and 30 g bio. If both factors are 0 the
                    ' ratio is NaN, and AddRow stores that as 0.
                    FC_Alt = EC_FUEL_ALT * grFosCo2pergrAltbio / (grFosCo2pergrAltbio + grBioCo2pergrAltbio)
                    EC_FUEL_ALT = EC_FUEL_ALT - FC_Alt
                    ' Converting back to energy makes the mass step cancel out. In the example 10
                    ' g and 30 g give 0.25 and 0.75, which add up to EC_BIO*shareBioAlt = 1.0.
                    FH_Alt = FC_Alt * altbioEnergyContent_MJ_kg * 0.001
                    FH_Bio = EC_FUEL_ALT * altbioEnergyContent_MJ_kg * 0.001
                    'then bio
                    Dim EC_FUEL_BIO As Double = (1 - shareBioAlt) * EC_BIO / Me.vehicle.fuel.fuel_bio.energy_content_J_gr * 1000000 'gr!
                    ' This is the same round trip, so FC_Bio = (1-shareBioAlt)*EC_BIO. In the
                    ' example it is 1.0.
                    FC_Bio = EC_FUEL_BIO * Me.vehicle.fuel.fuel_bio.energy_content_J_gr * 0.000001

                    '' OVERWRITE THE PREVIOUS VALUES
                    FC_Fossil = EC_Fossil
                    ' EC_Fossil now counts the fossil part of the alt fuel. The FOSSIL row below
                    ' still gets only the pure fossil FC_Fossil.
                    EC_Fossil = FC_Fossil + FH_Alt
                    EC_BIO = FC_Bio + FH_Bio
                    EC = EC_Fossil + EC_BIO
                    AddRow(emissionId, modeId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_fossil.id, POLLUTANTS.EC, FC_Fossil)
                    ' The alt fuel gets two rows with the same fuel id, one under FOSSIL and one
                    ' under BIO. The FOSSILBIO column keeps them apart in the key.
                    If Me.vehicle.fuel.fuel_alt.exists Then AddRow(emissionId, modeId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_alt.id, POLLUTANTS.EC, FH_Alt)
                    If Me.vehicle.fuel.fuel_bio.exists Then AddRow(emissionId, modeId, FOSSILBIO.BIO, Me.vehicle.fuel.fuel_bio.id, POLLUTANTS.EC, FC_Bio)
                    If Me.vehicle.fuel.fuel_alt.exists Then AddRow(emissionId, modeId, FOSSILBIO.BIO, Me.vehicle.fuel.fuel_alt.id, POLLUTANTS.EC, FH_Bio)

                ElseIf Me.vehicle.fuel.id = FUELS.ELECTRIC Then
                    ' Electric EC is filed under the fossil fuel id with the ELECTRICITY category.
                    AddRow(emissionId, modeId, FOSSILBIO.ELECTRICITY, Me.vehicle.fuel.fuel_fossil.id, POLLUTANTS.EC, EC)
                Else
                    AddRow(emissionId, modeId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_fossil.id, POLLUTANTS.EC, EC)
                End If
            Next
        Next
    End Sub


    Private Sub CO2BreakDown()
        Dim CO2 As Double
        Dim CO2Fossil As Double
        Dim CO2Bio As Double
        Dim FC_CO2_Alt As Double 'vehicle specific - calculated from EPERC on run-time
        Dim FC_CO2_Bio As Double 'vehicle specific - calculated from EPERC on run-time
        Dim FC As Double
        Dim FC_Fossil As Double
        Dim FC_CO2_BioBio As Double
        Dim FC_Bio As Double
        Dim HM As Double
        Dim baseVal As Double? 'emissions

        'first all pollutants, except LUBE and SCR_CO2
        For Each mEid As EMISSIONS In {EMISSIONS.HOT, EMISSIONS.COLD, EMISSIONS.AC}
            Me.emissionId = mEid
            If mEid = EMISSIONS.AC AndAlso (Not PROJECT.active_year.ac_effect Or Not vehicle.has_ac) Then
                Continue For
            End If
            For Each mId As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                'get ec for the active vehicle, emission, mode, pollutant
                baseVal = GetCalcEmissions(mEid, mId, POLLUTANTS.EC)
                If Not baseVal.HasValue Then
                    Continue For
                End If

                'get the fuel consumption from EC.
                For Each pollutantId As POLLUTANTS_FC In [Enum].GetValues(GetType(POLLUTANTS_FC))
                    ' In this branch baseVal is EC, so CO2Fossil and CO2Bio hold energy until they
                    ' are converted.
                    If pollutantId = POLLUTANTS_FC.CO2 Then
                        '' first calc and add CO2
                        ' co2=ec_calc*fuelfossilperc(from_proj_emissions) * co2conversion_J (v.fuel.fuel_fossil.co2_conversion_J_fossil * 1000000)- *1000000 to convert from TJ to J
                        'then break down to fossil and bio based on the shares
                        CO2Fossil = baseVal * Me.vehicle.fuel.fuel_fossil.energy_perc
                        CO2Bio = 0.0
                        If Me.vehicle.fuel.fuel_bio.exists Then
                            CO2Bio = baseVal * Me.vehicle.fuel.fuel_bio.energy_perc
                        End If

                        '' calculate the FC! based on CO2
                        FC = CO2Fossil + CO2Bio
                        ' Each conversion factor is applied to the combined energy FC, not to its
                        ' own share.
                        FC_Fossil = FC * Me.vehicle.fuel.co2_conversion_J_fossil * 1000000
                        FC_Bio = 0.0
                        If Me.vehicle.fuel.fuel_bio.exists Then
                            FC_Bio = FC * Me.vehicle.fuel.co2_conversion_J_bio * 1000000
                        End If
                        CO2 = FC_Fossil + FC_Bio

                        If Me.vehicle.fuel.id = FUELS.PETROL Or Me.vehicle.fuel.id = FUELS.DIESEL Then
                            'in this case FC_Bio_alt and FC_Bio_bio has to be re-calculated based on the alt/bio factors from projection
                            FC_CO2_Alt = CO2Bio * shareBioAlt * (grFosCo2pergrAltbio / altbioEnergyContent_MJ_kg) * 1000
                            FC_CO2_Bio = CO2Bio * shareBioAlt * (grBioCo2pergrAltbio / altbioEnergyContent_MJ_kg) * 1000

                            'then bio
                            FC_CO2_BioBio = CO2Bio * (1 - shareBioAlt) * (Me.vehicle.fuel.fuel_bio.carbon_content / Me.vehicle.fuel.fuel_bio.energy_content_J_gr) * 1000000
                            'have to update the values of the Alt and Bio ones based on the FC breakdown
                            CO2Fossil = FC_Fossil 'keep the original FC value before
                            ' The line above keeps the pure fossil CO2 for the FOSSIL row. From
                            ' here FC_Fossil also includes the fossil alt CO2.
                            FC_Fossil = CO2Fossil + FC_CO2_Alt
                            FC_Bio = FC_CO2_BioBio + FC_CO2_Bio
                            CO2 = FC_Fossil + FC_Bio
                            AddRow(mEid, mId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_fossil.id, POLLUTANTS.CO2, CO2Fossil)
                            'addtional rows are only for the F/A-wends fuel and FC energy
                            If Me.vehicle.fuel.fuel_alt.exists Then AddRow(mEid, mId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_alt.id, POLLUTANTS.CO2, FC_CO2_Alt)
                            If Me.vehicle.fuel.fuel_bio.exists Then AddRow(mEid, mId, FOSSILBIO.BIO, Me.vehicle.fuel.fuel_bio.id, POLLUTANTS.CO2, FC_CO2_BioBio)
                            If Me.vehicle.fuel.fuel_alt.exists Then AddRow(mEid, mId, FOSSILBIO.BIO, Me.vehicle.fuel.fuel_alt.id, POLLUTANTS.CO2, FC_CO2_Bio)
                        ElseIf Me.vehicle.fuel.id = FUELS.ELECTRIC Then
                            AddRow(mEid, mId, FOSSILBIO.ELECTRICITY, Me.vehicle.fuel.fuel_fossil.id, POLLUTANTS.CO2, CO2)
                        Else
                            AddRow(mEid, mId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_fossil.id, POLLUTANTS.CO2, CO2)
                        End If

                        ' Every fuel branch feeds its CO2 total, scaled by 1e6, into the
                        ' emissions.
                        add_emission(mId, pollutantId, CO2 * 1000000)

                    Else
                        '' then calc other pollutants
                        HM = Me.vehicle.fuel.heavy_metal_content_J(pollutantId) * 1000000

                        ' Only SO2 gets this extra factor. Every other pollutant uses the content
                        ' as it is.
                        If pollutantId = POLLUTANTS_FC.SO2 Then 'multiply with the emission factor
                            HM *= 0.002
                        End If

                        ' Each of these emissions is EC times the per-J content, scaled by 1e6.
                        add_emission(mId, pollutantId, baseVal * HM)
                    End If

                Next

            Next
        Next


        'second lube and SCR_CO2
        For Each mEid As EMISSIONS In {EMISSIONS.LUBE, EMISSIONS.SCR}
            Me.emissionId = mEid
            ' LUBE and SCR rows are written only when both the year effect and the vehicle flag
            ' are set.
            If mEid = EMISSIONS.LUBE AndAlso (Not PROJECT.active_year.lube_effect Or Not vehicle.has_lube) Then
                Continue For
            End If
            If mEid = EMISSIONS.SCR AndAlso (Not PROJECT.active_year.scr_co2_effect Or Not vehicle.has_scr) Then
                Continue For
            End If
            For Each mId As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                'get the LUBE or SCR CO2 for the active vehicle, emission, mode, pollutant
                baseVal = GetCalcEmissions(mEid, mId, POLLUTANTS.CO2)
                If Not baseVal.HasValue Then
                    Continue For
                End If

                If mEid = EMISSIONS.LUBE Then
                    ' These rows are CO2, never EC, so they add nothing to tH_EB_TOTAL.
                    AddRow(mEid, mId, FOSSILBIO.LUBE, FUELS_FOSSILBIO.LUBE, POLLUTANTS.CO2, baseVal.Value)
                ElseIf mEid = EMISSIONS.SCR Then
                    AddRow(mEid, mId, FOSSILBIO.SCR, FUELS_FOSSILBIO.SCR, POLLUTANTS.CO2, baseVal.Value)
                End If

            Next
        Next

    End Sub

    Private Sub N2OCH4BreakDown()
        Dim baseVal As Double?

        ' Unlike ECBreakDown, this loop also visits LUBE and SCR, using the same gates as
        ' CO2BreakDown.
        For Each emissionId As EMISSIONS In [Enum].GetValues(GetType(EMISSIONS)).Cast(Of EMISSIONS).Where(Function(z) Not z.Equals(EMISSIONS.NONE))
            If emissionId = EMISSIONS.AC AndAlso (Not PROJECT.active_year.ac_effect Or Not vehicle.has_ac) Then
                Continue For
            End If
            If emissionId = EMISSIONS.LUBE AndAlso (Not PROJECT.active_year.lube_effect Or Not vehicle.has_lube) Then
                Continue For
            End If
            If emissionId = EMISSIONS.SCR AndAlso (Not PROJECT.active_year.scr_co2_effect Or Not vehicle.has_scr) Then
                Continue For
            End If
            For Each modeId As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                'add N2O and CH4 emission values to energy breakdown
                For Each polutantid As POLLUTANTS In {POLLUTANTS.N2O, POLLUTANTS.CH4}
                    baseVal = GetCalcEmissions(emissionId, modeId, polutantid)
                    If Not baseVal.HasValue Then
                        Continue For
                    End If
                    'NOTE: THE BREAKDOWN IS ALREADY CALCULATED FOR THE FC, SO WE CAN USE THE PERCENTAGES OF FC TO "COPY THEM" FOR THE N2O and CH4
                    AddRow(emissionId, modeId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_fossil.id, polutantid, baseVal.Value * GetCalcedECPerc(emissionId, modeId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_fossil.id, RETURN_TYPE.Weight))
                    ' Only this method checks fuel_alt and fuel_bio for Nothing.
                    If Me.vehicle.fuel.fuel_alt IsNot Nothing AndAlso Me.vehicle.fuel.fuel_alt.exists Then
                        AddRow(emissionId, modeId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_alt.id, polutantid, baseVal.Value * GetCalcedECPerc(emissionId, modeId, FOSSILBIO.FOSSIL, Me.vehicle.fuel.fuel_alt.id, RETURN_TYPE.Weight))
                    End If
                    If Me.vehicle.fuel.fuel_bio IsNot Nothing AndAlso Me.vehicle.fuel.fuel_bio.exists Then
                        AddRow(emissionId, modeId, FOSSILBIO.BIO, Me.vehicle.fuel.fuel_bio.id, polutantid, baseVal.Value * GetCalcedECPerc(emissionId, modeId, FOSSILBIO.BIO, Me.vehicle.fuel.fuel_bio.id, RETURN_TYPE.Weight))
                    End If
                    If Me.vehicle.fuel.fuel_alt IsNot Nothing AndAlso Me.vehicle.fuel.fuel_alt.exists Then
                        AddRow(emissionId, modeId, FOSSILBIO.BIO, Me.vehicle.fuel.fuel_alt.id, polutantid, baseVal.Value * GetCalcedECPerc(emissionId, modeId, FOSSILBIO.BIO, Me.vehicle.fuel.fuel_alt.id, RETURN_TYPE.Weight))
                    End If
                Next

            Next
        Next

    End Sub

    ''Energy = 1, Weight = 2
    Private Enum RETURN_TYPE
        Energy = 1
        Weight = 2
    End Enum
    ''' <summary>
    ''' adds the value of a pollutant to the dataset!
    ''' </summary>
    Protected Overloads Sub AddRow(emissionId As EMISSIONS, modeId As MODES, fossilBio As FOSSILBIO, fuelFossilBio As FUELS_FOSSILBIO, pollutanId As POLLUTANTS, val As Object)
        'ADD ROW TO tH_ENERGY_BREAKDOWN
        If val Is DBNull.Value OrElse val < 0 OrElse Double.IsNaN(val) OrElse Double.IsInfinity(val) OrElse Me.vehicle.speed_by_mode(modeId) = 0 Then val = 0
        ' The key has no mode, so one row holds every mode column. Repeated calls for the same key
        ' add up through +=.
        Dim r As DataRow = PROJECT.tH_ENERGY_BREAKDOWN.Rows.Find({vehicle.id, emissionId, fossilBio, fuelFossilBio, pollutanId})
        If r Is Nothing Then
            r = PROJECT.tH_ENERGY_BREAKDOWN.NewRow
            r("YEAR") = PROJECT.active_year.year_ID
            r("VEH_ID") = vehicle.id
            r("EMISSION_ID") = emissionId
            r("FOSSILBIO_ID") = fossilBio
            r("FUEL_FOSSILBIO_ID") = fuelFossilBio
            r("POLLUTANT_ID") = pollutanId
            For Each mod_id As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                ' All mode columns start at 0, so the += below never meets DBNull.
                r(PROJECT.row_funcs.mode_str_by_id(mod_id) & "_EMISSIONS") = 0
            Next
            PROJECT.tH_ENERGY_BREAKDOWN.Rows.Add(r)
        End If
        r(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") += val
        ' AcceptChanges leaves the row Unchanged. A DataAdapter.Update would not see it as added
        ' or modified.
        r.AcceptChanges()

        ''CALC TOTAL EB! MODE*POLLUTANTS | EMISSIONS = EC + CO2 + HM + 15 Alt/bio
        ''For ALL Alt/Bio FOSSISLBIO_ID and FUEL_FOSSILBIO_ID = "ALL" POLLUTANTS!
        ''THIS IS CALCULTED FOR ENERGY AND MASS!
        If pollutanId = POLLUTANTS.EC Then
            ' Only EC feeds the totals that GetCalcedECPerc divides by.
            r = tH_EB_TOTAL.Rows.Find({emissionId})
            If r Is Nothing Then
                r = tH_EB_TOTAL.NewRow
                r("EMISSION_ID") = emissionId
                For Each mode_id As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                    r(PROJECT.row_funcs.mode_str_by_id(mode_id) & "_EMISSIONS") = 0
                    r(PROJECT.row_funcs.mode_str_by_id(mode_id) & "_WEIGHT") = 0
                Next
                ' The mass column below is energy divided by the J-per-g factor of the same entry.
                tH_EB_TOTAL.Rows.Add(r)
            End If
            'FOR ENERGY
            r(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") += val
            'FOR MASS
            r(PROJECT.row_funcs.mode_str_by_id(modeId) & "_WEIGHT") += val / GetFactor_TJ_gr(fossilBio, fuelFossilBio)
            r.AcceptChanges()
        End If

    End Sub

    'the purpose of this function is to return the percentage of Calc EC for specific parameters 
    'in the e.g. fossilBio=BIO and fuelFossilBio=DIESEL_ALT  for mode PC
    ''' <summary>
    ''' returns the percentage of Calc EC for specific parameters 
    ''' in the e.g. fossilBio=BIO and fuelFossilBio=DIESEL_ALT  for mode PC
    ''' </summary>
    ''' <param name="emissionId">emission id</param>
    ''' <param name="modeId">mode id</param>
    ''' <param name="fossilBio">the fossilbio dimension</param>
    ''' <param name="fuelFossilBio">the f-a-b dimension</param>
    ''' <returns>GetCalcedECPerc as double</returns>
    Private Function GetCalcedECPerc(emissionId As EMISSIONS, modeId As MODES, fossilBio As FOSSILBIO, fuelFossilBio As FUELS_FOSSILBIO, returnType As RETURN_TYPE) As Double
        Dim r As DataRow = PROJECT.tH_ENERGY_BREAKDOWN.Rows.Find({vehicle.id, emissionId, fossilBio, fuelFossilBio, POLLUTANTS.EC})
        Dim rT As DataRow = (tH_EB_TOTAL.Rows.Find({emissionId}))
        ' With no EC row for the key, the caller's value is passed on in full (share 1).
        If r Is Nothing Then Return 1
        Dim EnergyVal As Double
        Dim TotalEnergyVal As Double
        If returnType = RETURN_TYPE.Energy Then
            EnergyVal = r(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS")
            TotalEnergyVal = rT(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS")
        Else
            ' Mass share example: two entries of energy 1.0 with factors 40 and 25 give 0.025 g
            ' and 0.04 g. The first entry's share is 0.025/0.065 ≈ 0.385.
            EnergyVal = r(PROJECT.row_funcs.mode_str_by_id(modeId) & "_EMISSIONS") / GetFactor_TJ_gr(fossilBio, fuelFossilBio)
            TotalEnergyVal = rT(PROJECT.row_funcs.mode_str_by_id(modeId) & "_WEIGHT")
        End If
        ' A zero total gives share 0 rather than a division by zero.
        If TotalEnergyVal > 0 Then
            Return EnergyVal / TotalEnergyVal
        End If
        Return 0
    End Function

    ''GETS THE FACTOR FOR THE PARTICULAR SITUATION - NO. TJ / GR
    Private Function GetFactor_TJ_gr(fossilBio As FOSSILBIO, fuelFossilBio As FUELS_FOSSILBIO) As Double
        'FOR ALT PART JUST USE THE ALT FACTOR
        If fuelFossilBio = FUELS_FOSSILBIO.ETBE Or fuelFossilBio = FUELS_FOSSILBIO.FAME Then
            ' MJ/kg*1e6/1000. For example, 25 gives 25000. This applies to any ETBE or FAME entry,
            ' fossil or bio.
            Return altbioEnergyContent_MJ_kg * 1000000 / 1000 'TJ/gr - altbioEnergyContent_MJ_kg = MJ/kg

        Else
            If fossilBio = FOSSILBIO.FOSSIL Then
                Return vehicle.fuel.fuel_fossil.energy_content_J_gr
            ElseIf fossilBio = FOSSILBIO.BIO Then
                Return vehicle.fuel.fuel_bio.energy_content_J_gr
            End If
        End If
        ' ELECTRICITY, LUBE and SCR entries get factor 1, so their mass equals their energy.
        Return 1 'dummy
    End Function
#End Region
End Class
