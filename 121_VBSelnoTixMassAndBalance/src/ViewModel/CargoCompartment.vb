' Wraps one aircraft cargo compartment for data binding, showing its weight, limit, station and
' moment in the parent view model's mass unit. Setting the weight clamps it to the compartment
' maximum, raises CargoChanged so the owner can apply it, then broadcasts a local change message.
' A total-cargo message from elsewhere makes the instance re-raise its weight and moment bindings.
Imports System.ComponentModel
Imports SelnoTix.Domain.Aircraft
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Utility.ASUnits.ASMass
Imports GalaSoft.MvvmLight.Messaging

Namespace ViewModel
Public Class CargoCompartment : Implements INotifyPropertyChanged
    Private pLoadItem As Global.SelnoTix.Domain.Aircraft.ECargoCompartment
    Private pWeightUnit As IMassUnit
    Private pParent As MassAndBalanceViewModel

    Public Sub New(xLoadItem As Global.SelnoTix.Domain.Aircraft.ECargoCompartment, parentViewModel As MassAndBalanceViewModel)
        If parentViewModel Is Nothing Then Throw New ArgumentNullException("parentViewModel")
        pLoadItem = xLoadItem
        pParent = parentViewModel
        ' The unit is copied once here, so a later change to the parent's unit does not reach this
        ' instance.
        pWeightUnit = pParent.WeightUnit
        ' Registers with the default messenger with this instance as the recipient. The message
        ' payload is ignored, and only the bindings are refreshed.
        Messenger.Default.Register(Of MBLocalTotalCargoChangedMessage)(Me, Sub(x) LocalChangeNotified())
    End Sub

    Public ReadOnly Property WeightUnit As IMassUnit
        Get
            Return pWeightUnit
        End Get
    End Property

    Public ReadOnly Property CompartmentId As String
        Get
            Return pLoadItem.Specification.Identifier
        End Get
    End Property

    Public Property ActualWeight As Double
        Get
            ' Reads the weight back from the domain object instead of caching it, so it shows
            ' whatever the CargoChanged handlers applied, rounded to a whole number of the display
            ' unit.
            Return Math.Round(pLoadItem.calculateWeight().In(pWeightUnit))
        End Get
        Set(value As Double)
            Try
                Dim spec = CType(pLoadItem.Specification, ECargoCompartmentSpecification)
                ' Only a value above the limit is changed. For example, 950 against a 900 maximum
                ' sends 900.
                If value > spec.MaxCargoWeight.In(pWeightUnit, -1) Then
                    value = spec.MaxCargoWeight.In(pWeightUnit, -1)
                End If
                ' This class stores no weight of its own, so the new value reaches the load item
                ' only through handlers of CargoChanged.
                Me.OnCargoChanged(ASMass.Create(value, pWeightUnit), CargoType.Precise)
                RaisePropertyChanged("Moment")
                Call SendMessage()
            Catch ex As Exception
                ' Failures are reported as warnings instead of reaching the binding. The inner
                ' exception's message is used when there is one, and the id becomes Nothing if any
                ' link in the chain is missing.
                CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.Warning, If(ex.InnerException, ex).Message, pParent?.FlightDataController?.FlightSpec?.UniqueId)
            End Try
        End Set
    End Property

    Public ReadOnly Property MaxWeight As Double
        Get
            Return Math.Round(CType(pLoadItem.Specification, ECargoCompartmentSpecification).MaxCargoWeight.In(pWeightUnit, -1))
        End Get
    End Property

    Public ReadOnly Property Station As Double
        Get
            Return pLoadItem.Specification.Station.BaseValue
        End Get
    End Property

    Public ReadOnly Property Moment As Double
        Get
            ' Multiplies the station's base value by the rounded display weight. For example, a
            ' station of 12.5 and a weight of 400 give 5000.
            Return Me.Station * Me.ActualWeight
        End Get
    End Property

    Public Event CargoChanged(sender As Object, CargoCompartment As ECargoCompartment, Weight As ASMass, Type As Global.SelnoTix.Domain.ASInterfaces.EntityInterfaces.CargoType)

    Protected Sub OnCargoChanged(Weight As ASMass, Type As Global.SelnoTix.Domain.ASInterfaces.EntityInterfaces.CargoType)
        RaiseEvent CargoChanged(Me, pLoadItem, Weight, Type)
    End Sub

    Private Sub SendMessage()
        Dim message = New MBLocalChangedMessage With {.Data = Me}
        Messenger.Default.Send(Of MBLocalChangedMessage)(message)
    End Sub

    Public Sub LocalChangeNotified()
        RaisePropertyChanged("ActualWeight")
        RaisePropertyChanged("Moment")
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub RaisePropertyChanged(property_Name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(property_Name))
    End Sub


End Class
End Namespace
