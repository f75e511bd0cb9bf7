' Defines the message types sent over a shared messenger to signal local mass-and-balance changes.
' Each carries an untyped Data payload and a Sender, and having a separate type for each kind of
' change lets a subscriber register for only the kinds it cares about.
Imports SelnoTix.FlightPlanningViewBaseClasses.[Interface]

''' <summary>
''' CargoCompartment sends this message with itself as Data and leaves Sender unset.
''' </summary>
Public Class MBLocalChangedMessage : Implements IMessage
    Public Property Data As Object Implements IMessage.Data
    Public Property Sender As Object Implements IMessage.Sender
End Class
Public Class MBLocalFlightLogChangedMessage : Implements IMessage
    Public Property Data As Object Implements IMessage.Data
    Public Property Sender As Object Implements IMessage.Sender
End Class
''' <summary>
''' CargoCompartment instances subscribe to this type to refresh their weight and moment bindings,
''' and they ignore its payload.
''' </summary>
Public Class MBLocalTotalCargoChangedMessage : Implements IMessage
    Public Property Data As Object Implements IMessage.Data
    Public Property Sender As Object Implements IMessage.Sender
End Class
Public Class MBLocalTotalPaxChangedMessage : Implements IMessage
    Public Property Data As Object Implements IMessage.Data
    Public Property Sender As Object Implements IMessage.Sender
End Class
Public Class MBLocalTotalFuelChangedMessage : Implements IMessage
    Public Property Data As Object Implements IMessage.Data
    Public Property Sender As Object Implements IMessage.Sender
End Class

Public Class MBLocalCrewChangedMessage : Implements IMessage
    Public Property Data As Object Implements IMessage.Data
    Public Property Sender As Object Implements IMessage.Sender
End Class
