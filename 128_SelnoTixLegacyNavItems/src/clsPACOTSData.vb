' Parses the text of a PACOTS track message into a track identifier, header fields and an ordered
' list of waypoint names, and collects any alternative sub-routes as separate clsPACOTSData
' objects in Rts. The string constructor stores the raw text in Body and calls Initialize.
' Initialize picks the west-bound parser when the text contains "(TDM TRK " and the east-bound
' parser otherwise. Both parsers split the text into tokens and add them to the main point list
' until a route marker appears. Later tokens go into numbered sub-routes until a remark token ends
' parsing. Points created by the parsers carry only their name, and FirstPoint and LastPoint read
' the main list only.
Imports SelnoTix.NavigationDatabase.Interfaces

Public Class clsPACOTSData
    ''' <summary>
    ''' A single waypoint of a track. The parsers create it from its name alone, so Position, FIR
    ''' and NavNumber stay unset. The three-argument constructor also sets the position and number.
    ''' </summary>
    Public Class clsPACOTSPoint
        Public Property ID() As String
        Public Property Position() As Navigation.clsPosition
        Public Property FIR() As String
        Public ReadOnly Property Icao() As String
            Get
                ' Returns the first two characters of FIR, so "RJJJ" gives "RJ". A FIR of two or
                ' fewer characters is returned whole, and a null or empty FIR gives an empty
                ' string.
                Return If(String.IsNullOrEmpty(FIR), "", If(FIR.Length > 2, FIR.Substring(0, 2), FIR))
            End Get
        End Property
        Public Property NavNumber() As Integer

        Public Sub New(ByVal Id As String)
            Me.ID = Id
        End Sub

        Public Sub New(ByVal NavNumber As Integer, ByVal Id As String, ByVal Position As Navigation.clsPosition)
            Me.ID = Id
            Me.Position = Position
            Me.NavNumber = NavNumber
        End Sub
    End Class

    Public Property ID() As String
    ''' <summary>
    ''' Main track waypoints in message order. The list starts empty and is replaced by the parser's
    ''' list only after the token loop finishes, so it stays empty when parsing exits early.
    ''' </summary>
    Public Property PACOTSPoints() As New List(Of clsPACOTSPoint)
    Public Property TrackId() As String
    Public Property Version() As String
    Public Property ValidFrom() As String
    Public Property ValidTo() As String
    Public Property Body() As String
    ''' <summary>
    ''' Sub-routes found after a route marker. Each one is a clsPACOTSData whose ID is this track's
    ''' ID plus "-Rt " and a counter starting at 1, for example "PACOTS TRACK A-Rt 1". Only
    ''' sub-routes with at least one point are added.
    ''' </summary>
    Public Property Rts() As New List(Of clsPACOTSData)
    Public Property StartPoint() As IPoint


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the raw message and parses it immediately. A parse failure propagates out of the
    ''' constructor, already wrapped by Initialize.
    ''' </summary>
    Public Sub New(ByVal s As String)
        Me.New()
        Me.Body = s
        Me.Initialize(s)
    End Sub

    Public Sub Initialize(ByVal s As String)
        'Pacots West bound
        'Pacots East Bound
        Try
            ' The marker "(TDM TRK " selects the west-bound layout. Any other text goes to the
            ' east-bound parser, even text with neither marker, and exceptions from either parser
            ' are wrapped with a fixed message.
            If s.IndexOf("(TDM TRK ") >= 0 Then
                InitializeWestBoundTrack(s)
            Else
                InitializeEastBoundTrack(s)
            End If
        Catch ex As Exception
            Throw New Exception("NAVItems - clsPACOTSData", ex)
        End Try
    End Sub

    Public Sub InitializeEastBoundTrack(ByVal s As String)
        Try
            'The string s is like:
            '(TRACK A.1.LAJES.GISLA NARWA OZN.
            'FLEX ROUTE :
            '            RCTP/VHHH.MATMO.BASEL.RAKVA.NONTE.ELSIR NARNA ASL -NONREST-
            '            AMDK---JP PHNL.OAKES.TANLU.BURZN.86N088W 86N080W 85N070W
            '            84N060W 83N050W 82N040W 81N030W 80N020W 80N010W 80N000E 80N010E
            '            80N020E 79N030E 78N040E 77N050E 76N060E 75N070E 74N080E 73N090E
            '            73N100E 72N110E 71N120E 70N130E 70N140E AIP ABLE.DINDA.EROSI
            '            KULUR.KOKSU.ODBOR.N43 E150.N43 E160.N43 E170.N43 E180.N43 W170.N43
            '            W160.N43 W150.45N140W 44N130W 42N120W 41N110W 40N100W 39N090W
            '            37N080W 35N070W 34N060W 34N050W 34N040W 34N030W 34;N020W
            '            35N010W A.PHNL.VHHH.RCTP
            'RMK/JP: MISREF JP A
            Dim NewS As String
            Dim Parts As String()
            Dim Part As String, LastPart As String = Nothing
            Dim pp As clsPACOTSData.clsPACOTSPoint
            Dim NewPoints As New List(Of clsPACOTSData.clsPACOTSPoint)
            Dim d As Integer
            Dim PartialRt As String = ""
            Dim PartialRoute As clsPACOTSData = Nothing
            Dim RtCounter As Integer = 1
            Dim LineSeperators As String()
            Dim SkippingACFTSection As Boolean = False

            ' Strips the "(TRACK " prefix so the track letter comes first; "(TRACK A.1.LAJES..."
            ' becomes "A.1.LAJES...".
            NewS = s.Replace("(TRACK ", "").Trim
            d = NewS.IndexOf(".")
            If d >= 0 Then
                ' A dot more than five characters in is not taken as the end of the track id; the
                ' first space is used instead. For "A.1.LAJES" the dot is at index 1, so TrackId
                ' is "A" and ID is "PACOTS TRACK A".
                If d > 5 Then
                    d = NewS.IndexOf(" ")
                End If
                _TrackId = NewS.Substring(0, d)
                _ID = "PACOTS TRACK " & _TrackId
                NewS = NewS.Substring(d + 1).Replace("FLEX ROUTE : ", "").Trim
            Else
                ' When there is no dot at all nothing is parsed, and ID, TrackId, points and
                ' sub-routes keep whatever values they had.
                Exit Sub
            End If

            LineSeperators = New String() {" ", vbCr, vbLf}
            ' StringSplitOptions.None keeps the empty tokens produced by runs of spaces and line
            ' breaks. The check below drops them, together with the "ROUTE" and ":" tokens.
            Parts = NewS.Split(LineSeperators, StringSplitOptions.None)
            For Each Part In Parts
                If Part.Trim <> "" And Part.Trim <> "ROUTE" And Part.Trim <> ":" Then
                    ' A token beginning with one of these prefixes marks a new sub-route. The
                    ' prefix test also matches any other token starting with the same letters. The
                    ' current sub-route is closed and a new numbered one is opened, and the marker
                    ' itself is not stored as a point.
                    If Part.Trim.ToUpper.StartsWith("RCTP/VHHH") Or
                       Part.Trim.ToUpper.StartsWith("NAR") Or
                       Part.Trim.ToUpper.StartsWith("JAPAN") Or
                       Part.Trim.ToUpper.StartsWith("PHNL") Then
                        'This indicate the begin of a partial waypoint route
                        If PartialRt = "" Then
                            ' Only the first marker records the token before it. Once PartialRt is
                            ' non-empty, every later token goes to a sub-route instead of the main
                            ' list.
                            PartialRt = LastPart
                        End If
                        If PartialRoute IsNot Nothing Then
                            If PartialRoute.PACOTSPoints.Count > 0 Then
                                Rts.Add(PartialRoute)
                            End If
                        End If
                        PartialRoute = New clsPACOTSData
                        PartialRoute.ID = Me.ID & "-Rt " & RtCounter.ToString
                        RtCounter += 1
                    Else
                        ' A remark token ends the route text, and everything after it is ignored.
                        If Part.Trim.ToUpper.StartsWith("RMK") Then
                            Exit For
                        Else
                            If PartialRt = "" Then
                                pp = New clsPACOTSData.clsPACOTSPoint(Part.Trim)
                                NewPoints.Add(pp)
                            Else
                                ' An ACFT token closes the current sub-route, opens a new one and
                                ' starts skipping tokens. Skipping lasts until a token containing
                                ' "--" appears, and the text after "--" becomes the new
                                ' sub-route's first point, so "X--ABLE" gives "ABLE".
                                If Part.Trim.StartsWith("ACFT") Then
                                    'Then item is in a ACFT-- XXXX section
                                    'Assume it is a separate partial route
                                    'and set skip flag
                                    SkippingACFTSection = True
                                    If PartialRoute IsNot Nothing Then
                                        If PartialRoute.PACOTSPoints.Count > 0 Then
                                            Rts.Add(PartialRoute)
                                        End If
                                    End If
                                    PartialRoute = New clsPACOTSData
                                    PartialRoute.ID = Me.ID & "-Rt " & RtCounter.ToString
                                    RtCounter += 1
                                Else
                                    If SkippingACFTSection Then
                                        If Part.Trim.IndexOf("--") >= 0 Then
                                            pp = New clsPACOTSData.clsPACOTSPoint(Part.Trim.Substring(Part.Trim.IndexOf("--") + 2))
                                            ' PartialRoute exists here because PartialRt only
                                            ' becomes non-empty in the same branch that creates a
                                            ' sub-route.
                                            PartialRoute.PACOTSPoints.Add(pp)
                                            SkippingACFTSection = False
                                        End If
                                    Else
                                        pp = New clsPACOTSData.clsPACOTSPoint(Part.Trim)
                                        PartialRoute.PACOTSPoints.Add(pp)
                                    End If

                                End If
                            End If
                        End If
                    End If
                    LastPart = Part
                End If
            Next

            ' Flushes the last open sub-route, since no later marker has closed it.
            If PartialRoute IsNot Nothing AndAlso PartialRoute.PACOTSPoints.Count > 0 Then
                Rts.Add(PartialRoute)
            End If
            ' The main point list is replaced, but Rts is appended to, so calling Initialize again
            ' adds further sub-routes to the existing ones.
            PACOTSPoints = NewPoints
        Catch ex As Exception
            Dim s1 As String = ""
            If TrackId IsNot Nothing Then s1 = ": Track " & TrackId
            ' Rewraps any failure with the track id when it has already been read, so an error can
            ' be traced back to its track.
            Throw New Exception("NAVItems - clsPACOTSData" & s1, ex)
        End Try
    End Sub

    Public Sub InitializeWestBoundTrack(ByVal s As String)
        Try
            'The string s is like:
            '(TDM TRK C.2.122.01 JAN 01 FEB KULUR   KOKSU   ODBOR  41N170E  43N180E  43N170W  
            '43N160W  43N150W  43N140W  43N130W  43N120W  42N120W  41N120W  40N120W  
            '39N120W  37N120W  36N120W  35N120W  PAE)
            'But it could be more complex
            Dim NewS As String
            Dim Parts As String()
            Dim Part As String, LastPart As String = Nothing
            Dim pp As clsPACOTSData.clsPACOTSPoint
            Dim NewPoints As New List(Of clsPACOTSData.clsPACOTSPoint)
            Dim d As Integer
            Dim PartialRt As String = ""
            Dim PartialRoute As clsPACOTSData = Nothing
            Dim RtCounter As Integer = 1

            ' Header fields are taken one space-separated word at a time. For the sample "(TDM TRK
            ' C.2.122.01 JAN 01 FEB KULUR ..." this yields TrackId "C.2.122.01", Version "JAN",
            ' ValidFrom "01" and ValidTo "FEB".
            NewS = s.Replace("(TDM TRK ", "").Trim()
            d = NewS.IndexOf(" ")
            If d >= 0 Then
                _TrackId = NewS.Substring(0, d)
                _ID = "PACOTS TRACK " & _TrackId
                NewS = NewS.Substring(d).Trim
                d = NewS.IndexOf(" ")
            Else
                ' Each header step exits early when no space remains, leaving the later header
                ' fields, the points and the sub-routes unset.
                Exit Sub
            End If
            If d >= 0 Then
                _Version = NewS.Substring(0, d)
                NewS = NewS.Substring(d).Trim
                d = NewS.IndexOf(" ")
            Else
                Exit Sub
            End If
            If d >= 0 Then
                _ValidFrom = NewS.Substring(0, d)
                ' When the valid-from position holds the word "AMDT", that word is skipped and the
                ' next word becomes ValidFrom.
                If _ValidFrom.ToUpper = "AMDT" Then
                    NewS = NewS.Substring(d).Trim
                    d = NewS.IndexOf(" ")
                    _ValidFrom = NewS.Substring(0, d)
                End If
                NewS = NewS.Substring(d).Trim
                d = NewS.IndexOf(" ")
            Else
                Exit Sub
            End If
            If d >= 0 Then
                _ValidTo = NewS.Substring(0, d)
                NewS = NewS.Substring(d).Trim
                d = NewS.IndexOf(" ")
            Else
                Exit Sub
            End If
            ' Splits on spaces only, so line breaks stay inside tokens. They are trimmed off in
            ' the main list, but after an RTS/ marker they mark sub-route boundaries.
            Parts = NewS.Split(New [Char]() {" "c})
            For Each Part In Parts
                If Part.Trim <> "" Then
                    ' An RTS/ token closes the current sub-route, opens a new numbered one and
                    ' stores the text after "RTS/" as its first point. Every RTS/ marker updates
                    ' PartialRt, not only the first.
                    If Part.Trim.ToUpper.StartsWith("RTS/") Then
                        'This indicate the begin of a partial waypoint route
                        PartialRt = LastPart
                        If PartialRoute IsNot Nothing AndAlso PartialRoute.PACOTSPoints.Count > 0 Then
                            Rts.Add(PartialRoute)
                        End If
                        PartialRoute = New clsPACOTSData
                        PartialRoute.ID = Me.ID & "-Rt " & RtCounter.ToString
                        RtCounter += 1
                        pp = New clsPACOTSData.clsPACOTSPoint(Part.Replace("RTS/", "").Trim)
                        PartialRoute.PACOTSPoints.Add(pp)
                    Else
                        If Part.Trim.ToUpper.StartsWith("RMK/") Then
                            Exit For
                        Else
                            If PartialRt = "" Then
                                pp = New clsPACOTSData.clsPACOTSPoint(Part.Trim)
                                NewPoints.Add(pp)
                            Else
                                ' In sub-route mode, a token containing a line break starts a new
                                ' sub-route, and its first point has the line break removed.
                                ' PartialRoute is never Nothing here because PartialRt is set only
                                ' alongside its creation.
                                If Part.IndexOf(vbLf) >= 0 Or Part.IndexOf(vbCr) >= 0 Then
                                    'This indicate the begin of a partial waypoint route
                                    If PartialRoute.PACOTSPoints.Count > 0 Then
                                        Rts.Add(PartialRoute)
                                    End If
                                    PartialRoute = New clsPACOTSData
                                    PartialRoute.ID = Me.ID & "-Rt " & RtCounter.ToString
                                    RtCounter += 1
                                    pp = New clsPACOTSData.clsPACOTSPoint(Part.Replace(vbLf, "").Replace(vbCr, "").Trim)
                                    PartialRoute.PACOTSPoints.Add(pp)
                                Else
                                    pp = New clsPACOTSData.clsPACOTSPoint(Part.Trim)
                                    PartialRoute.PACOTSPoints.Add(pp)
                                End If
                            End If
                        End If
                    End If
                    LastPart = Part
                End If
            Next

            If PartialRoute IsNot Nothing AndAlso PartialRoute.PACOTSPoints.Count > 0 Then
                Rts.Add(PartialRoute)
            End If
            PACOTSPoints = NewPoints
        Catch ex As Exception
            Dim s1 As String = ""
            If TrackId IsNot Nothing Then s1 = ": Track " & TrackId
            Throw New Exception("NAVItems - clsPACOTSData" & s1, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the final point of the main list, or Nothing when the list is empty. Points in Rts
    ''' are not considered.
    ''' </summary>
    Public Function LastPoint() As clsPACOTSData.clsPACOTSPoint
        'Returns the last point of the current track

        LastPoint = Nothing

        Try
            If PACOTSPoints.Count > 0 Then
                LastPoint = PACOTSPoints.Item(PACOTSPoints.Count - 1)
            End If
            Return LastPoint
        Catch ex As Exception
            Throw New Exception("NAVItems - clsPACOTSData", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first point of the main list, or Nothing when the list is empty.
    ''' </summary>
    Public Function FirstPoint() As clsPACOTSData.clsPACOTSPoint
        'Returns the first point of the current track

        FirstPoint = Nothing

        Try
            If PACOTSPoints.Count > 0 Then
                FirstPoint = PACOTSPoints.Item(0)
            End If
            Return FirstPoint
        Catch ex As Exception
            Throw New Exception("NAVItems - clsPACOTSData", ex)
        End Try
    End Function
End Class
