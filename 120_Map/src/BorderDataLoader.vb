' Hands country borders to subscribers of DrawBorderShape_Event: every COUNTRIES surface in the
' data set's database is read as text, parsed into a geography and split into rings. A ring
' becomes one border shape when any of its points lies in the given box. Instance keeps one loader
' per data set, so handlers attached to it persist across calls. FastRouting_Action_Event reports
' the start and the end.
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Types
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation

''' <summary>
''' Hands the country borders of one border data set (the COUNTRIES outlines of its database) to
''' whoever handles DrawBorderShape_Event, one ring a shape.
''' </summary>
Public Class BorderDataLoader
    Protected BorderDataSet As IBorderDataSet

    Protected Sub New(ByVal BorderDataSet As IBorderDataSet)
        Me.BorderDataSet = BorderDataSet
    End Sub

    Private Shared m_Instances As New Dictionary(Of IBorderDataSet, BorderDataLoader)

    ''' <summary>
    ''' Repeated calls with the same data set return the same loader, so event handlers stay
    ''' attached.
    ''' </summary>
    Shared Function Instance(ByVal BorderDataSet As IBorderDataSet) As BorderDataLoader
        If Not m_Instances.ContainsKey(BorderDataSet) Then
            m_Instances.Add(BorderDataSet, New BorderDataLoader(BorderDataSet))
        End If
        Return m_Instances(BorderDataSet)
    End Function

    Event FastRouting_Action_Event(ByVal Action As String)
    Event DrawBorderShape_Event(ByVal MapItem As clsMapItem)

    ''' <summary>Raises DrawBorderShape_Event for each border ring with a point inside the area.</summary>
    Public Sub DoDrawBorderFromSQL(ByVal BLPos As clsPosition, ByVal TRPos As clsPosition)
        Try
            RaiseEvent FastRouting_Action_Event("Drawing borders")
            Using Connection As New SqlConnection(BorderDataSet.ConnectionString)
                Connection.Open()
                ' ToString yields the surface as well-known text, which SqlGeography.Parse reads
                ' back below.
                Using Command As New SqlCommand("SELECT COUNTRYSURFACE.ToString() AS COUNTRYSURFACE FROM COUNTRIES", Connection)
                    Using Reader As SqlDataReader = Command.ExecuteReader()
                        While Reader.Read()
                            Dim Surface As SqlGeography = SqlGeography.Parse(Reader.GetString(0))
                            ' SqlGeography numbers rings and points from 1, hence 1 To the count.
                            For r As Integer = 1 To Surface.NumRings().Value
                                Dim Ring As SqlGeography = Surface.RingN(r)
                                Dim Positions As New List(Of clsPosition)
                                For p As Integer = 1 To Ring.STNumPoints().Value
                                    Dim Point As SqlGeography = Ring.STPointN(p)
                                    Positions.Add(New clsPosition(Point.Lat.Value, Point.Long.Value))
                                Next
                                ' A ring passes when at least one vertex lies in the box, so a
                                ' ring crossing the box with no vertex inside is skipped.
                                ' Longitudes are compared without wrapping: BL 170, TR -170
                                ' matches nothing.
                                If Positions.Any(Function(Pos) Pos.Latitude >= BLPos.Latitude AndAlso Pos.Latitude <= TRPos.Latitude AndAlso Pos.Longitude >= BLPos.Longitude AndAlso Pos.Longitude <= TRPos.Longitude) Then
                                    RaiseEvent DrawBorderShape_Event(New clsMapItem(New clsBorderShape(Positions)))
                                End If
                            Next
                        End While
                    End Using
                End Using
            End Using
            RaiseEvent FastRouting_Action_Event("Borders drawn")
        Catch ex As Exception
            ' Any failure, parsing included, surfaces with this message and the cause as
            ' InnerException.
            Throw New Exception("Map - BorderDataLoader", ex)
        End Try
    End Sub
End Class
