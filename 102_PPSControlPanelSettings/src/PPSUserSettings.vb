''' <summary>
''' A class to save PPS User Objects in case we need to add more user settings in future
''' </summary>
Public Class PPSUserSettings
    Inherits System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Nothing is read in the constructor; the base class loads stored values when a setting is
    ''' first accessed.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' User scope keeps a separate value for each user, and the default string "200" is converted
    ''' to Integer when no stored value exists yet.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("200")> _
    Public Property FrmFlightlistRouteColumnWidth() As Integer
        Get
            ' The indexer key must match the property name exactly, since the base class registers
            ' each setting under its property name.
            Return CType(Me("FrmFlightlistRouteColumnWidth"), Integer)
        End Get
        Set(ByVal value As Integer)
            ' Assigning only changes the in-memory value; it reaches the user's store when Save is
            ' called.
            Me("FrmFlightlistRouteColumnWidth") = value
        End Set
    End Property
    ''' <summary>
    ''' The Point type converter parses the default "100,100" into X=100, Y=100.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("100,100")> _
    Public Property PPSControlPanelLocation() As Global.System.Drawing.Point
        Get
            Return CType(Me("PPSControlPanelLocation"), Global.System.Drawing.Point)
        End Get
        Set(ByVal value As Global.System.Drawing.Point)
            Me("PPSControlPanelLocation") = value
        End Set
    End Property

    ''' <summary>
    ''' The default "1000,800" becomes a Size with Width 1000 and Height 800.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1000,800")> _
    Public Property PPSControlPanelSize() As Global.System.Drawing.Size
        Get
            Return CType(Me("PPSControlPanelSize"), Global.System.Drawing.Size)
        End Get
        Set(ByVal value As Global.System.Drawing.Size)
            Me("PPSControlPanelSize") = value
        End Set
    End Property

    ''' <summary>
    ''' The default "Normal" is converted by enum name to FormWindowState.Normal.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
 Global.System.Configuration.DefaultSettingValueAttribute("Normal")> _
    Public Property PPSControlPanelWindowState() As System.Windows.Forms.FormWindowState
        Get
            Return CType(Me("PPSControlPanelWindowState"), System.Windows.Forms.FormWindowState)
        End Get
        Set(ByVal value As System.Windows.Forms.FormWindowState)
            Me("PPSControlPanelWindowState") = value
        End Set
    End Property
End Class
