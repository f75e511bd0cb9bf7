' Shared helpers for flight plan data: a dictionary lookup on a normalised key, rounding a fuel
' string to whole units, an SQL filter built from a flight plan list item, lookup of an aircraft
' asset file for a flight, and flattening of line breaks in route text. GetFPLAcft fetches the
' flight's messages from the AMEXSY web service and picks the latest one through a helper. It then
' pulls the REG/ value from that message and probes the assets directory for a matching .ac6 file.
' The shared logger is the only state.
Imports SelnoTix.Foundation.ASWebServices
Imports ASInterfaces.UserInterfaces
Imports System.Windows.Forms
Imports System.IO
Imports SelnoTix.Utility.ASErrorHandling
Public Class FlightListMethods
    Private Shared s_Log As ASLog = ASLogManager.Instance.GetLogger(GetType(FlightListMethods))

    ''' <summary>
    ''' The key is trimmed and upper-cased before the lookup, so the dictionary must hold upper-case
    ''' keys: " eet " finds "EET". A missing key gives an empty string.
    ''' </summary>
    Public Shared Function GetValueFromDictionary(ByVal ValueName As String, ByVal Data As Dictionary(Of String, String)) As String
        If Data.ContainsKey(ValueName.Trim.ToUpperInvariant) = True Then
            Return Data.Item(ValueName.Trim.ToUpperInvariant)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Rounds half up on the first decimal digit only: "23,4" gives "23", "23,5" gives "24",
    ''' "1234.56" gives "1235". A comma is checked before a dot. A value with neither is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetFuelValue(ByVal value As String) As String
        Try
            'Parse and Round the Fuel Carried amount
            'Many times the e-mail comes with something like: F/23,4
            'This would break the Route Window app and we should be prepared to handle them.
            Dim FuelCarried As String = value
            If value.IndexOf(",") >= 0 Then 'For Europe
                FuelCarried = value.Substring(0, value.IndexOf(","))
                ' True only when something follows the separator, so "23," keeps "23".
                If (value.Substring(value.IndexOf(","))).Length > 1 Then
                    Dim current As String = value.Substring(value.IndexOf(",") + 1, 1)
                    If IsNumeric(current) Then
                        ' The integer part is parsed only when rounding up, so a non-numeric
                        ' integer part fails only here and ends in the catch, which returns an
                        ' empty string.
                        If CInt(current) >= 5 Then
                            FuelCarried = (CInt(FuelCarried) + 1).ToString
                        End If
                    End If
                End If
            Else
                If value.IndexOf(".") >= 0 Then 'For USA
                    FuelCarried = value.Substring(0, value.IndexOf("."))
                    If (value.Substring(value.IndexOf("."))).Length > 1 Then
                        Dim current As String = value.Substring(value.IndexOf(".") + 1, 1)
                        If IsNumeric(current) Then
                            If CInt(current) >= 5 Then
                                FuelCarried = (CInt(FuelCarried) + 1).ToString
                            End If
                        End If
                    End If
                End If
            End If
            Return FuelCarried
        Catch ex As Exception
            s_Log.Warning("Error convertinf fuel value: " & value, ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Produces ANDed equality terms after "1=1", with single quotes doubled, so an ATCId of O'X
    ''' becomes 'O''X'.
    ''' </summary>
    Private Shared Function GetFlightListCriteria(ByVal FPL As AMEXSYServiceReference.FPLListItem) As String
        Dim Criteria As String = "1=1"

        Try
            Criteria &= " AND ATCID='" & Replace(FPL.ATCId, "'", "''") & "' "
            Criteria &= " AND ATCDep='" & Replace(FPL.ATCDep, "'", "''") & "' "
            Criteria &= " AND ATCDest='" & Replace(FPL.ATCDest, "'", "''") & "' "
            Criteria &= " AND SchTimeDep='" & Replace(CStr(FPL.SchTimeDep), "'", "''") & "' "
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Criteria
    End Function

    ''' <summary>
    ''' Returns the matched identifier, an empty string if no asset file matches, or Nothing if the
    ''' message list is Nothing or anything throws.
    ''' </summary>
    Public Shared Function GetFPLAcft(ByVal User As IUser, ByVal FPL As AMEXSYServiceReference.FPLListItem) As String

        Dim Msgs As List(Of AMEXSYServiceReference.FPLMessage)
        Dim fplMsg As AMEXSYServiceReference.FPLMessage
        Dim partReg As String = ""
        Dim FPLAcft As String = ""

        Try
            Using service As Interfaces.IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService
                ' The service is disposed before the messages are processed, so everything after
                ' the Using block works on the local list.
                Msgs = service.GetMsgsForFlight(User, FPL.Id).ToList
                If Msgs Is Nothing Then Return Nothing
            End Using

            fplMsg = (New Helpers.AMEXSYServiceReferenceHelper).GetLatestFPLMsgItem(User, Msgs, False, "", False)
            ' The value runs from REG/ to the first space or the ")" that closes the message.
            ' "REG/XYZ12 EET/0100" and "REG/XYZ12)" give "XYZ12".
            If fplMsg.Text.IndexOf("REG/") >= 0 Then
                partReg = fplMsg.Text.Substring(fplMsg.Text.IndexOf("REG/"))
                ' Null characters are removed, and line breaks and ")" become spaces, so the cut
                ' below stops at the first of them.
                partReg = partReg.Replace(vbNullChar, "")
                partReg = partReg.Replace(vbCrLf, " ")
                partReg = partReg.Replace(vbLf, " ")
                partReg = partReg.Replace(vbCr, " ")
                partReg = partReg.Replace(")", " ")
                If partReg.IndexOf(" ") >= 0 Then
                    partReg = partReg.Substring(0, partReg.IndexOf(" "))
                End If
                ' If a space directly follows REG/, the value ends up empty.
                partReg = partReg.Replace("REG/", "")
            End If

            ' Three candidates are tried in order, and the first existing file wins: the full
            ' registration, its last three characters, then the flight's ATC id. XYZ12 tries
            ' XYZ12.ac6, then Z12.ac6.
            If File.Exists(Path.Combine(SelnoTix.Legacy.PPS2CBSettings.AssetsDir(Nothing), partReg & ".ac6")) Then
                FPLAcft = partReg
            ElseIf partReg.Length >= 3 AndAlso File.Exists(Path.Combine(SelnoTix.Legacy.PPS2CBSettings.AssetsDir(Nothing), partReg.Substring(partReg.Length - 3, 3) & ".ac6")) Then
                FPLAcft = partReg.Substring(partReg.Length - 3, 3)
            ElseIf File.Exists(Path.Combine(SelnoTix.Legacy.PPS2CBSettings.AssetsDir(Nothing), FPL.ATCId & ".ac6")) Then
                FPLAcft = FPL.ATCId
            End If

            Return FPLAcft
        Catch ex As Exception

        End Try

        ' Reached only when an exception was caught above.
        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing, or an object whose text is empty, gives an empty string.
    ''' </summary>
    Private Shared Function ReplaceCRLF(ByVal ATCRouteItem As Object) As String
        Dim val As String = String.Empty
        If ATCRouteItem Is Nothing OrElse String.IsNullOrEmpty(ATCRouteItem.ToString) Then
            Return val
        Else
            val = ATCRouteItem.ToString
            val = val.Replace(vbCrLf, " ")
            val = val.Replace(vbCr, " ")
            val = val.Replace(vbLf, " ")
            ' Each replace is a single pass, so a run of five spaces ends as two.
            val = val.Replace("   ", " ")
            val = val.Replace("  ", " ")
            Return val
        End If
    End Function

End Class
