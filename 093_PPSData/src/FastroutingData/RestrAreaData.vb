' Converts restricted airspace geography into red, named map polygons and measures that geography
' to filter out unusable shapes. GetMapShape and IsValidShape both reject a missing airspace or
' shape. GetArea returns 0 for missing or invalid geometry, which IsValidShape then treats as
' invalid. Multi-part geometries are reduced to their largest part before their vertices are read
' out as positions.
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.Legacy.MapItems
Imports System.Drawing
Imports Microsoft.SqlServer.Types
Imports System.Data.SqlTypes
Imports SelnoTix.Legacy.Navigation

Namespace FastroutingData
    Public Class RestrAreaData

        Public Shared LargestArea As Double
        Public Shared LargestShape As String

        ''' <summary>
        ''' Returns Nothing for a missing airspace, a missing shape or a shape that SqlGeography
        ''' reports as invalid, so callers must handle a null result.
        ''' </summary>
        Public Shared Function GetMapShape(restrictedAirspace As ERestrictedAirspace) As clsMapShape
            If restrictedAirspace Is Nothing Then
                Return Nothing
            End If
            If restrictedAirspace.Shape Is Nothing Then
                Return Nothing
            End If
            Dim spatialPoligon = restrictedAirspace.Shape

            If Not spatialPoligon.STIsValid.Value Then
                Return Nothing
            End If
            ' Geometry indices are 1-based. Only the part with the strictly greatest STArea is
            ' kept; if every part has zero area, none is chosen and the resulting shape has no
            ' positions.
            If spatialPoligon.STNumGeometries > 1 Then
                Dim largestGeometry As SqlGeography = Nothing
                Dim maxArea As Double = 0
                For i As Integer = 1 To CInt(spatialPoligon.STNumGeometries)
                    Dim geo = spatialPoligon.STGeometryN(i)
                    If geo.STArea.Value > maxArea Then
                        largestGeometry = geo
                        maxArea = geo.STArea.Value
                    End If
                Next
                spatialPoligon = largestGeometry
            End If

            Dim mapShape As New clsMapShape()
            mapShape.Type = MapItemType.RestrictedArea
            mapShape.FillColor = Color.Red
            mapShape.LabelText = restrictedAirspace.Name
            mapShape.Positions.AddRange(GetSpatialPolygonPositions(spatialPoligon))
            Return mapShape
        End Function
        Private Shared Function GetSpatialPolygonPositions(polygonShape As SqlGeography) As IEnumerable(Of clsPosition)
            Dim positions As New List(Of clsPosition)
            If polygonShape Is Nothing Then
                Return positions
            End If

            If polygonShape.STNumPoints > 1 Then  ' If Single Point, then no shape.
                ' Vertices are copied in order as lat/long pairs, so a closed ring's repeated last
                ' vertex is kept; only points lying at 0,0 are dropped.
                For i As Integer = 1 To CInt(polygonShape.STNumPoints)
                    Dim pt = polygonShape.STPointN(i)
                    If Math.Abs(0 - pt.Lat.Value) <= 0.0000000001 Then ' for single point shape it returns "0 0" point...
                        If Math.Abs(0 - pt.Long.Value) <= 0.0000000001 Then ' for single point shape it returns "0 0" point...
                            Continue For ' Do not add duplicate point, because it will freeze the map.
                        End If
                    End If
                    positions.Add(New clsPosition(pt.Lat.Value, pt.Long.Value))
                Next i
            End If
            Return positions
        End Function

        Public Shared Function IsValidShape(restrictedAirspace As ERestrictedAirspace) As Boolean
            If restrictedAirspace Is Nothing Then
                Return False
            End If
            If restrictedAirspace.Shape Is Nothing Then
                Return False
            End If
            Dim shapeArea As Double = GetArea(restrictedAirspace)
            ' STArea on SqlGeography is in square metres, so a shape passes only with an area
            ' above 0.000001 m² and at most 4 × 10^12 m², which is 4,000,000 km². The 0 that
            ' GetArea returns for invalid geometry therefore fails.
            If shapeArea <= 0.000001 OrElse shapeArea > 4 * 10 ^ 12 Then
                Return False
            End If
            Return True
        End Function
        Public Shared Function GetArea(restrictedAirspace As ERestrictedAirspace) As Double
            If restrictedAirspace Is Nothing Then
                Return 0
            End If
            If restrictedAirspace.Shape Is Nothing Then
                Return 0
            End If

            Dim spatialPoligon = restrictedAirspace.Shape

            If spatialPoligon.STIsValid.Value Then
                Return spatialPoligon.STArea.Value
            End If
            Return 0
        End Function
    End Class
End Namespace
