' Stand-in for the Janus ribbon status bar and its commands (Janus.Windows.Ribbon, commercial and not on NuGet):
' only the members the suite's forms use. The status bar shows its panels' texts; a drop-down command keeps its
' sub-commands, and a command raises Click when PerformClick is called.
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

        Public Property Key As String
        Public Property Name As String
        Public Property Text As String = ""
        Public Property Icon As Icon
        Public Property Image As Image
        Public Property Visible As Boolean = True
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
        Public ReadOnly Property Commands As New CommandCollection()
    End Class

    Public Class RibbonStatusBar
        Inherits Control

        Public Property ImageSize As Size
        Public Property Office2007CustomColor As Color
        Public Property ShowToolTips As Boolean
        Public Property UseCompatibleTextRendering As Boolean
        Public ReadOnly Property SuperTipComponent As New SuperTipComponent()
        Public ReadOnly Property LeftPanelCommands As New CommandCollection()
        Public ReadOnly Property RightPanelCommands As New CommandCollection()

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim texts = LeftPanelCommands.Concat(RightPanelCommands).Where(Function(c) c.Visible).Select(Function(c) c.Text)
            e.Graphics.DrawString(String.Join(" | ", texts), Font, Brushes.Black, 0, 0)
        End Sub
    End Class

End Namespace
