' Holds the program's shared lists of map items, such as waypoints, navaids, user graphics,
' airspace, zones, routes and user-defined waypoints, as shared fields that other classes read and
' change directly. The fields are Nothing until a DataLists instance is constructed, and each
' construction replaces every list with a new empty one, so creating another instance discards all
' loaded items for every caller.
Partial Public Class DataLists
    Public Shared Waypoints As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared Navaids As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared UserGraphics As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared Openairs As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared CFLBoundaries As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared CFLZones As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared UDWPList As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    ''' <summary>
    ''' Searched by UDWPData.IsTempUDWP and kept apart from UDWPList, so an item here is not found
    ''' by GetUDWP or IsUDWP.
    ''' </summary>
    Public Shared TempUDWPList As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared SealedRoutes As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared TempNavaids As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    Public Shared TempWaypoints As List(Of SelnoTix.Legacy.MapItems.clsMapItem)

    ''' <summary>
    ''' Must run before any shared list is used, because the fields have no initializers of their
    ''' own.
    ''' </summary>
    Public Sub New()
        Waypoints = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        Navaids = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        UserGraphics = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        Openairs = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        CFLBoundaries = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        CFLZones = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        UDWPList = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        TempUDWPList = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        SealedRoutes = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)

        TempNavaids = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        TempWaypoints = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    End Sub


End Class
