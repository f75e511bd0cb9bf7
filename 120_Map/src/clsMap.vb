' Builds the drawing surfaces for a map and gives lazy access to the navigation data it needs.
' There is a base image filled with the water color, plus transparent layers for airway labels,
' connecting-airway labels and wind, each drawn through its own Graphics field. The constructors
' register this instance on the border and pax-info loaders for the shared start data. Initialize
' with start and end positions sets the map scale before rebuilding the layers. Each rebuild
' disposes the previous Graphics and bitmap first, and any failure is rethrown wrapped with the
' message "Map - clsMap".
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Math
Imports SelnoTix.Domain.ASNAV.NAVDataHelper
Imports SelnoTix.Domain.ASNAV.NAVDataHelper.NumberOfLegs

Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Legacy
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.Navigation.clsFL
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Strategic.RoutePoints
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.MapItems.clsLabel
Imports SelnoTix.Legacy.MapItems.clsPointWXData

Partial Public Class clsMap
    Implements IDisposable

    ''' <summary>
    ''' One logger is shared by every map instance, because the field is Shared.
    ''' </summary>
    Private Shared s_Log As ASLog = ASLogManager.Instance().GetLogger(GetType(clsMap))

    ''' <summary>when this is true, AirwaySegments will be added to the cruise level tables after drawing operations</summary>
    Private pShouldAirwaySegmentsBeAddedToCruiseTables As Boolean?

    Public Event Map_Clicked As Map_ClickedEventHandler
    Public Event Map_DragDrop As Map_DragDropEventHandler
    Public Event Map_MouseMove As Map_MouseMoveEventHandler
    Public Event Map_PositionMove As Map_PositionMoveEventHandler
    Public Event Map_MouseZoomStart As Map_MouseZoomStartEventHandler
    Public Event Map_MouseZoomEnd As Map_MouseZoomEndEventHandler
    Public Event Map_RouteObjectAdded As Map_RouteObjectAddedEventHandler
    Public Event Map_Action As Map_ActionEventHandler
    Public Event Map_Updating As Map_UpdatingEventHandler
    Public Event Map_Refreshed As Map_RefreshedEventHandler
    Public Event Map_ChangeFL As Map_ChangeFLEventHandler

    ''' <summary>
    ''' Declared WithEvents, so assigning a new box through PBox moves any Handles-bound event
    ''' handlers from the old box to the new one.
    ''' </summary>
    Dim WithEvents pPBox As New PictureBox
    Dim CurrentPos As SelnoTix.Legacy.MapItems.clsMapPoint
    Dim ClickPos As SelnoTix.Legacy.MapItems.clsMapPoint
    ''' <summary>
    ''' g draws on the base Image, ag on _airwayLabelsBmp, wg on _WindBmp and ConnAg on
    ''' _ConnAirwayLabelsBmp; each is replaced whenever its bitmap is recreated.
    ''' </summary>
    Dim g As Graphics
    Dim ag As Graphics
    Dim wg As Graphics
    Dim ConnAg As Graphics
    ''' <summary>
    ''' Both this font size and _LabelSize are 7, but nothing here links them, so changing one does
    ''' not change the other.
    ''' </summary>
    Dim LabelFont As Font = New Font(FontFamily.GenericSansSerif, 7)
    Dim _Loading As Boolean = True
    Dim _LabelSize As Integer = 7
    Dim _RouteDistance As Double
    Dim _border As Integer = 5
    Dim _bit As Bitmap
    Dim _airwayLabelsBmp As Bitmap
    Dim _ConnAirwayLabelsBmp As Bitmap
    Dim _WindBmp As Bitmap
    Dim _RubberbandBit As Bitmap
    Dim _FindPointOffset As Integer = 50
    Dim dragBoxFromMouseDown As Rectangle
    Dim moveBoxFromMouseMove As Rectangle
    Dim ShortestTimeTrack As New List(Of clsPosition)
    Dim _LabelTime As DateTime
    Dim _OtherLevels As Boolean = False
    Dim Map_Mouse_Clicked As Boolean = False
    Dim _SameAwyBuffer As New Hashtable
    Dim _SameSRSBuffer As New Hashtable
    Dim CircleWidth As Integer = 1
    Dim DrawnAwySegments As New Dictionary(Of Integer, String)
    Dim ValidAwySegments As New Dictionary(Of Integer, String)
    Dim AwySegmentsCDRStatus As New Dictionary(Of Integer, Integer)
    Private m_CurrentUser As ASInterfaces.UserInterfaces.IUser
    Private Shared m_NoSIDSTARAvlbDataFound As Boolean
    Private pNavRepo As NavigationDatabase.Route.NavigationRepository

    Private srsLineThickness As Integer = 3
    Private srsOrgTrackLineThickness As Integer = 4

    Public GreenSRS As Boolean = False
    Public LabelDelay As Integer
    Public LoadAllAirWays As Boolean = False
    Public LoadAllApts As Boolean = False
    Public LoadErops As Boolean = False
    Public StartDragDrop As Boolean = False
    Public ShowAirwayLabels As Integer = -1
    Public OverrideShowAirwayLabels As Boolean
    Public ShowWaypointLabels As Integer = -1
    Public OverrideShowWaypointLabels As Boolean
    Public MarkPointsOnAirway As Boolean = False
    Public WindPositions As New List(Of clsPosition)
    Public ConnectingAwyList As New List(Of clsAirWay)
    Public PreferredAwy As String
    Public RouteLineSize As Integer = 3
    Private m_EropsList As List(Of clsEropsData)
    Dim GCTrack As New List(Of clsPosition)

    Dim _NATLoader As NatTrackLoader
    Dim SRSLabelPoints As New Dictionary(Of String, clsLabel)
    Public ForceDCTSegment As Boolean

    Private m_NavDataHelperInstance As NavigationDataHelper
    Private m_NavigationDataHelperInstance As SelnoTix.NavigationDataManager.NavigationDataHelper

    ''' <summary>
    ''' Created on first access from the start data's NAV data set and cached, so later changes to
    ''' that data set are not picked up by this instance.
    ''' </summary>
    Public ReadOnly Property NAVDataHelperInstance() As NavigationDataHelper
        Get
            If m_NavDataHelperInstance Is Nothing Then
                m_NavDataHelperInstance = NavigationDataHelper.Instance(PPSData.FastroutingData.StartData.NAVDataSet)
            End If
            Return m_NavDataHelperInstance
        End Get
    End Property

    ''' <summary>
    ''' Cached after first use; the connection string is chosen for the NAV data set's ValidFrom
    ''' date plus one day, without the option set by the False argument.
    ''' </summary>
    Public ReadOnly Property NavigationDataHelperInstance() As SelnoTix.NavigationDataManager.NavigationDataHelper
        Get
            If m_NavigationDataHelperInstance Is Nothing Then
                Dim connstring = SelnoTix.Domain.ASNAV.NAVDataHelper.GetLatestValidNAV2ConnectionString(PPSData.FastroutingData.StartData.NAVDataSet.ValidFrom.AddDays(1), False)
                m_NavigationDataHelperInstance = SelnoTix.NavigationDataManager.NavigationDataHelper.Instance(connstring)
            End If
            Return m_NavigationDataHelperInstance
        End Get
    End Property

#Region "Properties"

    Public ReadOnly Property LabelSize() As Integer
        Get
            Return _LabelSize
        End Get
    End Property

    Public Property Loading() As Boolean
        Get
            Return _Loading
        End Get
        Set(ByVal value As Boolean)
            _Loading = value
        End Set
    End Property

    Public Property RouteDistance() As Double
        Get
            Return _RouteDistance
        End Get
        Set(ByVal value As Double)
            _RouteDistance = value
        End Set
    End Property

    Public Property Border() As Integer
        Get
            Return _border
        End Get
        Set(ByVal value As Integer)
            _border = value
        End Set
    End Property

    Public Property FindPointOffset() As Integer
        Get
            Return _FindPointOffset
        End Get
        Set(ByVal value As Integer)
            _FindPointOffset = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the box does not copy parent or drop settings from the old one; the constructor
    ''' that takes a Form sets those only on the box present at that time.
    ''' </summary>
    Public Property PBox() As System.Windows.Forms.PictureBox
        Get
            Return pPBox
        End Get
        Set(ByVal value As System.Windows.Forms.PictureBox)
            pPBox = value
        End Set
    End Property

    ''' <summary>
    ''' Resolved once from the accessor for the start data's STD date and then reused for the life
    ''' of this map.
    ''' </summary>
    Private ReadOnly Property NavRepo As NavigationDatabase.Route.NavigationRepository
        Get
            If pNavRepo Is Nothing Then
                pNavRepo = SelnoTix.Domain.ASRoute.NavigationDataManagerAccessor.Instance(PPSData.FastroutingData.StartData.STDDate, False).Repository
            End If
            Return pNavRepo
        End Get
    End Property

    ''' <summary>
    ''' The getter never returns Nothing: if the setter stores Nothing, the next read creates a
    ''' fresh empty list.
    ''' </summary>
    Public Property EropsList() As List(Of SelnoTix.Legacy.MapItems.clsEropsData)
        Get
            If (m_EropsList Is Nothing) Then
                m_EropsList = New List(Of clsEropsData)
            End If
            Return m_EropsList
        End Get
        Set(ByVal value As List(Of SelnoTix.Legacy.MapItems.clsEropsData))
            m_EropsList = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Stores the user and subscribes to the loaders; the map layers are not built until Initialize
    ''' is called.
    ''' </summary>
    Public Sub New(ByVal User As ASInterfaces.UserInterfaces.IUser)
        m_CurrentUser = User
        InitHandlers()
    End Sub

    ''' <summary>
    ''' Runs the first constructor, so the handlers are registered before the picture box is
    ''' parented to the form and drops are enabled.
    ''' </summary>
    Public Sub New(ByVal User As ASInterfaces.UserInterfaces.IUser, ByVal Frm As Form)
        Me.New(User)
        Me.PBox.Parent = Frm
        Me.AllowDrop = True
    End Sub

    ''' <summary>
    ''' Both loaders raise FastRouting_Action_Event into the same Fastrouting_Action handler.
    ''' Calling this again adds each handler a second time, which makes every event run twice.
    ''' </summary>
    Public Sub InitHandlers()
        AddHandler BorderDataLoader.Instance(PPSData.FastroutingData.StartData.BorderDataSet).DrawBorderShape_Event, AddressOf DrawBorderShape
        AddHandler BorderDataLoader.Instance(PPSData.FastroutingData.StartData.BorderDataSet).FastRouting_Action_Event, AddressOf Fastrouting_Action
        AddHandler PaxInfoDataLoader.Instance(PPSData.FastroutingData.StartData.NAVDataSet).DrawPaxInfo_Event, AddressOf DrawPaxInfo
        AddHandler PaxInfoDataLoader.Instance(PPSData.FastroutingData.StartData.NAVDataSet).FastRouting_Action_Event, AddressOf Fastrouting_Action
    End Sub

#Region "Initialization"

    ''' <summary>
    ''' Must run after the map scale and size are set, because every layer is sized MapWidth by
    ''' MapHeight. DoEvents first lets pending window messages be processed before the bitmaps are
    ''' replaced.
    ''' </summary>
    Public Sub Initialize()
        Try
            System.Windows.Forms.Application.DoEvents()
            'Create the base layer that we can draw on top of
            Dim oldImage As System.Drawing.Image = Image
            If g IsNot Nothing Then g.Dispose()
            Image = New Bitmap(MapWidth, MapHeight)
            If oldImage IsNot Nothing Then oldImage.Dispose()

            ' A fresh Graphics is bound to the new base image; the old g could not be reused
            ' because it drew on the discarded bitmap.
            g = Graphics.FromImage(Image)
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            Using WaterBrush As New SolidBrush(Colors.WaterColor)
                g.FillRectangle(WaterBrush, New Rectangle(0, 0, MapWidth, MapHeight)) ' Fill the entire screen with the water color
            End Using

            'Adding a layer for the labels on the airways
            If ag IsNot Nothing Then ag.Dispose()
            ' The label graphics is disposed before its bitmap is, mirroring the base layer order.
            If _airwayLabelsBmp IsNot Nothing Then _airwayLabelsBmp.Dispose()
            _airwayLabelsBmp = New Bitmap(MapWidth, MapHeight)
            ag = Graphics.FromImage(_airwayLabelsBmp)
            ag.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            Using ClearBrush As New SolidBrush(Color.Transparent)
                ag.FillRectangle(ClearBrush, New Rectangle(0, 0, MapWidth, MapHeight))
            End Using

            ' The connecting-airway layer is rebuilt through its own method so callers can also
            ' clear just that layer.
            InitConnAirwayLabels()

            'Adding a layer for wind direction
            If wg IsNot Nothing Then wg.Dispose()
            ' The wind layer follows the same order: dispose wg, dispose the bitmap, then create
            ' both anew at the current map size.
            If _WindBmp IsNot Nothing Then _WindBmp.Dispose()
            _WindBmp = New Bitmap(MapWidth, MapHeight)
            wg = Graphics.FromImage(_WindBmp)
            wg.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            Using ClearBrush As New SolidBrush(Color.Transparent)
                wg.FillRectangle(ClearBrush, New Rectangle(0, 0, MapWidth, MapHeight))
            End Using

        Catch ex As Exception
            ' The original error is kept as the inner exception, so its stack trace survives the
            ' wrapping.
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears only the connecting-airway label layer and leaves the other layers untouched; unlike
    ''' those layers, no smoothing mode is set here.
    ''' </summary>
    Public Sub InitConnAirwayLabels()
        Try
            If ConnAg IsNot Nothing Then ConnAg.Dispose()
            If _ConnAirwayLabelsBmp IsNot Nothing Then _ConnAirwayLabelsBmp.Dispose()
            _ConnAirwayLabelsBmp = New Bitmap(MapWidth, MapHeight)
            ConnAg = Graphics.FromImage(_ConnAirwayLabelsBmp)
            Using ClearBrush As New SolidBrush(Color.Transparent)
                ConnAg.FillRectangle(ClearBrush, New Rectangle(0, 0, MapWidth, MapHeight))
            End Using
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Sub Initialize(ByVal StartPos As SelnoTix.Legacy.Navigation.clsPosition, ByVal EndPos As SelnoTix.Legacy.Navigation.clsPosition)
        Try
            ' Delegates with NoBuffer set to False.
            Me.Initialize(StartPos, EndPos, False)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Sub Initialize(ByVal StartPos As SelnoTix.Legacy.Navigation.clsPosition, ByVal EndPos As SelnoTix.Legacy.Navigation.clsPosition, ByVal NoBuffer As Boolean)
        Try
            ' The scale is set from the two positions first, so the layers rebuilt by Initialize()
            ' follow the new scale.
            PPSData.FastroutingData.MapData.SetScale(StartPos, EndPos, NoBuffer)
            Me.Initialize()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

#End Region

End Class
