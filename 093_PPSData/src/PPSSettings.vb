''' <summary>
''' Shared unit factors, fuel carry-cost factors and stored route lists for the whole process.
''' </summary>
Public Class PPSSettings
    ''' <summary> Gets the number of Pounds in a Kilogram.
    ''' Readonly.
    ''' </summary>
    ''' <returns>The number of pounds in a Kilogram.</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property KgLbsFactor() As Double
        Get
            ' This is pounds per kilogram; 1 kg equals 2.20462262184878 lb.
            Return pKgLbsFactor
        End Get
    End Property
    ''' <summary>Holds the value of the number of Pounds in a Kilogram.</summary>
    ''' <remarks>Read-only</remarks>
    Private Shared pKgLbsFactor As Double = 2.20462262184878
    ''' <summary> Gets the number of Liters in a Gallon.
    ''' Readonly.
    ''' </summary>
    ''' <returns>The number of Liters in a Gallon.</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property GallonLiterFactor() As Double
        Get
            ' The factor is the US gallon of 3.78541178 litres.
            Return pGallonLiterFactor
        End Get
    End Property
    ''' <summary>Holds the value of the number of Liters in a Gallon.</summary>
    ''' <remarks>Read-only</remarks>
    Private Shared pGallonLiterFactor As Double = 3.78541178
    ''' <summary> Gets the Kilograms in a Liter.
    ''' Readonly.
    ''' </summary>
    ''' <returns>The number of Kilograms in a Liter.</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property JetFuelDensity() As Double
        Get
            ' A single fixed density of 0.794 kg per litre is used, with no temperature
            ' adjustment.
            Return pJetFuelDensity
        End Get
    End Property
    ''' <summary>Holds the value of the number of Kilograms in a Liter.</summary>
    ''' <remarks>Read-only</remarks>
    Private Shared pJetFuelDensity As Double = 0.794
    ''' <summary>Holds the value of the percentage that is added as CarryCost for the APU, for propeller aircraft. </summary>
    ''' <remarks>Read-only</remarks>
    Private Shared pPropFuelCarryCostFactor As Double = 0.005
    ''' <summary>Holds the value of the percentage that is added as CarryCost for the APU, for jet aircraft. </summary>
    ''' <remarks>Read-only</remarks>
    Private Shared pJetFuelCarryCostFactor As Double = 0.04

    ''' <summary>
    ''' These lists are shared by every caller in the process, and List(Of T) has no locking of its
    ''' own.
    ''' </summary>
    Public Shared StoredRouteList As New List(Of clsStoredRoute)
    Public Shared CompanyStoredRouteList As New List(Of clsStoredRoute)

    ''' <summary> Gets the value of the percentage that is added as CarryCost for the APU, for propeller aircraft.
    ''' Readonly.
    ''' </summary>
    ''' <returns>The value of the percentage that is added as CarryCost for the APU, for propeller aircraft.</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property PropFuelCarryCostFactor() As Double
        Get
            ' This is a fraction, not a percent figure: 0.005 is 0.5 percent, so 1000 kg gives 5
            ' kg.
            Return pPropFuelCarryCostFactor
        End Get
    End Property

    ''' <summary> Gets the value of the percentage that is added as CarryCost for the APU, for jet aircraft.
    ''' Readonly.
    ''' </summary>
    ''' <returns>The value of the percentage that is added as CarryCost for the APU, for jet aircraft.</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property JetFuelCarryCostFactor() As Double
        Get
            ' 0.04 is 4 percent, so 1000 kg gives 40 kg.
            Return pJetFuelCarryCostFactor
        End Get
    End Property

    ''' <summary>Converts Pounds to Kilograms</summary>
    ''' <param name="LbsValue">Value to be converted</param>
    ''' <returns>The Kilogram-value</returns>
    ''' <remarks>
    ''' <para>Divides a Pounds-value by the <see cref="PPSSettings.pKgLbsFactor">KgPoundFactor</see></para></remarks>
    Public Shared Function LbsToKg(ByVal LbsValue As Double) As Double
        'Converts a value in Lbs to the equivalent in Kg.
        Try
            ' 100 lb gives about 45.36 kg.
            Return LbsValue / KgLbsFactor
        Catch ex As Exception
            Throw New Exception("PPSSettings", ex)
        End Try
    End Function
    ''' <summary>Converts Kilograms to Pounds</summary>
    ''' <param name="KgValue">Value to be converted</param>
    ''' <returns>The Pounds-value</returns>
    ''' <remarks>
    ''' <para>Multiplies a Kilogram-value by the <see cref="PPSSettings.pKgLbsFactor">KgPoundFactor</see></para></remarks>
    Public Shared Function KgToLbs(ByVal KgValue As Double) As Double
        'Converts a value in Kg to the equivalent in Lbs.
        Try
            ' 100 kg gives about 220.46 lb.
            Return KgValue * KgLbsFactor
        Catch ex As Exception
            Throw New Exception("PPSSettings", ex)
        End Try
    End Function
    ''' <summary>Converts Gallons to Liters</summary>
    ''' <param name="GallonValue">Value to be converted</param>
    ''' <returns>The Liter-value</returns>
    ''' <remarks>
    ''' <para>Multiplies a Gallons-value by the <see cref="PPSSettings.pGallonLiterFactor">GallonLiterFactor</see></para></remarks>
    Public Shared Function GallonsToLiter(ByVal GallonValue As Double) As Double
        'Converts a value in Gallons to the equivalent in Liters.
        Try
            Return GallonValue * GallonLiterFactor
        Catch ex As Exception
            Throw New Exception("PPSSettings", ex)
        End Try
    End Function

    ''' <summary>Converts Liters to Gallons</summary>
    ''' <param name="LiterValue">Value to be converted</param>
    ''' <returns>The Gallon-value</returns>
    ''' <remarks>
    ''' <para>Divides a Liters-value by the <see cref="PPSSettings.pGallonLiterFactor">GallonLiterFactor</see></para></remarks>
    Public Shared Function LiterToGallons(ByVal LiterValue As Double) As Double
        'Converts a value in Liter to the equivalent in Gallons.
        Try
            Return LiterValue / GallonLiterFactor
        Catch ex As Exception
            Throw New Exception("PPSSettings", ex)
        End Try
    End Function
    ''' <summary>Converts Liters of Jetfuel to Kg.</summary>
    ''' <param name="LiterValue">Value to be converted</param>
    ''' <returns>The Kg of Jetfuel-value</returns>
    ''' <remarks>
    ''' <para>Multiplies a Liter-value by the <see cref="PPSSettings.pJetFuelDensity">JetfuelDensity</see></para></remarks>
    Public Shared Function JetFuelLiterToKg(ByVal LiterValue As Double) As Double
        'Converts a value in Liter-JetFuel to the equivalent in Kg's.
        Try
            Return LiterValue * JetFuelDensity
        Catch ex As Exception
            Throw New Exception("PPSSettings", ex)
        End Try
    End Function
    ''' <summary>Converts Kg of Jetfuel to Liters.</summary>
    ''' <param name="KgValue">Value to be converted</param>
    ''' <returns>The Liters of Jetfuel-value</returns>
    ''' <remarks>
    ''' <para>Divides a Kg-value by the <see cref="PPSSettings.pJetFuelDensity">JetfuelDensity</see></para></remarks>
    Public Shared Function JetFuelKgToLiter(ByVal KgValue As Double) As Double
        'Converts a value in Kg JetFuel to the equivalent in Liters.
        Try
            Return KgValue / JetFuelDensity
        Catch ex As Exception
            Throw New Exception("PPSSettings", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns time in minutes when Speed is distance per hour. 300 at 450 gives (60 / 450) * 300 =
    ''' 40.
    ''' </summary>
    Public Shared Function TimeDistance(ByVal Distance As Double, ByVal Speed As Double) As Double
        'Returns the time it takes to fly the Distance at the Speed.
        Try
            ' -1 is returned in place of dividing by zero, so callers must check for it. A
            ' negative Speed gives a negative time.
            If Speed = 0 Then Return -1
            Return (60 / Speed) * Distance
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

End Class
