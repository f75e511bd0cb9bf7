' Wraps a crew compartment load item for binding in the mass and balance view, exposing its role,
' crew member ID, weight, station and moment. Weight is shown and edited in the mass unit that the
' parent view model reports at construction time. A weight edit updates the first crew role,
' raises Moment, then broadcasts an MBLocalChangedMessage carrying this instance through the
' default messenger. An incoming MBLocalCrewChangedMessage refreshes the ID, weight and moment
' bindings.
Imports SelnoTix.Domain.Crew
Imports SelnoTix.Utility.ASUnits.ASMass
Imports System.ComponentModel
Imports SelnoTix.Domain.Aircraft
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Utility.ASUnits
Imports GalaSoft.MvvmLight.Messaging

Namespace ViewModel
Public Class CrewCompartment
    Implements INotifyPropertyChanged

    Private pLoadItem As ECrewCompartment
    ''' <summary>
    ''' Copied from the parent once in the constructor, so a later change to the parent's WeightUnit
    ''' is not picked up here.
    ''' </summary>
    Private pWeightUnit As IMassUnit
    Private pParent As MassAndBalanceViewModel

    ''' <summary>
    '''     Normal constructor with all injected parameters
    ''' </summary>
    Public Sub New(xLoadItem As ECrewCompartment, parentViewModel As MassAndBalanceViewModel)
        ' The parent is required because its unit is read straight away; the load item itself is
        ' not checked.
        If IsNothing(parentViewModel) Then Throw New ArgumentNullException("parentViewModel")
        pLoadItem = xLoadItem
        pParent = parentViewModel
        pWeightUnit = pParent.WeightUnit
        ' Every instance registers, so one crew-changed message refreshes all compartments through
        ' LocalChangeNotified.
        Messenger.Default.Register(Of MBLocalCrewChangedMessage)(Me, AddressOf LocalChangeNotified)

    End Sub
    Public Property CrewMemberRole As String
        Get
            Return pLoadItem.Specification.Identifier
        End Get
        Set(value As String)
            pLoadItem.Specification.Identifier = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the last ID found, starting empty; when no crew member is present the getter returns
    ''' this stored value instead of clearing it.
    ''' </summary>
    Private privateCrewMemberID As String = ""
    Public ReadOnly Property CrewMemberID As String
        Get
            If pLoadItem.GetCrew IsNot Nothing Then
                Dim nextCrew As ECrew = pLoadItem.GetCrew(0)
                If nextCrew IsNot Nothing Then
                    If Not nextCrew.CrewMember Is Nothing Then privateCrewMemberID = nextCrew.CrewMember.CrewMemberID
                End If
            End If
            Return privateCrewMemberID
        End Get
    End Property

    Public Property ActualWeight As Double
        Get
            ' Rounds to whole units with Math.Round's default to-even rule, so 82.6 becomes 83 and
            ' 82.5 becomes 82.
            Return Math.Round(pLoadItem.calculateWeight.In(pWeightUnit))
        End Get
        Set(value As Double)
            Dim aCrewList As List(Of ECrew) = pLoadItem.GetCrew
            Dim aCrewRole As ECrewRole = pLoadItem.CrewRoles(0)
            Try
                ' Only the first crew role receives the weight; a failure is shown in a message
                ' box, yet the Moment notification and the message below still go out.
                pLoadItem.CrewRoles(0).Weight = ASMass.Create(value, pWeightUnit)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Me.RaisePropertyChanged("Moment")
            SendMessage()
        End Set
    End Property

    Public ReadOnly Property Station As Double
        Get
            Return pLoadItem.Specification.Station.BaseValue()
        End Get
    End Property

    Public ReadOnly Property Moment As Double
        Get
            ' Uses the rounded weight, so station 3.2 with weight 82.6 gives 3.2 × 83 = 265.6.
            Return Me.Station * Me.ActualWeight
        End Get
    End Property

    Private Sub SendMessage()
        Dim myMessage As MBLocalChangedMessage = New MBLocalChangedMessage()
        myMessage.Data = Me
        Messenger.Default.Send(myMessage)
    End Sub

    ''' <summary>
    ''' The message content is ignored; the three dependent bindings are simply re-read.
    ''' </summary>
    Public Sub LocalChangeNotified(msg As Global.SelnoTix.FlightPlanningViewBaseClasses.Interface.IMessage)
        Me.RaisePropertyChanged("CrewMemberID")
        Me.RaisePropertyChanged("ActualWeight")
        Me.RaisePropertyChanged("Moment")
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub RaisePropertyChanged([property] As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs([property]))
    End Sub
End Class
End Namespace
