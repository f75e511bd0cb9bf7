Imports SelnoTix.NavigationDatabase.Entity

''' <summary>
''' An airway of the navigation data as the airway combo lists it: by its identifier.
''' </summary>
Public Class AirwayViewItem
    Public ReadOnly Property Airway As EAirway

    Public Sub New(ByVal Airway As EAirway)
        Me.Airway = Airway
    End Sub

    Public ReadOnly Property Identifier As String
        Get
            Return Airway.Identifier
        End Get
    End Property

    Public ReadOnly Property AirwaySegments As List(Of EAirwaySegment)
        Get
            Return Airway.Segments
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Identifier
    End Function
End Class
