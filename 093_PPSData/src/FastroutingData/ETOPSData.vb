' Declares the ETOPSData class, which has no members and holds no state.
Namespace FastroutingData
    Public Class ETOPSData
    End Class
End Namespace
