' Holds one procedure for an airport: its identifier, runway, ordered departure points and route
' distance. CalculateDistance adds up the great-circle legs between consecutive point positions
' and stores the total in Dist. LastPoint feeds the ID getter, which rewrites the stored
' identifier so that its first four characters become the full ID of the final point. UniqueId is
' built on first read from SIDId, the end point IDs and the runway, then cached, so later changes
' to those members do not alter it.
Imports SelnoTix.Legacy.Navigation

Public Class clsSidData
    Implements ILegacySidData
    Private pId, pUniqueId As String
    Public Property AptId As String
    Public Property DepPoints As List(Of clsSidPoint)
    Public Property ID() As String
        Get
            ' If the last point's ID is longer than three characters, the stored ID does not
            ' already start with it, and both share their first four characters, those four
            ' characters are replaced by the whole point ID. For example, last point ABCDE and
            ' stored ABCD1X give ABCDE1X. The change is kept in pId, so later reads leave it as it
            ' is. Any exception, such as one from a Nothing pId, is swallowed and the current
            ' value is returned.
            Try
                If LastPoint() IsNot Nothing Then
                    If LastPoint.ID.Length > 3 Then
                        If Not pId.StartsWith(LastPoint.ID) Then
                            'current first four letters are identical with last point
                            If pId.Length > 3 Then
                                If pId.Substring(0, 4) = LastPoint.ID.Substring(0, 4) Then
                                    pId = LastPoint.ID & pId.Remove(0, 4)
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
    Public Property SIDId As Integer
    Public Property Availability As List(Of clsSIDSTARClosure)

    Public ReadOnly Property UniqueId As String
        Get
            ' For example, SIDId 5, points WPA through WPB and runway 27 give 5-WPA-WPB-27. A list
            ' with a single point adds that point's ID only once.
            If pUniqueId Is Nothing Then
                pUniqueId = SIDId.ToString
                If DepPoints IsNot Nothing Then
                    If DepPoints.Count > 0 Then
                        pUniqueId &= "-" & DepPoints.First.ID
                    End If
                    If DepPoints.Count > 1 Then
                        pUniqueId &= "-" & DepPoints.Last.ID
                    End If
                End If
                If Not String.IsNullOrEmpty(Rwy) Then
                    pUniqueId &= "-" & Rwy
                End If
            End If
            Return pUniqueId
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(AptId As String, Id As String, Rwy As String, Dist As Double)
        Call Me.New
        Me.AptId = AptId
        Me.ID = Id
        Me.Rwy = Rwy
        Me.Dist = Dist
    End Sub

    Sub New(SIDId As Integer, AptId As String, Id As String, Rwy As String, Dist As Double)
        Call Me.New(AptId, Id, Rwy, Dist)
        Me.SIDId = SIDId
    End Sub

    Public Sub CalculateDistance()
        Dim i As Integer
        Dim NewDist As Double
        Dim Prev As clsPosition
        Try
            ' The first point only sets Prev. A later point without a position is skipped, so the
            ' leg runs from the last positioned point. The sum is rounded to a whole number. Any
            ' error is rethrown inside a new exception.
            For i = 0 To DepPoints.Count - 1
                If Prev Is Nothing Then
                    Prev = DepPoints(i).Position
                ElseIf DepPoints(i) Is Nothing Or DepPoints(i).Position Is Nothing Then
                Else
                    NewDist = NewDist + Prev.GCDistanceTo(DepPoints(i).Position)
                    Prev = DepPoints(i).Position
                End If
            Next
            Dist = Math.Round(NewDist, 0)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Function LastPoint() As clsSidPoint
        ' Returns the final point, or Nothing when the list is Nothing or empty.
        Try
            If DepPoints IsNot Nothing Then
                If DepPoints.Count > 0 Then Return DepPoints(DepPoints.Count - 1)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
        Return Nothing
    End Function

    Public Function Clone() As clsSidData
        ' This is a shallow copy: the clone shares the DepPoints and Availability lists with the
        ' original and keeps any cached UniqueId.
        Return MemberwiseClone()
    End Function
End Class
