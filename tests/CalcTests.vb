<Collection("app")>
Public Class CalcTests
    <Fact>
    Public Sub Scratch()
        If PROJECT.is_opened Then PROJECT.close() : Workers.Wait()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3, "Year") : Workers.Wait()
        PROJECT.year_funcs.Add(New Short() {2020, 2021}) : Workers.Wait()
        PROJECT.year_funcs.Selects(2020) : Workers.Wait()
        PROJECT.vehicle_funcs.select_vehicles(BASE.tB_VEHICLES.AsEnumerable().Select(Function(r) r.Field(Of Short)("VEH_ID")).ToArray(), False, True) : Workers.Wait()
        With PROJECT.active_year
            .ac_effect = True : .lube_effect = True : .scr_co2_effect = True : .co2_effect = True
            .mil_deg_type = MILDEG_EFFECT.WITHOUT_IM_EEFECT : .fuel_year = FUEL_YEARS._2005
        End With
        Dim b = PROJECT.tE_INPUT_VEHICLES_BIFUELS.NewRow
        b("YEAR") = 2020 : b("VEH_ID") = 9 : b("1_FUEL_ID") = 2 : b("2_FUEL_ID") = 4 : b("1_BIFUEL_PERC") = 0.6 : b("2_BIFUEL_PERC") = 0.4
        PROJECT.tE_INPUT_VEHICLES_BIFUELS.Rows.Add(b)
        Dim b2 = PROJECT.tE_INPUT_VEHICLES_BIFUELS.NewRow
        b2.ItemArray = b.ItemArray : b2("VEH_ID") = 20009
        PROJECT.tE_INPUT_VEHICLES_BIFUELS.Rows.Add(b2)
        PROJECT.tE_INPUT_VEHICLES_BIFUELS.AcceptChanges()
        PROJECT.calc_year() : Workers.Wait()
        Dim s = String.Join(vbLf, Workers.Messages) & vbLf
        For Each t As DataTable In PROJECT.tF_DATASET.Tables
            s &= t.TableName & " " & t.Rows.Count & vbLf
        Next
        For Each r As DataRow In PROJECT.tH_EMISSIONS.Rows
            Dim tt = 0.0
            For Each m In {"OP", "PK", "R", "H"}
                If Not IsDBNull(r(m & "_EMISSIONS")) Then tt += r(m & "_EMISSIONS")
            Next
            If tt <> 0 Then s &= $"{r("EMISSION_ID")} {r("VEH_ID")} {r("POLLUTANT_ID")} {tt}" & vbLf
        Next
        s &= "NMVOC " & PROJECT.tH_NMVOC.Rows.Count & " EB " & PROJECT.tH_ENERGY_BREAKDOWN.Rows.Count & " I " & PROJECT.tI_EMISSIONS.Rows.Count & vbLf
        File.WriteAllText("/tmp/calc/out.txt", s)
        PROJECT.close() : Workers.Wait()
    End Sub
End Class
