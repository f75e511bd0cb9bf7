<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents mnuRoute As ToolStripMenuItem
    Friend WithEvents mnuAutoRoute As ToolStripMenuItem
    Friend WithEvents mnuRoutes As ToolStripMenuItem
    Friend WithEvents mnuCFMURouteAssistance As ToolStripMenuItem
    Friend WithEvents mnuVia As ToolStripMenuItem
    Friend WithEvents mnuNotVia As ToolStripMenuItem
    Friend WithEvents mnuViaFromRoute As ToolStripMenuItem
    Friend WithEvents mnuFlightLevel As ToolStripMenuItem
    Friend WithEvents mnuUDWP As ToolStripMenuItem
    Friend WithEvents mnuDrawUDWP As ToolStripMenuItem
    Friend WithEvents mnuDrawRadial As ToolStripMenuItem
    Friend WithEvents mnuDrawArc As ToolStripMenuItem
    Friend WithEvents mnuExit As ToolStripMenuItem
    Friend WithEvents mnuNav As ToolStripMenuItem
    Friend WithEvents mnuAirwayInfo As ToolStripMenuItem
    Friend WithEvents mnuSelectAirway As ToolStripMenuItem
    Friend WithEvents mnuCommonAwy As ToolStripMenuItem
    Friend WithEvents mnuFindNav As ToolStripMenuItem
    Friend WithEvents mnuWXNotamDep As ToolStripMenuItem
    Friend WithEvents mnuWXNotamDest As ToolStripMenuItem
    Friend WithEvents mnuView As ToolStripMenuItem
    Friend WithEvents mnuShowItems As ToolStripMenuItem
    Friend WithEvents mnuRestrAreas As ToolStripMenuItem
    Friend WithEvents mnuActions As ToolStripMenuItem
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents lblAction As ToolStripStatusLabel
    Friend WithEvents RouteGrid As clsRouteGrid
    Friend WithEvents arwUp As clsArrowIcon
    Friend WithEvents arwDown As clsArrowIcon
    Friend WithEvents arwLeft As clsArrowIcon
    Friend WithEvents arwRight As clsArrowIcon

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuRoute = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAutoRoute = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRoutes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCFMURouteAssistance = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViaFromRoute = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDrawUDWP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDrawRadial = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDrawArc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectAirway = New System.Windows.Forms.ToolStripMenuItem()
        Me.RouteGrid = New FastRouting.clsRouteGrid()
        Me.arwUp = New FastRouting.clsArrowIcon()
        Me.arwDown = New FastRouting.clsArrowIcon()
        Me.arwLeft = New FastRouting.clsArrowIcon()
        Me.arwRight = New FastRouting.clsArrowIcon()
        Me.mnuVia = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNotVia = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFlightLevel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUDWP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNav = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAirwayInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommonAwy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFindNav = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWXNotamDep = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWXNotamDest = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowItems = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRestrAreas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuActions = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblAction = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.RouteGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRoute, Me.mnuNav, Me.mnuView})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1008, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'mnuRoute
        '
        Me.mnuRoute.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAutoRoute, Me.mnuRoutes, Me.mnuVia, Me.mnuNotVia, Me.mnuViaFromRoute, Me.mnuCFMURouteAssistance, Me.mnuFlightLevel, Me.mnuUDWP, Me.mnuDrawUDWP, Me.mnuDrawRadial, Me.mnuDrawArc, Me.mnuExit})
        Me.mnuRoute.Name = "mnuRoute"
        Me.mnuRoute.Text = "&Route"
        '
        'mnuAutoRoute
        '
        Me.mnuAutoRoute.Name = "mnuAutoRoute"
        Me.mnuAutoRoute.Text = "&Auto route..."
        '
        'mnuRoutes
        '
        Me.mnuRoutes.Name = "mnuRoutes"
        Me.mnuRoutes.Text = "Routes &found..."
        '
        'mnuViaFromRoute
        '
        Me.mnuViaFromRoute.Name = "mnuViaFromRoute"
        Me.mnuViaFromRoute.Text = "Via points from the &route..."
        '
        'mnuCFMURouteAssistance
        '
        Me.mnuCFMURouteAssistance.Name = "mnuCFMURouteAssistance"
        Me.mnuCFMURouteAssistance.Text = "&CFMU route assistance..."
        '
        'mnuDrawUDWP
        '
        Me.mnuDrawUDWP.Name = "mnuDrawUDWP"
        Me.mnuDrawUDWP.Text = "&Waypoint by radial and distance..."
        '
        'mnuDrawRadial
        '
        Me.mnuDrawRadial.Name = "mnuDrawRadial"
        Me.mnuDrawRadial.Text = "Draw ra&dial..."
        '
        'mnuDrawArc
        '
        Me.mnuDrawArc.Name = "mnuDrawArc"
        Me.mnuDrawArc.Text = "Draw a&rc..."
        '
        'mnuVia
        '
        Me.mnuVia.Name = "mnuVia"
        Me.mnuVia.Text = "&Via points..."
        '
        'mnuNotVia
        '
        Me.mnuNotVia.Name = "mnuNotVia"
        Me.mnuNotVia.Text = "&Not-via points..."
        '
        'mnuFlightLevel
        '
        Me.mnuFlightLevel.Name = "mnuFlightLevel"
        Me.mnuFlightLevel.Text = "&Flight level..."
        '
        'mnuUDWP
        '
        Me.mnuUDWP.Name = "mnuUDWP"
        Me.mnuUDWP.Text = "&User defined waypoint..."
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Text = "E&xit"
        '
        'mnuNav
        '
        Me.mnuNav.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAirwayInfo, Me.mnuSelectAirway, Me.mnuCommonAwy, Me.mnuFindNav, Me.mnuWXNotamDep, Me.mnuWXNotamDest})
        Me.mnuNav.Name = "mnuNav"
        Me.mnuNav.Text = "&Navigation"
        '
        'mnuAirwayInfo
        '
        Me.mnuAirwayInfo.Name = "mnuAirwayInfo"
        Me.mnuAirwayInfo.Text = "&Airway information..."
        '
        'mnuSelectAirway
        '
        Me.mnuSelectAirway.Name = "mnuSelectAirway"
        Me.mnuSelectAirway.Text = "Air&ways at the last route point..."
        '
        'mnuCommonAwy
        '
        Me.mnuCommonAwy.Name = "mnuCommonAwy"
        Me.mnuCommonAwy.Text = "&Common airway..."
        '
        'mnuFindNav
        '
        Me.mnuFindNav.Name = "mnuFindNav"
        Me.mnuFindNav.Text = "&Find navaid..."
        '
        'mnuWXNotamDep
        '
        Me.mnuWXNotamDep.Name = "mnuWXNotamDep"
        Me.mnuWXNotamDep.Text = "Departure WX / NOTAM..."
        '
        'mnuWXNotamDest
        '
        Me.mnuWXNotamDest.Name = "mnuWXNotamDest"
        Me.mnuWXNotamDest.Text = "Destination WX / NOTAM..."
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShowItems, Me.mnuRestrAreas, Me.mnuActions})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Text = "&View"
        '
        'mnuShowItems
        '
        Me.mnuShowItems.Name = "mnuShowItems"
        Me.mnuShowItems.Text = "&Map items..."
        '
        'mnuRestrAreas
        '
        Me.mnuRestrAreas.Name = "mnuRestrAreas"
        Me.mnuRestrAreas.Text = "&Restricted areas..."
        '
        'mnuActions
        '
        Me.mnuActions.Name = "mnuActions"
        Me.mnuActions.Text = "&Actions..."
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblAction})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 708)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1008, 22)
        Me.StatusStrip1.TabIndex = 1
        '
        'lblAction
        '
        Me.lblAction.Name = "lblAction"
        Me.lblAction.Size = New System.Drawing.Size(0, 17)
        '
        'RouteGrid
        '
        Me.RouteGrid.DataMember = ""
        Me.RouteGrid.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RouteGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.RouteGrid.Name = "RouteGrid"
        Me.RouteGrid.ReadOnly = True
        Me.RouteGrid.Size = New System.Drawing.Size(1008, 130)
        Me.RouteGrid.TabIndex = 2
        '
        'arwUp, arwDown, arwLeft, arwRight: placed on the map by LoadForm
        '
        Me.arwUp.Name = "arwUp"
        Me.arwUp.Size = New System.Drawing.Size(16, 16)
        Me.arwUp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.arwDown.Name = "arwDown"
        Me.arwDown.Size = New System.Drawing.Size(16, 16)
        Me.arwDown.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.arwLeft.Name = "arwLeft"
        Me.arwLeft.Size = New System.Drawing.Size(16, 16)
        Me.arwLeft.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.arwRight.Name = "arwRight"
        Me.arwRight.Size = New System.Drawing.Size(16, 16)
        Me.arwRight.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 730)
        Me.Controls.Add(Me.RouteGrid)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Fastrouting"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.RouteGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
