' Stand-in for the Janus ribbon status bar and its commands (Janus.Windows.Ribbon, commercial and not on NuGet):
' only the members the suite's forms use. The status bar shows its panels' texts; a click on a drop-down command
' drops its sub-commands down as a list, and a command raises Click when it is chosen there (or PerformClick is called).
Imports System.ComponentModel

Namespace Janus.Windows.Ribbon

    Public Enum CommandSizeStyle
        [Default]
        Small
        Large
        ImageAndText
    End Enum

    Public Class SuperTipSettings
        Public Property ImageListProvider As Object
        Public Property Text As String
    End Class

    Public Class SuperTipComponent
        Public Property AutoPopDelay As Integer
        Public Property ImageList As ImageList
    End Class

    Public Class CommandEventArgs
        Inherits EventArgs
        Public Sub New(ByVal command As CommandBase)
            Me.Command = command
        End Sub
        Public ReadOnly Property Command As CommandBase
    End Class

    Public Delegate Sub CommandEventHandler(ByVal sender As Object, ByVal e As CommandEventArgs)

    Public MustInherit Class CommandBase
        Inherits Component

        ' The command's panel on the status bar.
        Friend ReadOnly View As New Label With {.AutoSize = True, .Margin = New Padding(6, 4, 6, 0)}
        Private m_Visible As Boolean = True

        Public Property Key As String
        Public Property Name As String
        Public Property Text As String
            Get
                Return View.Text
            End Get
            Set(ByVal value As String)
                View.Text = value
            End Set
        End Property
        Public Property Icon As Icon
        Public Property Image As Image
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                View.Visible = value
            End Set
        End Property
        ''' <summary>
        ''' Enabled is only stored in this stub, so a disabled drop-down still opens and a disabled
        ''' sub-command still appears in its list and raises Click when chosen; in Janus a disabled
        ''' command cannot be chosen.
        ''' </summary>
        Public Property Enabled As Boolean = True
        Public Property SizeStyle As CommandSizeStyle
        Public Property Tag As Object
        Public Property ActAsOptionButton As Boolean
        Public Property Checked As Boolean
        Public Property AutoSize As StatusBarPanelAutoSize
        Public ReadOnly Property SuperTipSettings As New SuperTipSettings()

        Public Event Click As CommandEventHandler

        Public Sub PerformClick()
            RaiseEvent Click(Me, New CommandEventArgs(Me))
        End Sub
    End Class

    Public Class CommandCollection
        Inherits List(Of CommandBase)
    End Class

    Public Class StatusBarPanel
        Inherits CommandBase
    End Class

    Public Class DropDownCommand
        Inherits CommandBase

        Private ReadOnly m_List As New ContextMenuStrip()

        Public Sub New()
            AddHandler View.Click, AddressOf DropDown
        End Sub

        Public ReadOnly Property Commands As New CommandCollection()

        Private Sub DropDown(ByVal sender As Object, ByVal e As EventArgs)
            m_List.Items.Clear()
            For Each item In Commands.Where(Function(c) c.Visible)
                Dim chosen = item
                m_List.Items.Add(New ToolStripMenuItem(item.Text, item.Image, Sub() chosen.PerformClick()) With {.Checked = item.Checked})
            Next
            m_List.Show(View, 0, View.Height)
        End Sub
    End Class

    ''' <summary>The panels' commands, left to right, at the bottom of the form.</summary>
    Public Class RibbonStatusBar
        Inherits FlowLayoutPanel

        Public Sub New()
            Dock = DockStyle.Bottom
            WrapContents = False
        End Sub

        Public Property ImageSize As Size
        Public Property Office2007CustomColor As Color
        Public Property ShowToolTips As Boolean
        Public Property UseCompatibleTextRendering As Boolean
        Public ReadOnly Property SuperTipComponent As New SuperTipComponent()
        Public ReadOnly Property LeftPanelCommands As New CommandCollection()
        Public ReadOnly Property RightPanelCommands As New CommandCollection()

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            For Each panel In LeftPanelCommands.Concat(RightPanelCommands)
                Controls.Add(panel.View)
            Next
        End Sub
    End Class

End Namespace
