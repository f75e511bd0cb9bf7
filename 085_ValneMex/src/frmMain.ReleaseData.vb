' Turns one weight-and-balance request, held in the form-level xmlRequest document, into settings
' on the shared fpcTo object, submits it, and builds a NewARDataStatus reply. ReleaseDataIn reads
' flight, unit, airport, weight and fuel values in a fixed order. Along the way it converts
' weights between kilograms and pounds when the request's unit differs from the unit looked up for
' the aircraft. Missing required values go into errParms and unusable values into warnParms, and
' the report is requested only when these lists and stabTrimParms are all empty. For outbound
' requests the reply is stored in tblEventLog against basMain.SEQ and the method returns "True" or
' "False"; otherwise it returns the reply XML itself.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Timers
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Net.NetworkInformation
Imports AdEagleInterop
Imports AdEaglERInterop
Imports Microsoft.VisualBasic.FileIO.TextFieldParser

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Releasing and data in"
    ''' <summary>
    ''' Returns an empty string when the interop object cannot be initialized, "True" or "False" for
    ''' outbound requests depending on whether the audit row was updated, and the reply XML
    ''' otherwise. It reads xmlRequest and writes fpcTo, sql, the inbound unit fields and
    ''' dbWeightType, all of which outlive the call.
    ''' </summary>
    Public Function ReleaseDataIn() As String
        ' Declared outside the Try so the Catch block can still test it; it stays empty if the
        ' failure happens before the attribute is read.
        Dim direction As String = String.Empty
        ' Also kept outside the Try; it is Nothing in the Catch block when the NewARData lookup
        ' itself failed.
        Dim xeFplan As XmlElement = Nothing
        ' Names of required values that are absent or unusable; any entry blocks submission and is
        ' listed after "Missing Parameters" in the reply comments.
        Dim errParms As New List(Of String)
        ' Names of values that are present but not numeric or not a known unit name; any entry
        ' also blocks submission and is reported in the reply as an invalid unit type.
        Dim warnParms As New List(Of String)
        ' Third list checked by the submission gate and reported as stab trim problems; it must be
        ' empty for RequestReport to be called.
        Dim stabTrimParms As New List(Of String)

        ' Copy of the request's RequestID held at method level so the Catch block can echo it back
        ' even when the failure happens midway; it is empty if the failure came before the
        ' attribute was read.
        Dim oldTrk As String = String.Empty

        Try
            ' The interop object is created lazily and reused across requests. When it reports it
            ' is not initialized, the user sees an error box, the object is discarded so the next
            ' request tries again, and the caller receives an empty string.
            If fpcTo Is Nothing Then
                fpcTo = New EagleInteropServices
                If fpcTo Is Nothing OrElse Not fpcTo.Initialized Then
                    MessageBox.Show(co_CouldntLoadInterop, co_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    fpcTo = Nothing
                    Return String.Empty
                End If
            End If

            ' The database helper is built once from a server list taken from the interop object,
            ' then from fpcLd, and otherwise from a single fixed server name.
            If sql Is Nothing Then
                Dim svrList As List(Of String)
                If Not fpcTo Is Nothing Then
                    svrList = fpcTo.DbServers
                ElseIf Not fpcLd Is Nothing Then
                    svrList = fpcLd.DbServers
                Else
                    svrList = New List(Of String)
                    svrList.Add("RAFCPDBRWC01S")
                End If
                sql = New clsSql(svrList)
            End If

            'setup fplan
            fpcTo.Clear()
            ' The error text is emptied so that any message passed through under status 6 comes
            ' from this request's RequestReport call and not an earlier one.
            fpcTo.ErrorMessage = String.Empty
            ' Stays 0 when the Version attribute is missing or not an integer, because TryParse
            ' writes 0 on failure, and 0 sends the request down the pre-10 airport layout.
            Dim iVersion As Integer = 0

            ' Only the first NewARData element is read. If there is none, xeFplan is Nothing and
            ' the GetAttribute call below throws, which ends in the Catch block with a generic
            ' error reply.
            xeFplan = CType(xmlRequest.GetElementsByTagName("NewARData")(0), XmlElement)
            Integer.TryParse(xeFplan.GetAttribute("Version"), iVersion)
            ' Direction decides the shape of the result at the end: "outbound", in any letter
            ' case, stores the reply in the audit table instead of returning it.
            direction = xeFplan.GetAttribute("Direction")
            oldTrk = xeFplan.GetAttribute("RequestID")
            fpcTo.RequestID = xeFplan.GetAttribute("RequestID")

            ' Unattended mode is set for outbound requests and also whenever the machine name
            ' contains a specific substring, regardless of direction.
            If direction.ToLower = "outbound" OrElse Environment.MachineName.IndexOf("FZL5065") <> -1 Then
                dbg.Log("OUTBOUND")
                fpcTo.IsUnattended = True
            End If

            'Flt Info
            If xmlRequest.GetElementsByTagName("ATCCode").Count > 0 Then
                ' Each required flight field follows the same pattern: the text of the first
                ' matching element anywhere in the document is taken; otherwise the omission is
                ' logged and the tag name is added to errParms. Only presence is checked here, not
                ' content, so an empty element still counts as supplied.
                fpcTo.AtcCode = xmlRequest.GetElementsByTagName("ATCCode")(0).InnerText
            Else
                dbg.Log("Missing ATC Code")
                errParms.Add("ATCCode")
            End If
            ' System is optional and only overwrites the object's value when it is not blank; it
            ' is upper-cased, and the weight-unit lookup below falls back to currentConfig when
            ' System is empty.
            If xmlRequest.GetElementsByTagName("System").Count > 0 Then
                If xmlRequest.GetElementsByTagName("System")(0).InnerText.Trim <> String.Empty Then
                    fpcTo.System = xmlRequest.GetElementsByTagName("System")(0).InnerText.ToUpper
                End If
            End If
            ' Username is optional; its absence is neither an error nor a warning.
            If xmlRequest.GetElementsByTagName("Username").Count > 0 Then
                fpcTo.Username = xmlRequest.GetElementsByTagName("Username")(0).InnerText
            End If
            If xmlRequest.GetElementsByTagName("TrkNum").Count > 0 Then
                fpcTo.FlightNum = xmlRequest.GetElementsByTagName("TrkNum")(0).InnerText
            Else
                dbg.Log("Missing TrkNum")
                errParms.Add("TrkNum")
            End If
            If xmlRequest.GetElementsByTagName("FltDate").Count > 0 Then
                fpcTo.SDD = xmlRequest.GetElementsByTagName("FltDate")(0).InnerText
            Else
                dbg.Log("Missing FltDate")
                errParms.Add("FltDate")
            End If
            If xmlRequest.GetElementsByTagName("EtopStartTime").Count > 0 Then
                fpcTo.STD = xmlRequest.GetElementsByTagName("EtopStartTime")(0).InnerText
            Else
                dbg.Log("Missing EtopStartTime")
                errParms.Add("EtopStartTime")
            End If
            If xmlRequest.GetElementsByTagName("Jet").Count > 0 Then
                fpcTo.AircraftID = xmlRequest.GetElementsByTagName("Jet")(0).InnerText
            Else
                dbg.Log("Missing Jet")
                errParms.Add("Jet")
            End If
            If xmlRequest.GetElementsByTagName("Ac").Count > 0 Then
                fpcTo.AircraftType = xmlRequest.GetElementsByTagName("Ac")(0).InnerText
            Else
                dbg.Log("Missing Ac")
                errParms.Add("Ac")
            End If
            If xmlRequest.GetElementsByTagName("EngType").Count > 0 Then
                fpcTo.EngineType = xmlRequest.GetElementsByTagName("EngType")(0).InnerText
            Else
                dbg.Log("Missing EngType")
                errParms.Add("EngType")
            End If

            ' The inbound unit fields belong to the form and persist between calls, so they are
            ' reset to None before parsing; after the loop, None means the request did not name
            ' that unit.
            inboundArmType = ArmTypes.None
            inboundElevationType = ElevationTypes.None
            inboundMomentType = MomentTypes.None
            inboundWeightType = WeightTypes.None


            ' The unit block is searched only inside NewARData. Each UnitOfMeasure child is
            ' matched on its Type attribute, and its text must be an exact, case-sensitive enum
            ' member name; anything else sets the field to Invalid and adds a warning, which
            ' blocks submission. A later child of the same Type overwrites an earlier one.
            If xeFplan.GetElementsByTagName("OuterUnitOfMeasure").Count > 0 Then
                Dim xeOuterUom As XmlElement = CType(xeFplan.GetElementsByTagName("OuterUnitOfMeasure")(0), XmlElement)
                For Each xeInnerUom As XmlElement In xeOuterUom.GetElementsByTagName("UnitOfMeasure")
                    Select Case xeInnerUom.GetAttribute("Type")
                        Case "Arm"
                            If [Enum].IsDefined(GetType(ArmTypes), xeInnerUom.InnerText) Then
                                ' Parse is reached only after IsDefined has confirmed the name, so
                                ' it cannot throw on an unknown value here.
                                inboundArmType = CType([Enum].Parse(GetType(ArmTypes), xeInnerUom.InnerText), ArmTypes)
                            Else
                                inboundArmType = ArmTypes.Invalid
                                warnParms.Add("Arm")
                            End If
                        Case "Dist"
                            ' The Dist type fills the elevation unit. That is one of the two units
                            ' whose absence is treated as an error below.
                            If [Enum].IsDefined(GetType(ElevationTypes), xeInnerUom.InnerText) Then
                                inboundElevationType = CType([Enum].Parse(GetType(ElevationTypes), xeInnerUom.InnerText), ElevationTypes)
                            Else
                                inboundElevationType = ElevationTypes.Invalid
                                warnParms.Add("Dist")
                            End If
                        Case "Moment"
                            If [Enum].IsDefined(GetType(MomentTypes), xeInnerUom.InnerText) Then
                                inboundMomentType = CType([Enum].Parse(GetType(MomentTypes), xeInnerUom.InnerText), MomentTypes)
                            Else
                                inboundMomentType = MomentTypes.Invalid
                                warnParms.Add("Moment")
                            End If
                        Case "Wt"
                            If [Enum].IsDefined(GetType(WeightTypes), xeInnerUom.InnerText) Then
                                inboundWeightType = CType([Enum].Parse(GetType(WeightTypes), xeInnerUom.InnerText), WeightTypes)
                            Else
                                inboundWeightType = WeightTypes.Invalid
                                warnParms.Add("Wt")

                            End If
                    End Select
                Next
                ' A unit block without an elevation unit counts as a missing required value. When
                ' the whole OuterUnitOfMeasure block is absent, neither check runs and no unit
                ' error is recorded.
                If inboundElevationType = ElevationTypes.None Then
                    dbg.Log("Using default elevation type.")
                    errParms.Add("ElevationUnitOfMeasure")
                End If
                ' The aircraft's stored weight unit is looked up only when the request named a
                ' weight unit, including one that parsed as Invalid. Otherwise dbWeightType is not
                ' reassigned here and keeps whatever value it already held.
                If inboundWeightType = WeightTypes.None Then
                    dbg.Log("Using default weight type.")
                    errParms.Add("WeightUnitOfMeasure")
                Else
                    ' IIf chooses currentConfig when the request gave no System value. The lookup
                    ' uses AtcCode, AircraftType, EngineType and AircraftID, so the flight fields
                    ' must be read before this unit block.
                    dbWeightType = GetWeightUnitFromDB(fpcTo.AtcCode, IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System), fpcTo.AircraftType, fpcTo.EngineType, fpcTo.AircraftID)
                End If
            End If

            'Airports
            Select Case iVersion
                ' Versions below 10, including 0 for a missing or non-numeric attribute, use one
                ' flat element per airport and weight. Version 10 and above use Apt elements with
                ' a Type attribute under a single Apts element.
                Case Is < 10
                    ' Origin and destination codes are required; the takeoff alternate and the two
                    ' alternates are optional and silently skipped when absent.
                    If xmlRequest.GetElementsByTagName("Orig").Count > 0 Then
                        fpcTo.ApCodeOrigin = xmlRequest.GetElementsByTagName("Orig")(0).InnerText
                    Else
                        dbg.Log("Missing Orig.")
                        errParms.Add("Orig")
                    End If
                    If xmlRequest.GetElementsByTagName("Dest").Count > 0 Then
                        fpcTo.ApCodeDest = xmlRequest.GetElementsByTagName("Dest")(0).InnerText
                    Else
                        dbg.Log("Missing Dest.")
                        errParms.Add("Dest")
                    End If
                    If xmlRequest.GetElementsByTagName("ToAlt").Count > 0 Then
                        fpcTo.ApCodeToAlt = xmlRequest.GetElementsByTagName("ToAlt")(0).InnerText
                    End If
                    If xmlRequest.GetElementsByTagName("Altn1").Count > 0 Then
                        fpcTo.ApCodeAlt1 = xmlRequest.GetElementsByTagName("Altn1")(0).InnerText
                    End If
                    If xmlRequest.GetElementsByTagName("Altn2").Count > 0 Then
                        fpcTo.ApCodeAlt2 = xmlRequest.GetElementsByTagName("Altn2")(0).InnerText
                    End If
                    ' Legacy weights are stored exactly as received, with no kilogram/pound
                    ' conversion; a non-numeric value is a warning, while a missing element is an
                    ' error.
                    If xmlRequest.GetElementsByTagName("TOLDW").Count > 0 Then
                        If IsNumeric(xmlRequest.GetElementsByTagName("TOLDW")(0).InnerText) Then
                            fpcTo.PTOW = xmlRequest.GetElementsByTagName("TOLDW")(0).InnerText
                        Else
                            dbg.Log("Received invalid weight")
                            warnParms.Add("TOLDW")
                        End If
                    Else
                        dbg.Log("Missing TOLDW")
                        errParms.Add("TOLDW")
                    End If
                    If xmlRequest.GetElementsByTagName("DestLDW").Count > 0 Then
                        If IsNumeric(xmlRequest.GetElementsByTagName("DestLDW")(0).InnerText) Then
                            fpcTo.PLDW = xmlRequest.GetElementsByTagName("DestLDW")(0).InnerText
                        Else
                            dbg.Log("Received invalid weight")
                            warnParms.Add("DestLDW")
                        End If
                    Else
                        dbg.Log("Missing DestLDW")
                        errParms.Add("DestLDW")
                    End If

                Case Else
                    ' In the newer layout, a missing or empty Apts element is only logged. No
                    ' airport or weight error is recorded, so their absence alone does not block
                    ' submission.
                    If xmlRequest.GetElementsByTagName("Apts").Count > 0 Then
                        Dim xeApts As XmlElement = CType(xmlRequest.GetElementsByTagName("Apts")(0), XmlElement)
                        If xeApts.GetElementsByTagName("Apt").Count = 0 Then
                            dbg.Log("Missing Apts")
                        Else
                            ' Every Apt is dispatched on its lower-cased Type attribute, so "ORIG"
                            ' and "orig" are treated alike. Unknown types are ignored, and a
                            ' repeated type overwrites the earlier values, except "ertp", which
                            ' accumulates.
                            For Each xeApt As XmlElement In xeApts.GetElementsByTagName("Apt")
                                Select Case xeApt.GetAttribute("Type").ToLower
                                    ' Origin supplies the planned takeoff weight and the takeoff
                                    ' sequence parameter. Each is checked with IsNumeric, and a
                                    ' failure adds its own name to errParms rather than warnParms.
                                    Case "orig"
                                        fpcTo.ApCodeOrigin = xeApt.InnerText
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid weight for: ")
                                            errParms.Add("TOLDW")
                                        Else
                                            ' The attribute string converts implicitly to Single.
                                            ' Kilograms become pounds when multiplied by 2.2046227
                                            ' (1000 kg gives 2204.6227 lb), and pounds become
                                            ' kilograms when multiplied by 0.45359236 (1000 lb
                                            ' gives 453.59236 kg). Any other pairing, including
                                            ' equal units, None or Invalid, keeps the value as
                                            ' sent.
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            ' PTOW receives the value after conversion, so it is
                                            ' in the aircraft's stored unit whenever one of the
                                            ' two conversion pairs applied.
                                            fpcTo.PTOW = wt
                                        End If
                                        If Not IsNumeric(xeApt.GetAttribute("SeqParms")) Then
                                            dbg.Log("No or invalid seq parms for: ")
                                            errParms.Add("SeqParmsTakeoff")
                                        Else
                                            ' SeqParms must pass IsNumeric; CType to Integer then
                                            ' rounds a fractional value with banker's rounding, so
                                            ' "2.5" becomes 2 and "3.5" becomes 4.
                                            fpcTo.SeqParmsTakeoff = CType(xeApt.GetAttribute("SeqParms"), Integer)
                                        End If
                                    ' Destination follows the origin pattern and adds an optional
                                    ' enroute solution ID, which is stored only when numeric and
                                    ' otherwise skipped without any error or warning.
                                    Case "dest"
                                        fpcTo.ApCodeDest = xeApt.InnerText
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid weight for: ")
                                            errParms.Add("DestLDW")
                                        Else
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            fpcTo.PLDW = wt
                                        End If
                                        If Not IsNumeric(xeApt.GetAttribute("SeqParms")) Then
                                            dbg.Log("No or invalid seq parms for: ")
                                            errParms.Add("SeqParmsLandDest")
                                        Else
                                            fpcTo.SeqParmsLandDest = CType(xeApt.GetAttribute("SeqParms"), Integer)
                                        End If
                                        If IsNumeric(xeApt.GetAttribute("ERSolnID")) Then
                                            fpcTo.EnrouteSolutionIDDest = xeApt.GetAttribute("ERSolnID")
                                        End If
                                    ' The takeoff alternate gets a landing weight and sequence
                                    ' parameter under the same rules as the destination, with its
                                    ' own names in errParms.
                                    Case "toalt"
                                        fpcTo.ApCodeToAlt = xeApt.InnerText
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid weight for: ")
                                            errParms.Add("DestLDWTakeAlt")
                                        Else
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            fpcTo.PLDWTakeAlt = wt
                                        End If
                                        If Not IsNumeric(xeApt.GetAttribute("SeqParms")) Then
                                            dbg.Log("No or invalid seq parms for: ")
                                            errParms.Add("SeqParmsLandTakeAlt")
                                        Else
                                            fpcTo.SeqParmsLandTakeAlt = CType(xeApt.GetAttribute("SeqParms"), Integer)
                                        End If
                                        If IsNumeric(xeApt.GetAttribute("ERSolnID")) Then
                                            fpcTo.EnrouteSolutionIDTakeAlt = xeApt.GetAttribute("ERSolnID")
                                        End If
                                    ' The two destination alternates repeat the destination
                                    ' handling, each writing to its own weight, sequence and
                                    ' solution ID fields and reporting under its own error names.
                                    Case "alt1"
                                        fpcTo.ApCodeAlt1 = xeApt.InnerText
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid weight for: ")
                                            errParms.Add("DestLDWAlt1")
                                        Else
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            fpcTo.PLDWAlt1 = wt
                                        End If
                                        If Not IsNumeric(xeApt.GetAttribute("SeqParms")) Then
                                            dbg.Log("No or invalid seq parms for: ")
                                            errParms.Add("SeqParmsLandDestAlt1")
                                        Else
                                            fpcTo.SeqParmsLandDestAlt1 = CType(xeApt.GetAttribute("SeqParms"), Integer)
                                        End If
                                        If IsNumeric(xeApt.GetAttribute("ERSolnID")) Then
                                            fpcTo.EnrouteSolutionIDDestAlt1 = xeApt.GetAttribute("ERSolnID")
                                        End If
                                    Case "alt2"
                                        fpcTo.ApCodeAlt2 = xeApt.InnerText
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid weight for: ")
                                            errParms.Add("DestLDWAlt2")
                                        Else
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            fpcTo.PLDWAlt2 = wt
                                        End If
                                        If Not IsNumeric(xeApt.GetAttribute("SeqParms")) Then
                                            dbg.Log("No or invalid seq parms for: ")
                                            errParms.Add("SeqParmsLandDestAlt2")
                                        Else
                                            fpcTo.SeqParmsLandDestAlt2 = CType(xeApt.GetAttribute("SeqParms"), Integer)
                                        End If
                                        If IsNumeric(xeApt.GetAttribute("ERSolnID")) Then
                                            fpcTo.EnrouteSolutionIDDestAlt2 = xeApt.GetAttribute("ERSolnID")
                                        End If
                                    ' The refile destination and its two alternates (rfdst1,
                                    ' rfdst2) follow the same pattern; their missing weights are
                                    ' reported as RefileWt, RefileWtAlt1 and RefileWtAlt2.
                                    Case "rfdst"
                                        fpcTo.ApCodeRefileDest = xeApt.InnerText
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid weight for: ")
                                            errParms.Add("RefileWt")
                                        Else
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            fpcTo.PLDWRefileDest = wt
                                        End If
                                        If Not IsNumeric(xeApt.GetAttribute("SeqParms")) Then
                                            dbg.Log("No or invalid seq parms for: ")
                                            errParms.Add("SeqParmsLandRefileDest")
                                        Else
                                            fpcTo.SeqParmsLandRefileDest = CType(xeApt.GetAttribute("SeqParms"), Integer)
                                        End If
                                        If IsNumeric(xeApt.GetAttribute("ERSolnID")) Then
                                            fpcTo.EnrouteSolutionIDRefileDest = xeApt.GetAttribute("ERSolnID")
                                        End If
                                    Case "rfdst1"
                                        fpcTo.ApCodeRefileAlt1 = xeApt.InnerText
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid weight for: ")
                                            errParms.Add("RefileWtAlt1")
                                        Else
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            fpcTo.PLDWRefileAlt1 = wt
                                        End If
                                        If Not IsNumeric(xeApt.GetAttribute("SeqParms")) Then
                                            dbg.Log("No or invalid seq parms for: ")
                                            errParms.Add("SeqParmsLandRefileAlt1")
                                        Else
                                            fpcTo.SeqParmsLandRefileAlt1 = CType(xeApt.GetAttribute("SeqParms"), Integer)
                                        End If
                                        If IsNumeric(xeApt.GetAttribute("ERSolnID")) Then
                                            fpcTo.EnrouteSolutionIDRefileAlt1 = xeApt.GetAttribute("ERSolnID")
                                        End If
                                    Case "rfdst2"
                                        fpcTo.ApCodeRefileAlt2 = xeApt.InnerText
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid weight for: ")
                                            errParms.Add("RefileWtAlt2")
                                        Else
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            fpcTo.PLDWRefileAlt2 = wt
                                        End If
                                        If Not IsNumeric(xeApt.GetAttribute("SeqParms")) Then
                                            dbg.Log("No or invalid seq parms for: ")
                                            errParms.Add("SeqParmsLandRefileAlt2")
                                        Else
                                            fpcTo.SeqParmsLandRefileAlt2 = CType(xeApt.GetAttribute("SeqParms"), Integer)
                                        End If
                                        If IsNumeric(xeApt.GetAttribute("ERSolnID")) Then
                                            fpcTo.EnrouteSolutionIDRefileAlt2 = xeApt.GetAttribute("ERSolnID")
                                        End If
                                    ' Enroute alternates can appear any number of times. Each code
                                    ' is appended with a trailing comma, and each valid weight is
                                    ' appended to a parallel comma list, so both lists follow the
                                    ' order of the Apt elements.
                                    Case "ertp"

                                        fpcTo.ApCodeEnrtAlt &= xeApt.InnerText & ","

                                        ' A bad weight still leaves the code in the list but adds
                                        ' no weight, so the two lists differ in length. The
                                        ' airport's code is put into the errParms name, which
                                        ' blocks submission, so lists of different length are not
                                        ' submitted.
                                        If Not IsNumeric(xeApt.GetAttribute("Wt")) Then
                                            dbg.Log("No or invalid erweight for " & xeApt.InnerText)
                                            errParms.Add("EnrtWt(" & xeApt.InnerText & ")")
                                        Else
                                            Dim wt As Single = xeApt.GetAttribute("Wt")
                                            Select Case inboundWeightType
                                                Case WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case WeightTypes.LB
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 2.2046227
                                                    End Select
                                                Case WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case WeightTypes.KG
                                                            wt = CType(xeApt.GetAttribute("Wt"), Single) * 0.45359236
                                                    End Select
                                            End Select
                                            ' Concatenating the Single into a string uses the
                                            ' current culture's number format, the same conversion
                                            ' used for the other weights assigned to string-typed
                                            ' properties.
                                            fpcTo.PLDWEnrouteAlt &= wt & ","
                                        End If
                                End Select
                            Next
                        End If

                    Else
                        dbg.Log("Missing Apts")
                    End If
            End Select

            ' The trailing commas left by the loop are removed; for example "AAA,BBB," becomes
            ' "AAA,BBB". The empty checks skip lists that no ertp entry touched.
            If fpcTo.ApCodeEnrtAlt <> String.Empty Then
                fpcTo.ApCodeEnrtAlt = fpcTo.ApCodeEnrtAlt.TrimEnd(","c)
            End If
            If fpcTo.PLDWEnrouteAlt <> String.Empty Then
                fpcTo.PLDWEnrouteAlt = fpcTo.PLDWEnrouteAlt.TrimEnd(","c)
            End If
            'Release Info
            If xmlRequest.GetElementsByTagName("ReleaseID").Count > 0 Then
                ' Release ID and the Version element are optional. This Version element is
                ' separate from the Version attribute on NewARData that chose the airport layout,
                ' and a non-numeric value is ignored without a warning.
                fpcTo.ReleaseID = xmlRequest.GetElementsByTagName("ReleaseID")(0).InnerText
            End If
            If xmlRequest.GetElementsByTagName("Version").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("Version")(0).InnerText) Then
                    fpcTo.Version = xmlRequest.GetElementsByTagName("Version")(0).InnerText
                End If
            End If

            'Airplane Data
            If xmlRequest.GetElementsByTagName("MFPTOW").Count > 0 Then
                ' MFPTOW is stored as sent first, then replaced by the converted value when the
                ' request's weight unit differs from the aircraft's stored unit, with both values
                ' logged. A non-numeric value warns and a missing one is an error.
                If IsNumeric(xmlRequest.GetElementsByTagName("MFPTOW")(0).InnerText) Then
                    fpcTo.MFPTOW = xmlRequest.GetElementsByTagName("MFPTOW")(0).InnerText
                    ' A differing unit does not by itself change the number. Only the KG-to-LB and
                    ' LB-to-KG pairs convert, so an inbound unit of None or Invalid leaves the raw
                    ' value in place.
                    If inboundWeightType <> dbWeightType Then
                        dbg.Log("Converting from kgs to lbs")
                        Dim wt As Single = xmlRequest.GetElementsByTagName("MFPTOW")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("MFPTOW")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("MFPTOW")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.MFPTOW = wt
                        dbg.Log("MFPTOW: Old - " & xmlRequest.GetElementsByTagName("MFPTOW")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid MFPTOW")
                    warnParms.Add("MFPTOW")
                End If
            Else
                dbg.Log("Missing MFPTOW")
                errParms.Add("MFPTOW")
            End If
            ' The limit code is optional free text; its absence is only logged.
            If xmlRequest.GetElementsByTagName("MfptowLimitCode").Count > 0 Then
                fpcTo.MfptowLimitCode = xmlRequest.GetElementsByTagName("MfptowLimitCode")(0).InnerText
            Else
                dbg.Log("Missing MfptowLimitCode")
            End If
            ' Maximum takeoff weight follows the MFPTOW rules: it is required, must be numeric,
            ' and is converted when the units differ.
            If xmlRequest.GetElementsByTagName("MaxTakeoffWt").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("MaxTakeoffWt")(0).InnerText) Then
                    fpcTo.MTOW = xmlRequest.GetElementsByTagName("MaxTakeoffWt")(0).InnerText
                    If inboundWeightType <> dbWeightType Then
                        Dim wt As Single = xmlRequest.GetElementsByTagName("MaxTakeoffWt")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("MaxTakeoffWt")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("MaxTakeoffWt")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.MTOW = wt
                        dbg.Log("MTOW: Old - " & xmlRequest.GetElementsByTagName("MaxTakeoffWt")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid MTOW")
                    warnParms.Add("MaxTakeoffWt")
                End If
            Else
                dbg.Log("Missing MTOW")
                errParms.Add("MaxTakeoffWt")
            End If

            ' Structural landing weight is optional and lenient: an invalid or missing value is
            ' only logged and never blocks submission.
            If xmlRequest.GetElementsByTagName("StructuralMLDW").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("StructuralMLDW")(0).InnerText) Then
                    fpcTo.SMLDW = xmlRequest.GetElementsByTagName("StructuralMLDW")(0).InnerText
                    If inboundWeightType <> dbWeightType Then
                        Dim wt As Single = xmlRequest.GetElementsByTagName("StructuralMLDW")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("StructuralMLDW")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("StructuralMLDW")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.SMLDW = wt
                        dbg.Log("SMLDW: Old - " & xmlRequest.GetElementsByTagName("StructuralMLDW")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid SMLDW")
                End If
            Else
                dbg.Log("Missing SMLDW")
            End If
            ' OEW may be absent without any error, but a non-numeric value warns and so blocks
            ' submission; a valid value is converted like the other weights.
            If xmlRequest.GetElementsByTagName("OEW").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("OEW")(0).InnerText) Then
                    fpcTo.OEW = xmlRequest.GetElementsByTagName("OEW")(0).InnerText
                    If inboundWeightType <> dbWeightType Then
                        Dim wt As Single = xmlRequest.GetElementsByTagName("OEW")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("OEW")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("OEW")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.OEW = wt
                        dbg.Log("OEW: Old - " & xmlRequest.GetElementsByTagName("OEW")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid OEW")
                    warnParms.Add("OEW")
                End If
            End If

            'Optional
            If xmlRequest.GetElementsByTagName("OewArm").Count > 0 Then
                ' The OEW arm is optional and never unit-converted. Both spellings are checked
                ' because tag lookup is case-sensitive; when both appear, the lower-case one is
                ' read last and wins.
                If IsNumeric(xmlRequest.GetElementsByTagName("OewArm")(0).InnerText) Then
                    fpcTo.OewArm = xmlRequest.GetElementsByTagName("OewArm")(0).InnerText
                Else
                    dbg.Log("Invalid OewArm")
                    warnParms.Add("OewArm")
                End If
            End If
            If xmlRequest.GetElementsByTagName("oewarm").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("oewarm")(0).InnerText) Then
                    fpcTo.OewArm = xmlRequest.GetElementsByTagName("oewarm")(0).InnerText
                Else
                    dbg.Log("Invalid OewArm")
                    warnParms.Add("oewarm")
                End If
            End If
            ' Taxi fuel is required, must be numeric, and is converted like the weights above.
            If xmlRequest.GetElementsByTagName("TaxiFuel").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("TaxiFuel")(0).InnerText) Then
                    fpcTo.TaxiFuel = xmlRequest.GetElementsByTagName("TaxiFuel")(0).InnerText
                    If inboundWeightType <> dbWeightType Then
                        Dim wt As Single = xmlRequest.GetElementsByTagName("TaxiFuel")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("TaxiFuel")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("TaxiFuel")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.TaxiFuel = wt
                        dbg.Log("TaxiFuel: Old - " & xmlRequest.GetElementsByTagName("TaxiFuel")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid TaxiFuel")
                    warnParms.Add("TaxiFuel")
                End If
            Else
                dbg.Log("Missing TaxiFuel")
                errParms.Add("TaxiFuel")
            End If


            'Fuel
            If xmlRequest.GetElementsByTagName("TripFuel").Count > 0 Then
                ' The request's TripFuel goes into EnrouteFuel. The warning uses the name EnrtFuel
                ' while the missing-value error uses TripFuel, and each name appears in the reply
                ' exactly as added.
                If IsNumeric(xmlRequest.GetElementsByTagName("TripFuel")(0).InnerText) Then
                    fpcTo.EnrouteFuel = xmlRequest.GetElementsByTagName("TripFuel")(0).InnerText
                    If inboundWeightType <> dbWeightType Then
                        Dim wt As Single = xmlRequest.GetElementsByTagName("TripFuel")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("TripFuel")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("TripFuel")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.EnrouteFuel = wt
                        dbg.Log("EnrtFuel: Old - " & xmlRequest.GetElementsByTagName("TripFuel")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid EnrtFuel")
                    warnParms.Add("EnrtFuel")
                End If
            Else
                dbg.Log("Missing EnrtFuel")
                errParms.Add("TripFuel")
            End If

            ' MinTotalFuel is required and converted; the logs and the warning call it FROB, while
            ' the missing-value error uses the element name.
            If xmlRequest.GetElementsByTagName("MinTotalFuel").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("MinTotalFuel")(0).InnerText) Then
                    fpcTo.MinTotalFuel = xmlRequest.GetElementsByTagName("MinTotalFuel")(0).InnerText
                    If inboundWeightType <> dbWeightType Then
                        Dim wt As Single = xmlRequest.GetElementsByTagName("MinTotalFuel")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("MinTotalFuel")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("MinTotalFuel")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.MinTotalFuel = wt
                        dbg.Log("FROB: Old - " & xmlRequest.GetElementsByTagName("MinTotalFuel")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid FROB")
                    warnParms.Add("FROB")
                End If
            Else
                dbg.Log("Missing FROB")
                errParms.Add("MinTotalFuel")
            End If
            ' MaxTotalFuel is required and converted; an invalid value warns under the name
            ' MaxFuel.
            If xmlRequest.GetElementsByTagName("MaxTotalFuel").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("MaxTotalFuel")(0).InnerText) Then
                    fpcTo.MaxTotalFuel = xmlRequest.GetElementsByTagName("MaxTotalFuel")(0).InnerText
                    If inboundWeightType <> dbWeightType Then
                        Dim wt As Single = xmlRequest.GetElementsByTagName("MaxTotalFuel")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("MaxTotalFuel")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("MaxTotalFuel")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.MaxTotalFuel = wt
                        dbg.Log("MAX FUEL: Old - " & xmlRequest.GetElementsByTagName("MaxTotalFuel")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid MaxFuel")
                    warnParms.Add("MaxFuel")
                End If
            Else
                dbg.Log("Missing MaxFuel")
                errParms.Add("MaxTotalFuel")
            End If

            ' Fuel bias is optional and stored without any unit conversion.
            If xmlRequest.GetElementsByTagName("FuelBias").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("FuelBias")(0).InnerText) Then
                    fpcTo.FuelBias = xmlRequest.GetElementsByTagName("FuelBias")(0).InnerText
                Else
                    dbg.Log("Invalid FuelBias")
                    warnParms.Add("FuelBias")
                End If
            End If
            ' Reserve fuel is optional. When absent it is set to -1 as the not-supplied marker;
            ' when present it is converted like the other weights.
            If xmlRequest.GetElementsByTagName("ReserveFuel").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("ReserveFuel")(0).InnerText) Then
                    fpcTo.ReserveFuel = xmlRequest.GetElementsByTagName("ReserveFuel")(0).InnerText
                    If inboundWeightType <> dbWeightType Then
                        Dim wt As Single = xmlRequest.GetElementsByTagName("ReserveFuel")(0).InnerText
                        Select Case inboundWeightType
                            Case WeightTypes.KG
                                Select Case dbWeightType
                                    Case WeightTypes.LB
                                        wt = CType(xmlRequest.GetElementsByTagName("ReserveFuel")(0).InnerText, Single) * 2.2046227
                                End Select
                            Case WeightTypes.LB
                                Select Case dbWeightType
                                    Case WeightTypes.KG
                                        wt = CType(xmlRequest.GetElementsByTagName("ReserveFuel")(0).InnerText, Single) * 0.45359236
                                End Select
                        End Select
                        fpcTo.ReserveFuel = wt
                        dbg.Log("ReserveFuel: Old - " & xmlRequest.GetElementsByTagName("ReserveFuel")(0).InnerText & " New - " & wt)
                    End If
                Else
                    dbg.Log("Invalid ReserveFuel")
                    warnParms.Add("ReserveFuel")
                End If
            Else
                fpcTo.ReserveFuel = -1
            End If

            'cost index
            If xmlRequest.GetElementsByTagName("CostIndex").Count > 0 Then
                ' Cost index follows the same optional rule, with -1 standing for not supplied and
                ' a non-numeric value raising a warning.
                If IsNumeric(xmlRequest.GetElementsByTagName("CostIndex")(0).InnerText) Then
                    fpcTo.CostIndex = xmlRequest.GetElementsByTagName("CostIndex")(0).InnerText
                Else
                    dbg.Log("Invalid CostIndex")
                    warnParms.Add("CostIndex")
                End If
            Else
                fpcTo.CostIndex = -1
            End If


            'Wind Data
            'Cruise Initial
            If xmlRequest.GetElementsByTagName("CruiseAlt").Count > 0 Then
                ' The initial cruise altitude, wind direction and wind speed each default to -1
                ' when absent; non-numeric values warn under their element names.
                If IsNumeric(xmlRequest.GetElementsByTagName("CruiseAlt")(0).InnerText) Then
                    fpcTo.CruiseAltInitial = xmlRequest.GetElementsByTagName("CruiseAlt")(0).InnerText
                Else
                    dbg.Log("Invalid CruiseAltInitial")
                    warnParms.Add("CruiseAlt")
                End If
            Else
                fpcTo.CruiseAltInitial = -1
            End If
            If xmlRequest.GetElementsByTagName("CruiseWindDir").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("CruiseWindDir")(0).InnerText) Then
                    fpcTo.CruiseWindDirInitial = xmlRequest.GetElementsByTagName("CruiseWindDir")(0).InnerText
                Else
                    dbg.Log("Invalid CruiseWindDirInitial")
                    warnParms.Add("CruiseWindDir")
                End If
            Else
                fpcTo.CruiseWindDirInitial = -1
            End If
            If xmlRequest.GetElementsByTagName("CruiseWindSpd").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("CruiseWindSpd")(0).InnerText) Then
                    fpcTo.CruiseWindSpeedInitial = xmlRequest.GetElementsByTagName("CruiseWindSpd")(0).InnerText
                Else
                    dbg.Log("Invalid CruiseWindSpeedInitial")
                    warnParms.Add("CruiseWindSpd")
                End If
            Else
                fpcTo.CruiseWindSpeedInitial = -1
            End If

            ' The ISA deviation uses -999 when absent instead of -1, because a temperature
            ' deviation can itself be negative and -1 would read as a real value.
            If xmlRequest.GetElementsByTagName("CruiseIsaDev").Count > 0 Then
                If IsNumeric(xmlRequest.GetElementsByTagName("CruiseIsaDev")(0).InnerText) Then
                    fpcTo.CruiseIsaDevInitial = xmlRequest.GetElementsByTagName("CruiseIsaDev")(0).InnerText
                Else
                    dbg.Log("Invalid CruiseIsaDevInitial")
                    warnParms.Add("CruiseIsaDev")
                End If
            Else
                fpcTo.CruiseIsaDevInitial = -999
            End If

            ' With no ReportOutPath element, the RequestID attribute of the first NewARData
            ' element becomes the output path value.
            If xmlRequest.GetElementsByTagName("ReportOutPath").Count > 0 Then
                fpcTo.ReportOutPath = xmlRequest.GetElementsByTagName("ReportOutPath")(0).InnerText
            Else
                fpcTo.ReportOutPath = xmlRequest.GetElementsByTagName("NewARData")(0).Attributes("RequestID").InnerText
            End If


            ' Submission happens only when every collection is empty; otherwise frtnsubmitmsg
            ' stays at Init and the reply is built from the validation lists.
            Dim submitSuccess As Boolean = False
            Dim frtnsubmitmsg As EagleInteropServices.ErrCodes = EagleInteropServices.ErrCodes.Init

            'submit release
            If errParms.Count = 0 AndAlso stabTrimParms.Count = 0 AndAlso warnParms.Count = 0 Then
                ' RequestReport returns an error code, and only ErrCodes.None counts as success;
                ' any other code is mapped to a reply status below.
                frtnsubmitmsg = fpcTo.RequestReport
                If frtnsubmitmsg = EagleInteropServices.ErrCodes.None Then
                    submitSuccess = True
                End If
            End If


            ' The reply is built in a fresh document with a NewARDataStatus root carrying a
            ' version, the echoed RequestID, a status code and a UTC timestamp, plus one Comments
            ' child.
            Dim xnComments As XmlElement
            Dim xnRet As XmlElement
            Dim xattr As XmlAttribute
            Dim xml As New XmlDocument

            xnRet = xml.CreateElement("NewARDataStatus")

            'Set Ver
            xattr = xml.CreateAttribute("Version")
            ' The reply's own version is fixed at 1.0, whatever Version the request carried.
            xattr.InnerText = "1.0"
            xnRet.Attributes.Append(xattr)

            'Set reqId
            xattr = xml.CreateAttribute("RequestID")
            ' RequestID is echoed from the request attribute; an absent attribute yields an empty
            ' string.
            xattr.InnerText = xeFplan.GetAttribute("RequestID")
            xnRet.Attributes.Append(xattr)

            ' Status 1 means the report was requested successfully; every other outcome goes
            ' through this branch.
            If submitSuccess = False Then
                xnComments = xml.CreateElement("Comments")

                'Set status
                xattr = xml.CreateAttribute("status")
                ' A code equal to None here means submission was never attempted, because a None
                ' return would have set submitSuccess, and that case gets status 0. Other codes
                ' start as their integer value and may be remapped below.
                If frtnsubmitmsg <> EagleInteropServices.ErrCodes.None Then
                    xattr.InnerText = CType(frtnsubmitmsg, Integer).ToString

                    ' Known codes map to fixed statuses 3 to 6 with a set message; status 6 passes
                    ' the interop object's own error text through.
                    Select Case frtnsubmitmsg
                        Case EagleInteropServices.ErrCodes.MissingToParms
                            xattr.InnerText = "3"
                            xnComments.InnerText = "Missing From parameters; Canot find parameters to generate the Aircraft Report"
                        Case EagleInteropServices.ErrCodes.MissingLdParms
                            xattr.InnerText = "4"
                            xnComments.InnerText = "Missing Landing parameters; Cannot find parameters to generate the Aircraft Report"
                        Case EagleInteropServices.ErrCodes.AircraftOOS
                            xattr.InnerText = "5"
                            xnComments.InnerText = "Weight and balance not applicable to this aircraft modle and series"
                        Case EagleInteropServices.ErrCodes.CustomWithTitle, EagleInteropServices.ErrCodes.CutomNoTitle
                            xattr.InnerText = "6"
                            xnComments.InnerText = fpcTo.ErrorMessage
                        ' Other codes are forced into the range 0 to 99 for the status attribute:
                        ' a negative code is made positive and anything above 99 becomes 99, so -7
                        ' gives 7 and 150 gives 99.
                        Case Else
                            If CInt(frtnsubmitmsg) < 0 Then
                                frtnsubmitmsg = Math.Abs(CType(frtnsubmitmsg, System.Int32))
                            End If
                            If CInt(frtnsubmitmsg) > 99 Then
                                frtnsubmitmsg = CType(99, EagleInteropServices.ErrCodes)
                            End If
                            xattr.InnerText = CType(frtnsubmitmsg, Integer).ToString

                            ' The initialization message is used only when validation passed,
                            ' which means the code came from an attempted submission rather than
                            ' from the untouched Init value.
                            If errParms.Count = 0 AndAlso stabTrimParms.Count = 0 AndAlso warnParms.Count = 0 Then
                                xnComments.InnerText = "Unable To Run More Than One W/B on Any Aircraft During Initialization; A W/B request came in while the application was initializing and it would not be able to complete in time. Try again in a minute."
                            End If
                    End Select
                Else
                    xattr.InnerText = "0"
                End If
                xnRet.Attributes.Append(xattr)

                'set timestamp
                xattr = xml.CreateAttribute("timestamp")
                ' The timestamp is taken in UTC, in month/day/year order, with hundredths of a
                ' second.
                xattr.InnerText = Date.UtcNow.ToString("MM/dd/yyyy hh:mm:ss.ff")
                xnRet.Attributes.Append(xattr)

                'set errParms comments
                If errParms.Count > 0 Then
                    ' This assigns rather than appends, so the missing-parameter text replaces any
                    ' message set by the status switch; the warning and stab trim texts after it
                    ' are appended.
                    xnComments.InnerText = "Invalid Data: Missing Parameters " & Join(errParms.ToArray, ",")
                End If

                'set warnParms comments
                If warnParms.Count > 0 Then
                    ' The "; " separator is added only when earlier text exists, so a reply with
                    ' only warnings starts directly with the warning sentence.
                    If xnComments.InnerText <> String.Empty Then
                        xnComments.InnerText &= "; "
                    End If
                    xnComments.InnerText &= "An invalid unit type for the following parameters was sent in; Using value from W/T " & Join(warnParms.ToArray, ",")
                End If

                If stabTrimParms.Count > 0 Then
                    If xnComments.InnerText <> String.Empty Then
                        xnComments.InnerText &= "; "
                    End If
                    xnComments.InnerText &= "Invalid Stab Trim data; Could not determine when aircraft will be center of gravity " & Join(stabTrimParms.ToArray, ",")
                End If

                ' Comments is appended even when it is empty, so failure replies have the same
                ' shape as success replies.
                xnRet.AppendChild(xnComments)
            Else
                'set status
                xattr = xml.CreateAttribute("status")
                ' Status 1 is the success code; the reply then carries no explanatory text.
                xattr.InnerText = "1"
                xnRet.Attributes.Append(xattr)

                'set timestamp
                xattr = xml.CreateAttribute("timestamp")
                xattr.InnerText = Date.UtcNow.ToString("MM/dd/yyyy hh:mm:ss.ff")
                xnRet.Attributes.Append(xattr)

                ' A successful reply still carries an empty Comments element.
                xnComments = xml.CreateElement("Comments")

                xnRet.AppendChild(xnComments)
            End If
            xml.AppendChild(xnRet)

            ' The full reply XML is written to the debug log before it is stored or returned.
            dbg.Log(xml.OuterXml)

            ' The database helper is checked again because the outbound branch below needs it; the
            ' fallback uses the interop object's server list or the fixed server name.
            If sql Is Nothing Then
                Dim svrList As List(Of String)
                If Not fpcTo Is Nothing Then
                    svrList = fpcTo.DbServers
                Else
                    svrList = New List(Of String)
                    svrList.Add("RAFCPDBRWC01S")
                End If

                sql = New clsSql(svrList)
            End If

            ' Outbound is recognized from the saved direction or from the request attribute
            ' itself.
            If direction.ToLower = "outbound" OrElse (Not xeFplan Is Nothing AndAlso xeFplan.GetAttribute("Direction").ToLower = "outbound") Then
                ' Only a non-negative basMain.SEQ identifies an audit row; without one the method
                ' returns "False" and the reply is kept only in the debug log.
                If basMain.SEQ > -1 Then
                    ' Single quotes in the reply are doubled so the XML fits inside the SQL string
                    ' literal, and the machine name is stored with it. Success requires exactly
                    ' one updated row.
                    If sql.RunCommand("update tblEventLog set EventReply = '" & xml.OuterXml.Replace("'", "''") & "', MachineName = '" & Environment.MachineName & "' where SEQ = " & SEQ) = 1 Then
                        dbg.Log("Audit table updated")
                        Return "True"
                    Else
                        dbg.Log("Audit table update failed")
                        dbg.Log(sql.LastError)
                        Return "False"
                    End If
                Else

                    Return "False"
                End If

            Else
                ' Callers of requests that are not outbound receive the reply XML directly.
                Return xml.OuterXml
            End If
        Catch ex As Exception
            ' Any exception produces a generic reply whose status is co_o13PostErrorAR; no
            ' validation details are included.
            dbg.Log(co_o13PostErrorAR)
            dbg.Log(ex.Message)

            ' Because this reply is built by string concatenation, the RequestID is escaped with
            ' SecurityElement.Escape so characters such as < and & cannot break the XML.
            Dim msgReply As String = "<NewARDataStatus Version=""1.0"" RequestID=""" & System.Security.SecurityElement.Escape(oldTrk) & """ status=""" & co_o13PostErrorAR & """ timestamp=""" & Date.UtcNow.ToString("MM/dd/yyyy hh:mm:ss.ff") & """><Comments>An internal application error occurred</Comments></NewARDataStatus>"
            ' direction may still be empty when the exception came early, so the attribute is
            ' checked as well; AndAlso skips that check when xeFplan is Nothing.
            If direction.ToLower = "outbound" OrElse (Not xeFplan Is Nothing AndAlso xeFplan.GetAttribute("Direction").ToLower = "outbound") Then
                If basMain.SEQ > -1 Then
                    ' The error reply is stored in the audit row and the result is returned the
                    ' same way as on the normal path.
                    If sql.RunCommand("update tblEventLog set EventReply = '" & msgReply.Replace("'", "''") & "', MachineName = '" & Environment.MachineName & "' where SEQ = " & SEQ) = 1 Then
                        dbg.Log("Audit table updated")
                        Return "True"
                    Else
                        dbg.Log("Audit table update failed")
                        dbg.Log(sql.LastError)
                        Return "False"
                    End If
                Else
                    Return "False"
                End If
            Else
                Return msgReply
            End If


        Finally
            ' Runs on every exit, including the early empty-string return and the returns from the
            ' Catch block, so IsMainActive is always cleared when this method ends.
            IsMainActive = False
        End Try
    End Function


#End Region

End Class
