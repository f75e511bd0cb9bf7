''' <summary>Switches shared by the auto-route classes: whether progress (action) events are raised.</summary>
Public Class AutorouteShared
    Public Shared RaiseActionEvents As Boolean = True
End Class
