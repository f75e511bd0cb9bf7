' Backs a mass-and-balance screen. It wraps the flight data controller's aircraft structure (pax,
' crew and cargo compartments and fuel tanks) in observable child view models, shows totals summed
' from those children, and writes user edits back to the controller. It observes the controller
' through Update and re-syncs on flight-spec and flight-log events. While a sync runs, "changed
' outside" flags stop the setters it triggers from writing values back. Children report edits
' through the MVVM Light Messenger (MBLocalChangedMessage) and through the CargoChanged and
' PaxChanged events. Each edit sets IsDirty, which suspends the controller's main calculation
' until ApplyMassBalanceValues either commits the fuel distribution or runs PerformCalculation.
Imports System.Collections.ObjectModel
Imports SelnoTix.Controller.FlightDataController
Imports SelnoTix.Domain.Aircraft
Imports SelnoTix.Domain.ASFlight.FlightSpecification
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.FlightPlanningViewBaseClasses.Enums
Imports SelnoTix.FlightPlanningViewBaseClasses.Interface
Imports SelnoTix.FlightPlanningViewBaseClasses.Validation
Imports SelnoTix.UIInfrastructure.ViewModels
Imports SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Utility.ASUnits
Imports SelnoTix.Utility.ASUnits.ASMass
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging

Namespace ViewModel

    Public Class MassAndBalanceViewModel
        Inherits ASViewModelBase
        Implements IObserver
        Implements IGuideEnabledViewModel

#Region "Members"
        ''' <summary>
        ''' Each Global*ChangedNotified routine sets its flag to True only while it runs. The fuel,
        ''' pax and cargo setters check their flag so that values coming from the controller are not
        ''' sent back to it and do not mark the view dirty.
        ''' </summary>
        Private pFuelChangedOutside As Boolean
        Private pPaxChangedOutside As Boolean
        Private pCrewChangedOutside As Boolean
        Private pCargoChangedOutside As Boolean

        ''' <summary>
        ''' Cached pax total, written by the pax setters and by GlobalPaxChangedNotified; the total
        ''' getters ignore it and sum the compartments instead.
        ''' </summary>
        Private pTotalPax As Integer
        ''' <summary>
        ''' Last known cargo weight in WeightUnit; GlobalCargoLuggageChangedNotified compares it in
        ''' whole units with the controller's TotalLoad.
        ''' </summary>
        Private pTotalCargoWeight As Double
        ''' <summary>
        ''' Re-entrancy guard for Update: an Update that arrives while another is running returns
        ''' False and does nothing.
        ''' </summary>
        Private isUpdating As Boolean

        ''' <summary>
        ''' Set when the user changes TotalFuelWeight, so the next handled Update does not overwrite
        ''' that fuel with the controller's value; every handled Update clears it at the end.
        ''' </summary>
        Private pFuelChangedLocally As Boolean
        Private pTotalFuelWeight As Double
        Private pUseBallastTank As Boolean
        Private pApplyFuel As Boolean

        Private pIsDirty As Boolean

        ''' <summary>
        ''' Serialises rebuilding of PaxCompartments in LoadPaxItems.
        ''' </summary>
        Private paxCompartmentCreationLockObject As New Object

        Private m_ShowFuelCommit As Windows.Visibility
        Private m_CommitFuelCommand As RelayCommand
        Private m_MassBalanceApplyCommand As RelayCommand

        ''' <summary>
        ''' Snapshot taken by LoadFromFlightSpecObject; ShouldRefreshItems compares against it to
        ''' decide whether the child view models must be rebuilt.
        ''' </summary>
        Private pLastConfig As EAircraftStructureProfile
        Private pLastAcftState As EAircraftState
        ''' <summary>
        ''' True when LoadCargoItems took the cargo list from the flight log's ramp state, False
        ''' when it came from the flight spec's aircraft structure.
        ''' </summary>
        Private cargoItemsFromFlightLog As Boolean

#End Region

#Region "Properties"
#Region "Hidden"
        Public Property FlightSpec As EFlightSpecification
        Public Property FlightDataController As CFlightDataController

        Public Property PaxCompartments As ObservableCollection(Of PaxCompartment)
        Public Property FuelTanks As ObservableCollection(Of FuelTank)
        Public Property CargoCompartments As ObservableCollection(Of CargoCompartment)
        Public Property CrewCompartments As ObservableCollection(Of CrewCompartment)

        Public Property UseBallastTank() As Boolean
            Get
                Return pUseBallastTank
            End Get
            Set(value As Boolean)
                pUseBallastTank = value
            End Set
        End Property

        ''' <summary>
        ''' False when there are no cargo compartments or when the flight spec requires maximum
        ''' cargo; it is refreshed together with the pax totals and after a flight-spec change.
        ''' </summary>
        Public ReadOnly Property EnableCargo As Boolean
            Get
                Return HasCargoCompartments AndAlso Not FlightDataController.FlightSpec.ShouldCarryMaxCargo
            End Get
        End Property

        ''' <summary>
        ''' The controller's minimum required fuel converted into the aircraft type's weight unit
        ''' and rounded to a whole number with .NET's default to-even rounding, e.g. 1234.5 becomes
        ''' 1234; it is 0 when no aircraft type is set.
        ''' </summary>
        Public ReadOnly Property MinReqFuel As Double
            Get
                Dim minFuel = 0.0
                If FlightDataController.AircraftType IsNot Nothing Then
                    minFuel = Math.Round(FlightDataController.AircraftMinimumRequiredFuel.In(FlightDataController.AircraftType.WeightUnit, -1))
                End If
                Return minFuel
            End Get
        End Property
#End Region

#Region "Public"
        ''' <summary>
        ''' Sums actual plus ballast weight over the tanks, counting Nothing entries as 0, and
        ''' compares the sum with MinReqFuel. For example, tanks of 600+0 and 500+100 give 1200, and
        ''' against a minimum of 1150 the result is True. Any exception, such as FuelTanks being
        ''' Nothing, is logged as a warning and gives False.
        ''' </summary>
        Public Function CanCommitFuelDistribution() As Boolean
            Dim CanCommit = False
            Try
                If FuelTanks.Sum(Function(x) If(x Is Nothing, 0, x.ActualWeight + x.BallastWeight)) >= MinReqFuel Then
                    CanCommit = True
                End If
            Catch ex As Exception

                ASLogManager.Instance.GetLogger(Me.GetType).WarningFormat("Exception occurred in CanCommitFuelDistribution: {0}", ex.ToString)
            End Try

            Return CanCommit
        End Function

        ''' <summary>
        ''' Collects each tank view model's ab value, in collection order, and hands the list to the
        ''' controller in one call.
        ''' </summary>
        Public Sub CommitFuelDistribution()

            Dim eTransSet As New List(Of EFuelTank)
            For Each tank In FuelTanks
                eTransSet.Add(tank.ab)
            Next
            FlightDataController.SetFuelDistribution(eTransSet)
        End Sub

        ''' <summary>
        ''' Set True by a fuel-tank edit and reset by LoadFuelItems; it decides whether applying
        ''' commits the tank distribution or only runs a calculation. Setting it raises no change
        ''' notification.
        ''' </summary>
        Public Property ApplyFuel As Boolean
            Get
                Return pApplyFuel
            End Get
            Set(value As Boolean)
                pApplyFuel = value
            End Set
        End Property
#End Region

#Region "Pax and Crew"

#Region "Pax - Getter and Setter"
        ''' <summary>
        ''' Pound is used whenever the controller or its aircraft is missing; otherwise the aircraft
        ''' type's unit applies. Every mass conversion in this class goes through this unit.
        ''' </summary>
        Public ReadOnly Property WeightUnit As IMassUnit
            Get
                Dim unit As IMassUnit = New Pound
                If FlightDataController IsNot Nothing Then
                    If FlightDataController.Aircraft IsNot Nothing Then
                        unit = FlightDataController.Aircraft.Type.WeightUnit
                    End If
                End If
                Return unit
            End Get
        End Property

        Public ReadOnly Property WeightUnitAbbreviation As String
            Get
                Return WeightUnit.Abrevation
            End Get
        End Property

        ''' <summary>
        ''' The getter sums ActualNumber over the compartments and returns 0 when the collection is
        ''' not loaded. Outside a global sync, the setter marks the view dirty, caches the value,
        ''' sends it to the controller as the adult pax total and refreshes all totals. The message
        ''' is sent even during a sync.
        ''' </summary>
        Public Property TotalActualPaxNumber As Integer

            Get
                If PaxCompartments Is Nothing Then Return 0
                Return PaxCompartments.Sum(Function(pc) If(pc Is Nothing, 0, pc.ActualNumber))
            End Get
            Set(value As Integer)
                If pPaxChangedOutside = False Then
                    IsDirty = True
                    pTotalPax = value
                    FlightDataController.SetTotalAdultPax(value)
                    RaiseAllPaxNumberPropertyChangedEvents()
                End If
                Messenger.Default.Send(Of MBLocalTotalPaxChangedMessage)(New MBLocalTotalPaxChangedMessage())
            End Set

        End Property

        ''' <summary>
        ''' Same write-back pattern as TotalActualPaxNumber, but it goes through SetPax with the
        ''' Adult type; TotalMales, TotalFemales, TotalChildren and TotalInfants repeat it with
        ''' their own types.
        ''' </summary>
        Public Property TotalAdults As Integer
            Get
                If PaxCompartments Is Nothing Then Return 0
                Return PaxCompartments.Sum(Function(pc) If(pc Is Nothing, 0, pc.AdultPax))
            End Get
            Set(value As Integer)
                If pPaxChangedOutside = False Then
                    IsDirty = True
                    FlightDataController.SetPax(value, PaxTypes.Adult)
                    RaiseAllPaxNumberPropertyChangedEvents()
                End If
                Messenger.Default.Send(Of MBLocalTotalPaxChangedMessage)(New MBLocalTotalPaxChangedMessage())
            End Set
        End Property

#Region "Male"
        ''' <summary>
        ''' Pax type names come from the current configuration's name parameters and are empty when
        ''' there is no flight spec.
        ''' </summary>
        Public ReadOnly Property MalePaxTypeName As String
            Get
                If FlightSpec Is Nothing Then
                    Return String.Empty
                Else
                    Return FlightSpec.AircraftState.CurrentConfiguration.NameParameters.MalePaxTypeName
                End If
            End Get
        End Property

        ''' <summary>
        ''' A name such as "Men" gives "Men:"; with no flight spec the result is just ":".
        ''' </summary>
        Public ReadOnly Property MalePaxTypeNameWithColon As String
            Get
                Return MalePaxTypeName & ":"
            End Get
        End Property
        ''' <summary>
        ''' Made visible after a tank edit and collapsed whenever the fuel tanks are reloaded.
        ''' </summary>
        Public Property ShowFuelCommit As Windows.Visibility
            Get
                Return m_ShowFuelCommit
            End Get
            Set
                m_ShowFuelCommit = Value
                RaisePropertyChanged("ShowFuelCommit")
            End Set
        End Property
        ''' <summary>
        ''' True before a flight spec exists. After that, it is True only when the configuration
        ''' gives this pax type a non-blank name, so a type the configuration does not name is
        ''' disabled.
        ''' </summary>
        Public ReadOnly Property IsMalePaxTypeEnabled As Boolean
            Get
                If FlightSpec Is Nothing Then
                    Return True
                Else
                    Return Not String.IsNullOrWhiteSpace(FlightSpec.AircraftState.CurrentConfiguration.NameParameters.MalePaxTypeName)
                End If
            End Get
        End Property

        ''' <summary>
        ''' A column needs a flight spec, standard pax load and an enabled type; And evaluates both
        ''' operands. The female, children and infant members below mirror these male members.
        ''' </summary>
        Public ReadOnly Property IsMalePaxColumnEnabled As Boolean
            Get
                If FlightSpec Is Nothing Then
                    Return False
                Else
                    Return IsStandardPaxLoadEnabled And IsMalePaxTypeEnabled
                End If
            End Get
        End Property

        Public Property TotalMales As Integer
            Get
                If PaxCompartments Is Nothing Then Return 0
                Return PaxCompartments.Sum(Function(pc) If(pc Is Nothing, 0, pc.MalePax))
            End Get
            Set(value As Integer)
                If pPaxChangedOutside = False Then
                    IsDirty = True
                    FlightDataController.SetPax(value, PaxTypes.Male)
                    RaiseAllPaxNumberPropertyChangedEvents()
                End If
                Messenger.Default.Send(Of MBLocalTotalPaxChangedMessage)(New MBLocalTotalPaxChangedMessage())
            End Set
        End Property
#End Region

#Region "Female"
        Public ReadOnly Property FemalePaxTypeName As String
            Get
                If FlightSpec Is Nothing Then
                    Return String.Empty
                Else
                    Return FlightSpec.AircraftState.CurrentConfiguration.NameParameters.FemalePaxTypeName
                End If
            End Get
        End Property

        Public ReadOnly Property FemalePaxTypeNameWithColon As String
            Get
                Return FemalePaxTypeName & ":"
            End Get
        End Property

        Public ReadOnly Property IsFemalePaxTypeEnabled As Boolean
            Get
                If FlightSpec Is Nothing Then
                    Return True
                Else
                    Return Not String.IsNullOrWhiteSpace(FlightSpec.AircraftState.CurrentConfiguration.NameParameters.FemalePaxTypeName)
                End If
            End Get
        End Property

        Public ReadOnly Property IsFemalePaxColumnEnabled As Boolean
            Get
                If FlightSpec Is Nothing Then
                    Return False
                Else
                    Return IsStandardPaxLoadEnabled And IsFemalePaxTypeEnabled
                End If
            End Get
        End Property

        Public Property TotalFemales As Integer
            Get

                If PaxCompartments Is Nothing Then Return 0
                Return PaxCompartments.Sum(Function(pc) If(pc Is Nothing, 0, pc.FemalePax))
            End Get
            Set(value As Integer)
                If pPaxChangedOutside = False Then
                    IsDirty = True
                    FlightDataController.SetPax(value, PaxTypes.Female)
                    RaiseAllPaxNumberPropertyChangedEvents()
                End If
                Messenger.Default.Send(Of MBLocalTotalPaxChangedMessage)(New MBLocalTotalPaxChangedMessage())
            End Set
        End Property
#End Region

#Region "Children"

        Public ReadOnly Property ChildrenPaxTypeName As String
            Get
                If FlightSpec Is Nothing Then
                    Return String.Empty
                Else
                    Return FlightSpec.AircraftState.CurrentConfiguration.NameParameters.ChildrenPaxTypeName
                End If
            End Get
        End Property

        Public ReadOnly Property ChildrenPaxTypeNameWithColon As String
            Get
                Return ChildrenPaxTypeName & ":"
            End Get
        End Property

        Public ReadOnly Property IsChildrenPaxTypeEnabled As Boolean
            Get
                If FlightSpec Is Nothing Then
                    Return True
                Else
                    Return Not String.IsNullOrWhiteSpace(FlightSpec.AircraftState.CurrentConfiguration.NameParameters.ChildrenPaxTypeName)
                End If
            End Get
        End Property

        Public ReadOnly Property IsChildrenPaxColumnEnabled As Boolean
            Get
                If FlightSpec Is Nothing Then
                    Return False
                Else
                    Return IsStandardPaxLoadEnabled And IsChildrenPaxTypeEnabled
                End If
            End Get
        End Property

        Public Property TotalChildren As Integer
            Get
                If PaxCompartments Is Nothing Then Return 0
                Return PaxCompartments.Sum(Function(pc) If(pc Is Nothing, 0, pc.ChildPax))
            End Get
            Set(value As Integer)
                If pPaxChangedOutside = False Then
                    IsDirty = True
                    FlightDataController.SetPax(value, PaxTypes.Children)
                    RaiseAllPaxNumberPropertyChangedEvents()
                End If
                Messenger.Default.Send(Of MBLocalTotalPaxChangedMessage)(New MBLocalTotalPaxChangedMessage())
            End Set
        End Property
#End Region

#Region "Infant"
        Public ReadOnly Property InfantPaxTypeName As String
            Get
                If FlightSpec Is Nothing Then
                    Return String.Empty
                Else
                    Return FlightSpec.AircraftState.CurrentConfiguration.NameParameters.InfantPaxTypeName
                End If
            End Get
        End Property

        Public ReadOnly Property InfantPaxTypeNameWithColon As String
            Get
                Return InfantPaxTypeName & ":"
            End Get
        End Property

        Public ReadOnly Property IsInfantPaxTypeEnabled As Boolean
            Get
                If FlightSpec Is Nothing Then
                    Return True
                Else
                    Return Not String.IsNullOrWhiteSpace(FlightSpec.AircraftState.CurrentConfiguration.NameParameters.InfantPaxTypeName)
                End If
            End Get
        End Property

        Public ReadOnly Property IsInfantPaxColumnEnabled As Boolean
            Get
                If FlightSpec Is Nothing Then
                    Return False
                Else
                    Return IsStandardPaxLoadEnabled And IsInfantPaxTypeEnabled
                End If
            End Get
        End Property

        Public Property TotalInfants As Integer
            Get
                If PaxCompartments Is Nothing Then Return 0
                Return PaxCompartments.Sum(Function(pc) If(pc Is Nothing, 0, pc.InfantPax))
            End Get

            Set(value As Integer)
                If pPaxChangedOutside = False Then
                    IsDirty = True
                    FlightDataController.SetPax(value, PaxTypes.Infants)
                    RaiseAllPaxNumberPropertyChangedEvents()
                End If
                Messenger.Default.Send(Of MBLocalTotalPaxChangedMessage)(New MBLocalTotalPaxChangedMessage())
            End Set
        End Property

        ''' <summary>
        ''' The totals are computed rather than stored, so bindings learn of a change only through
        ''' these explicit notifications. The compartment-existence and cargo-enable flags are
        ''' raised here too because they read the same aircraft structure.
        ''' </summary>
        Private Sub RaiseAllPaxNumberPropertyChangedEvents()
            RaisePropertyChanged(Function() TotalActualPaxNumber)
            RaisePropertyChanged(Function() TotalAdults)
            RaisePropertyChanged(Function() TotalMales)
            RaisePropertyChanged(Function() TotalFemales)
            RaisePropertyChanged(Function() TotalChildren)
            RaisePropertyChanged(Function() TotalInfants)
            RaisePropertyChanged(Function() IsStandardPaxLoadEnabled)
            RaisePropertyChanged(Function() HasPaxCompartments)
            RaisePropertyChanged(Function() HasCargoCompartments)
            RaisePropertyChanged(Function() EnableCargo)
        End Sub

        ''' <summary>
        ''' Raised after the standard-load switch changes or the items reload, since every column
        ''' and type flag depends on it or on the configuration.
        ''' </summary>
        Private Sub RaiseAllPaxTypeEnabledPropertyChangedEvents()
            RaisePropertyChanged(Function() IsMalePaxColumnEnabled)
            RaisePropertyChanged(Function() IsFemalePaxColumnEnabled)
            RaisePropertyChanged(Function() IsChildrenPaxColumnEnabled)
            RaisePropertyChanged(Function() IsInfantPaxColumnEnabled)
            RaisePropertyChanged(Function() IsMalePaxTypeEnabled)
            RaisePropertyChanged(Function() IsFemalePaxTypeEnabled)
            RaisePropertyChanged(Function() IsChildrenPaxTypeEnabled)
            RaisePropertyChanged(Function() IsInfantPaxTypeEnabled)
        End Sub

        ''' <summary>
        ''' Raised after the items reload, when the current configuration and so its pax type names
        ''' may differ.
        ''' </summary>
        Private Sub RaiseAllPaxTypeNamePropertyChangedEvents()
            RaisePropertyChanged(Function() MalePaxTypeName)
            RaisePropertyChanged(Function() MalePaxTypeNameWithColon)
            RaisePropertyChanged(Function() FemalePaxTypeName)
            RaisePropertyChanged(Function() FemalePaxTypeNameWithColon)
            RaisePropertyChanged(Function() ChildrenPaxTypeName)
            RaisePropertyChanged(Function() ChildrenPaxTypeNameWithColon)
            RaisePropertyChanged(Function() InfantPaxTypeName)
            RaisePropertyChanged(Function() InfantPaxTypeNameWithColon)
        End Sub
#End Region

#End Region

#Region "Fuel - Getter and Setter"
        ''' <summary>
        ''' The getter sums tank actual and ballast weights and never reads pTotalFuelWeight. The
        ''' setter always caches the value. Outside a global sync it marks the view dirty, flags a
        ''' local change and writes the mass to the controller. During a sync it only clears the
        ''' local flag. The message is sent either way.
        ''' </summary>
        Public Property TotalFuelWeight() As Double
            Get
                Return FuelTanks.Sum(Function(vm) If(vm Is Nothing, 0, vm.ActualWeight + vm.BallastWeight))
            End Get
            Set(ByVal value As Double)

                pTotalFuelWeight = value
                If pFuelChangedOutside = False Then
                    IsDirty = True
                    pFuelChangedLocally = True
                    FlightDataController.AircraftActualFuel = ASMass.Create(value, WeightUnit)
                Else
                    pFuelChangedLocally = False
                End If
                Messenger.Default.Send(Of MBLocalTotalFuelChangedMessage)(New MBLocalTotalFuelChangedMessage())
            End Set
        End Property

        ''' <summary>
        ''' Same actual-plus-ballast sum as the TotalFuelWeight getter; both are raised together.
        ''' </summary>
        Public ReadOnly Property TotalFuel() As Double
            Get
                Return FuelTanks.Sum(Function(x) x.ActualWeight + x.BallastWeight)
            End Get
        End Property
#End Region

#Region "Cargo - Getter and Setter"
        Public ReadOnly Property IsCargoEditForbidden As Boolean
            Get
                Return FlightDataController.FlightSpec.ShouldCarryMaxCargo
            End Get
        End Property

        ''' <summary>
        ''' The getter sums only ActualWeight over the cargo compartments, giving 0.0 when none are
        ''' loaded. Outside a global sync, the setter writes the value to the controller as
        ''' TotalLoad.
        ''' </summary>
        Public Property TotalCargoWeight() As Double
            Get
                If CargoCompartments Is Nothing Then Return 0.0


                Return CargoCompartments.Sum(Function(vm) If(vm Is Nothing, 0, vm.ActualWeight))
            End Get
            Set(ByVal value As Double)
                If pCargoChangedOutside = False Then
                    IsDirty = True
                    pTotalCargoWeight = value
                    FlightDataController.TotalLoad = ASMass.Create(value, WeightUnit)
                End If
                Messenger.Default.Send(Of MBLocalTotalCargoChangedMessage)(New MBLocalTotalCargoChangedMessage)
            End Set
        End Property
#End Region

#Region "Standard Pax"
        Private m_IsStandardPaxLoadEnabled As Boolean

        ''' <summary>
        ''' The setter converts all pax compartments to standard or adult load through
        ''' ChangePaxLoadType, which marks the view dirty. The constructor sets the backing field
        ''' directly, so its initial detection triggers neither a conversion nor a dirty flag.
        ''' </summary>
        Public Property IsStandardPaxLoadEnabled As Boolean
            Get
                Return m_IsStandardPaxLoadEnabled
            End Get
            Set(value As Boolean)
                m_IsStandardPaxLoadEnabled = value
                If value Then
                    ChangePaxLoadType(PaxLoadType.Standard)
                Else
                    ChangePaxLoadType(PaxLoadType.Adult)
                End If
                RaisePropertyChanged(Function() IsStandardPaxLoadEnabled)
                RaiseAllPaxTypeEnabledPropertyChangedEvents()
            End Set
        End Property

        ''' <summary>
        ''' Walks the controller's flight spec, aircraft state, structure and pax list, returning
        ''' False at the first Nothing link, and True only when the list has at least one
        ''' compartment.
        ''' </summary>
        Public ReadOnly Property HasPaxCompartments() As Boolean
            Get
                If FlightDataController.FlightSpec Is Nothing OrElse _
                    FlightDataController.FlightSpec.AircraftState Is Nothing OrElse _
                    FlightDataController.FlightSpec.AircraftState.Structure Is Nothing OrElse _
                    FlightDataController.FlightSpec.AircraftState.Structure.PaxCompartmentList Is Nothing Then
                    Return False
                Else
                    Return CType(FlightDataController.FlightSpec.AircraftState.Structure.PaxCompartmentList, EPaxCompartmentList).Count > 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same null-safe walk as HasPaxCompartments, applied to the cargo compartment list.
        ''' </summary>
        Public ReadOnly Property HasCargoCompartments() As Boolean
            Get
                If FlightDataController.FlightSpec Is Nothing OrElse _
                    FlightDataController.FlightSpec.AircraftState Is Nothing OrElse _
                    FlightDataController.FlightSpec.AircraftState.Structure Is Nothing OrElse _
                    FlightDataController.FlightSpec.AircraftState.Structure.CargoCompartmentList Is Nothing Then
                    Return False
                Else
                    Return CType(FlightDataController.FlightSpec.AircraftState.Structure.CargoCompartmentList, ECargoCompartmentList).Count > 0
                End If
            End Get
        End Property
#End Region
#End Region
#End Region



#Region "Ctor"
        ''' <summary>
        ''' The messenger is registered before anything loads, so MBLocalChangedMessage from the
        ''' children created during loading is handled. The flight spec is then taken from the
        ''' controller, the view model subscribes and the items load.
        ''' </summary>
        Public Sub New(controller As CFlightDataController)
            If controller IsNot Nothing Then
                InitNotification()

                FlightDataController = controller
                FlightSpec = controller.FlightSpec

                FlightDataController.Subscribe(Me, Nothing, False)
                LoadFromFlightSpecObject()
            End If

            If FlightDataController.Aircraft IsNot Nothing Then
                Dim paxCompartmentList = CType(FlightDataController.AircraftState.Structure.PaxCompartmentList, EPaxCompartmentList)
                Dim isPossible As Boolean = False
                ' Standard load starts enabled only when the list holds at least one pax and every
                ' compartment's PaxLoad is an EStandardPaxLoad. For example, three compartments
                ' with one adult load leave it False, and zero pax leave it False whatever the
                ' loads are.
                If paxCompartmentList.TotalNumberOfPax > 0 Then
                    isPossible = True
                    For Each pc In paxCompartmentList
                        If Not TypeOf (pc.PaxLoad) Is EStandardPaxLoad Then
                            isPossible = False
                        End If
                    Next

                End If
                If isPossible Then
                    m_IsStandardPaxLoadEnabled = True
                End If
            End If


        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Throws on a missing event. For a flight-spec change it adopts the new spec, re-syncs pax
        ''' and crew, reloads cargo (its source may switch between the flight log and the spec),
        ''' re-syncs the cargo total, refreshes the aircraft state and, unless the user just changed
        ''' fuel, re-syncs fuel. For a flight-log change it refreshes the state, reloads the tanks
        ''' from the log and refreshes every cargo compartment. It returns True for any event
        ''' handled outside re-entrancy, including names it ignores.
        ''' </summary>
        Public Function Update(source As ISubject, raisedEvent As IEvent, Optional args As EventArgs = Nothing) As Boolean Implements IObserver.Update
            If raisedEvent Is Nothing Then
                Throw New ArgumentNullException("raisedEvent")
            End If
            Dim result As Boolean
            If (isUpdating = False) Then

                isUpdating = True
                Try
                If raisedEvent.Name = "CFlightDataController::FlightSpecChanged" Then
                    If FlightDataController.FlightSpec IsNot Nothing Then
                        FlightSpec = FlightDataController.FlightSpec
                        GlobalPaxChangedNotified()
                        GlobalCrewChangedNotified()

                        'cargo compartments change based on the flight spec -> no cargo and standard cargo 
                        LoadCargoItems()
                        GlobalCargoLuggageChangedNotified()


                        ChangeAircraftState()

                        RaisePropertyChanged("EnableCargo")
                        If pFuelChangedLocally = False Then
                            GlobalFuelChangedNotified()
                        End If
                    End If

                ElseIf raisedEvent.Name = "CFlightDataController::FlightLogChanged" Then
                    ChangeAircraftState()
                    LoadFuelItems()
                    If pFuelChangedLocally = False Then
                        GlobalFuelChangedNotified()
                    End If
                    For Each compartment In CargoCompartments
                        compartment.LocalChangeNotified()
                    Next
                End If

                ' Clearing here after every handled event means a local fuel edit protects itself
                ' from the controller's fuel value for only one event.
                pFuelChangedLocally = False
                Finally
                isUpdating = False
                End Try

                result = True
            Else
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' Does nothing while the controller has no aircraft state. On the first call it seeds
        ''' pLastAcftState so that ShouldRefreshItems has something to compare. When a refresh is
        ''' needed, it rebuilds all items and raises every pax notification.
        ''' </summary>
        Private Sub ChangeAircraftState()
            If FlightDataController.AircraftState Is Nothing = False Then
                If pLastAcftState Is Nothing Then
                    pLastAcftState = FlightDataController.AircraftState

                End If

                If ShouldRefreshItems() Then

                    LoadFromFlightSpecObject()

                    RaiseAllPaxNumberPropertyChangedEvents()
                    RaiseAllPaxTypeNamePropertyChangedEvents()
                    RaiseAllPaxTypeEnabledPropertyChangedEvents()


                End If
            End If

        End Sub

        Private Function ShouldRefreshItems() As Boolean

            ' True when the state object or its current configuration differs (by Equals) from the
            ' snapshot, or when the cargo source no longer matches ShouldCarryMaxCargo. For
            ' example, turning max cargo on while the cargo list came from the spec gives True. Or
            ' evaluates both sides of the first test.
            If Not pLastAcftState.Equals(FlightDataController.AircraftState) Or Not FlightDataController.AircraftState.CurrentConfiguration.Equals(pLastConfig) Then
                Return True
            ElseIf (FlightDataController.FlightSpec.ShouldCarryMaxCargo = True AndAlso cargoItemsFromFlightLog = False) Then
                Return True
            ElseIf (cargoItemsFromFlightLog = True AndAlso FlightDataController.FlightSpec.ShouldCarryMaxCargo = False) Then
                Return True
            Else

                Return False
            End If

        End Function

        ''' <summary>
        ''' Interface members with no behaviour here; the view model reacts to the controller only
        ''' through Update.
        ''' </summary>
        Public Sub OnCompleted()
        End Sub

        Public Sub OnError([error] As Exception)
        End Sub

        Public Sub OnNext(value As Tuple(Of IEvent, ISubject))
        End Sub

#End Region

#Region "Private Methods"

#Region "Notifications"
        ''' <summary>
        ''' Routes every MBLocalChangedMessage sent by a child view model to LocalChangeNotified.
        ''' </summary>
        Private Sub InitNotification()
            Messenger.Default.Register(Of MBLocalChangedMessage)(Me, AddressOf LocalChangeNotified)
        End Sub

        ''' <summary>
        ''' With the flag set, a total setter triggered by a binding during these notifications does
        ''' not write back to the controller or mark the view dirty.
        ''' </summary>
        Private Sub GlobalPaxChangedNotified()
            pPaxChangedOutside = True
            If pTotalPax <> FlightDataController.TotalPax Then
                pTotalPax = FlightDataController.TotalPax
            End If
            RaiseAllPaxNumberPropertyChangedEvents()
            Messenger.Default.Send(New MBLocalTotalPaxChangedMessage())
            pPaxChangedOutside = False
        End Sub
        ''' <summary>
        ''' Only broadcasts MBLocalCrewChangedMessage, with the crew flag set for the duration.
        ''' </summary>
        Private Sub GlobalCrewChangedNotified()
            pCrewChangedOutside = True
            Messenger.Default.Send(New MBLocalCrewChangedMessage())
            pCrewChangedOutside = False
        End Sub
        Private Sub GlobalCargoLuggageChangedNotified()
            pCargoChangedOutside = True


            ' Compares whole units after CInt's to-even rounding. A cached 1200.4 against a
            ' controller 1200.3 gives 1200 twice, so nothing is raised; 1200.6 gives 1201 and
            ' triggers an update. The cache then stores the unrounded controller value.
            Dim fdCargoWeight = CInt(FlightDataController.TotalLoad.In(WeightUnit, -1))

            If CInt(pTotalCargoWeight) <> fdCargoWeight Then
                pTotalCargoWeight = FlightDataController.TotalLoad.In(WeightUnit, -1)
                RaisePropertyChanged(Of Double)(Function() TotalCargoWeight)
            End If


            Messenger.Default.Send(New MBLocalTotalCargoChangedMessage())
            pCargoChangedOutside = False
        End Sub
        Private Sub GlobalFuelChangedNotified()
            pFuelChangedOutside = True

            ' Without an aircraft state, an empty mass goes through the TotalFuelWeight setter;
            ' because the outside flag is set, only the cache changes and the controller is not
            ' written.
            If FlightDataController.FlightSpec.AircraftState Is Nothing Then
                TotalFuelWeight = ASMass.Create().In(WeightUnit, -1)
            Else
                ' Same whole-unit comparison as the cargo sync, so differences below rounding
                ' raise no notification.
                Dim curFuel As Integer = CInt(FlightDataController.AircraftActualFuel.In(WeightUnit, -1))
                Dim calFuel = CInt(pTotalFuelWeight)
                If (curFuel <> calFuel) Then
                    pTotalFuelWeight = FlightDataController.AircraftActualFuel.In(WeightUnit, -1)
                    RaisePropertyChanged(Of Double)(Function() TotalFuelWeight)
                End If
            End If

            pFuelChangedOutside = False
        End Sub

        Private Sub LocalChangeNotified(msg As MBLocalChangedMessage)
            ' Dispatches on the exact runtime type of msg.Data, so only those three types are
            ' handled. A fuel edit marks the view dirty and switches applying to a fuel commit. A
            ' pax or cargo edit marks the configuration as overridden by the user, and a cargo
            ' edit also disables standard luggage. Dirty marking for those two comes from their
            ' PaxChanged and CargoChanged handlers.
            Select Case msg.Data.GetType()
                Case GetType(FuelTank)
                    RaisePropertyChanged(Function() TotalFuelWeight)
                    RaisePropertyChanged(Function() TotalFuel)
                    IsDirty = True
                    ApplyFuel = True
                    ShowFuelCommit = Windows.Visibility.Visible

                Case GetType(PaxCompartment)
                    FlightDataController.HasUserOverridenDefaultAircraftConfiguration = True
                    RaisePropertyChanged(Function() TotalActualPaxNumber)

                Case GetType(CargoCompartment)
                    FlightDataController.DisableStandardLuggage()
                    FlightDataController.HasUserOverridenDefaultAircraftConfiguration = True
                    RaisePropertyChanged(Function() TotalCargoWeight)

            End Select
        End Sub
#End Region


        ''' <summary>
        ''' Stops receiving controller events once the view closes; the subscription was made in the
        ''' constructor.
        ''' </summary>
        Public Overrides Sub OnClose()
            MyBase.OnClose()
            FlightDataController.Unsubscribe(Me, Nothing)
        End Sub
#End Region

#Region "Load"

        ''' <summary>
        ''' Loads only when both FlightSpec and its AircraftState exist. The configuration and state
        ''' snapshots are taken after loading, so ShouldRefreshItems then returns False until they
        ''' change. Any failure is rethrown as ASMassAndBalanceException, with the original
        ''' exception as the inner one.
        ''' </summary>
        Private Sub LoadFromFlightSpecObject()
            Try


                If FlightSpec IsNot Nothing Then
                    If FlightSpec.AircraftState IsNot Nothing Then
                        LoadItems()
                        pLastConfig = FlightSpec.AircraftState.CurrentConfiguration
                        pLastAcftState = FlightSpec.AircraftState

                    End If
                End If
            Catch ex As Exception
                Throw New ASMassAndBalanceException("Failed to load MassAndBalance items from EFlightSpecification object", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds every child collection in the order cargo, crew, fuel, pax.
        ''' </summary>
        Private Sub LoadItems()
            LoadCargoItems()
            LoadCrewItems()
            LoadFuelItems()
            LoadPaxItems()
        End Sub

        Private Sub LoadCargoItems()
            Dim cargoCompartmentList As ECargoCompartmentList
            ' Cargo comes from the flight log's ramp state when max cargo is required or cargo
            ' off-load is allowed and a flight log exists. Otherwise it comes from the flight
            ' spec's structure. When neither is available, the method returns and leaves the
            ' previous collection in place.
            If (FlightSpec.ShouldCarryMaxCargo Or FlightSpec.AllowCargoOffLoad) AndAlso FlightDataController.FlightLog IsNot Nothing Then
                cargoCompartmentList = FlightDataController.FlightLog.AircraftRampState.Structure.CargoCompartmentList
                cargoItemsFromFlightLog = True
            ElseIf FlightDataController?.FlightSpec?.AircraftState?.Structure IsNot Nothing Then
                cargoCompartmentList = FlightDataController.FlightSpec.AircraftState.Structure.CargoCompartmentList
                cargoItemsFromFlightLog = False
            Else
                Return
            End If

            ' A fresh collection is built on each load, and each child's CargoChanged is wired to
            ' this view model.
            CargoCompartments = New ObservableCollection(Of CargoCompartment)
            For Each compartment In cargoCompartmentList
                Dim cargoCompartmentViewModel = New CargoCompartment(compartment, Me)
                AddHandler cargoCompartmentViewModel.CargoChanged, AddressOf CargoCompartmentCargoChanged
                CargoCompartments.Add(cargoCompartmentViewModel)

            Next
            RaisePropertyChanged("CargoCompartments")
        End Sub

        ''' <summary>
        ''' Weight is written into the flight spec's aircraft structure list, and a compartment
        ''' keeps one cargo type at a time. Setting 300 of CargoHeavy first sets the compartment's
        ''' luggage to an empty mass, then sets heavy to 300; any other type clears heavy instead.
        ''' </summary>
        Private Sub CargoCompartmentCargoChanged(Sender As Object, CargoCompartment As ECargoCompartment, Weight As ASMass, Type As CargoType)
            If TypeOf Sender Is CargoCompartment Then
                IsDirty = True
                Dim cargoCompartmentViewModel As CargoCompartment = Sender
                Dim cargoCompartmentList As ECargoCompartmentList = FlightDataController.FlightSpec.AircraftState.Structure.CargoCompartmentList

                If Type = CargoType.CargoHeavy Then
                    cargoCompartmentList.SetWeight(CargoCompartment, ASMass.Create(), CargoType.CargoLuggage)
                Else
                    cargoCompartmentList.SetWeight(CargoCompartment, ASMass.Create(), CargoType.CargoHeavy)
                End If

                cargoCompartmentList.SetWeight(CargoCompartment, Weight, Type)
                RaisePropertyChanged("CargoCompartments")
            End If
        End Sub

        Private Sub LoadPaxItems()
            ' The lock makes concurrent reloads build and publish one collection at a time.
            ' Children are added through the auto-property's backing field, which is the same
            ' collection just assigned.
            SyncLock paxCompartmentCreationLockObject
                Dim paxCompartmentList As EPaxCompartmentList = FlightDataController.FlightSpec.AircraftState.Structure.PaxCompartmentList
                PaxCompartments = New ObservableCollection(Of PaxCompartment)
                For Each compartment In paxCompartmentList
                    Dim paxCompartmentViewModel = New PaxCompartment(compartment, Me)
                    AddHandler paxCompartmentViewModel.PaxChanged, AddressOf PaxCompartmentPaxChanged
                    _PaxCompartments.Add(paxCompartmentViewModel)
                Next
                RaisePropertyChanged("PaxCompartments")
            End SyncLock
        End Sub

        ''' <summary>
        ''' Converts every compartment in the flight spec's pax list in one call and always marks
        ''' the view dirty, even if the load type is unchanged.
        ''' </summary>
        Private Sub ChangePaxLoadType(NewType As PaxLoadType)
            IsDirty = True
            Dim paxCompartmentList As EPaxCompartmentList = FlightDataController.FlightSpec.AircraftState.Structure.PaxCompartmentList
            If NewType = PaxLoadType.Standard Then
                paxCompartmentList.ChangePaxCompartmentsToStandardLoad(True)
            ElseIf NewType = PaxLoadType.Adult Then
                paxCompartmentList.ChangePaxCompartmentsToAdultLoad(True)
            End If
            RaisePropertyChanged("PaxCompartments")
        End Sub

        Private Sub PaxCompartmentPaxChanged(Sender As Object, PaxCompartment As EPaxCompartment, Type As PaxTypes, Number As Integer)
            If TypeOf Sender Is PaxCompartment Then
                IsDirty = True
                Dim paxCompartmentViewModel As PaxCompartment = Sender
                Dim paxCompartmentList As EPaxCompartmentList = FlightDataController.FlightSpec.AircraftState.Structure.PaxCompartmentList

                ' A male, female, children or infant count entered on a compartment still in adult
                ' load first converts all compartments to standard load, because only standard
                ' load carries those types; an adult count is set directly. Or evaluates every
                ' comparison.
                If (Type = PaxTypes.Male Or Type = PaxTypes.Female Or Type = PaxTypes.Children Or Type = PaxTypes.Infants) AndAlso _
                    paxCompartmentViewModel.CurrentPaxLoadType = PaxLoadType.Adult Then
                    paxCompartmentList.ChangePaxCompartmentsToStandardLoad(True)

                End If

                paxCompartmentList.SetPax(PaxCompartment, Number, Type)
                RaisePropertyChanged("PaxCompartments")
            End If
        End Sub

        ''' <summary>
        ''' Catering crew compartments are skipped, so they never appear in CrewCompartments.
        ''' </summary>
        Private Sub LoadCrewItems()
            Dim crewCompartmentList As ECrewCompartmentList = FlightDataController.FlightSpec.AircraftState.Structure.CrewCompartmentList
            CrewCompartments = New ObservableCollection(Of CrewCompartment)

            For Each compartment In crewCompartmentList
                If TypeOf compartment.Specification Is ECateringCrewCompartmentSpecification Then
                    Continue For
                End If
                Dim crewCompartmentViewModel = New CrewCompartment(compartment, Me)
                _CrewCompartments.Add(crewCompartmentViewModel)
            Next
            RaisePropertyChanged("CrewCompartments")
        End Sub

        Private Sub LoadFuelItems()

            Dim fuelTankList As EFuelTankList
            Dim tanks As ObservableCollection(Of FuelTank) = New ObservableCollection(Of FuelTank)

            ' With a flight log, the tanks come from a new aircraft state created from the log's
            ' ramp state, with its TransactionController set to Nothing; otherwise they come from
            ' the controller's current state.
            Dim acftState As EAircraftState = FlightDataController.AircraftState
            If FlightDataController.FlightLog IsNot Nothing Then
                acftState = EAircraftState.CreateNewAircraftState(FlightDataController.FlightLog.AircraftRampState)
                acftState.TransactionController = Nothing
            End If
            fuelTankList = acftState.Structure.FuelTankList

            ' UseBallastTank ends True if any tank is a ballast tank, and that tank is told to
            ' re-evaluate IsBallastTankReadOnly.
            UseBallastTank = False
            For Each tank In fuelTankList
                Dim fuelTankViewModel = New FuelTank(tank, Me)
                tanks.Add(fuelTankViewModel)
                If fuelTankViewModel.IsBallastTank = True Then
                    UseBallastTank = True
                    fuelTankViewModel.RaisePropertyChanged("IsBallastTankReadOnly")
                End If
            Next

            ' The collection is assigned only after it is fully built. Reloading discards any
            ' pending fuel commit by collapsing the commit button and clearing ApplyFuel.
            FuelTanks = tanks
            ShowFuelCommit = Windows.Visibility.Collapsed
            ApplyFuel = False
            RaisePropertyChanged("TotalFuelWeight")
            RaisePropertyChanged("TotalFuel")
            RaisePropertyChanged("MinReqFuel")
            RaisePropertyChanged(Function() FuelTanks)
        End Sub

#End Region

#Region "IGuideEnabledViewmodel"

        ''' <summary>
        ''' Exceptions reported by the observed subject are ignored here.
        ''' </summary>
        Public Sub OnExceptionoccurred(ex As ASException) Implements IObserver.OnExceptionoccurred
        End Sub

        ''' <summary>
        ''' Checks if GuideItemChange can be applied or not.
        ''' </summary>
        ''' <param name="guideChange">The <b>GuideItemChange</b> that needs to be checked.</param>
        ''' <returns><b>true</b> if the change can be applied, <b>false</b> otherwise.</returns>
        ''' <remarks></remarks>
        Public Function CanAcceptGuideChange(guideChange As GuideItemChange) As Boolean Implements IGuideEnabledViewModel.CanAcceptGuideChange
            ' Any pending edits are applied before the guide moves on, so the next step sees
            ' calculated values; the change is always accepted.
            ApplyMassBalanceValues()
            Return True
        End Function

        ''' <summary>
        ''' Gets the <b>ValidationState</b> of the current View
        ''' </summary>
        ''' <returns>The <b>ValidationState</b></returns>
        ''' <remarks></remarks>
        Public Function GetValidationState() As ValidationState Implements IGuideEnabledViewModel.GetValidationState
            ' Without a flight log the state stays None. With one, it is Success when the CGs are
            ' within the envelope or the selected load type's id is not 1, otherwise StopWarning.
            ' For example, with a log present, CGs outside the envelope and type id 1, the result
            ' is StopWarning.
            Dim maxState As ValidationState = ValidationState.None
            If FlightDataController.FlightLog IsNot Nothing Then
                If FlightDataController.FlightLog.IsCGsWithinEnvelope OrElse FlightDataController.FlightSpec.SelectedLoadType.TypeId <> 1 Then
                    maxState = ValidationState.Success
                Else
                    maxState = ValidationState.StopWarning
                End If
            End If


            ' Mass Within Envelope
            If Not FlightDataController.AreAircraftMassesWithinLimits Then
                maxState = ValidationState.StopWarning
            End If


            Return maxState
        End Function

        ''' <summary>
        ''' Selected Guide Item has been changed.
        ''' </summary>
        ''' <param name="selectedGuideType"></param>
        ''' <remarks></remarks>
        Public Sub SelectedGuideItemChanged(selectedGuideType As GuideItemTypes) Implements IGuideEnabledViewModel.SelectedGuideItemChanged

        End Sub


#End Region


#Region "Mass&Balance Support Method"

        Public Event IsDataChanged(ByVal sender As Object, ByVal IsDirtyType As Boolean)

        ''' <summary>
        ''' Value determining if the mass balance changes are not applied
        ''' </summary>
        Public Property IsDirty As Boolean
            Get
                Return pIsDirty
            End Get
            Set(value As Boolean)
                pIsDirty = value
                FlightDataController.DisableMainCalulation = value
                RaisePropertyChanged("IsDirty")
                RaisePropertyChanged("MassBalanceChangesNotAppliedMessage")
                MassBalanceApplyCommand.RaiseCanExecuteChanged()
            End Set
        End Property

        ''' <summary>
        ''' Created on first access, pairing ApplyMassBalanceValues with its CanExecute check.
        ''' </summary>
        Public ReadOnly Property MassBalanceApplyCommand As RelayCommand
            Get
                If m_MassBalanceApplyCommand Is Nothing Then
                    m_MassBalanceApplyCommand = New RelayCommand(AddressOf ApplyMassBalanceValues, AddressOf ApplyMassBalanceValues_CanExecute)
                End If
                Return m_MassBalanceApplyCommand
            End Get
        End Property

        ''' <summary>
        ''' True only when the view is dirty and either no fuel edit is pending or the tanks meet
        ''' the minimum. For example, dirty with ApplyFuel set, tanks at 900 and a minimum of 1000
        ''' gives False.
        ''' </summary>
        Public Function ApplyMassBalanceValues_CanExecute() As Boolean
            Dim canExecute = False

            If IsDirty Then
                If ApplyFuel = False OrElse (ApplyFuel AndAlso CanCommitFuelDistribution()) Then
                    canExecute = True
                End If
            End If

            Return canExecute
        End Function

        Public Sub ApplyMassBalanceValues()
            ' Clearing dirty first re-enables the controller's main calculation before fuel is
            ' committed or a calculation is requested.
            IsDirty = False
            ' With a pending fuel edit that meets the minimum, the tank distribution is committed;
            ' otherwise, including a fuel edit below the minimum, only PerformCalculation runs.
            If ApplyFuel AndAlso CanCommitFuelDistribution() Then
                CommitFuelDistribution()
            Else
                FlightDataController.PerformCalculation()
            End If
        End Sub

#End Region

    End Class

End Namespace
