' Keeps application-wide state in shared fields: a reference to the main form and the two texts
' used to report whether the network is online.
Imports System.Windows.Forms

Imports System.ServiceProcess
Imports System.Security.Principal

Imports Janus.Windows

Imports ASInterfaces
Imports ASControlPanel
Imports ASWebServices
Imports ASManagerFactory
Imports ASPathway
Imports ASDatasources
Imports ASConfigurations

Imports SELNOTIX.MiscFunctions
Imports ASIOManager
Imports ErrorHandler_v_2_1.MsgQueue
Imports ErrorHandler_v_2_1.Enumeration
Imports ErrorHandler_v_2_1.OleDbDataReaderToSty
Imports ErrorHandler_v_2_1.StyleBuilder
Imports System.Data.OleDb

Imports Janus.Windows.TimeLine
Imports ErrorHandler_v_2_1
Imports ASIoUtility

Public Class ControlPanelShared

    ''' <summary>
    ''' Being Shared, this one reference is seen by all code, and it stays Nothing until something
    ''' assigns it.
    ''' </summary>
    Public Shared MainForm As Form1
    ''' <summary>
    ''' These texts are plain Shared fields, not ReadOnly, so any code can replace them at run time.
    ''' </summary>
    Public Shared NetworkstatusOnlineText As String = "Network status: Online"
    Public Shared NetworkstatusNotOnlineText As String = "Network status: Not online"

End Class
