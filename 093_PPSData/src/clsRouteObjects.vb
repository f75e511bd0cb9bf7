' Keeps an ordered list of map items for a route, together with a bounding box and a colour. Each
' item accepted by Add or either AddRange is stamped with a running MapId. The list is created
' lazily on the first Add and set to Nothing by Clear, so every reader checks for Nothing first,
' and Count reports 0 in that case. Insert and RemoveAt act on the list directly, do nothing while
' it is Nothing, and stamp no MapId. Every member wraps failures in a new exception that carries
' the original as its inner exception.
Imports SelnoTix

Public Class clsRouteObjects
    Private _items As List(Of Legacy.MapItems.clsMapItem)
    ''' <summary>
    ''' Next MapId to hand out. It starts at 1 and rises by one for each item Add accepts. Clear
    ''' does not reset it, so after three adds and a Clear the next item gets 4.
    ''' </summary>
    Private _nextId As Int64 = 1
    ''' <summary>
    ''' Assigning Items replaces the list as it is, without stamping any MapId.
    ''' </summary>
    Public Property Items As List(Of Legacy.MapItems.clsMapItem)
        Get
            Return _items
        End Get
        Set(ByVal value As List(Of Legacy.MapItems.clsMapItem))
            _items = value
        End Set
    End Property
    Public Property TopRightPosition As Legacy.Navigation.clsPosition
    Public Property BottomLeftPosition As Legacy.Navigation.clsPosition

    Public Property RouteColor As Drawing.Color

    Public Sub New()

    End Sub
    Public Sub New(ByVal BottomLeft As Legacy.Navigation.clsPosition, ByVal TopRight As Legacy.Navigation.clsPosition)
        Me.New()
        Me.BottomLeftPosition = BottomLeft
        Me.TopRightPosition = TopRight
    End Sub
    ''' <summary>
    ''' Null items are ignored and use up no id. The id is written onto the item itself before the
    ''' item joins the list.
    ''' </summary>
    Public Sub Add(ByVal MI As Legacy.MapItems.clsMapItem)
        Try
            If MI IsNot Nothing Then
                MI.MapId = _nextId
                _nextId += 1
                If Me.Items Is Nothing Then
                    Me.Items = New List(Of Legacy.MapItems.clsMapItem)
                End If
                Me.Items.Add(MI)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Null entries are skipped here and again in Add. A Nothing list makes the For Each throw, and
    ''' that exception surfaces wrapped.
    ''' </summary>
    Public Sub AddRange(ByVal List As List(Of Legacy.MapItems.clsMapItem))
        Try
            For Each MI As Legacy.MapItems.clsMapItem In List
                If MI IsNot Nothing Then
                    Me.Add(MI)
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
    Public Sub AddRange(ByVal List As Hashtable)
        Try
            ' Only the Hashtable values are taken. Hashtable enumeration order is not guaranteed,
            ' so the MapIds these items receive need not follow the order they were put into the
            ' table. Any value that is not a map item fails the cast and surfaces wrapped.
            For Each MI As Legacy.MapItems.clsMapItem In List.Values
                If MI IsNot Nothing Then
                    Me.Add(MI)
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
    Public Sub Insert(ByVal Index As Integer, ByVal MI As Legacy.MapItems.clsMapItem)
        Try
            If Me.Items IsNot Nothing Then
                Me.Items.Insert(Index, MI)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
    Public Sub RemoveAt(ByVal Index As Integer)
        Try
            If Me.Items IsNot Nothing Then
                Me.Items.RemoveAt(Index)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
    Public Sub RemoveLast()
        Try
            If Me.Items IsNot Nothing Then
                ' On an empty but non-Nothing list, Count - 1 is -1, so RemoveAt throws and the
                ' exception surfaces wrapped.
                Me.Items.RemoveAt(Me.Items.Count - 1)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
    Public Sub Clear()
        Try
            ' Drops the list instead of emptying it. The next Add creates a fresh list, and
            ' _nextId carries on counting.
            Me.Items = Nothing
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
    Public Function Count() As Integer
        Try
            If Me.Items Is Nothing Then
                Return 0
            Else
                Return Me.Items.Count
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    Public Function Clone() As List(Of Legacy.MapItems.clsMapItem)
        Try
            If Me.Items IsNot Nothing Then
                ' GetRange builds a new list holding the same item references. Adding to or
                ' removing from the result leaves Items unchanged, but changes made to the items
                ' themselves are shared.
                Return Me.Items.GetRange(0, Me.Items.Count)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    Public Function Contains(ByVal MapItem As Legacy.MapItems.clsMapItem) As Boolean
        Try
            Dim contains_ls As Boolean = False
            If Me.Items IsNot Nothing Then
                For Each MI As Legacy.MapItems.clsMapItem In Me.Items
                    If MI.Position IsNot Nothing Then
                        ' An item counts as present when its Id equals MapItem.Id and the two
                        ' positions are less than 1 apart as GCDistanceTo measures. Items without
                        ' a Position are skipped.
                        If MI.Id = MapItem.Id And MI.Position.GCDistanceTo(MapItem.Position) < 1 Then
                            contains_ls = True
                            Exit For
                        End If
                    End If
                Next
            End If
            Return contains_ls
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    ''' <summary>
    ''' Matches on Id alone and stops at the first hit. A Nothing or empty list gives False.
    ''' </summary>
    Public Function ContainsId(ByVal Id As String) As Boolean
        Try
            If Me.Items IsNot Nothing Then
                For Each MItem As Legacy.MapItems.clsMapItem In Me.Items
                    If MItem.Id = Id Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function


End Class
