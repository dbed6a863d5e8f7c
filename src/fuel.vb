''' <summary>
''' Models a fuel as a required fossil component and an optional bio component, all held as
''' fuel_fossil_bio objects. Petrol or diesel that has a bio component also gets an ETBE or FAME
''' component. Setting vehicle_id loads that vehicle's existing blends and computes the energy and
''' weight shares of the fossil and bio parts. The CO2 and heavy metal members weight component
''' values by those shares, so vehicle_id has to be set before they reflect a vehicle's blend.
''' </summary>
Public Class fuel

    Public id As FUELS
    Private data_row_fuel As DataRow
    Public fuel_fossil As fuel_fossil_bio
    Public fuel_bio As fuel_fossil_bio
    Public fuel_alt As fuel_fossil_bio
    Public blends() As blend

    Public Sub New(ByVal fuel_id As Int16)
        Me.id = fuel_id
        Me.data_row_fuel = BASE.tA_FUEL.Rows.Find(Me.id)
        ' The fossil component must exist or construction fails; the bio component may be absent.
        Me.fuel_fossil = New fuel_fossil_bio(fuel_id, Me.data_row_fuel("1_FUEL_FOSSILBIO_ID"))
        If Not Me.fuel_fossil.exists Then
            Throw New System.Exception("Cannot find fossil fuel.")
        End If
        Me.fuel_bio = New fuel_fossil_bio(fuel_id, Me.data_row_fuel("2_FUEL_FOSSILBIO_ID"))
        If Me.fuel_bio.exists Then
            If Me.id = FUELS.PETROL Then
                Me.fuel_alt = New fuel_fossil_bio(fuel_id, FUELS_FOSSILBIO.ETBE)
            ElseIf Me.id = FUELS.DIESEL Then
                Me.fuel_alt = New fuel_fossil_bio(fuel_id, FUELS_FOSSILBIO.FAME)
            End If
        End If
    End Sub

    Public WriteOnly Property vehicle_id As Int16
        Set(value As Int16)
            ' Blends are rebuilt on each assignment, keeping only those of slots 1 and 2 that
            ' exist.
            Me.blends = {}
            For i = 1 To 2
                Dim blend As New blend(value, i)
                If blend.exists Then FUNCS.array_insert(Me.blends, blend)
            Next

            Dim energy_perc_bio As Double
            For Each blend As blend In blends
                ' Converts the blend's bio share using densities and the other component's
                ' energy_content_kg_TJ. E.g. a share of 0.1 with equal densities and a bio value
                ' twice the fossil one gives 0.1/(0.1+1.8) ≈ 0.053.
                blend.perc_bio_J = blend.perc_bio * Me.fuel_bio.density * Me.fuel_fossil.energy_content_kg_TJ / (blend.perc_bio * Me.fuel_bio.density *
                                                          Me.fuel_fossil.energy_content_kg_TJ + blend.perc_fossil * Me.fuel_fossil.density * Me.fuel_bio.energy_content_kg_TJ)

                ' The bio energy share accumulates across blends, weighted by blend.perc. E.g. one
                ' blend with perc 1, bio share 0.1, and equal densities and J_gr contents gives
                ' 0.1. If the two densities sum to zero, the running total is set to 0.
                If Me.fuel_fossil.density + Me.fuel_bio.density = 0 Then
                    energy_perc_bio = 0
                Else
                    energy_perc_bio += blend.perc * (blend.perc_bio * Me.fuel_bio.density * Me.fuel_bio.energy_content_J_gr) /
                        (blend.perc_bio * Me.fuel_bio.density * Me.fuel_bio.energy_content_J_gr + blend.perc_fossil * Me.fuel_fossil.density * Me.fuel_fossil.energy_content_J_gr)
                End If
            Next

            Me.fuel_fossil.energy_perc = 1 - energy_perc_bio
            Me.fuel_bio.energy_perc = energy_perc_bio

            If Me.fuel_bio.energy_perc = 0 Then
                Me.fuel_bio.weight_perc = 0
            Else
                ' Energy shares become mass shares through energy_content_TJ_kg. E.g. 0.1 with a
                ' bio value half the fossil one gives 0.2/(0.2+0.9) ≈ 0.18.
                Me.fuel_bio.weight_perc = (Me.fuel_bio.energy_perc / Me.fuel_bio.energy_content_TJ_kg) /
            (Me.fuel_bio.energy_perc / Me.fuel_bio.energy_content_TJ_kg + (1 - Me.fuel_bio.energy_perc) / Me.fuel_fossil.energy_content_TJ_kg)
            End If
            Me.fuel_fossil.weight_perc = 1 - Me.fuel_bio.weight_perc

        End Set
    End Property

    Public ReadOnly Property co2_conversion_J As Double
        Get
            ' Energy-weighted mix of the components' CO2 factors, where the bio term counts only
            ' when that component exists; the TJ variants multiply by 1,000,000.
            Return Me.fuel_fossil.co2_conversion_J * Me.fuel_fossil.energy_perc + If(Me.fuel_bio.exists, Me.fuel_bio.co2_conversion_J * Me.fuel_bio.energy_perc, 0)
        End Get
    End Property

    Public ReadOnly Property co2_conversion_TJ As Double
        Get
            Return Me.co2_conversion_J * 1000000
        End Get
    End Property

    Public ReadOnly Property co2_conversion_J_fossil As Double
        Get
            Return Me.fuel_fossil.co2_conversion_J * Me.fuel_fossil.energy_perc
        End Get
    End Property

    Public ReadOnly Property co2_conversion_J_bio As Double
        Get
            Return Me.fuel_bio.co2_conversion_J * Me.fuel_bio.energy_perc
        End Get
    End Property

    Public ReadOnly Property co2_conversion_TJ_fossil As Double
        Get
            Return Me.co2_conversion_J_fossil * 1000000
        End Get
    End Property

    Public ReadOnly Property co2_conversion_TJ_bio As Double
        Get
            Return Me.co2_conversion_J_bio * 1000000
        End Get
    End Property

    Public Function heavy_metal_content_PPM(ByVal pollutant_id As POLLUTANTS) As Double
        ' Concentration is mixed by weight shares, while the per-J variant below uses energy
        ' shares.
        Return Me.fuel_fossil.heavy_metal_content_PPM(pollutant_id) * Me.fuel_fossil.weight_perc + If(Me.fuel_bio.exists, Me.fuel_bio.heavy_metal_content_PPM(pollutant_id) * Me.fuel_bio.weight_perc, 0)
    End Function


    Public Function heavy_metal_content_J(ByVal pollutant_id As POLLUTANTS) As Double
        Return Me.fuel_fossil.heavy_metal_content_J(pollutant_id) * Me.fuel_fossil.energy_perc + If(Me.fuel_bio.exists, Me.fuel_bio.heavy_metal_content_J(pollutant_id) * Me.fuel_bio.energy_perc, 0)
    End Function

    Public ReadOnly Property has_biofuel As Boolean
        Get
            Return Me.fuel_bio IsNot Nothing AndAlso Me.fuel_bio.exists
        End Get
    End Property

    Public ReadOnly Property ratio_bio_total_statistical As Double
        Get
            ' Bio share of the components' energy_consumption, e.g. 10 bio against 90 fossil gives
            ' 0.1.
            Return Me.fuel_bio.energy_consumption / (Me.fuel_fossil.energy_consumption + Me.fuel_bio.energy_consumption)
        End Get
    End Property

End Class
