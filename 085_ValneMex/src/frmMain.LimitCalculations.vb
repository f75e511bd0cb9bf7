Imports System.Xml

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads a landing request (inputs seq, arr, ldw, mlw) from xmlInput, or from xmlRequest when
    ''' xmlInput is empty, runs the landing engine and writes a result element to xmlOutput. It
    ''' returns True when the calculation succeeded.
    ''' </summary>
    Public Function LCalcIn(Optional ByVal xmlInput As String = "", Optional ByRef xmlOutput As String = "") As Boolean
        Try
            Dim xmlIn As New XmlDocument
            If xmlInput <> String.Empty Then
                xmlIn.LoadXml(xmlInput)
            Else
                xmlIn = xmlRequest
            End If
            If fpcLd Is Nothing Then fpcLd = New EagleInteropServices
            fpcLd.Clear()
            bSuccessfulLanding = False

            Dim missing As New List(Of String)
            If xmlIn.GetElementsByTagName("arr").Count > 0 Then fpcLd.ApCodeDest = xmlIn.GetElementsByTagName("arr")(0).InnerText.Trim Else missing.Add("arr")
            If xmlIn.GetElementsByTagName("ldw").Count > 0 Then fpcLd.PLDW = Val(xmlIn.GetElementsByTagName("ldw")(0).InnerText)
            If xmlIn.GetElementsByTagName("mlw").Count > 0 Then fpcLd.SMLDW = Val(xmlIn.GetElementsByTagName("mlw")(0).InnerText)

            Dim status As EagleInteropServices.ErrCodes = EagleInteropServices.ErrCodes.Init
            If missing.Count = 0 Then status = fpcLd.CalcLandingWeight(EagleInteropServices.FormModes.NonInteract)
            bSuccessfulLanding = (status = EagleInteropServices.ErrCodes.None)

            Dim doc As New XmlDocument
            Dim elResult As XmlElement = doc.CreateElement("result")
            elResult.SetAttribute("solution", "fp")
            If xmlIn.GetElementsByTagName("inputs").Count > 0 Then elResult.SetAttribute("seq", CType(xmlIn.GetElementsByTagName("inputs")(0), XmlElement).GetAttribute("seq"))
            elResult.SetAttribute("type", If(bSuccessfulLanding, "22", CStr(CInt(status))))
            Dim el As XmlElement = doc.CreateElement("errors")
            If missing.Count > 0 Then el.InnerText = "Missing required element(s) : " & String.Join(", ", missing.ToArray)
            If fpcLd.ErrorMessage <> String.Empty Then el.InnerText = "LD failed with error code: " & fpcLd.ErrorMessage
            elResult.AppendChild(el)
            If bSuccessfulLanding Then
                el = doc.CreateElement("arr_code") : el.InnerText = fpcLd.ApCodeDest : elResult.AppendChild(el)
                el = doc.CreateElement("mrlw") : el.InnerText = CStr(fpcLd.Mrlw) : elResult.AppendChild(el)
            End If
            doc.AppendChild(elResult)
            xmlOutput = doc.OuterXml
            Return bSuccessfulLanding
        Catch ex As Exception
            dbg.Log("LCalcIn error")
            dbg.Log(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takeoff limit of the limits screen: the origin shown and the request's aircraft type and
    ''' MaxTakeoffWt go to the engine, and its MRTW fills the MRTW box; a result marks the takeoff
    ''' for the report (btnTakeoff.Tag).
    ''' </summary>
    Private Function CalcTakeoff(ByVal mode As EagleInteropServices.FormModes) As Boolean
        If fpcTo Is Nothing Then fpcTo = New EagleInteropServices
        fpcTo.Clear()
        fpcTo.ApCodeOrigin = lblLimitApCodeOrigin.Text
        If xmlRequest.GetElementsByTagName("AircraftType").Count > 0 Then fpcTo.AircraftType = xmlRequest.GetElementsByTagName("AircraftType")(0).InnerText
        If xmlRequest.GetElementsByTagName("MaxTakeoffWt").Count > 0 Then fpcTo.MTOW = Val(xmlRequest.GetElementsByTagName("MaxTakeoffWt")(0).InnerText)
        bSuccessfulTakeoff = (fpcTo.CalcTakeoffWeight(mode) = EagleInteropServices.ErrCodes.None)
        If bSuccessfulTakeoff Then btnTakeoff.Tag = 1
        UpdateMrtw(If(bSuccessfulTakeoff, CStr(fpcTo.MRTW), String.Empty))
        Return bSuccessfulTakeoff
    End Function

    ''' <summary>
    ''' Landing limit of the limits screen: the destination shown and the request's aircraft type
    ''' and StructuralMLDW go to the engine, and its MRLW fills the MRLW box; a result marks the
    ''' landing for the report (btnLanding.Tag).
    ''' </summary>
    Private Function CalcLanding(ByVal mode As EagleInteropServices.FormModes) As Boolean
        If fpcLd Is Nothing Then fpcLd = New EagleInteropServices
        fpcLd.Clear()
        fpcLd.ApCodeDest = lblLimitApCodeDest.Text
        If xmlRequest.GetElementsByTagName("AircraftType").Count > 0 Then fpcLd.AircraftType = xmlRequest.GetElementsByTagName("AircraftType")(0).InnerText
        If xmlRequest.GetElementsByTagName("StructuralMLDW").Count > 0 Then fpcLd.SMLDW = Val(xmlRequest.GetElementsByTagName("StructuralMLDW")(0).InnerText)
        bSuccessfulLanding = (fpcLd.CalcLandingWeight(mode) = EagleInteropServices.ErrCodes.None)
        If bSuccessfulLanding Then btnLanding.Tag = 1
        UpdateMrlw(If(bSuccessfulLanding, CStr(fpcLd.Mrlw), String.Empty))
        Return bSuccessfulLanding
    End Function

    ''' <summary>VHF profile requests are not calculated: the reply is empty.</summary>
    Private Function VHFCalcIn() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Runs when the limits screen opens: with the en-route button enabled, the en-route engine
    ''' reads the user's previous parameters without asking.
    ''' </summary>
    Private Sub CheckPrevParms()
        Try
            If Not btnEnroute.Enabled Then Exit Sub
            If fpcEr Is Nothing Then fpcEr = New EaglERInteropServices
            fpcEr.GetEnrouteUserParms(EaglERInteropServices.FormModes.NonInteract)
        Catch ex As Exception
            dbg.Log(ex.Message)
        End Try
    End Sub
End Class
