''' <summary>
''' Switches shared by the auto-route classes: whether progress (action) events are raised, and
''' whether the user cancelled the running auto-route.
''' </summary>
Public Class AutorouteShared
    Public Shared RaiseActionEvents As Boolean = True
    Public Shared Cancelled As Boolean
End Class
