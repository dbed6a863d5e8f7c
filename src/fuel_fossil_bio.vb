''' <summary>
''' Models a fuel_fossilbio entry as a mix of primary fuels and derives its properties as weighted
''' combinations of them. The constructor loads a fuel_primary for each matching tA_FUEL_PRIMARY row
''' and sets each one's perc to its share of the total fuel consumption. Ratios, heavy-metal
''' contents and energy content are perc-weighted sums, while density is weighted by consumption
''' over volume. Carbon content follows from the H/C and O/C ratios and feeds the CO2 conversions,
''' including the capacity- and mass-based correction in co2_corrected.
''' </summary>
Public Class fuel_fossil_bio
    Private data_row_fuel_fossio_bio As DataRow
    Private fuel_primarys() As fuel_primary
    Private fuel_id As FUELS
    Public energy_perc As Double
    Public weight_perc As Double
    Public id As FUELS_FOSSILBIO

    Sub New(fuel_id As FUELS, fuel_fossilbio_id As FUELS_FOSSILBIO)
        id = fuel_fossilbio_id
        Me.fuel_id = fuel_id

        data_row_fuel_fossio_bio = tA_FUEL_FOSSILBIO.Rows.Find(fuel_fossilbio_id)

        ' The list starts empty, so when the row is missing and the constructor exits early, the
        ' weighted sums below add up to 0.
        ReDim fuel_primarys(-1)

        If exists = False Then Exit Sub

        Dim data_row As DataRow = Nothing
        Dim fuel_primary As fuel_primary
        Dim data_rows() As DataRow = tA_FUEL_PRIMARY.Select("FUEL_FOSSILBIO_ID = " & CShort(fuel_fossilbio_id))

        For Each data_row In data_rows

            fuel_primary = New fuel_primary(CShort(data_row("FUEL_PRIMARY_ID")))

            array_insert(Of fuel_primary)(fuel_primarys, fuel_primary)

        Next

        ' This loop runs after the list is complete because energy_consumption sums over all
        ' primaries. Each share is consumption over the total, so 30 and 10 give 0.75 and 0.25,
        ' and a zero total gives equal shares of 1/n.
        For Each fuel_primary In fuel_primarys
            If Me.energy_consumption = 0 Then
                fuel_primary.perc = 1 / fuel_primarys.Length
            Else
                fuel_primary.perc = fuel_primary.energy_consumption / Me.energy_consumption
            End If
        Next

        Me.energy_perc = 0

    End Sub

    Public ReadOnly Property exists As Boolean
        Get
            Return data_row_fuel_fossio_bio IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property co2_conversion_J As Double
        Get
            ' IIf evaluates both branches, and a Double division by zero yields infinity without
            ' throwing; the 0 branch is the one returned.
            Return IIf(energy_content_J_gr = 0, 0, Me.carbon_content / energy_content_J_gr)
        End Get
    End Property

    ''' <summary>
    ''' CO2 molar mass divided by the mass of one CH_xO_y carbon unit built from the ratios; H/C 1.8
    ''' and O/C 0 give 44.011 / 13.8254 ≈ 3.18 g CO2 per g fuel.
    ''' </summary>
    Public ReadOnly Property carbon_content As Double
        Get

            'gr co2/ gr fuel

            Return 44.011 / (12.011 + 1.008 * Me.ratio_hc + 16 * Me.ratio_oc)

        End Get
    End Property

    ''' <summary>
    ''' Converts typical CO2 back to fuel mass with carbon_content and to a per-100 km figure with
    ''' density, applies the fuel-specific linear correction, then reverses both conversions.
    ''' </summary>
    Public Function co2_corrected(capacity As Double, mass As Double, co2_typical As Double, time_effect As Double) As Double


        Dim fuel_consumption As Double
        Dim calculated_fuel_consumption_per_100km, corrected_fuel_consumption_l100km As Double

        fuel_consumption = co2_typical / Me.carbon_content

        calculated_fuel_consumption_per_100km = fuel_consumption / Me.density * 100


        ' Mass enters each formula with 95 added. Fuels other than petrol and diesel get a
        ' corrected consumption of 0, so co2_corrected returns 0 for them.
        If fuel_id = FUELS.PETROL Then

            corrected_fuel_consumption_l100km = 0.06056 + 0.0004079 * capacity + 0.001214 * (mass + 95) + 0.7551 * calculated_fuel_consumption_per_100km + time_effect

        ElseIf fuel_id = FUELS.DIESEL Then
            corrected_fuel_consumption_l100km = -0.5682 + 0.0003539 * capacity + 0.001708 * (mass + 95) + 0.6279 * calculated_fuel_consumption_per_100km + time_effect
        Else
            corrected_fuel_consumption_l100km = 0

        End If

        Dim fuelconsumex As Double = corrected_fuel_consumption_l100km * Me.density * 0.01

        Dim newco2ex As Double
        newco2ex = fuelconsumex * Me.carbon_content

        Return newco2ex

    End Function

    Public ReadOnly Property ratio_hc As Double
        Get
            Dim fuel_primary As fuel_primary
            ratio_hc = 0
            For Each fuel_primary In fuel_primarys
                ratio_hc += fuel_primary.perc * fuel_primary.ratio_hc
            Next
        End Get
    End Property

    Public ReadOnly Property ratio_oc As Double
        Get
            Dim fuel_primary As fuel_primary
            ratio_oc = 0
            For Each fuel_primary In fuel_primarys
                ratio_oc += fuel_primary.perc * fuel_primary.ratio_oc
            Next
        End Get
    End Property

    Public ReadOnly Property heavy_metal_content_PPM(pollutant_id As POLLUTANTS) As Double
        Get
            Dim fuel_primary As fuel_primary
            heavy_metal_content_PPM = 0
            For Each fuel_primary In fuel_primarys
                heavy_metal_content_PPM += fuel_primary.perc * fuel_primary.heavy_metal_content_PPM(pollutant_id)
            Next
        End Get
    End Property

    Public ReadOnly Property heavy_metal_content_wt(pollutant_id As POLLUTANTS) As Double
        Get
            Return Me.heavy_metal_content_PPM(pollutant_id)
        End Get
    End Property

    Public ReadOnly Property heavy_metal_content_J(pollutant_id As POLLUTANTS) As Double
        Get
            Return Me.heavy_metal_content_wt(pollutant_id) / Me.energy_content_J_gr
        End Get
    End Property

    Public ReadOnly Property density As Double
        Get

            Dim density_vol As Double = 0
            Dim fuel_primary As fuel_primary
            Dim density_local As Double = 0

            If exists = False Then
                Return 0
            End If

            'Density per volume

            For Each fuel_primary In fuel_primarys
                ' Primaries with zero density are left out of the volume sum, but their
                ' consumption still counts in the energy_consumption numerator.
                If fuel_primary.density <> 0 Then
                    density_vol += fuel_primary.energy_consumption / fuel_primary.density
                End If
            Next

            ' The result is total consumption over total volume, a consumption-weighted harmonic
            ' mean: 30 at 0.75 and 10 at 0.84 give 40 / 51.905 ≈ 0.771. A volume sum of 0 falls
            ' back to the plain average of the densities, and a negative sum leaves 0.
            If density_vol > 0 Then
                density_local = energy_consumption / density_vol
            ElseIf density_vol = 0 Then
                For Each fuel_primary In fuel_primarys
                    density_vol += fuel_primary.density
                Next
                density_local = density_vol / fuel_primarys.Length
            End If

            Return density_local

        End Get
    End Property

    ''' <summary>
    ''' Perc-weighted energy content scaled by 1e-6; energy_content_J_gr then multiplies by 1e12 and
    ''' divides by 1000, so a weighted 43 becomes 4.3e-5 here and 43000 there.
    ''' </summary>
    Public ReadOnly Property energy_content_TJ_kg As Double
        Get
            Dim fuel_primary As fuel_primary
            energy_content_TJ_kg = 0
            For Each fuel_primary In fuel_primarys
                energy_content_TJ_kg += fuel_primary.perc * fuel_primary.energy_content
            Next
            energy_content_TJ_kg = energy_content_TJ_kg * 0.000001
        End Get
    End Property

    Public ReadOnly Property energy_content_kg_TJ As Double
        Get
            Return 1.0 / Me.energy_content_TJ_kg
        End Get
    End Property

    Public ReadOnly Property energy_content_J_gr As Double
        Get
            Dim TJ_TO_J As Double = 1000000000000.0
            Dim KG_TO_GR As Double = 1000
            Return Me.energy_content_TJ_kg * TJ_TO_J / KG_TO_GR
        End Get
    End Property

    Public ReadOnly Property energy_consumption As Double
        Get
            Dim fuel_primary As fuel_primary
            energy_consumption = 0
            For Each fuel_primary In fuel_primarys
                energy_consumption += fuel_primary.energy_consumption
            Next
        End Get
    End Property

End Class
