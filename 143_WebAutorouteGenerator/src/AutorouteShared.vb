''' <summary>
''' Holds one process-wide shared flag, RaiseActionEvents, defaulting to True.
''' </summary>
Public Class AutorouteShared
    Public Shared RaiseActionEvents As Boolean = True
End Class
