' Builds temporary autoroute segments that link a searchpoint start item to the navigation
' waypoints found around its position. CreateUDWPAutorouteSegments reads the stored start data,
' queries waypoints through the helper and hands each one to the private builder. The builder
' fills in settings from the start data and attaches a geography shape. Results are keyed by
' segment Id.
Imports System.Collections.Generic
Imports SelnoTix.Legacy.AutorouteClasses

Public Class AutorouteUDWPSegmentsFactory
    Public Sub New(autorouteStartData As clsAutorouteStartData, autorouteNavDataHelper As AutorouteNAVDataHelper)
        Me.AutorouteStartData = autorouteStartData
        Me.AutorouteNAVDataHelperInstance = autorouteNavDataHelper
    End Sub

    Public Function CreateUDWPAutorouteSegments() As Dictionary(Of String, clsAutoRouteSegment)

        Dim UDWPAutorouteSegments As New Dictionary(Of String, clsAutoRouteSegment)

        ' With no start item, or one that is not a searchpoint, the dictionary comes back empty.
        If Not AutorouteStartData.FromItem Is Nothing Then
            'check is punkt is a searchpoint with radius
            If AutorouteStartData.FromItem.Type = AutorouteItemType.itSearchpoint Then

                ' The search around the start position uses the fixed argument 200.
                Dim WaypointsOfSearchPunkt = AutorouteNAVDataHelperInstance.NAVDataHelperInstance.FindWaypointsFromNAV2(AutorouteStartData.FromItem.Position, 200)
                For Each Waypoint In WaypointsOfSearchPunkt
                    Dim UDWPSegment = CreateUDWPAutorouteSegment(AutorouteStartData.FromItem.Point, Waypoint)
                    ' Skipping Ids already present keeps Add from throwing, so the first segment
                    ' for an Id wins.
                    If Not UDWPAutorouteSegments.ContainsKey(UDWPSegment.Id) Then
                        UDWPAutorouteSegments.Add(UDWPSegment.Id, UDWPSegment)
                    End If
                Next

            End If

        End If
        Return UDWPAutorouteSegments
    End Function

    Private Function CreateUDWPAutorouteSegment(fromItem As SelnoTix.NavigationDatabase.Interfaces.IPoint, toItem As SelnoTix.NavigationDatabase.Interfaces.IPoint) As clsAutoRouteSegment
        ' Calc method and both flight levels come from the start data, and every segment is typed
        ' as a temporary waypoint segment.
        Dim UPWPSegment = New clsAutoRouteSegment(fromItem, toItem, AutorouteStartData.CalcMethod, AutorouteStartData.Flightlevel, AutorouteStartData.ATCFlightlevel, ASType.atAUTOROUTEWaypointTemp)
        UPWPSegment.Shape = AutorouteSegmentsExtensionMethods.GetSqlGeographyShape(UPWPSegment)
        Return UPWPSegment
    End Function

    Public Delegate Sub Autoroute_ActionEventHandler(ByVal strAction As String)
    Public Event Autoroute_Action As Autoroute_ActionEventHandler
    Private Property AutorouteNAVDataHelperInstance As AutorouteNAVDataHelper

    Public Property AutorouteStartData As SelnoTix.Legacy.AutorouteClasses.clsAutorouteStartData
End Class
