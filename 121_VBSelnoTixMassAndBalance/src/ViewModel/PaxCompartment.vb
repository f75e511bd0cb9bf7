' Wraps one passenger compartment load item as a bindable row for the mass and balance grids,
' turning edits of passenger counts and a custom weight into events and domain calls. The count
' setters do not write the load item themselves; they pass the compartment, passenger type and
' number on through the PaxChanged event. Weight, moment and counts are always read live from the
' load item, converted into the parent's weight unit. After a change, the class raises
' PropertyChanged for the derived values and broadcasts an MBLocalChangedMessage. It also listens
' for MBLocalTotalPaxChangedMessage and then refreshes all count properties.
Imports System.ComponentModel
Imports SelnoTix.Domain.Aircraft
Imports SelnoTix.Domain.Aircraft.Entity.Autoload.Pax
Imports SelnoTix.Domain.ASInterfaces
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Utility.ASUnits.ASMass
Imports SelnoTix.Utility.ASUnits
Imports SelnoTix.FlightPlanningViewBaseClasses.Implementation
Imports SelnoTix.FlightPlanningViewBaseClasses.Interface
Imports GalaSoft.MvvmLight.Messaging
Imports System.Windows.Media

Namespace ViewModel
Public Class PaxCompartment
    Implements INotifyPropertyChanged


#Region "Fields and Constructor"
    Private pLoadItem As EPaxCompartment

    ''' <summary>
    ''' Taken from the parent only once, at construction, so a later change of the parent's unit is
    ''' not reflected in the weights shown here.
    ''' </summary>
    Private pWeightUnit As IMassUnit
    Private pParent As MassAndBalanceViewModel
    Private pChangedOutside As Boolean

    ''' <summary>
    ''' Both arguments are required. The PaxLoadChanged handler and the messenger registration tie
    ''' this object's notifications to the load item and to totals messages.
    ''' </summary>
    Public Sub New(xLoadItem As EPaxCompartment, parentViewModel As MassAndBalanceViewModel)
        If xLoadItem Is Nothing Then Throw New ArgumentNullException(NameOf(xLoadItem))
        If parentViewModel Is Nothing Then Throw New ArgumentNullException(NameOf(parentViewModel))

        Me.pLoadItem = xLoadItem
        Me.pParent = parentViewModel
        pWeightUnit = pParent.WeightUnit
        AddHandler xLoadItem.PaxLoadChanged, AddressOf PaxCompartment_PaxLoadChanged
        Messenger.Default.Register (Of MBLocalTotalPaxChangedMessage) (Me, AddressOf LocalChangeNotified)
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property CurrentPaxLoadType As PaxLoadType
        Get
            ' Reports ADULT_PAXLOAD when there is no item, no load, or an EAdultPaxLoad; any other
            ' load type counts as STANDARD_PAXLOAD.
            Dim resPaxLoadType As PaxLoadType = PaxLoadType.ADULT_PAXLOAD

            If pLoadItem Is Nothing Then

                resPaxLoadType = PaxLoadType.ADULT_PAXLOAD

            ElseIf pLoadItem.PaxLoad Is Nothing Then

                resPaxLoadType = PaxLoadType.ADULT_PAXLOAD

            Else
                If Not TypeOf pLoadItem.PaxLoad Is EAdultPaxLoad Then

                    resPaxLoadType = PaxLoadType.STANDARD_PAXLOAD

                End If
            End If
            Return resPaxLoadType

        End Get
    End Property

    Public Property CompartmentID As String
        Get
            Return pLoadItem.Specification.Identifier
        End Get
        Set(value As String)
            pLoadItem.Specification.Identifier = value
        End Set
    End Property

    Public ReadOnly Property ActualWeight As Integer
        Get
            ' CInt rounds to the nearest integer with halves going to even, so a weight of 72.5
            ' shows as 72 and 73.5 as 74.
            Return CInt(pLoadItem.calculateWeight().In(pWeightUnit, -1))
        End Get
    End Property
#End Region

#Region "Standard Pax Compartment Pax Properties"
    Public Property AdultPax As Integer
        Get
            ' When the load is not adult, the getter falls through and returns the Integer default
            ' of 0.
            If TypeOf Me.pLoadItem.PaxLoad Is EAdultPaxLoad Then
                Return (DirectCast(pLoadItem.PaxLoad, EAdultPaxLoad)).AdultPax
            End If
        End Get
        Set(value As Integer)
            ' Negative counts are ignored without any message; valid counts go out through
            ' PaxChanged, and then the dependent values are announced again.
            If value >= 0 Then
                OnPaxChanged(PaxTypes.ADULT, value)
                RaiseStandardPropertiesChanged()
            End If
        End Set
    End Property

    Public Property FemalePax As Integer
        Get
            ' Returns 0 unless the load is an EStandardPaxLoad; the same applies to the male,
            ' child and infant counts below.
            If TypeOf Me.pLoadItem.PaxLoad Is EStandardPaxLoad Then
                Return (DirectCast(pLoadItem.PaxLoad, EStandardPaxLoad)).FemalePax
            End If
        End Get
        Set(value As Integer)
            If value >= 0 Then
                OnPaxChanged(PaxTypes.FEMALE, value)
                RaiseStandardPropertiesChanged()
            End If
        End Set
    End Property

    Public Property MalePax As Integer
        Get
            If TypeOf Me.pLoadItem.PaxLoad Is EStandardPaxLoad Then
                Return (DirectCast(pLoadItem.PaxLoad, EStandardPaxLoad)).MalePax
            End If
        End Get
        Set(value As Integer)
            If value >= 0 Then
                OnPaxChanged(PaxTypes.MALE, value)
                RaiseStandardPropertiesChanged()
            End If
        End Set
    End Property

    Public Property ChildPax As Integer
        Get
            If TypeOf Me.pLoadItem.PaxLoad Is EStandardPaxLoad Then
                Return (DirectCast(pLoadItem.PaxLoad, EStandardPaxLoad)).ChildPax
            End If
        End Get
        Set(value As Integer)
            If value >= 0 Then
                OnPaxChanged(PaxTypes.CHILD, value)
                RaiseStandardPropertiesChanged()
            End If
        End Set
    End Property

    Public Property InfantPax As Integer
        Get
            If TypeOf Me.pLoadItem.PaxLoad Is EStandardPaxLoad Then
                Return (DirectCast(pLoadItem.PaxLoad, EStandardPaxLoad)).InfantPax
            End If
        End Get
        Set(value As Integer)
            If value >= 0 Then
                OnPaxChanged(PaxTypes.INFANT, value)
                RaiseStandardPropertiesChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property MaxNumber As Integer
        Get
            ' DirectCast throws an InvalidCastException if the specification is not an
            ' EPaxCompartmentSpecification.
            Return (DirectCast(pLoadItem.Specification, EPaxCompartmentSpecification)).NumberOfSeats
        End Get
    End Property

    Public ReadOnly Property ActualNumber As Integer
        Get
            Dim resNumber As Integer

            ' Neither branch matches when the load is missing or of another type, so the result
            ' stays 0.
            If TypeOf pLoadItem.PaxLoad Is EStandardPaxLoad Then
                resNumber = (DirectCast(pLoadItem.PaxLoad, EStandardPaxLoad)).OccupiedSeats()
            ElseIf TypeOf pLoadItem.PaxLoad Is EAdultPaxLoad Then
                resNumber = (DirectCast(pLoadItem.PaxLoad, EAdultPaxLoad)).OccupiedSeats()
            End If

            Return resNumber
        End Get
    End Property

    Public Property CustomWeight As Double
        Get
            ' Math.Round uses banker's rounding, so 72.5 becomes 72.
            Return Math.Round(pLoadItem.CustomWeight.In(pWeightUnit, -1))
        End Get
        Set
            Try
                ' Only values strictly below RemainingPayload are stored. An equal or larger value
                ' leaves the weight unchanged and sends a flight error instead; for example, a
                ' remaining payload of 350.4 is reported as 350.
                If Value < RemainingPayload Then
                    pLoadItem.CustomWeight = ASMass.Create(Value, pWeightUnit)
                Else
                    Dim errorString As String = My.Resources.ErrorStringResources.MassAndBalance_PayloadLimitExceeded
                    CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.FLIGHTERROR,
                            $"{errorString} ({Math.Round(RemainingPayload)} {pWeightUnit.Abrevation})", Nothing)
                End If
            Catch ex As Exception
                ' Any exception from the conversion or from the error channel is shown in a
                ' message box, and the notifications below still run.
                MsgBox(ex.Message, MsgBoxStyle.RetryCancel)
            End Try
            ' These are raised even when the value was rejected, so the bound cells read the
            ' weight again.
            RaisePropertyChanged("ActualWeight")
            RaisePropertyChanged("Moment")
            RaisePropertyChanged("CellBorderColor")
            SendMessage()
        End Set
    End Property

    Public ReadOnly Property RemainingPayload As Double
        Get
            ' Traffic load limit minus current traffic load, plus this compartment's own weight.
            ' For example, a limit of 5000, a load of 4200 and an own weight of 300 give 1100.
            Return (pParent.FlightDataController.AircraftTrafficLoadLimit -
                    pParent.FlightDataController.AircraftTrafficLoad).In(pWeightUnit, -1) + ActualWeight
        End Get
    End Property

    Public ReadOnly Property Station As Double
        Get
            ' Given in the station's base value, unlike the weights, which are converted into
            ' pWeightUnit.
            Return pLoadItem.Specification.Station.BaseValue
        End Get
    End Property

    Public ReadOnly Property Moment As Double
        Get
            ' For example, station 12.5 and weight 80 give a moment of 1000.
            Return Station * ActualWeight
        End Get
    End Property

    Public ReadOnly Property CellBorderColor As Brush
        Get
            ' Green marks a positive custom weight; zero or a negative value gives a transparent
            ' border.
            If CustomWeight > 0 Then
                Return Brushes.Green
            Else
                Return Brushes.Transparent
            End If
        End Get
    End Property
#End Region

#Region "Standard and AdultPax updating"
    ''' <summary>
    ''' Load changes in the domain announce AdultPax and the derived values again, but not the
    ''' gender and age counts that LocalChangeNotified covers.
    ''' </summary>
    Private Sub PaxCompartment_PaxLoadChanged(sender As Object, args As PaxLoadChangedEventArgs)
        RaiseStandardPropertiesChanged()
    End Sub

    Public Sub ChangeToStandardPaxLoad()
        ' Does nothing when no load exists, so a compartment without a load can only be switched
        ' through ChangeToAdultPaxLoad.
        If pLoadItem Is Nothing Then Exit Sub
        If pLoadItem.PaxLoad Is Nothing Then Exit Sub
        If Not TypeOf pLoadItem.PaxLoad Is EStandardPaxLoad Then pLoadItem.SetPaxLoadType(PaxLoadType.STANDARD_PAXLOAD, False)
    End Sub


    Public Sub ChangeToAdultPaxLoad()
        If pLoadItem Is Nothing Then Exit Sub
        ' Unlike the standard switch, this calls SetPaxLoadType even when the load is already
        ' adult or is missing, and it passes True rather than False.
        pLoadItem.SetPaxLoadType(PaxLoadType.ADULT_PAXLOAD, True)
    End Sub

    ''' <summary>
    ''' Ends by broadcasting the change, so every setter and every domain load change also notifies
    ''' other listeners.
    ''' </summary>
    Private Sub RaiseStandardPropertiesChanged()
        RaisePropertyChanged("AdultPax")
        RaisePropertyChanged("ActualNumber")
        RaisePropertyChanged("ActualWeight")
        RaisePropertyChanged("Moment")
        SendMessage()
    End Sub
#End Region

#Region "Pax Changed to middle layer"
    ''' <summary>
    ''' Passes the domain compartment rather than this wrapper, so handlers receive the load item
    ''' directly.
    ''' </summary>
    Public Delegate Sub PaxChangedEventHandler(sender As Object, PaxCompartment As EPaxCompartment, Type As PaxTypes, Number As Integer)
    Public Event PaxChanged As PaxChangedEventHandler
    Protected Sub OnPaxChanged(Type As PaxTypes, Number As Integer)
        RaiseEvent PaxChanged(Me, pLoadItem, Type, Number)
    End Sub
#End Region

#Region "Messenger Code"
    Private Sub SendMessage()
        ' Sends this wrapper itself as the message Data.
        Dim localChange = New MBLocalChangedMessage With {.Data = Me}
        Messenger.Default.Send (localChange)
    End Sub

    ''' <summary>
    ''' Registered in the constructor for MBLocalTotalPaxChangedMessage. It only raises
    ''' PropertyChanged and sends no message, so handling a message here does not send another one.
    ''' </summary>
    Public Sub LocalChangeNotified(msg As Global.SelnoTix.FlightPlanningViewBaseClasses.Interface.IMessage)
        RaisePropertyChanged("AdultPax")
        RaisePropertyChanged("MalePax")
        RaisePropertyChanged("FemalePax")
        RaisePropertyChanged("ChildPax")
        RaisePropertyChanged("InfantPax")
        RaisePropertyChanged("ActualNumber")
        RaisePropertyChanged("ActualWeight")
        RaisePropertyChanged("Moment")
    End Sub
#End Region

#Region "Property Changed Code"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Property names are passed as string literals, so a renamed property must also be renamed in
    ''' these calls, or the bound cells will stop refreshing.
    ''' </summary>
    Public Sub RaisePropertyChanged(ByVal [property] As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs([property]))
    End Sub
#End Region

End Class
End Namespace
