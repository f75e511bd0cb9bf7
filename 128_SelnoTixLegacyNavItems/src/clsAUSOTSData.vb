' Parses the body text of an oceanic track message into a header (track id, version, start and
' end), an ordered list of main track points, and any branch routes that leave the track.
' Constructing with text stores it in Body and then runs Initialize. Initialize reads the header
' tokens one at a time, then walks the remaining space-separated tokens and sends each one to the
' main point list or to the current branch. Each branch is itself a clsAUSOTSData that carries
' only an ID and its points, and is collected in Rts. FirstPoint and LastPoint read the main list
' and fail if parsing stopped early and left it empty.
Imports ASGeometry
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.NavigationDatabase.Interfaces

''' <summary>
''' Class to hold Oceanic ATS data
''' </summary>
Public Class clsAUSOTSData

#Region "Private variables"
#End Region

#Region "Public Properties"
    Property ID As String
    ''' <summary>
    ''' Replaced as a whole at the end of a successful Initialize; if parsing exits early it stays
    ''' the empty list created here.
    ''' </summary>
    Property AUSOTSPoints As New List(Of clsAUSOTSPoint)
    Property TrackId As String
    Property Version As String
    Property ValidFrom As String
    Property ValidTo As String
    Property Body As String
    ''' <summary>
    ''' Branch routes built by Initialize, each named with this track's ID plus "-Rt n", where n
    ''' counts from 1 in the order the branches start.
    ''' </summary>
    Public Property Rts As New List(Of clsAUSOTSData)

    Property StartPoint As IPoint
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="s">Body text</param>
    Public Sub New(ByVal s As String)
        Me.New()
        Me.Body = s
        ' Body is set before parsing, so it holds the raw text even when Initialize exits early.
        Me.Initialize(s)
    End Sub

    ''' <summary>
    ''' Initialize from string.
    ''' </summary>
    ''' <param name="s">Body text</param>
    Sub Initialize(s As String)
        Dim sp() As String
        Dim sTemp As String
        Dim sTmp1 As String
        Dim Point As clsAUSOTSData.clsAUSOTSPoint
        ' This local list hides the property; points collect here and replace the property only
        ' after the loop finishes.
        Dim AUSOTSPoints As New List(Of clsAUSOTSPoint)
        Dim startPos As Integer
        Dim prevMod As String = ""
        Dim locRoute As clsAUSOTSData
        Dim locRouteNum As Integer = 1
        Try
            ' Header tokens are consumed left to right: track id, version, start, end. Each check
            ' reuses startPos from the step before, and a missing space at any stage exits and
            ' leaves the later fields unset.
            sTemp = s.Replace("(TDM TRK ", "").Trim
            startPos = sTemp.IndexOf(" ")
            If startPos >= 0 Then
                _TrackId = sTemp.Substring(0, startPos)
                _ID = "AUSOTS TRACK " & _TrackId
                sTemp = sTemp.Substring(startPos).Trim
                startPos = sTemp.IndexOf(" ")
            Else
                Exit Sub
            End If
            If startPos >= 0 Then
                _Version = sTemp.Substring(0, startPos)
                sTemp = sTemp.Substring(startPos).Trim
                startPos = sTemp.IndexOf(" ")
            Else
                Exit Sub
            End If
            If startPos >= 0 Then

                _ValidFrom = sTemp.Substring(0, startPos)
                ' When the start token reads AMDT it is skipped, and the token after it is taken
                ' as the start.
                If _ValidFrom.ToUpper = "AMDT" Then
                    sTemp = sTemp.Substring(startPos).Trim
                    startPos = sTemp.IndexOf(" ")
                    _ValidFrom = sTemp.Substring(0, startPos)
                End If
                ' The start and end tokens both get a "20" prefix, so a token X is stored as
                ' "20X".
                _ValidFrom = "20" & _ValidFrom
                sTemp = sTemp.Substring(startPos).Trim
                startPos = sTemp.IndexOf(" ")
            Else
                Exit Sub
            End If
            If startPos >= 0 Then
                _ValidTo = sTemp.Substring(0, startPos)
                _ValidTo = "20" & _ValidTo
                sTemp = sTemp.Substring(startPos).Trim
                startPos = sTemp.IndexOf(" ")
            Else
                Exit Sub
            End If
            'If the track is not defined, we do not know where to start
            If (" " & sTemp).ToUpperInvariant.Contains(" NO TRACK ") Then
                Exit Sub
            End If
            ' Splitting on spaces only keeps line breaks inside tokens; the loop uses them below
            ' to find where a new branch begins.
            sp = sTemp.Split(" "c)
            For Each sPnt In sp
                If sPnt.Trim() = "" Then
                    Continue For
                End If
                ' An RTS/ token closes the open branch (kept only if it has points), opens the
                ' next one and gives it the rest of the token as its first point. prevMod takes
                ' the token before it, so from then on plain tokens go to branches.
                If sPnt.Trim().ToUpper.StartsWith("RTS/") Then

                    'Points belonging to a route that is leaveing the NEWO
                    prevMod = sTmp1
                    If locRoute IsNot Nothing AndAlso locRoute.AUSOTSPoints.Count > 0 Then
                        Rts.Add(locRoute)
                    End If
                    locRoute = New clsAUSOTSData()
                    locRoute.ID = ID & "-Rt " & locRouteNum.ToString()
                    locRouteNum += 1
                    Point = New clsAUSOTSPoint(sPnt.Replace("RTS/", "").Trim)
                    locRoute.AUSOTSPoints.Add(Point)

                ElseIf sPnt.Trim().ToUpper.StartsWith("RMK/") Then

                    'Ignore the remark that gives RVSM type for Oceanic tracks
                    Exit For
                Else

                    'Get points
                    If prevMod = "" Then
                        ' While prevMod is empty, plain tokens are main track points. This
                        ' includes the case where RTS/ was the very first token, because a string
                        ' that is Nothing compares equal to "".
                        Point = New clsAUSOTSPoint(sPnt.Trim)
                        AUSOTSPoints.Add(Point)
                    ElseIf sPnt.IndexOf(CChar(vbLf)) >= 0 Or sPnt.IndexOf(CChar(vbCr)) >= 0 Then

                        ' Once branches have begun, a token that holds a line break closes the
                        ' open branch and starts a new one, with the break removed from the point
                        ' id.
                        If locRoute IsNot Nothing Then
                            If locRoute.AUSOTSPoints.Count > 0 Then
                                Rts.Add(locRoute)
                            End If
                            'New Xing point
                            locRoute = New clsAUSOTSData()
                            locRoute.ID = ID & "-Rt " & locRouteNum.ToString()
                            locRouteNum += 1
                            Point = New clsAUSOTSPoint(sPnt.Replace(vbLf, "").Replace(vbCr, "").Trim)
                            locRoute.AUSOTSPoints.Add(Point)
                        End If

                    Else

                        ' Any other token extends the branch that is currently open.
                        Point = New clsAUSOTSPoint(sPnt.Trim)
                        If locRoute IsNot Nothing Then
                            locRoute.AUSOTSPoints.Add(Point)
                        End If

                    End If

                End If
                ' sTmp1 remembers this token so that a following RTS/ can copy it into prevMod.
                sTmp1 = sPnt

            Next
            ' The last branch is closed here, because no later marker adds it.
            If locRoute IsNot Nothing Then
                If locRoute.AUSOTSPoints.Count > 0 Then
                    Rts.Add(locRoute)
                End If
            End If


            Me.AUSOTSPoints = AUSOTSPoints

        Catch ex As Exception
            Throw New Exception("NAVItems - clsAUSOTSData", ex)
        End Try
    End Sub

#End Region

#Region "Public methods"
    Function LastPoint() As clsAUSOTSPoint
        Try
            ' Throws, wrapped, when the main list is empty, for example after an early exit or a
            ' NO TRACK message.
            Return AUSOTSPoints(AUSOTSPoints.Count - 1)
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAUSOTSData", ex)
        End Try
    End Function

    Function FirstPoint() As clsAUSOTSPoint
        Try
            Return AUSOTSPoints(0)
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAUSOTSData", ex)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' A single point of a track or branch. Initialize fills only ID; Position and FIR are left for
    ''' other code to set.
    ''' </summary>
    Public Class clsAUSOTSPoint
#Region "Properties"
        Property ID As String
        Property Position As SelnoTix.Legacy.Navigation.clsPosition
        Property FIR As String
#End Region
#Region "Constructor"
        Public Sub New()
        End Sub

        Public Sub New(ByVal Id As String)
            Me.New()
            Me.ID = Id
        End Sub

        Public Sub New(ByVal Id As String, ByVal Position As SelnoTix.Legacy.Navigation.clsPosition)
            Me.New()
            Me.ID = Id
            Me.Position = Position
        End Sub
#End Region
    End Class

End Class
