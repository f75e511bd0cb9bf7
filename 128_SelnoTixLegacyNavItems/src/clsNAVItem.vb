''' <summary>
''' A navigation point of the legacy nav data (fix, navaid, user waypoint). The kinds below differ
''' only in their class, which callers use to choose how to draw or route through them.
''' </summary>
Public Class clsNAVItem
    Public Property ID As String
    Public Property Position As clsPosition
    Public Property Icao As String = ""
    Public Property Name As String = ""
    ''' <summary>The airways through the point, separated by "/".</summary>
    Public Property Awy As String = ""
    ''' <summary>Frequency in MHz (NDB kHz).</summary>
    Public Property Freq As Double
    ''' <summary>Magnetic variation in degrees.</summary>
    Public Property Var As Integer
    Public Property FIR As String = ""
    ''' <summary>RVSM entry/exit flag; "0" or "" when the point is none.</summary>
    Public Property RVSMEnEx As String = "0"
    ''' <summary>MNPS entry/exit flag; "0" or "" when the point is none.</summary>
    Public Property MNPSEnEx As String = "0"
    ''' <summary>The point's number in the nav database.</summary>
    Public Property Number As Integer

    Public Sub New(ByVal Id As String)
        Me.ID = Id
    End Sub

    Public Sub New(ByVal Position As clsPosition, ByVal Id As String)
        Me.New(Id)
        Me.Position = Position
    End Sub
End Class

Public Class clsNDB : Inherits clsNAVItem
    Public Sub New(ByVal Position As clsPosition, ByVal Id As String)
        MyBase.New(Position, Id)
    End Sub
End Class

Public Class clsVOR : Inherits clsNAVItem
    Public Sub New(ByVal Position As clsPosition, ByVal Id As String)
        MyBase.New(Position, Id)
    End Sub
End Class

Public Class clsTACAN : Inherits clsNAVItem
    Public Sub New(ByVal Position As clsPosition, ByVal Id As String)
        MyBase.New(Position, Id)
    End Sub
End Class

Public Class clsRVSM : Inherits clsNAVItem
    Public Sub New(ByVal Position As clsPosition, ByVal Id As String)
        MyBase.New(Position, Id)
    End Sub
End Class

''' <summary>A user-defined waypoint; Type is the user's type column of the waypoint file.</summary>
Public Class clsUDWP : Inherits clsNAVItem
    Public Property Type As String = ""

    Public Sub New(ByVal Position As clsPosition, ByVal Id As String)
        MyBase.New(Position, Id)
    End Sub
End Class

''' <summary>A point of the MNPS (North Atlantic) track system.</summary>
Public Class clsMNPSData
    Public Property ID As String
    Public Property Position As clsPosition
    Public Property Icao As String = ""
End Class
