Imports System.Text.RegularExpressions
Imports SelnoTix.Controller.FlightDataController
Imports SelnoTix.Domain.Aircraft
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Utility.ASUnits
Imports SelnoTix.Utility.ASUnits.ASMass
Imports SelnoTix.VB.Tests.FlightUpload
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace MassAndBalance
    ' The mass-and-balance page's steps as its view model takes them (the view model itself can't be made under Mono:
    ' one of its fields is a WPF type) on the flight data controller of the installed user, as the flight planning
    ' module (112) creates it; the flight's aircraft has two cabins, two holds, a flight deck and two tanks (kg).
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class MassAndBalanceTests
        Implements IClassFixture(Of BackEnd), IDisposable

        Private ReadOnly m_Controller As CFlightDataController

        Public Sub New(ByVal backEnd As BackEnd)
            ComputedFlight.AddUser(backEnd)
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(backEnd.Url("CrewBriefingUserService"))
            Dim user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser
            Directory.CreateDirectory(Path.Combine(FastroutingSharedData.Installation.SharedFolder, user.CurrentAccount.ICAO_ID, "Assets"))
            m_Controller = New CFlightDataController(user, "8.0", False)
            m_Controller.DisableMainCalulation = True
            ' no route yet: the page is used before one is chosen
            m_Controller.FlightSpec = ComputedFlight.Flight(False)
            m_Controller.AircraftState = LoadedAircraft().CreateStateObject()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Controller.Dispose()
            ComputedFlight.RemoveUser()
        End Sub

        Private Shared Function Kg(ByVal value As Double) As ASMass
            Return ASMass.Create(Of Kilogram)(value)
        End Function

        Private Shared Function Station(ByVal value As Double) As Measurement(Of IUnit)
            Return ASGenericMeasurement.CreateWithNoUnit(value)
        End Function

        Private Shared Function LoadedAircraft() As EAircraft
            Dim aircraft As New EAircraft With {.Name = "B737", .TailNumber = "OY-KAA"}
            Dim type = CType(aircraft.Type, EAircraftType)
            type.WeightUnit = New Kilogram()
            type.MaxZeroFuelMass = Kg(55000)
            type.MaxTakeOffMass = Kg(79000)
            type.CruiseProfileList.Add(New EAircraftNonIndexedCruiseProfile With {.Id = 1, .Name = "LRC", .IsDefault = True})
            type.ClimbProfileList.Add(New EAircraftClimbProfile With {.Name = "CLB250", .IsDefault = True})
            type.DescendProfileList.Add(New EAircraftDescendProfile With {.Name = "DES280", .IsDefault = True})
            Dim spec As New EStructureSpecification()
            spec.PaxCompartmentSpecifications.Add(New EPaxCompartmentSpecification(Station(10)) With {.Id = 1, .Identifier = "OA", .NumberOfSeats = 12})
            spec.PaxCompartmentSpecifications.Add(New EPaxCompartmentSpecification(Station(20)) With {.Id = 2, .Identifier = "OB", .NumberOfSeats = 150})
            spec.CargoCompartmentSpecifications.Add(New ECargoCompartmentSpecification(Station(8)) With {.Id = 3, .Identifier = "H1", .MaxCargoWeight = Kg(2000)})
            spec.CargoCompartmentSpecifications.Add(New ECargoCompartmentSpecification(Station(25)) With {.Id = 4, .Identifier = "H2", .MaxCargoWeight = Kg(3000)})
            Dim deck As New ECrewCompartmentSpecification() With {.Id = 5, .Identifier = "FD"}
            deck.CrewRoles.Add(New SelnoTix.Domain.Crew.ECrewRole() With {.Type = SelnoTix.Domain.ASInterfaces.EntityInterfaces.CrewType.Pilot, .Weight = Kg(85)})
            spec.CrewCompartmentSpecifications = New List(Of ECrewCompartmentSpecification) From {deck}
            spec.FuelTankSpecifications = New List(Of EFuelTankSpecification) From {
                New EFuelTankSpecification(Station(15)) With {.Id = 6, .Identifier = "WL", .MaxCapacity = Kg(4000)},
                New EFuelTankSpecification(Station(15)) With {.Id = 7, .Identifier = "WR", .MaxCapacity = Kg(4000)}}
            type.ConfigurationList.Add(New EAircraftStructureProfile() With {
                .IsDefault = True, .BasicMass = Kg(41000), .DryArm = ASGenericMeasurement.Create(16.0), .StructureSpecification = spec,
                .WeightParameters = New EStructureWeightParameters() With {.Adult = Kg(84), .Male = Kg(88), .Female = Kg(70), .Child = Kg(35), .Infant = Kg(10), .StandardLuggage = Kg(0)},
                .NameParameters = New EStructureNameParameters() With {.MalePaxTypeName = "Male", .FemalePaxTypeName = "Female", .ChildrenPaxTypeName = "Child", .InfantPaxTypeName = ""}})
            Return aircraft
        End Function

        Private ReadOnly Property Loaded As SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEStructure
            Get
                Return m_Controller.AircraftState.Structure
            End Get
        End Property

        ' A total typed on the page goes to the cabins as adults; a count typed in a cabin after the switch to
        ' standard load sets that cabin's passengers of the type.
        <Fact>
        Public Sub PassengersGoToTheCabins()
            m_Controller.SetTotalAdultPax(100)
            Assert.Equal(100, m_Controller.TotalPax)
            Dim cabins = CType(Loaded.PaxCompartmentList, EPaxCompartmentList)
            Assert.All(cabins, Sub(c) Assert.IsType(Of EAdultPaxLoad)(c.PaxLoad))
            Assert.Equal(8400, cabins.Sum(Function(c) c.calculateWeight().In(Of Kilogram)()), 3)

            cabins.ChangePaxCompartmentsToStandardLoad(True)
            Dim front = cabins.First(Function(c) c.Specification.Identifier = "OA")
            cabins.SetPax(front, 10, SelnoTix.Domain.ASInterfaces.EntityInterfaces.PaxTypes.Male)
            Assert.Equal(10, CType(front.PaxLoad, EStandardPaxLoad).MalePax)
            Assert.Equal(880, front.calculateWeight().In(Of Kilogram)(), 3)
        End Sub

        ' A hold's weight typed on the page replaces its cargo and turns standard luggage off; a total load is
        ' spread over the holds.
        <Fact>
        Public Sub HoldWeightsAndTheTotalLoad()
            Dim holds = CType(Loaded.CargoCompartmentList, ECargoCompartmentList)
            Dim forward = holds.First(Function(c) c.Specification.Identifier = "H1")
            holds.SetWeight(forward, ASMass.Create(), SelnoTix.Domain.ASInterfaces.EntityInterfaces.CargoType.CargoLuggage)
            holds.SetWeight(forward, Kg(1500), SelnoTix.Domain.ASInterfaces.EntityInterfaces.CargoType.Precise)
            m_Controller.DisableStandardLuggage()
            Assert.Equal(1500, m_Controller.TotalLoad.In(Of Kilogram)(), 3)

            m_Controller.TotalLoad = Kg(4000)
            Assert.Equal(4000, m_Controller.TotalLoad.In(Of Kilogram)(), 3)
            Assert.True(m_Controller.HasUserOverridenDefaultAircraftConfiguration)
        End Sub

        ' The tanks' fuel committed from the page (tanks of a copy of the state, as the page makes one from the
        ' calculated flight's ramp state) goes into the flight's tanks and becomes its manually set fuel; the flight is
        ' calculated anew (here with the main calculation off, as while the page holds changes).
        <Fact>
        Public Sub TheTanksFuelIsCommittedToTheFlight()
            Dim page = EAircraftState.CreateNewAircraftState(CType(m_Controller.AircraftState, EAircraftState))
            page.TransactionController = Nothing
            Dim tanks = CType(page.Structure.FuelTankList, EFuelTankList).ToList()
            tanks(0).CurrentFuelAmount = Kg(3000)
            tanks(1).CurrentFuelAmount = Kg(2500)
            m_Controller.SetFuelDistribution(tanks)
            Assert.Equal({3000.0, 2500.0}, CType(Loaded.FuelTankList, EFuelTankList).Select(Function(t) Math.Round(t.CurrentFuelAmount.In(Of Kilogram)())))
            Assert.Equal(SelnoTix.Domain.ASInterfaces.EntityInterfaces.FuelLoadPolicyType.ManuallySpecifiedPolicy, m_Controller.FlightSpec.FuelPolicy.PolicyType)
            Assert.Equal(5500, m_Controller.FlightSpec.ManualFuel.In(Of Kilogram)(), 3)
            Assert.Null(m_Controller.FlightLog)
        End Sub

        ' The page hears of the flight through the controller's events by these names.
        <Fact>
        Public Sub ThePageHearsOfTheFlightsChanges()
            Dim heard As New List(Of String)
            Dim page As New Listener(heard)
            m_Controller.Subscribe(page, Nothing, False)
            m_Controller.RaiseFlightSpecChangedEvent()
            Assert.Contains("CFlightDataController::FlightSpecChanged", heard)
        End Sub

        Private Class Listener
            Implements SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IObserver
            Private ReadOnly m_Heard As List(Of String)
            Public Sub New(ByVal heard As List(Of String))
                m_Heard = heard
            End Sub
            Public Function Update(source As SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.ISubject, raisedEvent As SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IEvent, Optional args As EventArgs = Nothing) As Boolean Implements SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IObserver.Update
                m_Heard.Add(raisedEvent.Name)
                Return True
            End Function
            Public Sub OnExceptionoccurred(ex As SelnoTix.Utility.ASErrorHandling.ASException) Implements SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IObserver.OnExceptionoccurred
            End Sub
        End Class

        ' The flight guide is warned when the loaded masses pass the aircraft's limits.
        <Fact>
        Public Sub MassesOverTheLimitsAreWarned()
            Assert.True(m_Controller.AreAircraftMassesWithinLimits())
            m_Controller.SetTotalAdultPax(150)
            m_Controller.TotalLoad = Kg(5000)
            Assert.False(m_Controller.AreAircraftMassesWithinLimits())
        End Sub
    End Class

    Public Class MassAndBalanceViewTests
        ' WPF doesn't run here and Mono can't load the view model's type (a WPF field), so the view's
        ' bindings are read from its XAML and the view model's properties from its source: each binding names one
        ' (the total cargo and fuel boxes had named members of no class).
        <Fact>
        Public Sub TheViewBindsTheViewModelsProperties()
            Dim part = Path.Combine(SqlServerStandIn.SqlServer.RepoRoot, "121_VBSelnoTixMassAndBalance", "src")
            Dim xaml = File.ReadAllText(Path.Combine(part, "View", "MassAndBalanceView.xaml"))
            Dim paths = Regex.Matches(xaml, "\{Binding ([\w.]+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
            Dim properties = Regex.Matches(File.ReadAllText(Path.Combine(part, "ViewModel", "MassAndBalanceViewModel.vb")), "Public (?:ReadOnly )?Property (\w+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
            Assert.Equal(6, paths.Count)
            Assert.All(paths, Sub(p) Assert.Contains(p, properties))
        End Sub
    End Class
End Namespace
