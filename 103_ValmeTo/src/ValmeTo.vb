' A Windows Forms user control that carries a menu strip, two public events, and the lists, flags
' and logger its members share. Building it runs the designer's InitializeComponent, and disposing
' it frees the designer's component container before the base control is disposed.
Imports System.ComponentModel
Imports Janus.Windows.GridEX
Imports Janus.Windows.GridEX.EditControls
Imports System.Threading
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASManagerFactory
Imports SelnoTix.Foundation.ASManagerFactory.ASManagerFactory
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Utility.ASConfigurations
Imports SelnoTix.Foundation.ASInterfaces
Imports ASInterfaces.UserInterfaces

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ValmeTo
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MenuStripAccounts As MenuStrip
    Friend WithEvents AccountsToolStripMenuItem As ToolStripMenuItem

    Public Event AMEXSYAction As AMEXSYActionEventHandler
    Public Event AMEXSYRefreshAction As AMEXSYRefreshActionEventHandler
    Private Period As FPLListPeriod
    Private UpdateInProgress As Boolean = False
    Private DefaultTimerInterval As Integer = 120000
    Private MsgToolTip As ToolTip = New ToolTip
    ''' <summary>
    ''' Unlike the lists below, these two start as Nothing and stay so until assigned.
    ''' </summary>
    Private TestAddressList As List(Of String)
    Private ATCUnitAddressList As List(Of String)


    ''' <summary>
    ''' Created at construction, so adding to it needs no Nothing check.
    ''' </summary>
    Private SelFPLList As List(Of Integer) = New List(Of Integer)
    Private SelFPLListItems As List(Of FPLListItem) = New List(Of FPLListItem)
    Private PPSTextFormat As String = "GeneralPPSTextFormatText"
    Private PdfFileName As String = "AMEXSYMsgHistory.pdf"
    Private BlinkItems As List(Of GridEXRow) = New List(Of GridEXRow)

    Private CBFlightsNotFiled As New List(Of CBFlightLog)
    Private CurrentFPLId As Int32
    Private CurrentPPSName As String
    Private FPLValidationModeList As New List(Of Integer)
    Private SubRowSelected As Boolean = False
    Private AMEXSYFPLGridLayoutFile As String

    Private FlightsWithLongAck As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Me.GetType() gives the runtime type, so a derived control logs under its own type name.
    ''' </summary>
    Private m_Log As ASLog = ASLogManager.Instance.GetLogger(Me.GetType())
    Private m_ValidUsers As List(Of IUser)
    Private m_allowUpdate As Boolean = True
    Public CurrentUser As IUser
    Public SelectedUser As IUser

    ''' <summary>
    ''' InitializeComponent must run before any code here touches the designer's controls.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is Nothing when the designer added no components. When disposing is False,
        ' managed objects are left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in every case, so the base control is always disposed.
        MyBase.Dispose(disposing)
    End Sub

End Class
