' Supports the PPS control panel forms with three pieces: a base form, a shared
' cancel-confirmation helper and per-user layout settings. On load the base form takes its MDI
' parent as PPSParent, maximizes itself and sets its icon. Subclasses can notify listeners through
' UpdateMyParent. ConfirmCancel fills a TELREREXConfirmCNL with the caller's list, buttons and
' title, has it build its label, then shows that label text in a message box. PPSUserSettings
' stores each value under a string key through ApplicationSettingsBase, so each key must match its
' property name.
Imports System.Configuration

Partial Public Class PPSControlPannelBaseForm
Public PPSParent As Form1
Public Event UpdateParent(ByVal FormName As String)
Friend Sub UpdateMyParent(ByVal FormName As String)
    RaiseEvent UpdateParent(FormName)
End Sub

Private Sub PPSControlPannelBaseForm_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' If the MDI parent is not a Form1, the conversion fails silently and PPSParent stays Nothing,
    ' as it also does when there is no MDI parent.
    Try
        PPSParent = Me.MdiParent
    Catch
    End Try

    WindowState = FormWindowState.Maximized

    Icon = My.Resources.SELNOTIX_512x512

End Sub
End Class

Public Class TELREREXShared
Public Shared Function ConfirmCancel(ByRef CNLList As Dictionary(Of Integer, String), ByVal Buttons As MsgBoxStyle, ByVal Title As String) As Boolean
    Dim myResult As Boolean = False

    Dim CNLConfirmation As New TELREREXConfirmCNL
    Try
        CNLConfirmation.CNLList = CNLList
        CNLConfirmation.Buttons = Buttons
        CNLConfirmation.Title = Title
        CNLConfirmation.SetLabel()
        ' Only a Yes answer returns True and assigns the dialog's CNLList back to the caller's
        ' ByRef variable; any other answer, or an exception, returns False and leaves it
        ' unchanged.
        If MsgBox(CNLConfirmation.LabelText.Text, Buttons, Title) = MsgBoxResult.Yes Then
            myResult = True
            CNLList = CNLConfirmation.CNLList
        End If
    Catch ex As Exception
        MsgBox(ex.ToString)
    End Try

    Return myResult
End Function

End Class
Public Class PPSUserSettings
Inherits ApplicationSettingsBase

<UserScopedSetting()>
<DefaultSettingValue("200")>
Public Property FrmFlightlistRouteColumnWidth() As Integer
    Get
        Return CType(MyBase.Item("FrmFlightlistRouteColumnWidth"), Integer)
    End Get
    Set(value As Integer)
        MyBase.Item("FrmFlightlistRouteColumnWidth") = value
    End Set
End Property

<UserScopedSettingAttribute()> _
<DefaultSettingValueAttribute("100,100")> _
Public Property PPSControlPanelLocation() As System.Drawing.Point
    Get
        Return CType(Me("PPSControlPanelLocation"), System.Drawing.Point)
    End Get
    Set(ByVal value As System.Drawing.Point)
        Me("PPSControlPanelLocation") = value
    End Set
End Property

<UserScopedSettingAttribute()> _
<DefaultSettingValueAttribute("1000,800")> _
Public Property PPSControlPanelSize() As System.Drawing.Size
    Get
        Return CType(Me("PPSControlPanelSize"), System.Drawing.Size)
    End Get
    Set(ByVal value As System.Drawing.Size)
        Me("PPSControlPanelSize") = value
    End Set
End Property

<UserScopedSettingAttribute()> _
<DefaultSettingValueAttribute("Normal")> _
Public Property PPSControlPanelWindowState() As System.Windows.Forms.FormWindowState
    Get
        Return CType(Me("PPSControlPanelWindowState"), System.Windows.Forms.FormWindowState)
    End Get
    Set(ByVal value As System.Windows.Forms.FormWindowState)
        Me("PPSControlPanelWindowState") = value
    End Set
End Property

End Class
