' Part of the main Windows form: it releases the designer's component container on disposal and
' declares fields for two EagleInteropServices objects, one EaglERInteropServices object, a clsSql
' object, a thread and a public clsTcpData object.
Imports EagleMissionPlanner
Imports PelvaRex.CdoTypes.Acft
Imports ValneMex.clsConstants
Imports EagleInteropServices.EagleDataSource
Imports EagleInteropServices.EagleType
Imports EagleInteropServices.ReturnCode
Imports EagleInteropServices.TestPoint
Imports EagleInteropServices.Diagnostics
Imports EaglERInteropServices
Imports EaglERInteropServices.EagleDataSource
Imports EaglERInteropServices.EagleType
Imports EaglERInteropServices.ReturnCode
Imports EaglERInteropServices.TestPoint
Imports EaglERInteropServices.Diagnostics
Imports System.Web.Mail
Imports System.Threading
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Timers
Imports System.ComponentModel
Imports PelvaRex.Global


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Follows the standard dispose pattern: components are released only when disposing is True,
    ''' and the base Form always cleans up last.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The components field starts as Nothing and may never be assigned, so it is checked
            ' before Dispose is called on it.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region


    Private fpcTo As EagleInteropServices
    Private fpcLd As EagleInteropServices
    Private fpcEr As EaglERInteropServices
    Private sql As clsSql

    ''' <summary>
    ''' Stored as a field rather than a local, so other members of the class can reach the thread
    ''' after it is created.
    ''' </summary>
    Private tPrevParms As Thread

    'updates for FPC 2.7.1, unit conversions at db level, there will be changes in certain unit type conversions from here on

    'Adding targets

    Public TcpSvc As clsTcpData

End Class
