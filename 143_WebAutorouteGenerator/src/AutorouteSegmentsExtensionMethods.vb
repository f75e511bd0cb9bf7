Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports Microsoft.SqlServer.Types
Imports System.Data.SqlTypes
Imports System.Globalization
Imports SelnoTix.Utility.ASGeometry.Primitives
Imports SelnoTix.Utility.ASGeometry.Coordinates

''' <summary>
''' Methods to return the shape of an autoroute segment or a bounding box as SqlGeography.
''' The geography shape can be used to get the bounding box.
''' </summary>
Public Module AutorouteSegmentsExtensionMethods
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetSqlGeographyShape(autorouteSegment As clsAutoRouteSegment) As SqlGeography
        If autorouteSegment Is Nothing Then Return Nothing
        If autorouteSegment.FromPoint Is Nothing OrElse autorouteSegment.FromPoint.Position Is Nothing OrElse autorouteSegment.ToPoint Is Nothing OrElse autorouteSegment.ToPoint.Position Is Nothing Then Return Nothing

        Dim fromPosition As String = GetPositionString(autorouteSegment.FromPoint.Position)
        Dim toPosition As String = GetPositionString(autorouteSegment.ToPoint.Position)

        Dim g As SqlGeography
        ' WKT lists longitude before latitude; SRID 4326 is WGS 84.
        g = SqlGeography.STLineFromText(New SqlChars(New SqlString("LINESTRING (" & fromPosition & ", " & toPosition & ")")), 4326)

        If (g.STIsValid.IsFalse) Then
            g = g.MakeValid
        End If

        Return g
    End Function
    ''' <summary>
    ''' Returns Nothing for an empty box, an all-zero box, or a box whose corners all coincide.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetSqlGeographyShape(boundingBox As ASBoundingBox) As SqlGeography
        If boundingBox.IsEmpty Then Return Nothing
        'Special case - this means that GetSegmentPoints has never been run (or that the AutorouteLayer has been cleared)
        If boundingBox.Bottom = 0 AndAlso boundingBox.Top = 0 AndAlso boundingBox.Left = 0 AndAlso boundingBox.Right = 0 Then Return Nothing
        'If the top, bottom, left or right are all equal then the shape degenerates to a line or a point and no valid geodata can be obtained.
        If boundingBox.Bottom = boundingBox.Top AndAlso boundingBox.Left = boundingBox.Right Then Return Nothing

        Dim topLeft As String = GetPositionString(New clsPosition(boundingBox.Top, boundingBox.Left))
        Dim bottomLeft As String = GetPositionString(New clsPosition(boundingBox.Bottom, boundingBox.Left))
        Dim bottomRight As String = GetPositionString(New clsPosition(boundingBox.Bottom, boundingBox.Right))
        Dim topRight As String = GetPositionString(New clsPosition(boundingBox.Top, boundingBox.Right))

        Dim g As SqlGeography
        ' The ring runs top-left, bottom-left, bottom-right, top-right and closes on its first
        ' point, as WKT requires. SqlGeography treats the area to the left of the ring's direction
        ' as the interior.
        g = SqlGeography.STPolyFromText(New SqlChars(New SqlString("POLYGON ((" & topLeft & ", " & bottomLeft & ", " & bottomRight & ", " & topRight & ", " & topLeft & "))")), 4326)

        Dim valid As SqlBoolean
        valid = g.STIsValid
        If (valid.IsFalse) Then
            g = g.MakeValid
        End If

        ' An envelope angle of 180 means the polygon was read as larger than a hemisphere, that
        ' is, everything outside the box. ReorientObject turns it back into the box itself.
        If g.EnvelopeAngle = CType(180, SqlDouble) Then
            g = g.ReorientObject()
        End If

        Return g
    End Function
    Private Function GetPositionString(Position As clsPosition) As String
        If Position Is Nothing Then Return Nothing

        ' Longitude comes first to match WKT point order.
        Return (Position.Longitude.ToString(CultureInfo.InvariantCulture) & " " & Position.Latitude.ToString(CultureInfo.InvariantCulture)).Replace(",", ".")
    End Function
    Private Function GetPositionString(Position As ISphericalCoordinate) As String
        If Position Is Nothing Then Return Nothing

        Return (Position.Longitude.ToString(CultureInfo.InvariantCulture) & " " & Position.Latitude.ToString(CultureInfo.InvariantCulture)).Replace(",", ".")
    End Function
End Module
