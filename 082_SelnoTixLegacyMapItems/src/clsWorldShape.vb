''' <summary>
''' Keeps the process-wide map frame in shared fields: the geographic corner positions, the pixel
''' corners (0,0) and (5000,3000), the fixed 360 and 180 degree spans, and a datum flag. The default
''' corners are (-90,-180) and (90,180). Initialize replaces only the two corner positions and
''' recomputes the datum. It sets 1 when the top-right longitude is negative while the bottom-left
''' one is positive, for example 170 to -170, a box running across 180 degrees; any other pair gives
''' 0. WorldDatum can also be set directly, and the last write applies to every caller.
''' </summary>
Public Class clsWorldShape
    Shared pWorldBLPos As Legacy.Navigation.clsPosition = New Legacy.Navigation.clsPosition(-90, -180)
    Shared pWorldTRPos As Legacy.Navigation.clsPosition = New Legacy.Navigation.clsPosition(90, 180)
    Shared pWorldBLPoint As New clsMapPoint(0, 0)
    Shared pWorldTRPoint As New clsMapPoint(5000, 3000)
    Shared pWorldLongGrader As Integer = 360
    Shared pWorldLatGrader As Integer = 180
    Shared pWorldDatum As Integer = 0

    Shared ReadOnly Property WorldBLPos() As Legacy.Navigation.clsPosition
        Get
            Return pWorldBLPos
        End Get
    End Property

    Shared ReadOnly Property WorldTRPos() As Legacy.Navigation.clsPosition
        Get
            Return pWorldTRPos
        End Get
    End Property

    Shared ReadOnly Property WorldBLPoint() As clsMapPoint
        Get
            Return pWorldBLPoint
        End Get
    End Property

    Shared ReadOnly Property WorldTRPoint() As clsMapPoint
        Get
            Return pWorldTRPoint
        End Get
    End Property

    Shared ReadOnly Property WorldLongGrader() As Integer
        Get
            Return pWorldLongGrader
        End Get
    End Property

    Shared ReadOnly Property WorldLatGrader() As Integer
        Get
            Return pWorldLatGrader
        End Get
    End Property

    Shared Property WorldDatum() As Integer
        Get
            Return pWorldDatum
        End Get
        Set(ByVal value As Integer)
            pWorldDatum = value
        End Set
    End Property

    Shared Sub Initialize(ByVal BLPos As Legacy.Navigation.clsPosition, ByVal TRPos As Legacy.Navigation.clsPosition)
        pWorldBLPos = BLPos
        pWorldTRPos = TRPos

        pWorldDatum = 0
        If TRPos.Longitude < 0 Then
            If BLPos.Longitude > 0 Then pWorldDatum = 1
        End If
    End Sub
End Class
