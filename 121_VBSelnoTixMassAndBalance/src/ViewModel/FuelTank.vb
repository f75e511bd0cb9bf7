' Wraps a fuel tank load item for binding, letting fuel and ballast share one tank capacity and
' showing both in the parent view model's mass unit. Each setter clamps its amount to the capacity
' minus the other amount, stores it, raises Moment and broadcasts an MBLocalChangedMessage
' carrying this instance. An incoming MBLocalTotalFuelChangedMessage re-reads ActualWeight and
' Moment. Tanks not flagged as ballast tanks report zero ballast and ignore ballast edits.
Imports System.ComponentModel
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Domain.Aircraft
Imports SelnoTix.Domain.Airports
Imports SelnoTix.Utility.ASUnits
Imports SelnoTix.Utility.ASUnits.ASMass
Imports SelnoTix.Utility.ASUnits.ASMoment
Imports SelnoTix.Utility.ASUnits.ASSurface
Imports GalaSoft.MvvmLight.Messaging

Namespace ViewModel
Public Class FuelTank
    Implements INotifyPropertyChanged

    Private pLoadItem As EFuelTank
    ''' <summary>
    ''' Taken from the parent once in the constructor; later changes to the parent's unit are not
    ''' reflected.
    ''' </summary>
    Private pWeightUnit As IMassUnit
    Private pParent As MassAndBalanceViewModel

    Public Sub New(xLoadItem As EFuelTank, parentViewModel As MassAndBalanceViewModel)
        If IsNothing(parentViewModel) Then Throw New ArgumentNullException("parentViewModel")
        pLoadItem = xLoadItem
        pParent = parentViewModel
        pWeightUnit = pParent.WeightUnit
        ' Every tank registers, so one total-fuel message refreshes all tanks.
        Messenger.Default.Register(Of MBLocalTotalFuelChangedMessage)(Me, AddressOf LocalChangeNotified)
    End Sub

    Public ReadOnly Property FuelTankID As String
        Get
            Return pLoadItem.Specification.Identifier
        End Get
    End Property

    Public ReadOnly Property TotalWeight As Double
        Get
            ' Sums the already rounded fuel and ballast figures, with ballast counted as zero on
            ' non-ballast tanks.
            Return ActualWeight + BallastWeight
        End Get
    End Property

    Public ReadOnly Property IsBallastTank As Boolean
        Get
            Return pLoadItem.FuelTankSpecification.BallastTank
        End Get
    End Property

    Public Property ActualWeight As Double
        Get
            Return Math.Round(pLoadItem.CurrentFuelAmount.In(pWeightUnit, -1))
        End Get
        Set(value As Double)
            ' Fuel may only fill what ballast leaves free. With capacity 500 and ballast 120,
            ' entering 450 stores 380.
            Dim availableSpace = pLoadItem.FuelTankSpecification.MaxCapacity - pLoadItem.CurrentBallastAmount
            If value > availableSpace.In(pWeightUnit, -1) Then value = availableSpace.In(pWeightUnit, -1)
            pLoadItem.CurrentFuelAmount = ASMass.Create(value, pWeightUnit)
            RaisePropertyChanged("Moment")
            SendMessage()
        End Set
    End Property

    Public ReadOnly Property MaxWeight As Double
        Get
            ' Full tank capacity, with no deduction for ballast.
            Return Math.Round(pLoadItem.FuelTankSpecification.MaxCapacity.In(pWeightUnit, -1))
        End Get
    End Property

    Public ReadOnly Property Station As Double
        Get
            Return pLoadItem.Specification.Station.BaseValue
        End Get
    End Property

    Public ReadOnly Property Moment As Double
        Get
            ' Station × (rounded fuel + ballast). For example, station 2.0, fuel 380 and ballast
            ' 120 give 1000.
            Return Me.Station * (ActualWeight + Me.BallastWeight)
        End Get
    End Property

    Public ReadOnly Property ab As EFuelTank
        Get
            Return pLoadItem
        End Get
    End Property

    ' Add separate tracking for ballast weight
    Public Property BallastWeight As Double
        Get
            ' Any stored ballast amount is hidden on tanks without the ballast flag.
            Return If(IsBallastTank, Math.Round(pLoadItem.CurrentBallastAmount.In(pWeightUnit, -1)), 0)
        End Get
        Set(value As Double)
            ' On a non-ballast tank the write is dropped without a notification or message.
            If IsBallastTank Then
                ' Mirrors the fuel clamp: ballast may only fill what the current fuel leaves free.
                Dim availableSpace = pLoadItem.FuelTankSpecification.MaxCapacity - pLoadItem.CurrentFuelAmount
                If value > availableSpace.In(pWeightUnit, -1) Then value = availableSpace.In(pWeightUnit, -1)
                pLoadItem.CurrentBallastAmount = ASMass.Create(value, pWeightUnit)
                RaisePropertyChanged("Moment")
                SendMessage()
            End If
        End Set
    End Property

    ' Add color property for ballast weight
    Public ReadOnly Property BallastForegroundColor As Windows.Media.SolidColorBrush
        Get
            ' Creates a new brush on each read: black for ballast tanks, Gainsboro to grey out the
            ' rest.
            Return If(IsBallastTank, New Windows.Media.SolidColorBrush(Windows.Media.Colors.Black), New Windows.Media.SolidColorBrush(Windows.Media.Colors.Gainsboro))
        End Get
    End Property
    Public ReadOnly Property UseBallastTanks As Boolean
        Get
            ' Read live from the parent on each get; this class raises no change notification when
            ' the parent's flag changes.
            Return pParent.UseBallastTank
        End Get
    End Property

    Private Sub SendMessage()
        Dim myMessage As MBLocalChangedMessage = New MBLocalChangedMessage()
        myMessage.Data = Me
        Messenger.Default.Send(myMessage)
    End Sub

    ''' <summary>
    ''' Only ActualWeight and Moment are raised, so TotalWeight and BallastWeight bindings are not
    ''' refreshed by this message.
    ''' </summary>
    Public Sub LocalChangeNotified(msg As Global.SelnoTix.FlightPlanningViewBaseClasses.Interface.IMessage)
        Me.RaisePropertyChanged("ActualWeight")
        Me.RaisePropertyChanged("Moment")
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub RaisePropertyChanged([property] As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs([property]))
    End Sub

End Class
End Namespace
