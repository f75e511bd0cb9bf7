Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports SelnoTix.Domain
Imports SelnoTix.FlightPlanningViewBaseClasses
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Namespace View
''' <summary>
''' Keeps the aggregate rows of the four grids current after cell edits and view-model property
''' changes.
''' </summary>
Public Class MassAndBalanceView
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        AddHandler cargoGrid.CellEditEnded, AddressOf Me.HandleCellEdited
        AddHandler crewGrid.CellEditEnded, AddressOf Me.HandleCellEdited
        AddHandler paxGrid.CellEditEnded, AddressOf Me.HandleCellEdited
        AddHandler fuelGrid.CellEditEnded, AddressOf Me.HandleCellEdited
        AddHandler fuelGrid.DataContextChanged, AddressOf Me.HandleDataContextChanged
        AddHandler cargoGrid.DataContextChanged, AddressOf Me.HandleDataContextChanged
        AddHandler crewGrid.DataContextChanged, AddressOf Me.HandleDataContextChanged
        AddHandler paxGrid.DataContextChanged, AddressOf Me.HandleDataContextChanged

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Refreshes the Aggregates at each change in the grids.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="evArgs"></param>
    Private Sub HandleCellEdited(sender As Object, evArgs As EventArgs)
        ' Recomputes all four grids, whichever grid was edited.
        cargoGrid.CalculateAggregates()
        paxGrid.CalculateAggregates()
        crewGrid.CalculateAggregates()
        fuelGrid.CalculateAggregates()
    End Sub

    ''' <summary>
    ''' The DataContext for the Grids is set asynchronously, so we cannot register for theDataContext.PropertyChanged events immediately.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="evArgs"></param>
    Private Sub HandleDataContextChanged(sender As Object, evArgs As DependencyPropertyChangedEventArgs)

        ' Only attached to RadGridView instances, so the cast holds.
        Dim grid As RadGridView = DirectCast(sender, RadGridView)
        ' The old DataContext keeps the handler while another grid still uses it.
        If (TypeOf evArgs.OldValue Is INotifyPropertyChanged) AndAlso Not (cargoGrid.DataContext Is evArgs.OldValue OrElse crewGrid.DataContext Is evArgs.OldValue OrElse paxGrid.DataContext Is evArgs.OldValue OrElse fuelGrid.DataContext Is evArgs.OldValue) Then
            Dim oldDc As INotifyPropertyChanged = DirectCast(evArgs.OldValue, INotifyPropertyChanged)
            RemoveHandler oldDc.PropertyChanged, AddressOf Me.HandlePropertyChanged
        End If
        If (TypeOf grid.DataContext Is INotifyPropertyChanged) Then
            Dim dc As INotifyPropertyChanged = DirectCast(grid.DataContext, INotifyPropertyChanged)
            ' The grids can share one DataContext. Removing the handler first keeps a single
            ' subscription instead of one per grid.
            RemoveHandler dc.PropertyChanged, AddressOf Me.HandlePropertyChanged
            AddHandler dc.PropertyChanged, AddressOf Me.HandlePropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the CalculateAggregates of the grids.    
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="evArgs"></param>
    Private Sub HandlePropertyChanged(sender As Object, evArgs As PropertyChangedEventArgs)

        ' Since I am changing the aggregates, this will lead to a recursive call to all the updates,
        ' because setting the aggregates will trigger a change notification!!
        ' I don't want that. So the change will have to be delayed until the current notificaiton is done!

        ' Need to put this into the dispatcher, as setting the aggregate triggers a recursive change notification.
        Dim action = New Action (Of Object, String) (AddressOf Me.RefreshAggregates)
        ' Deferring until the current notification finishes avoids the recursive notification that
        ' CalculateAggregates triggers.
        Me.Dispatcher.BeginInvoke (action, sender, evArgs.PropertyName)

    End Sub

    ''' <summary>
    '''  Setting the Aggregate Value causes recalculations of the Grid. Like this, the change triggers a recalculation.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="str"></param>
    Private Sub RefreshAggregates(sender As Object, str As String)

        ' Only the first keyword found is handled, in the order cargo, fuel, pax, crew. Names
        ' matching none refresh nothing.
        If str.ToLowerInvariant.Contains("cargo") Then
            Me.cargoGrid.CalculateAggregates ()
            Return
        End If
        If str.ToLowerInvariant.Contains("fuel") Then
            Me.fuelGrid.CalculateAggregates ()
            Return
        End If
        If str.ToLowerInvariant.Contains("pax") Then
            Me.paxGrid.CalculateAggregates ()
            Return
        End If
        If str.ToLowerInvariant.Contains("crew") Then
            Me.crewGrid.CalculateAggregates ()
        End If
    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        FindChildAndSetFocus(Me)
    End Sub

    ''' <summary>
    ''' Searches depth-first and focuses the first focusable FrameworkElement. True ends the search
    ''' at every level.
    ''' </summary>
    Private Function FindChildAndSetFocus(obj As DependencyObject) As Boolean
        For index = 0 To VisualTreeHelper.GetChildrenCount(obj) - 1

            ' Retrieve child visual at specified index value.
            Dim child = VisualTreeHelper.GetChild(obj, index)

            ' Do processing of the child visual object.
            Dim csc As FrameworkElement

            csc = TryCast(child, FrameworkElement)
            If csc IsNot Nothing AndAlso csc.Focusable Then
                csc.Focus()
                Return True
            ElseIf FindChildAndSetFocus(child) Then
                Return True
            End If
        Next index
        Return False
    End Function
End Class
End Namespace
