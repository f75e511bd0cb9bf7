' Collects en-route calculation settings from the form's current XML request and passes them to
' the shared fpcEr object before showing or running its parameters step. EnrouteParms creates
' fpcEr on first use and reuses it afterwards. It places the dialog over this form, copies flight,
' aircraft, equipment and alternate-calculation values from xmlRequest into fpcEr, and then calls
' GetEnrouteUserParms. The result is recorded in btnEnroute.Tag and bSuccessfulEnroute for other
' code on the form to read.
Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when GetEnrouteUserParms reports ErrCodes.None. A cancel, any other error
    ''' code, a failed initialisation or an exception all give False.
    ''' </summary>
    Private Function EnrouteParms(ByVal mode As EagleInteropServices.FormModes, Optional ByVal request As String = "") As Boolean

        Try
            Dim nodeRequestRoot As XmlElement
            Dim nodeList As XmlNodeList
            Dim colMELCDLs As ArrayList
            Dim errCode As EaglERInteropServices.ErrCodes
            Dim bMyMxNetIsLeon As Boolean = False
            Dim sOutVer As String = String.Empty
            Dim xElem As XmlElement
            Dim i As Integer
            Dim operatorNode As XmlElement

            ' The dialog size is fixed in twips and converted to pixels for the current display,
            ' because the placement arithmetic below works in pixels.
            Dim Width As Integer = CInt(VB6.TwipsToPixelsX(9690))
            Dim Height As Integer = CInt(VB6.TwipsToPixelsY(7200))
            Dim Top As Integer
            Dim Left As Integer
            ' Centres the dialog over this form. For example, with this form at Top 100 and Height
            ' 300 and a dialog 480 pixels high, Top is 100 + 150 - 240 = 10.
            Top = CInt(Me.Top + Me.Height / 2.0 - Height / 2.0)
            Left = CInt(Me.Left + Me.Width / 2.0 - Width / 2.0)
            ' Keeps the dialog inside the working area of the screen that holds this form. The top
            ' edge is clamped first and the bottom edge second, so a dialog taller than the
            ' working area ends up aligned to the bottom and extends above the top.
            If Top < Screen.GetWorkingArea(Me).Y Then Top = Screen.GetWorkingArea(Me).Y
            If Top + Height > Screen.GetWorkingArea(Me).Y + Screen.GetWorkingArea(Me).Height Then Top = Screen.GetWorkingArea(Me).Y + Screen.GetWorkingArea(Me).Height - Height
            If Left < Screen.GetWorkingArea(Me).X Then Left = Screen.GetWorkingArea(Me).X
            If Left + Width > Screen.GetWorkingArea(Me).X + Screen.GetWorkingArea(Me).Width Then Left = Screen.GetWorkingArea(Me).X + Screen.GetWorkingArea(Me).Width - Width

            ' fpcEr is created once and kept for later calls, so any property not set below keeps
            ' its value from an earlier request.
            If fpcEr Is Nothing Then
                If mode = EagleInteropServices.FormModes.Show Then
                End If

                fpcEr = New EaglERInteropServices
                ' If initialisation fails, fpcEr is reset to Nothing so that the next call tries
                ' again, and the function returns its default value of False.
                If fpcEr Is Nothing OrElse fpcEr.Initialized = False Then
                    MessageBox.Show("frmMain", "Error initializing Eagle", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    fpcEr = Nothing
                    Exit Function
                End If
            End If

            nodeRequestRoot = xmlRequest.DocumentElement
            ' The XPath is evaluated from the document node, so the version is found only when the
            ' root element is process_request. A missing attribute leaves sOutVer empty.
            Dim nodeOutVer As XmlNode = xmlRequest.SelectSingleNode("process_request/@output_version")
            sOutVer = If(nodeOutVer Is Nothing, String.Empty, nodeOutVer.Value)
            If nodeRequestRoot.GetAttribute("executive_summary/@show") <> String.Empty AndAlso nodeRequestRoot.GetAttribute("executive_summary/@show").ToLower() = "yes" Then
            End If
            ' Each field lookup searches the whole request at any depth and takes the first
            ' matching element. A missing tag is only logged, and the matching fpcEr property is
            ' left unchanged.
            If xmlRequest.GetElementsByTagName("ground_time").Count > 0 Then
                fpcEr.AtcCode = xmlRequest.GetElementsByTagName("ground_time")(0).InnerText
            Else
                dbg.Log("missing <ground_time>")
            End If
            ' A blank system value is skipped. bMyMxNetIsLeon becomes True when the upper-cased
            ' text contains OMEGA anywhere, and later decides fpcEr.TopMost.
            If xmlRequest.GetElementsByTagName("system").Count > 0 Then
                If xmlRequest.GetElementsByTagName("system")(0).InnerText.Trim <> String.Empty Then
                    fpcEr.System = xmlRequest.GetElementsByTagName("system")(0).InnerText.ToUpper
                    If xmlRequest.GetElementsByTagName("system")(0).InnerText.ToUpper.IndexOf("OMEGA") <> -1 Then bMyMxNetIsLeon = True
                End If
            End If
            If xmlRequest.GetElementsByTagName("user_name").Count > 0 Then
                fpcEr.Username = xmlRequest.GetElementsByTagName("user_name")(0).InnerText
            End If
            If xmlRequest.GetElementsByTagName("flight_num").Count > 0 Then
                fpcEr.FlightNum = xmlRequest.GetElementsByTagName("flight_num")(0).InnerText.Trim
            Else
                dbg.Log("missing <flight_num>")
            End If
            If xmlRequest.GetElementsByTagName("sdd").Count > 0 Then
                fpcEr.SDD = xmlRequest.GetElementsByTagName("sdd")(0).InnerText
            Else
                dbg.Log("missing <sdd>")
            End If
            If xmlRequest.GetElementsByTagName("std").Count > 0 Then
                ' The std text goes through CInt without a numeric check, so non-numeric text
                ' raises an exception that the Catch below turns into a False result.
                fpcEr.STD = CInt(xmlRequest.GetElementsByTagName("std")(0).InnerText)
            Else
                dbg.Log("missing <std>")
            End If
            If xmlRequest.GetElementsByTagName("ap_orig").Count > 0 Then
                fpcEr.ApCodeOrigin = xmlRequest.GetElementsByTagName("ap_orig")(0).InnerText.Trim
            Else
                dbg.Log("missing <ap_orig>")
            End If
            If xmlRequest.GetElementsByTagName("ap_dest").Count > 0 Then
                fpcEr.ApCodeDest = xmlRequest.GetElementsByTagName("ap_dest")(0).InnerText.Trim
            Else
                dbg.Log("missing <ap_dest>")
            End If
            If xmlRequest.GetElementsByTagName("aircraft_id").Count > 0 Then
                fpcEr.AircraftID = xmlRequest.GetElementsByTagName("aircraft_id")(0).InnerText.Trim
            Else
                dbg.Log("missing <aircraft_id>")
            End If
            If xmlRequest.GetElementsByTagName("aircraft_type").Count > 0 Then
                fpcEr.AircraftType = xmlRequest.GetElementsByTagName("aircraft_type")(0).InnerText
            Else
                dbg.Log("missing <aircraft_type>")
            End If
            If xmlRequest.GetElementsByTagName("engine_type").Count > 0 Then
                fpcEr.EngineType = xmlRequest.GetElementsByTagName("engine_type")(0).InnerText
            Else
                dbg.Log("missing <engine_type>")
            End If

            ' A new list is built on every call. MEL/CDL items come first and equipment items are
            ' appended to the same list. Entries that are empty or whitespace are skipped, but
            ' kept entries are stored untrimmed.
            colMELCDLs = New ArrayList
            nodeList = xmlRequest.GetElementsByTagName("melcdls")
            If nodeList.Count > 0 Then
                xElem = nodeList(0)
                ' Only the first melcdls element is read. Its melcdl children are found at any
                ' depth beneath it.
                For i = 0 To xElem.GetElementsByTagName("melcdl").Count - 1
                    If xElem.GetElementsByTagName("melcdl")(i).InnerText.Trim <> String.Empty Then
                        colMELCDLs.Add(xElem.GetElementsByTagName("melcdl")(i).InnerText)
                    End If
                Next
            End If
            nodeList = xmlRequest.GetElementsByTagName("equipment")
            If nodeList.Count > 0 Then
                xElem = nodeList(0)
                For i = 0 To xElem.GetElementsByTagName("equip").Count - 1
                    If xElem.GetElementsByTagName("equip")(i).InnerText.Trim <> String.Empty Then
                        colMELCDLs.Add(xElem.GetElementsByTagName("equip")(i).InnerText)
                    End If
                Next
            End If
            fpcEr.MELCDLs = colMELCDLs

            Dim sFPCOperator As String
            operatorNode = Nothing
            sFPCOperator = "operator"
            ' The output version chooses which operator element to read. For example, "7" reads
            ' operator and "8" or higher reads fpc_operator. An empty or non-numeric version
            ' leaves operatorNode as Nothing, so the whole altn_calc block below is skipped.
            If IsNumeric(sOutVer) AndAlso CInt(sOutVer) < 8 Then
                If xmlRequest.GetElementsByTagName("operator").Count > 0 Then
                    operatorNode = xmlRequest.GetElementsByTagName("operator")(0)
                End If
            ElseIf IsNumeric(sOutVer) AndAlso CInt(sOutVer) >= 8 Then
                sFPCOperator = "fpc_operator"
                If xmlRequest.GetElementsByTagName("fpc_operator").Count > 0 Then
                    operatorNode = xmlRequest.GetElementsByTagName("fpc_operator")(0)
                End If
            Else
                ' unknown outver.  default to old ver.
                dbg.Log("unknown outver.  defaulting to token 'operator'")
            End If

            ' The altn_calc children are applied in a fixed order, and each one overwrites
            ' CalcType. The last recognised value therefore wins. For example, calc_choice
            ' "combined_choice" followed by depress_calc "engine_choice" leaves EngineInop.
            ' Unrecognised values are logged and change nothing.
            If operatorNode Is Nothing = False AndAlso operatorNode.GetElementsByTagName("altn_calc").Count > 0 Then
                xElem = operatorNode.GetElementsByTagName("altn_calc")(0)
                If xElem.GetElementsByTagName("calc_choice").Count > 0 Then
                    ' Matching is case-insensitive because the text is lower-cased first.
                    ' Surrounding whitespace is not removed, so padded values fall through to Case
                    ' Else.
                    Select Case xElem.GetElementsByTagName("calc_choice")(0).InnerText.ToLower
                        Case "engine_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.EngineInop
                        Case "depress_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.Depressurization
                        Case "combined_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.Combined
                        Case "split_calc_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.Split
                        Case Else
                            dbg.Log("UNSPECIFIED altn_calc/calc_choice: " & xElem.GetElementsByTagName("calc_choice")(0).InnerText)
                    End Select
                End If
                If xElem.GetElementsByTagName("enginetop_calc").Count > 0 Then
                    Select Case xElem.GetElementsByTagName("enginetop_calc")(0).InnerText.ToLower
                        Case "depress_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.Depressurization
                        Case "combined_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.Combined
                        Case "split_calc_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.Split
                        Case Else
                            dbg.Log("UNSPECIFIED enginetop_calc/calc_choice" & xElem.GetElementsByTagName("enginetop_calc")(0).InnerText)
                    End Select
                End If
                If xElem.GetElementsByTagName("depress_calc").Count > 0 Then
                    Select Case xElem.GetElementsByTagName("depress_calc")(0).InnerText.ToLower
                        Case "depress_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.Depressurization
                        Case "engine_choice"
                            fpcEr.CalcType = EaglERInteropServices.CalcTypes.EngineInop
                        Case Else
                            dbg.Log("UNSPECIFIED depress_calc/calc_choice" & xElem.GetElementsByTagName("depress_calc")(0).InnerText)
                    End Select
                End If
                ' Distance limits are accepted only when they are numeric and within 130 to 2000
                ' inclusive. For example, 129 is logged as out of range, 2000 is accepted, and a
                ' rejected value leaves the earlier setting in place.
                If xElem.GetElementsByTagName("max_dist_criteria_engine_inop").Count > 0 Then
                    If IsNumeric(xElem.GetElementsByTagName("max_dist_criteria_engine_inop")(0).InnerText) Then
                        If CInt(xElem.GetElementsByTagName("max_dist_criteria_engine_inop")(0).InnerText) >= 130 AndAlso CInt(xElem.GetElementsByTagName("max_dist_criteria_engine_inop")(0).InnerText) <= 2000 Then
                            fpcEr.MaxAltDistEngineInop = CInt(xElem.GetElementsByTagName("max_dist_criteria_engine_inop")(0).InnerText)
                        Else
                            dbg.Log("<max_dist_criteria_engine_inop> out of range")
                        End If
                    Else
                        dbg.Log("<max_dist_criteria_engine_inop> is not numeric")
                    End If
                End If
                If xElem.GetElementsByTagName("max_dist_criteria_depress").Count > 0 Then
                    If IsNumeric(xElem.GetElementsByTagName("max_dist_criteria_depress")(0).InnerText) Then
                        If CInt(xElem.GetElementsByTagName("max_dist_criteria_depress")(0).InnerText) >= 130 AndAlso CInt(xElem.GetElementsByTagName("max_dist_criteria_depress")(0).InnerText) <= 2000 Then
                            fpcEr.MaxAltDistDepress = CInt(xElem.GetElementsByTagName("max_dist_criteria_depress")(0).InnerText)
                        Else
                            dbg.Log("<max_dist_criteria_depress> out of range")
                        End If
                    Else
                        dbg.Log("<max_dist_criteria_depress> is not numeric")
                    End If
                End If
            End If

            ' Placement is applied only in Show mode. Top and Left are converted back to twips
            ' because fpcEr takes its position in twips.
            If mode = EagleInteropServices.FormModes.Show Then
                fpcEr.TopMost = bMyMxNetIsLeon
                fpcEr.Top = CInt(VB6.PixelsToTwipsY(Top))
                fpcEr.Left = CInt(VB6.PixelsToTwipsX(Left))
                ' When the form is not standalone, it drops its own TopMost flag so the parameters
                ' dialog can appear above it. Refresh repaints the form before the call that
                ' follows.
                If IsStandAlone = False Then
                    Me.TopMost = False
                End If
                Me.Refresh()
            End If

            ' The alternate airport and type are cleared before every call, so a value from an
            ' earlier request is never carried into this one.
            fpcEr.ApCodeAlt = String.Empty
            fpcEr.AltType = EaglERInteropServices.AlternateTypes.None

            ' The mode is converted between the two FormModes enums by its underlying value, so
            ' the members of the two enums must keep matching values.
            errCode = fpcEr.GetEnrouteUserParms(CType(mode, EaglERInteropServices.FormModes))

            ' btnEnroute.Tag records the outcome: 1 for success, 0 for cancel and Nothing for any
            ' other error code. A cancel leaves bSuccessfulEnroute as it was.
            If errCode = EaglERInteropServices.ErrCodes.None Then
                btnEnroute.Tag = 1
                bSuccessfulEnroute = True
                Return True
            ElseIf errCode = EaglERInteropServices.ErrCodes.Cancel Then
                btnEnroute.Tag = 0
                Return False
            Else
                dbg.Log("parms form returned: " & errCode.ToString)
                btnEnroute.Tag = Nothing
                bSuccessfulEnroute = False
                Return False
            End If

        Catch ex As Exception
            ' An exception leaves btnEnroute.Tag and bSuccessfulEnroute unchanged, and only its
            ' message is logged.
            dbg.Log("Error in EnrouteParms: " & ex.Message)
            Return False
        End Try

    End Function

End Class
