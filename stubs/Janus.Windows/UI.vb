' Stand-in for the Janus UI controls (Janus.Windows.UI tabs and docking panels, Janus.Windows.EditControls buttons,
' group boxes and combo boxes, Janus.Windows.ButtonBar, Janus.Windows.TimeLine printing; commercial, not on NuGet):
' only the members the suite's forms use, each on the plain Windows Forms control that does the same work.
Imports System.ComponentModel

Namespace Janus.Windows.UI

    Public Enum VisualStyle
        Standard
        Office2003
        Office2007
        Office2010
        VS2005
        Office
    End Enum

    Public Enum InheritableBoolean
        [Default]
        [True]
        [False]
    End Enum

End Namespace

Namespace Janus.Windows.UI.Tab

    Public Class UITabPage
        Inherits Panel

        ' The page's header in the header row of its tab; a click on it chooses the page.
        Friend ReadOnly Header As New RadioButton With {.Appearance = Appearance.Button, .AutoSize = True}

        Public Sub New()
            AddHandler Header.Click, Sub() CType(Parent, UITab).SelectedTab = Me
        End Sub

        Public Property Key As String

        ' A page that the program hides has no header.
        Public Property TabVisible As Boolean
            Get
                Return m_TabVisible
            End Get
            Set(ByVal value As Boolean)
                m_TabVisible = value
                Header.Visible = value
            End Set
        End Property
        Private m_TabVisible As Boolean = True

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
                Header.Text = value
            End Set
        End Property
    End Class

    Public Class UITabPageCollection
        Inherits System.Collections.ObjectModel.Collection(Of UITabPage)

        Private ReadOnly m_Tab As UITab

        Public Sub New(ByVal tab As UITab)
            m_Tab = tab
        End Sub

        Public Sub AddRange(ByVal pages As UITabPage())
            For Each page In pages
                Add(page)
            Next
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As UITabPage
            Get
                Return Me.FirstOrDefault(Function(p) p.Key = key OrElse p.Name = key)
            End Get
        End Property

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As UITabPage)
            MyBase.InsertItem(index, item)
            item.Dock = DockStyle.Fill
            item.Visible = False
            m_Tab.Controls.Add(item)
            item.BringToFront() ' docked after the header row, in the space below it
            m_Tab.Headers.Controls.Add(item.Header)
            m_Tab.Headers.Controls.SetChildIndex(item.Header, index)
            If m_Tab.SelectedTab Is Nothing Then m_Tab.SelectedTab = item
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim page = Me(index)
            MyBase.RemoveItem(index)
            m_Tab.Controls.Remove(page)
            m_Tab.Headers.Controls.Remove(page.Header)
            If m_Tab.SelectedTab Is page Then m_Tab.SelectedTab = Me.FirstOrDefault()
        End Sub
    End Class

    Public Class TabEventArgs
        Inherits EventArgs
        Public Sub New(ByVal page As UITabPage, ByVal previousPage As UITabPage)
            Me.Page = page
            Me.PreviousPage = previousPage
        End Sub
        Public ReadOnly Property Page As UITabPage
        Public ReadOnly Property PreviousPage As UITabPage
    End Class

    Public Delegate Sub TabEventHandler(ByVal sender As Object, ByVal e As TabEventArgs)

    ''' <summary>Pages of which one shows at a time, below a row of their headers; choosing another (a click on
    ''' its header) raises SelectedTabChanged (a page chosen while the designer initializes the tab raises it
    ''' at EndInit, once the pages are named).</summary>
    Public Class UITab
        Inherits Control
        Implements ISupportInitialize

        Private m_Selected As UITabPage
        Private m_Initializing As Boolean
        Friend ReadOnly Headers As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}

        Public Sub New()
            Controls.Add(Headers)
            TabPages = New UITabPageCollection(Me)
        End Sub

        Public Event SelectedTabChanged As TabEventHandler

        Public ReadOnly Property TabPages As UITabPageCollection

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_Initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_Initializing = False
            If m_Selected IsNot Nothing Then RaiseEvent SelectedTabChanged(Me, New TabEventArgs(m_Selected, Nothing))
        End Sub

        Public Property SelectedTab As UITabPage
            Get
                Return m_Selected
            End Get
            Set(ByVal value As UITabPage)
                If value Is m_Selected Then Return
                Dim previous = m_Selected
                If previous IsNot Nothing Then previous.Visible = False
                m_Selected = value
                If value IsNot Nothing Then
                    value.Visible = True
                    value.Header.Checked = True
                    If Not m_Initializing Then RaiseEvent SelectedTabChanged(Me, New TabEventArgs(value, previous))
                End If
            End Set
        End Property
    End Class

End Namespace

Namespace Janus.Windows.UI.Dock

    Public Enum PanelVisualStyle
        Standard
        Office2003
        Office2007
        Office2010
        Office
    End Enum

    Public Enum PanelDockStyle
        Left
        Right
        Top
        Bottom
        Fill
    End Enum

    Public Class UIPanelInnerContainer
        Inherits Panel
    End Class

    Public Class UIPanel
        Inherits Panel
        Implements ISupportInitialize

        Private m_InnerContainer As UIPanelInnerContainer

        Public Sub New()
            InnerContainer = New UIPanelInnerContainer()
        End Sub

        ' The panel shows its inner container, filling it.
        Public Property InnerContainer As UIPanelInnerContainer
            Get
                Return m_InnerContainer
            End Get
            Set(ByVal value As UIPanelInnerContainer)
                If m_InnerContainer IsNot Nothing Then Controls.Remove(m_InnerContainer)
                m_InnerContainer = value
                value.Dock = DockStyle.Fill
                Controls.Add(value)
            End Set
        End Property
        Public Property Id As Guid
        Public Property CloseButtonVisible As Janus.Windows.UI.InheritableBoolean
        Public Property AutoHideButtonVisible As Janus.Windows.UI.InheritableBoolean
        Public Property AllowResize As Janus.Windows.UI.InheritableBoolean
        Public Property AllowPanelDrop As Janus.Windows.UI.InheritableBoolean
        Public Property AllowPanelDrag As Janus.Windows.UI.InheritableBoolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
    End Class

    ''' <summary>Docks its panels in the container control, where their dock information puts them.</summary>
    Public Class UIPanelManager
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly m_Docks As New Dictionary(Of Guid, PanelDockStyle)
        Private ReadOnly m_Sizes As New Dictionary(Of Guid, Size)

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ContainerControl As ContainerControl
        Public ReadOnly Property Panels As New List(Of UIPanel)

        Public Sub BeginPanelInfo()
            m_Docks.Clear()
        End Sub

        ''' <summary>
        ''' This stub ignores the visible argument, so EndPanelInfo still adds a panel recorded as
        ''' hidden to the container, and it shows with whatever visibility it already had; Janus
        ''' hides such a panel.
        ''' </summary>
        Public Sub AddDockPanelInfo(ByVal id As Guid, ByVal dock As PanelDockStyle, ByVal size As Size, ByVal visible As Boolean)
            m_Docks(id) = dock
            m_Sizes(id) = size
        End Sub

        ''' <summary>
        ''' This stub ignores floating panel info. EndPanelInfo finds no dock entry for such a panel
        ''' and docks it on the left, keeping its own size. Janus shows the panel floating at the
        ''' given location and size.
        ''' </summary>
        Public Sub AddFloatingPanelInfo(ByVal id As Guid, ByVal location As Point, ByVal size As Size, ByVal visible As Boolean)
        End Sub

        Public Sub EndPanelInfo()
            For Each panel In Panels
                Dim dock As PanelDockStyle = PanelDockStyle.Left
                m_Docks.TryGetValue(panel.Id, dock)
                panel.Dock = CType([Enum].Parse(GetType(DockStyle), dock.ToString()), DockStyle)
                If m_Sizes.ContainsKey(panel.Id) Then panel.Size = m_Sizes(panel.Id)
                If ContainerControl IsNot Nothing AndAlso Not ContainerControl.Controls.Contains(panel) Then ContainerControl.Controls.Add(panel)
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace Janus.Windows.EditControls

    Public Class UIButton
        Inherits Button
        Public Property VisualStyle As Janus.Windows.UI.VisualStyle
    End Class

    Public Class UIGroupBox
        Inherits GroupBox
        Implements ISupportInitialize
        Public Property VisualStyle As Janus.Windows.UI.Dock.PanelVisualStyle
        Public Property Icon As Icon

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UIFormatStyle
        Public Property Alpha As Integer
    End Class

    Public Class UIComboBoxItem
        Public Property Value As Object
        Public Property Text As String
        Public Property IsSeparator As Boolean
        Public ReadOnly Property FormatStyle As New UIFormatStyle()

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>A drop-down list of UIComboBoxItem (or plain) items.</summary>
    Public Class UIComboBox
        Inherits ComboBox
        Public Property VisualStyle As Janus.Windows.UI.VisualStyle

        Public Shadows ReadOnly Property Items As UIComboBoxItemCollection
            Get
                Return New UIComboBoxItemCollection(Me)
            End Get
        End Property

        Public ReadOnly Property SelectedItemValue As Object
            Get
                Dim item = TryCast(SelectedItem, UIComboBoxItem)
                Return If(item Is Nothing, SelectedItem, item.Value)
            End Get
        End Property
    End Class

    Public Class UIComboBoxItemCollection
        Private ReadOnly m_Box As ComboBox

        Public Sub New(ByVal box As ComboBox)
            m_Box = box
        End Sub

        Public Sub AddRange(ByVal items As UIComboBoxItem())
            m_Box.Items.AddRange(items)
        End Sub

        Public Function Add(ByVal item As Object) As Integer
            Return m_Box.Items.Add(item)
        End Function

        Public Sub Clear()
            m_Box.Items.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Box.Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return m_Box.Items(index)
            End Get
        End Property
    End Class

End Namespace

Namespace Janus.Windows.ButtonBar

    Public Enum VisualStyle
        Standard
        Office2003
        Office2007
        Office2010
        Office
    End Enum

    Public Enum ImageDrawMode
        Normal
        Stretch
        Tile
    End Enum

    Public Enum ButtonBarView
        LargeIcons
        SmallIcons
    End Enum

    Public Class ButtonBarItem
        Public Property Key As String
        Public Property Text As String
        Public Property Icon As Icon
        Public Property Visible As Boolean = True
    End Class

    Public Class ButtonBarGroup
        Public Property Key As String
        Public Property Text As String
        Public Property Icon As Icon
        Public Property View As ButtonBarView
        Public ReadOnly Property Items As New ButtonBarItemCollection()
    End Class

    Public Class ButtonBarItemCollection
        Inherits List(Of ButtonBarItem)
    End Class

    Public Class ButtonBarGroupCollection
        Inherits List(Of ButtonBarGroup)
    End Class

    Public Class ItemEventArgs
        Inherits EventArgs
        Public Sub New(ByVal item As ButtonBarItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As ButtonBarItem
    End Class

    Public Delegate Sub ItemEventHandler(ByVal sender As Object, ByVal e As ItemEventArgs)

    ''' <summary>The groups' visible items, one line each; clicking a line (or PerformClick) raises ItemClick.</summary>
    Public Class ButtonBar
        Inherits Control
        Implements ISupportInitialize

        Public Event ItemClick As ItemEventHandler

        Public ReadOnly Property Groups As New ButtonBarGroupCollection()
        Public Property VisualStyle As VisualStyle
        Public Property BackgroundImageDrawMode As ImageDrawMode

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private Function VisibleItems() As List(Of ButtonBarItem)
            Return Groups.SelectMany(Function(g) g.Items).Where(Function(i) i.Visible).ToList()
        End Function

        Public Sub PerformClick(ByVal item As ButtonBarItem)
            RaiseEvent ItemClick(Me, New ItemEventArgs(item))
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim items = VisibleItems()
            Dim index = e.Y \ (Font.Height + 6)
            If index >= 0 AndAlso index < items.Count Then PerformClick(items(index))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim y = 0
            For Each item In VisibleItems()
                e.Graphics.DrawString(item.Text, Font, Brushes.Black, 4, y + 3)
                y += Font.Height + 6
            Next
        End Sub
    End Class

End Namespace

Namespace Janus.Windows.TimeLine

    Public Class TimeLinePrintDocument
        Inherits System.Drawing.Printing.PrintDocument
    End Class

End Namespace
