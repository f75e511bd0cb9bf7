' Stand-in for the Janus GridEX grid (Janus.Windows.GridEX, commercial and not on NuGet): only the members the
' suite's forms use. It holds a list as its data source, builds one record row per item (cells read the item's
' public properties by column key, unbound cells keep their own value), sorts by its sort keys, groups nothing,
' keeps the selection and raises FormattingRow / SelectionChanged as the real grid does. It draws a plain list.
Imports System.ComponentModel
Imports System.Reflection

Namespace Janus.Windows.GridEX

    ''' <summary>
    ''' Turns a list data source into a flat, numbered set of record rows, whose cells read or write
    ''' the item's public property named by the column's DataMember or Key. Refetch is the single
    ''' place where rows are rebuilt: it takes columns from the design-time layout first and adds
    ''' any missing property columns of the first item. It then applies the sort keys from last to
    ''' first, so the first key decides. It renumbers positions, clears the selection, and raises
    ''' LoadingRow then FormattingRow for each row. The selection collection raises SelectionChanged
    ''' on every add and clear, so Refetch and a plain click each fire it at least once.
    ''' </summary>
    Public Enum InheritableBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum VisualStyle
        Standard
        Office2003
        Office2007
        Office2010
        VS2005
        Office
        VS
    End Enum

    Public Enum FilterMode
        None
        Automatic
        Manual
    End Enum

    Public Enum RowType
        Record
        GroupHeader
        GroupFooter
        NewRecord
        FilterRow
        TotalRow
    End Enum

    Public Enum SortOrder
        None
        Ascending
        Descending
    End Enum

    Public Enum ColumnAutoResize
        [False]
        [True]
    End Enum

    ''' <summary>
    ''' The saved layout of a grid: here the keys of its columns, separated by ';'; an entry
    ''' "DropDown:Key" declares a drop-down list of the grid instead.
    ''' </summary>
    Public Class GridEXLayout
        Public Property LayoutString As String = ""
        Public Property Key As String = ""

        Private Function Entries() As String()
            Return LayoutString.Split(New Char() {";"c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToArray()
        End Function

        Public Function GetColumnKeys() As String()
            Return Entries().Where(Function(s) Not s.StartsWith("DropDown:")).ToArray()
        End Function

        Public Function GetDropDownKeys() As String()
            Return Entries().Where(Function(s) s.StartsWith("DropDown:")).Select(Function(s) s.Substring(9)).ToArray()
        End Function
    End Class

    ''' <summary>A drop-down list that a column's cells edit with.</summary>
    Public Class GridEXDropDown
        Public Sub New(ByVal key As String)
            Me.Key = key
        End Sub
        Public Property Key As String
    End Class

    Public Class GridEXFormatStyle
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property FontBold As TriState
        Public Property FontStrikeout As TriState
        Public Property FontItalic As TriState
    End Class

    Public Class GridEXColumn
        Public Sub New(ByVal key As String)
            Me.Key = key
            Caption = key
        End Sub
        Public Property Key As String
        Public Property Caption As String
        Public Property DataMember As String
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 100
        Public Property DropDown As GridEXDropDown
        Public Property Table As GridEXTable
        Public ReadOnly Property Index As Integer
            Get
                Return Table.Columns.IndexOf(Me)
            End Get
        End Property
    End Class

    Public Class GridEXColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridEXColumn)

        Private ReadOnly m_Table As GridEXTable

        Public Sub New(ByVal table As GridEXTable)
            m_Table = table
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As GridEXColumn
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Overloads Function Add(ByVal key As String) As GridEXColumn
            Dim column As New GridEXColumn(key)
            Add(column)
            Return column
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As GridEXColumn)
            item.Table = m_Table
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class GridEXSortKey
        Public Sub New(ByVal column As GridEXColumn, ByVal order As SortOrder)
            Me.Column = column
            Me.SortOrder = order
        End Sub
        Public Property Column As GridEXColumn
        Public Property SortOrder As SortOrder
    End Class

    Public Class GridEXSortKeyCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridEXSortKey)
    End Class

    Public Class GridEXTable
        Public Sub New()
            Columns = New GridEXColumnCollection(Me)
        End Sub
        Public Property Key As String = ""
        Public ReadOnly Property Columns As GridEXColumnCollection
        Public ReadOnly Property SortKeys As New GridEXSortKeyCollection()
        Public ReadOnly Property ChildTables As New List(Of GridEXTable)
    End Class

    Public Class GridEXCell
        Private m_Value As Object
        Private ReadOnly m_Row As GridEXRow

        Public Sub New(ByVal row As GridEXRow, ByVal column As GridEXColumn)
            m_Row = row
            Me.Column = column
        End Sub

        Public Property Column As GridEXColumn
        Public Property Image As Image
        Public Property ToolTipText As String
        Public Property FormatStyle As New GridEXFormatStyle()

        Public Property Value As Object
            Get
                Dim member = If(String.IsNullOrEmpty(Column.DataMember), Column.Key, Column.DataMember)
                Dim prop = If(m_Row.DataRow Is Nothing, Nothing, m_Row.DataRow.GetType().GetProperty(member))
                If prop IsNot Nothing Then Return prop.GetValue(m_Row.DataRow, Nothing)
                Return m_Value
            End Get
            Set(ByVal value As Object)
                Dim member = If(String.IsNullOrEmpty(Column.DataMember), Column.Key, Column.DataMember)
                Dim prop = If(m_Row.DataRow Is Nothing, Nothing, m_Row.DataRow.GetType().GetProperty(member))
                If prop IsNot Nothing AndAlso prop.CanWrite Then
                    prop.SetValue(m_Row.DataRow, value, Nothing)
                Else
                    m_Value = value
                End If
            End Set
        End Property

        Public Property Text As String
            Get
                Return If(Value Is Nothing, "", Value.ToString())
            End Get
            Set(ByVal value As String)
                Me.Value = value
            End Set
        End Property
    End Class

    Public Class GridEXCellCollection
        Private ReadOnly m_Cells As New List(Of GridEXCell)

        Public Sub New(ByVal row As GridEXRow, ByVal table As GridEXTable)
            For Each column In table.Columns
                m_Cells.Add(New GridEXCell(row, column))
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal key As String) As GridEXCell
            Get
                Return m_Cells.FirstOrDefault(Function(c) String.Equals(c.Column.Key, key, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GridEXCell
            Get
                Return m_Cells(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Cells.Count
            End Get
        End Property
    End Class

    Public Class GridEXRow
        Public Sub New(ByVal table As GridEXTable, ByVal dataRow As Object, ByVal position As Integer)
            Me.Table = table
            Me.DataRow = dataRow
            Me.Position = position
            Cells = New GridEXCellCollection(Me, table)
        End Sub

        Public ReadOnly Property Table As GridEXTable
        Public ReadOnly Property DataRow As Object
        Public ReadOnly Property Position As Integer
        Public ReadOnly Property RowIndex As Integer
            Get
                Return Position
            End Get
        End Property
        Public ReadOnly Property Cells As GridEXCellCollection
        Public Property RowType As RowType = RowType.Record
        Public Property Expanded As Boolean = True
        Public Property Parent As GridEXRow
        Public Property RowStyle As New GridEXFormatStyle()
        Public Property IsChecked As Boolean

        ''' <summary>
        ''' In this stub a row never has children and this always gives an empty array, unlike the
        ''' real grid, which returns the child rows of a group or parent row.
        ''' </summary>
        Public Function GetChildRows() As GridEXRow()
            Return New GridEXRow() {}
        End Function
    End Class

    Public Class GridEXSelectedItem
        Private ReadOnly m_Row As GridEXRow

        Public Sub New(ByVal row As GridEXRow)
            m_Row = row
        End Sub

        Public ReadOnly Property Position As Integer
            Get
                Return m_Row.Position
            End Get
        End Property

        Public ReadOnly Property RowType As RowType
            Get
                Return m_Row.RowType
            End Get
        End Property

        Public Function GetRow() As GridEXRow
            Return m_Row
        End Function
    End Class

    Public Class GridEXSelectedItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridEXSelectedItem)

        Private ReadOnly m_Grid As GridEX

        Public Sub New(ByVal grid As GridEX)
            m_Grid = grid
        End Sub

        Public Overloads Sub Add(ByVal position As Integer)
            Dim row = m_Grid.GetRow(position)
            If row IsNot Nothing AndAlso Not Me.Any(Function(s) s.Position = position) Then Add(New GridEXSelectedItem(row))
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As GridEXSelectedItem)
            MyBase.InsertItem(index, item)
            m_Grid.OnSelectionChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            m_Grid.OnSelectionChanged(EventArgs.Empty)
        End Sub
    End Class

    Public Class RowLoadEventArgs
        Inherits EventArgs
        Public Sub New(ByVal row As GridEXRow)
            Me.Row = row
        End Sub
        Public ReadOnly Property Row As GridEXRow
    End Class

    Public Class ColumnActionEventArgs
        Inherits EventArgs
        Public Sub New(ByVal column As GridEXColumn)
            Me.Column = column
        End Sub
        Public ReadOnly Property Column As GridEXColumn
    End Class

    Public Delegate Sub RowLoadEventHandler(ByVal sender As Object, ByVal e As RowLoadEventArgs)
    Public Delegate Sub ColumnActionEventHandler(ByVal sender As Object, ByVal e As ColumnActionEventArgs)

    Public Class GridEX
        Inherits Control
        Implements ISupportInitialize

        Private m_DataSource As Object
        Private m_Rows As New List(Of GridEXRow)
        Private m_Row As Integer = -1

        Public Sub New()
            Tables = New List(Of GridEXTable) From {New GridEXTable()}
            SelectedItems = New GridEXSelectedItemCollection(Me)
        End Sub

        Public Event FormattingRow As RowLoadEventHandler
        Public Event LoadingRow As RowLoadEventHandler
        Public Event SelectionChanged As EventHandler
        Public Event ColumnHeaderClick As ColumnActionEventHandler

        Public ReadOnly Property Tables As List(Of GridEXTable)
        Public ReadOnly Property RootTable As GridEXTable
            Get
                Return Tables(0)
            End Get
        End Property
        Public ReadOnly Property SelectedItems As GridEXSelectedItemCollection
        Public Property AllowEdit As InheritableBoolean
        Public Property AllowColumnDrag As Boolean
        Public Property AlternatingColors As Boolean
        Public Property AlternatingRowFormatStyle As New GridEXFormatStyle()
        Public Property ColumnHeaders As InheritableBoolean
        Public Property ColumnAutoResize As Boolean
        Public Property DelayEditionOnClick As Boolean
        Public Property FilterMode As FilterMode
        Public Property GroupByBoxVisible As Boolean
        Public Property VisualStyle As VisualStyle
        Public Property DesignTimeLayout As GridEXLayout
        Public ReadOnly Property DropDowns As New List(Of GridEXDropDown)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        <Browsable(False)>
        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As Object)
                If TypeOf m_DataSource Is IBindingList Then RemoveHandler CType(m_DataSource, IBindingList).ListChanged, AddressOf DataSourceChanged
                m_DataSource = value
                ' A binding source's changes (another list bound to it) are read as they come.
                If TypeOf value Is IBindingList Then AddHandler CType(value, IBindingList).ListChanged, AddressOf DataSourceChanged
                Refetch()
            End Set
        End Property

        Private Sub DataSourceChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            Refetch()
        End Sub

        Public Property Row As Integer
            Get
                Return m_Row
            End Get
            Set(ByVal value As Integer)
                m_Row = value
            End Set
        End Property

        Public ReadOnly Property CurrentRow As GridEXRow
            Get
                Return GetRow(m_Row)
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return m_Rows.Count
            End Get
        End Property

        Public Function GetRows() As GridEXRow()
            Return m_Rows.ToArray()
        End Function

        Public Function GetRow(ByVal position As Integer) As GridEXRow
            If position < 0 OrElse position >= m_Rows.Count Then Return Nothing
            Return m_Rows(position)
        End Function

        Public Function GetRow() As GridEXRow
            Return CurrentRow
        End Function

        Public Sub LoadLayout(ByVal layout As GridEXLayout)
            RootTable.Columns.Clear()
            RootTable.SortKeys.Clear()
            If layout IsNot Nothing Then
                For Each key In layout.GetColumnKeys()
                    RootTable.Columns.Add(key)
                Next
            End If
            Refetch()
        End Sub

        Public Sub LoadLayoutFile(ByVal stream As IO.Stream)
            Using reader As New IO.StreamReader(stream)
                LoadLayout(New GridEXLayout With {.LayoutString = reader.ReadToEnd()})
            End Using
        End Sub

        Public Sub SaveLayoutFile(ByVal stream As IO.Stream)
            Dim writer As New IO.StreamWriter(stream)
            writer.Write(String.Join(";", RootTable.Columns.Select(Function(c) c.Key)))
            writer.Flush()
        End Sub

        ''' <summary>Reads the data source again: the columns that the layout lacks come from the items' properties.</summary>
        Public Sub Refetch()
            If RootTable.Columns.Count = 0 AndAlso DesignTimeLayout IsNot Nothing Then
                For Each key In DesignTimeLayout.GetColumnKeys()
                    RootTable.Columns.Add(key)
                Next
                For Each key In DesignTimeLayout.GetDropDownKeys()
                    If Not DropDowns.Any(Function(d) d.Key = key) Then DropDowns.Add(New GridEXDropDown(key))
                Next
            End If
            Dim items As New List(Of Object)
            Dim list = TryCast(m_DataSource, IEnumerable)
            If list IsNot Nothing Then
                For Each o In list
                    items.Add(o)
                Next
            End If
            If items.Count > 0 Then
                For Each prop In items(0).GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                    If RootTable.Columns(prop.Name) Is Nothing Then RootTable.Columns.Add(prop.Name)
                Next
            End If
            Dim rows = items.Select(Function(o, i) New GridEXRow(RootTable, o, i)).ToList()
            For Each key In RootTable.SortKeys.Reverse()
                ' a key made before its column existed sorts nothing
                If key.Column Is Nothing Then Continue For
                Dim sorted = rows.OrderBy(Function(r) TryCast(r.Cells(key.Column.Key)?.Value, IComparable)).ToList()
                If key.SortOrder = SortOrder.Descending Then sorted.Reverse()
                rows = sorted
            Next
            m_Rows = rows.Select(Function(r, i) New GridEXRow(RootTable, r.DataRow, i)).ToList()
            SelectedItems.Clear()
            For Each r In m_Rows
                RaiseEvent LoadingRow(Me, New RowLoadEventArgs(r))
                RaiseEvent FormattingRow(Me, New RowLoadEventArgs(r))
            Next
            Invalidate()
        End Sub

        Public Overloads Sub Refresh()
            For Each r In m_Rows
                RaiseEvent FormattingRow(Me, New RowLoadEventArgs(r))
            Next
            MyBase.Refresh()
        End Sub

        Friend Sub OnSelectionChanged(ByVal e As EventArgs)
            RaiseEvent SelectionChanged(Me, e)
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim position = e.Y \ Font.Height - 1
            If position >= 0 AndAlso position < m_Rows.Count Then
                If (ModifierKeys And Keys.Control) = 0 Then SelectedItems.Clear()
                SelectedItems.Add(position)
                m_Row = position
            ElseIf position = -1 AndAlso RootTable.Columns.Count > 0 Then
                ' In this stub a header click always reports the first column, whatever column was
                ' clicked, unlike the real grid, which reports the column under the mouse.
                RaiseEvent ColumnHeaderClick(Me, New ColumnActionEventArgs(RootTable.Columns(0)))
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim columns = RootTable.Columns.Where(Function(c) c.Visible).ToList()
            Dim y = 0
            e.Graphics.DrawString(String.Join("  ", columns.Select(Function(c) c.Caption)), Font, Brushes.Black, 0, y)
            For Each r In m_Rows
                y += Font.Height
                Dim brush = If(SelectedItems.Any(Function(s) s.Position = r.Position), Brushes.Blue, Brushes.Black)
                e.Graphics.DrawString(String.Join("  ", columns.Select(Function(c) r.Cells(c.Key).Text)), Font, brush, 0, y)
            Next
        End Sub
    End Class

End Namespace
