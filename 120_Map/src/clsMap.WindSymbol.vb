' Builds the outline of a wind symbol for a given speed: a staff running from the origin along
' negative y, with a stack of triangles and two-point elements beside it whose number encodes the
' speed in steps of 5. Initialize refills the _Shapes list on every call and sets _MainLine, the
' staff length, which also fixes MainY, the far end of the staff where all side elements are
' anchored. Side elements are laid out from that far end back toward the origin: triangles first,
' 6 units apart, then full and half two-point elements, 2 units apart. A southern hemisphere flag
' mirrors every side element to negative x. A failure during the build is rethrown, wrapped with a
' fixed context message.
Option Strict Off
Option Explicit On

Imports SelnoTix
Imports SelnoTix.NM
Imports SelnoTix.clsASGeometry
Imports ASErrorHandling.clsErrorHandling
Imports SelnoTix.clsAirspaceElements
Imports SelnoTix.clsAirspaceElements.Airspace
Imports SelnoTix.clsAirspaceElements.Airport
Imports SelnoTix.clsAirspaceElements.NavElements
Imports ASNavigation


Partial Public Class clsMap
    Implements IDisposable

#Region "WIND SYMBOL CLASS"

    Partial Public Class WindSymbol

        ''' <summary>
        ''' Rebuilds _Shapes for one speed. Speeds are handled in bands of 5 from 3 to 247, each
        ''' centred on a multiple of 5 (13 To 17 stands for 15). Each 50 adds a triangle, each
        ''' remaining 10 adds a full two-point element, and a remaining 5 adds a half-size one.
        ''' Speeds below 3 or above 247, including zero and negative values, match no Case, so the
        ''' symbol is the staff alone. Hemisphere changes the layout only when it equals "S"; any
        ''' other value, Nothing included, keeps the elements on the positive x side.
        ''' </summary>
        Private Sub Initialize(ByVal WindSpeed As Integer, ByVal Hemisphere As String)

            ' Size of a full element: 10 units out from the staff and 5 units along it. The
            ' triangles reuse both values, placing their outer corner 10 units out and their base
            ' 5 units along the staff.
            Dim MAIN_WIDTH As Integer = 10
            Dim MAIN_HEIGHT As Integer = 5

            ' With Option Strict Off the Double quotients are converted back to Integer with
            ' round-half-to-even. MAIN_MINWIDTH is 10 / 2 = 5, but MAIN_MINHEIGHT is 5 / 2 = 2.5,
            ' stored as 2 rather than 3, so the half element measures 5 by 2 and is not an exact
            ' half of 10 by 5.
            Dim MAIN_MINWIDTH As Integer = MAIN_WIDTH / 2
            Dim MAIN_MINHEIGHT As Integer = MAIN_HEIGHT / 2

            ' Step between stacked two-point elements. Triangles are placed 3 * [NEXT] = 6 apart.
            ' After t triangles (t at least 1), the first two-point element sits at (3 * t + 1) *
            ' [NEXT], for example offset 8 after one triangle and 14 after two.
            Dim [NEXT] As Integer = 2 ' Distance between next main rect

            ' Y of the staff's far end, equal to -_MainLine. Every side element starts at MainY
            ' plus a non-negative multiple of [NEXT], so a larger multiple moves it closer to the
            ' origin.
            Dim MainY As Integer

            ' Used only for the staff. The side elements are created inline with Shape
            ' constructors that take their points directly.
            Dim S As clsMap.Shape

            Try

                ' A new list replaces any previous one, so calling Initialize again drops the old
                ' elements instead of adding to them.
                _Shapes = New List(Of clsMap.Shape)

                ' Main Line
                ' ---------
                If WindSpeed > 182 Then
                    ' Speeds above 182 get a 35-unit staff. In the 183 To 187 band the last half
                    ' element starts at offset 13 * [NEXT] = 26. On a 25-unit staff that is y =
                    ' -25 + 26 = +1, past the origin; on 35 units it is -9. The highest band, 243
                    ' To 247, reaches offset 17 * [NEXT] = 34, which gives y = -1.
                    _MainLine = 35
                Else
                    ' 25 units is enough up to 182, because the 178 To 182 band reaches offset 12
                    ' * [NEXT] = 24, which gives y = -25 + 24 = -1.
                    _MainLine = 25
                End If
                ' With a 25-unit staff MainY is -25, and a full element in the 8 To 12 band spans
                ' (0, -25) to (10, -30).
                MainY = -_MainLine
                ' The staff receives its two points through AddPoint, giving a segment from (0, 0)
                ' to (0, MainY).
                S = New clsMap.Shape
                ' The staff starts at the origin and stays on x = 0 in both hemispheres, because
                ' only the widths are negated below.
                S.AddPoint(New Point(0, 0))
                S.AddPoint(New Point(0, MainY))
                ' The staff is added first, so it is entry 0 of _Shapes once the build completes.
                _Shapes.Add(S)

                ' Negating both widths mirrors every side element across the staff. Heights and
                ' [NEXT] stay positive, so the stacking along y is the same in both hemispheres.
                ' The constants are locals reset on each call, so the sign change never carries
                ' over to a later call.
                If Hemisphere = "S" Then
                    MAIN_MINWIDTH *= -1
                    MAIN_WIDTH *= -1
                End If

                ' Each Case lists its elements explicitly. A two-point element runs from (0, MainY
                ' + k * [NEXT]) to (width, that y minus height), so its outer point is 5 units, or
                ' 2 for a half, further from the origin. A three-point element, passed with True,
                ' has corners (0, y), (MAIN_WIDTH, y) and (0, y + MAIN_HEIGHT), so it covers y to
                ' y + 5 along the staff. The bands from 3 to 247 are contiguous and do not
                ' overlap, so exactly one Case runs for any speed in that range.
                Select Case WindSpeed
                    ' Speed 5 band: one half element from (0, -25) to (5, -27), or to (-5, -27) in
                    ' the southern hemisphere.
                    Case 3 To 7
                        ' Half rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_MINWIDTH, MainY - MAIN_MINHEIGHT)))
                    ' Speed 10 band: a single full element at k = 0, from (0, -25) to (10, -30),
                    ' or to (-10, -30) for "S".
                    Case 8 To 12
                        ' 1 rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_WIDTH, MainY - MAIN_HEIGHT)))
                    ' Speed 15 band: the full element at k = 0, then the half element at k = 1,
                    ' from (0, -23) to (5, -25).
                    Case 13 To 17
                        ' 1 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_WIDTH, MainY - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 1 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 1 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 20 band: full elements at k = 0 and 1, starting at y = -25 and -23.
                    ' Each reaches 5 units further from the origin than its start.
                    Case 18 To 22
                        ' 2 rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_WIDTH, MainY - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 1 * [NEXT]), New Point(MAIN_WIDTH, MainY + 1 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 25 band: full elements at k = 0 and 1, plus the half element at k = 2,
                    ' which starts at y = -21.
                    Case 23 To 27
                        ' 2 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_WIDTH, MainY - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 1 * [NEXT]), New Point(MAIN_WIDTH, MainY + 1 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 2 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 2 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 30 band: three full elements at k = 0, 1 and 2, starting at y = -25,
                    ' -23 and -21.
                    Case 28 To 32
                        ' 3 rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_WIDTH, MainY - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 1 * [NEXT]), New Point(MAIN_WIDTH, MainY + 1 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 2 * [NEXT]), New Point(MAIN_WIDTH, MainY + 2 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 35 band: full elements at k = 0 to 2 and a half element at k = 3,
                    ' which starts at y = -19.
                    Case 33 To 37
                        ' 3 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_WIDTH, MainY - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 1 * [NEXT]), New Point(MAIN_WIDTH, MainY + 1 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 2 * [NEXT]), New Point(MAIN_WIDTH, MainY + 2 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 3 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 40 band: four full elements at k = 0 to 3. The last starts at y = -19
                    ' and ends at -24.
                    Case 38 To 42
                        ' 4 rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_WIDTH, MainY - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 1 * [NEXT]), New Point(MAIN_WIDTH, MainY + 1 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 2 * [NEXT]), New Point(MAIN_WIDTH, MainY + 2 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 45 band, the largest without a triangle: four full elements plus the
                    ' half element at k = 4, running from y = -17 to -19.
                    Case 43 To 47
                        ' 4 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY), New Point(MAIN_WIDTH, MainY - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 1 * [NEXT]), New Point(MAIN_WIDTH, MainY + 1 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 2 * [NEXT]), New Point(MAIN_WIDTH, MainY + 2 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 4 * [NEXT] - MAIN_MINHEIGHT)))
                    ' From 48 one triangle takes the place of the two-point stack. Its corners are
                    ' (0, -25), (10, -25) and (0, -20), so it covers y -25 to -20 on the staff,
                    ' and no two-point element follows.
                    Case 48 To 52
                        ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT)))
                    ' Speed 55 band: the triangle plus a half element at k = 4. It starts at y =
                    ' -17, three units past the triangle's end at -20.
                    Case 53 To 57
                        ' 1 line + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        ' The half element takes slot k = 4, the same slot the first full element
                        ' uses in the 58 To 62 band, so the two-point stack starts at the same
                        ' place whether it opens with a full or a half element.
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 4 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 60 band: the triangle plus one full element at k = 4, from (0, -17) to
                    ' (10, -22).
                    Case 58 To 62
                        ' 1 line + 1 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_WIDTH, MainY + 4 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 65 band: the triangle, a full element at k = 4 and a half element at k
                    ' = 5, which starts at y = -15.
                    Case 63 To 67
                        ' 1 line + 1 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_WIDTH, MainY + 4 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 5 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 5 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 70 band: the triangle and full elements at k = 4 and 5, starting at y
                    ' = -17 and -15.
                    Case 68 To 72
                        ' 1 line + 2 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_WIDTH, MainY + 4 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 5 * [NEXT]), New Point(MAIN_WIDTH, MainY + 5 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 75 band: the triangle, full elements at k = 4 and 5, and a half
                    ' element at k = 6, which starts at y = -13.
                    Case 73 To 77
                        ' 1 line + 2 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_WIDTH, MainY + 4 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 5 * [NEXT]), New Point(MAIN_WIDTH, MainY + 5 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 6 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 80 band: the triangle and full elements at k = 4 to 6.
                    Case 78 To 82
                        ' 1 line + 3 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_WIDTH, MainY + 4 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 5 * [NEXT]), New Point(MAIN_WIDTH, MainY + 5 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 85 band: the triangle, full elements at k = 4 to 6, and a half element
                    ' at k = 7, which starts at y = -11.
                    Case 83 To 87
                        ' 1 line + 3 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_WIDTH, MainY + 4 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 5 * [NEXT]), New Point(MAIN_WIDTH, MainY + 5 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 7 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 90 band: the triangle plus four full elements at k = 4 to 7. The last
                    ' starts at y = -11 and ends at -16.
                    Case 88 To 92
                        ' 1 line + 4 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_WIDTH, MainY + 4 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 5 * [NEXT]), New Point(MAIN_WIDTH, MainY + 5 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 95 band: the half element moves to k = 8, starting at y = -9, the
                    ' furthest reach of any band with one triangle.
                    Case 93 To 97
                        ' 1 line + 4 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 4 * [NEXT]), New Point(MAIN_WIDTH, MainY + 4 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 5 * [NEXT]), New Point(MAIN_WIDTH, MainY + 5 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 8 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 8 * [NEXT] - MAIN_MINHEIGHT)))
                    ' From 98 there are two triangles. The second, at offset 3 * [NEXT] = 6, has
                    ' corners (0, -19), (10, -19) and (0, -14), and nothing follows it.
                    Case 98 To 102
                        ' 1 line + Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        ' Offset 6 is one unit past the first triangle's 5-unit extent, so the two
                        ' triangles do not touch along the staff.
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                    ' Speed 105 band: two triangles and a half element at k = 7, starting at y =
                    ' -11. Two-point elements now begin at offset 14, three units past the second
                    ' triangle's end at offset 11.
                    Case 103 To 107
                        ' 1 line + Go line + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 7 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 110 band: two triangles and one full element at k = 7, from (0, -11)
                    ' to (10, -16).
                    Case 108 To 112
                        ' 1 line + Go line + 1 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 115 band: two triangles, a full element at k = 7 and a half element at
                    ' k = 8, which starts at y = -9.
                    Case 113 To 117
                        ' 1 line + Go line + 1 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 8 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 8 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 120 band: two triangles and full elements at k = 7 and 8, starting at
                    ' y = -11 and -9.
                    Case 118 To 122
                        ' 1 line + Go line + 2 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 8 * [NEXT]), New Point(MAIN_WIDTH, MainY + 8 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 125 band: full elements at k = 7 and 8 and a half element at k = 9,
                    ' which starts at y = -7.
                    Case 123 To 127
                        ' 1 line + Go line + 2 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 8 * [NEXT]), New Point(MAIN_WIDTH, MainY + 8 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 9 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 130 band: two triangles and full elements at k = 7 to 9.
                    Case 128 To 132
                        ' 1 line + Go line + 3 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 8 * [NEXT]), New Point(MAIN_WIDTH, MainY + 8 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 135 band: full elements at k = 7 to 9 and a half element at k = 10,
                    ' which starts at y = -5.
                    Case 133 To 137
                        ' 1 line + Go line + 3 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 8 * [NEXT]), New Point(MAIN_WIDTH, MainY + 8 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 10 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 140 band: two triangles and four full elements at k = 7 to 10. The
                    ' last starts at y = -5.
                    Case 138 To 142
                        ' 1 line + Go line + 4 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 8 * [NEXT]), New Point(MAIN_WIDTH, MainY + 8 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 145 band: same as the 140 band plus a half element at k = 11, running
                    ' from y = -3 to -5.
                    Case 143 To 147
                        ' 1 line + Go line + 4 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 7 * [NEXT]), New Point(MAIN_WIDTH, MainY + 7 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 8 * [NEXT]), New Point(MAIN_WIDTH, MainY + 8 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 11 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 11 * [NEXT] - MAIN_MINHEIGHT)))
                    ' From 148 there are three triangles, at offsets 0, 6 and 12. The third has
                    ' corners (0, -13), (10, -13) and (0, -8).
                    Case 148 To 152
                        ' 2 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        ' Offset 6 * [NEXT] = 12 again leaves one unit after the previous
                        ' triangle, which ends at offset 11.
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                    ' Speed 155 band: three triangles and a half element at k = 10, starting at y
                    ' = -5. Two-point elements now begin at offset 20, three units past the third
                    ' triangle's end at offset 17.
                    Case 153 To 157
                        ' 2 line + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 10 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 160 band: three triangles and one full element, from (0, -5) to (10,
                    ' -10).
                    Case 158 To 162
                        ' 2 line + 1 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 165 band: three triangles, a full element at k = 10 and a half element
                    ' at k = 11, which starts at y = -3.
                    Case 163 To 167
                        ' 2 line + 1 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 11 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 11 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 170 band: three triangles and full elements at k = 10 and 11, starting
                    ' at y = -5 and -3.
                    Case 168 To 172
                        ' 2 line + 2 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 11 * [NEXT]), New Point(MAIN_WIDTH, MainY + 11 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 175 band: full elements at k = 10 and 11 and a half element at k = 12,
                    ' which starts at y = -1.
                    Case 173 To 177
                        ' 2 line + 2 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 11 * [NEXT]), New Point(MAIN_WIDTH, MainY + 11 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 12 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 12 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 180 band: three full elements at k = 10 to 12. The last starts at y =
                    ' -1, one unit from the origin, the closest any band comes on the 25-unit
                    ' staff.
                    Case 178 To 182
                        ' 2 line + 3 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 11 * [NEXT]), New Point(MAIN_WIDTH, MainY + 11 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 12 * [NEXT]), New Point(MAIN_WIDTH, MainY + 12 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 185 band, the first on the 35-unit staff, so MainY is -35. The
                    ' triangles sit at y = -35, -29 and -23, and the half element at k = 13 starts
                    ' at y = -9.
                    Case 183 To 187
                        ' 2 line + 3 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 11 * [NEXT]), New Point(MAIN_WIDTH, MainY + 11 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 12 * [NEXT]), New Point(MAIN_WIDTH, MainY + 12 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 13 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 190 band: three triangles and four full elements at k = 10 to 13,
                    ' starting at y = -15 to -9 on the 35-unit staff.
                    Case 188 To 192
                        ' 2 line + 4 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 11 * [NEXT]), New Point(MAIN_WIDTH, MainY + 11 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 12 * [NEXT]), New Point(MAIN_WIDTH, MainY + 12 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 195 band: same as the 190 band plus the half element at k = 14,
                    ' starting at y = -7.
                    Case 193 To 197
                        ' 2 line + 4 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 10 * [NEXT]), New Point(MAIN_WIDTH, MainY + 10 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 11 * [NEXT]), New Point(MAIN_WIDTH, MainY + 11 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 12 * [NEXT]), New Point(MAIN_WIDTH, MainY + 12 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 14 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 14 * [NEXT] - MAIN_MINHEIGHT)))
                    ' From 198 there are four triangles, at offsets 0, 6, 12 and 18, which is y =
                    ' -35, -29, -23 and -17. The last ends at -12.
                    Case 198 To 202
                        ' 3 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        ' The fourth triangle sits at 9 * [NEXT] = 18, one unit after the third,
                        ' which ends at offset 17.
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                    ' Speed 205 band: a half element at k = 13, starting at y = -9, three units
                    ' past the fourth triangle's end at offset 23.
                    Case 203 To 207
                        ' 3 line + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 13 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 210 band: four triangles and one full element, from (0, -9) to (10,
                    ' -14).
                    Case 208 To 212
                        ' 3 line + 1 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 215 band: four triangles, a full element at k = 13 and a half element
                    ' at k = 14, which starts at y = -7.
                    Case 213 To 217
                        ' 3 line + 1 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 14 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 14 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 220 band: four triangles and full elements at k = 13 and 14, starting
                    ' at y = -9 and -7.
                    Case 218 To 222
                        ' 3 line + 2 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 14 * [NEXT]), New Point(MAIN_WIDTH, MainY + 14 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 225 band: full elements at k = 13 and 14 and a half element at k = 15,
                    ' which starts at y = -5.
                    Case 223 To 227
                        ' 3 line + 2 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 14 * [NEXT]), New Point(MAIN_WIDTH, MainY + 14 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 15 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 15 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 230 band: four triangles and full elements at k = 13 to 15.
                    Case 228 To 232
                        ' 3 line + 3 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 14 * [NEXT]), New Point(MAIN_WIDTH, MainY + 14 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 15 * [NEXT]), New Point(MAIN_WIDTH, MainY + 15 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 235 band: full elements at k = 13 to 15 and a half element at k = 16,
                    ' which starts at y = -3.
                    Case 233 To 237
                        ' 3 line + 3 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 14 * [NEXT]), New Point(MAIN_WIDTH, MainY + 14 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 15 * [NEXT]), New Point(MAIN_WIDTH, MainY + 15 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 16 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 16 * [NEXT] - MAIN_MINHEIGHT)))
                    ' Speed 240 band: four triangles and four full elements at k = 13 to 16. The
                    ' last starts at y = -3.
                    Case 238 To 242
                        ' 3 line + 4 rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 14 * [NEXT]), New Point(MAIN_WIDTH, MainY + 14 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 15 * [NEXT]), New Point(MAIN_WIDTH, MainY + 15 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 16 * [NEXT]), New Point(MAIN_WIDTH, MainY + 16 * [NEXT] - MAIN_HEIGHT)))
                    ' Speed 245 band, the last: the half element at k = 17 starts at y = -1. Any
                    ' speed from 248 up matches no Case and gets a 35-unit staff with nothing
                    ' beside it.
                    Case 243 To 247
                        ' 3 line + 4 rect + Half rect
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY), New Point(MAIN_WIDTH, MainY), New Point(0, MainY + MAIN_HEIGHT))) ' 1 line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 3 * [NEXT]), New Point(MAIN_WIDTH, MainY + 3 * [NEXT]), New Point(0, MainY + 3 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 6 * [NEXT]), New Point(MAIN_WIDTH, MainY + 6 * [NEXT]), New Point(0, MainY + 6 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(True, New Point(0, MainY + 9 * [NEXT]), New Point(MAIN_WIDTH, MainY + 9 * [NEXT]), New Point(0, MainY + 9 * [NEXT] + MAIN_HEIGHT))) ' Go line
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 13 * [NEXT]), New Point(MAIN_WIDTH, MainY + 13 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 14 * [NEXT]), New Point(MAIN_WIDTH, MainY + 14 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 15 * [NEXT]), New Point(MAIN_WIDTH, MainY + 15 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 16 * [NEXT]), New Point(MAIN_WIDTH, MainY + 16 * [NEXT] - MAIN_HEIGHT)))
                        _Shapes.Add(New clsMap.Shape(New Point(0, MainY + 17 * [NEXT]), New Point(MAIN_MINWIDTH, MainY + 17 * [NEXT] - MAIN_MINHEIGHT)))
                End Select

            Catch ex As Exception

                ' The caught exception is kept as InnerException, and the new one adds only a
                ' fixed context message. By this point _Shapes already holds a new list, so it may
                ' contain the elements added before the failure.
                Throw New Exception("Map - WindSymbol", ex)

            End Try

        End Sub

    End Class

#End Region

End Class
