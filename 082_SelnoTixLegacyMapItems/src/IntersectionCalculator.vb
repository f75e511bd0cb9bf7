' Tests whether a straight route leg crosses an FIR boundary by turning legacy latitude/longitude
' positions into the geometry library's sphere-coordinate points. Intersects builds a closed
' polygon from the FIR positions through GetFIRPolygon and GetPolygon, builds a segment from the
' leg's end positions through GetGeoSegment, and asks the polygon for its intersections with that
' segment. All helpers are shared and keep no state.
Imports SelnoTix.Utility.ASGeometry.Primitives.ASPoint
Imports SelnoTix.Utility.ASGeometry.Shapes
Imports SelnoTix.Utility.ASGeometry.Primitives
Imports System.Math
Imports System.Collections.Generic
Imports System.Linq
Imports SelnoTix.Utility.ASGeometry.Coordinates


Public Class IntersectionCalculator

    Public Shared Function Intersects(FIRShape As clsFIRShape, line As clsRouteLine) As Boolean

        Dim FIRPolygon As ASPolygon = IntersectionCalculator.GetFIRPolygon(FIRShape)
        ' An FIR whose positions give no valid polygon, in either order, is treated as not
        ' crossed.
        If (FIRPolygon Is Nothing) Then Return False

        Dim GeoSegment As ASSegment = IntersectionCalculator.GetGeoSegment(line.StartPosition, line.EndPosition)

        Dim intersectPoints As IEnumerable(Of ASShape) = FIRPolygon.ComputeIntersections(GeoSegment)

        ' Any returned intersection shape counts as a crossing; the shapes themselves are
        ' discarded.
        If intersectPoints.Any() Then Return True

        Return False

    End Function


    Private Shared Function GetFIRPolygon(FIRShape As clsFIRShape) As ASPolygon

        Dim FIRPolygon As ASPolygon = IntersectionCalculator.GetPolygon(FIRShape.Positions)
        If Not FIRPolygon.IsValid Then

            ' When the first polygon is invalid, Reverse is called on the shape's own Positions
            ' and the polygon is rebuilt; only the second validity check decides whether Nothing
            ' is returned.
            FIRShape.Positions.Reverse()
            FIRPolygon = IntersectionCalculator.GetPolygon(FIRShape.Positions)

        End If

        Dim FirPolygonIsNotValid As Boolean = Not FIRPolygon.IsValid
        If FirPolygonIsNotValid Then Return Nothing

        Return FIRPolygon


    End Function

    Public Shared Function GetPolygon(ByVal Positions As IEnumerable(Of SelnoTix.Legacy.Navigation.clsPosition)) As ASPolygon

        Dim GeoPoints As List(Of ASPoint) = New List(Of ASPoint)

        For Each clsPos As SelnoTix.Legacy.Navigation.clsPosition In Positions
            Dim GeoPos As New ASSphereCoord2D(CDbl(clsPos.Latitude), CDbl(clsPos.Longitude))
            Dim GeoPoint As New ASPoint(GeoPos)
            GeoPoints.Add(GeoPoint)
        Next

        ' Repeats the first position to close the ring, so four positions give five points with
        ' the last equal to the first; Positions needs at least one element here.
        Dim Pos1 As New ASSphereCoord2D(CDbl(Positions(0).Latitude), CDbl(Positions(0).Longitude))
        Dim GeoPoint1 As New ASPoint(Pos1)
        GeoPoints.Add(GeoPoint1)

        Dim GeoPolyLine As New ASPolyline(GeoPoints)
        Dim GeoShape As New ASPolygon(GeoPolyLine)

        Return GeoShape

    End Function

    Public Shared Function GetGeoSegment(fromPos As SelnoTix.Legacy.Navigation.clsPosition, toPos As SelnoTix.Legacy.Navigation.clsPosition) As ASSegment

        Dim fromGeoPoint As New ASPoint(New ASSphereCoord2D(CDbl(fromPos.Latitude), CDbl(fromPos.Longitude)))
        Dim toGeoPoint As New ASPoint(New ASSphereCoord2D(CDbl(toPos.Latitude), CDbl(toPos.Longitude)))

        Dim segment As New ASSegment(fromGeoPoint, toGeoPoint)

        Return segment

    End Function

End Class
