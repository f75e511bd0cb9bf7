' Holds one arrival procedure for an airport: its identifier, runway, ordered arrival points,
' route distance and an approach flag. CalculateDistance adds up the great-circle legs between
' consecutive point positions and stores the total in Dist. FirstPoint feeds the ID getter, which
' rewrites the stored identifier so that its first four characters become the full ID of the first
' point. UniqueId is built on first read from STARId, the end point IDs and the runway, then
' cached, so later changes do not alter it.
Imports SelnoTix.Legacy.Navigation

Public Class clsStarData
    Implements ILegacyStarData
    Private pId, pUniqueId As String

    Public Property AptId As String
    Public Property ArrPoints As List(Of clsStarPoint)
    Public Property ID() As String
        Get
            ' If the first point's ID is longer than three characters, the stored ID does not
            ' start with it, and both share their first four characters, those four characters
            ' become the whole point ID. For example, first point WXYZA and stored WXYZ2B give
            ' WXYZA2B, and the result is kept in pId. Errors are swallowed and the current value
            ' is returned.
            Try
                If FirstPoint() IsNot Nothing Then
                    If FirstPoint.ID.Length > 3 Then
                        If Not pId.StartsWith(FirstPoint.ID) Then
                            'current not start with same first point 
                            If pId.Length > 3 Then
                                If pId.Substring(0, 4) = FirstPoint.ID.Substring(0, 4) Then
                                    pId = FirstPoint.ID & pId.Remove(0, 4)
                                End If
                            End If
                        End If
                    End If
                End If
            Catch
            End Try
            Return pId
        End Get
        Set(value As String)
            pId = value
        End Set
    End Property

    Public Property Rwy As String
    Public Property Dist As Double
    Public Property STARId As Integer
    Public Property Availability As List(Of clsSIDSTARClosure)
    Public ReadOnly Property UniqueId As String
        Get
            ' For example, STARId 7 with points P1 through P9 and runway 09L gives 7-P1-P9-09L.
            ' Without a runway, only the number and point IDs are joined.
            If pUniqueId Is Nothing Then
                pUniqueId = STARId.ToString
                If ArrPoints IsNot Nothing Then
                    If ArrPoints.Count > 0 Then
                        pUniqueId &= "-" & ArrPoints.First.ID
                    End If
                    If ArrPoints.Count > 1 Then
                        pUniqueId &= "-" & ArrPoints.Last.ID
                    End If
                End If
                If Not String.IsNullOrEmpty(Rwy) Then
                    pUniqueId &= "-" & Rwy
                End If
            End If
            Return pUniqueId
        End Get
    End Property
    Public Property IsApproach As Boolean

    Public Sub New()
    End Sub

    Public Sub New(AptId As String, Id As String, Rwy As String, Dist As Double)
        Call Me.New
        Me.AptId = AptId
        Me.ID = Id
        Me.Rwy = Rwy
        Me.Dist = Dist
    End Sub


    Sub New(STARId As Integer, AptId As String, Id As String, Rwy As String, Dist As Double)
        Call Me.New(AptId, Id, Rwy, Dist)
        Me.STARId = STARId
    End Sub

    Public Sub CalculateDistance()
        Dim i As Integer
        Dim NewDist As Double
        Dim Prev As clsPosition
        Try
            ' The first point only sets Prev. Points without a position are skipped, so the next
            ' leg starts from the last positioned point. The total is rounded to a whole number,
            ' and errors are rethrown wrapped in a new exception.
            For i = 0 To ArrPoints.Count - 1
                If Prev Is Nothing Then
                    Prev = ArrPoints(i).Position
                ElseIf ArrPoints(i) Is Nothing Or
                       ArrPoints(i).Position Is Nothing Then
                Else
                    NewDist = NewDist + Prev.GCDistanceTo(ArrPoints(i).Position)
                    Prev = ArrPoints(i).Position
                End If
            Next
            Dist = Math.Round(NewDist, 0)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Function FirstPoint() As clsStarPoint
        Try
            ' Returns Nothing for a Nothing or empty list, so the ID getter leaves the identifier
            ' unchanged.
            If ArrPoints IsNot Nothing AndAlso ArrPoints.Count > 0 Then Return ArrPoints(0)
            Return Nothing
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' This is a shallow copy: the clone shares the ArrPoints and Availability lists and any cached
    ''' UniqueId.
    ''' </summary>
    Public Function Clone() As clsStarData
        Return MemberwiseClone()
    End Function
End Class
