' Builds the takeoff and landing calculation response for one incoming request. CalcIn reads the
' FUM element of basMain.xmlRequest and hands its TFS and LFS children, each tagged with the
' request's UpdType, to TCalcIn and LCalcIn. It wraps their XML output in a CalcInResults element.
' For an rwslist update or an rsfc source, the result is stored in the PgmState table and Nothing
' is returned; otherwise the XML string is returned. The sql helper is created on first use and
' kept for later calls.
Imports System.Net.Sockets
Imports System.Reflection.Assembly
Imports System.Threading.Thread
Imports System.Timers
Imports System.Xml
Imports AdEagleInterop
Imports Microsoft.VisualBasic.Compatibility
Imports AdEagleInterop.EagleInteropServices

Partial Friend Class frmMain
    Inherits Form

    Public Function CalcIn() As String
        ' Declared before Try, as xb is, so the Catch block can still read the UpdType; locals
        ' declared inside Try are out of scope there.
        Dim strResp As String = String.Empty
        Dim sw As New Stopwatch : sw.Start()
        Dim xb As XmlElement
        Try
            Dim xa As XmlAttribute
            Dim flightManager As String = String.Empty
            Dim flightId As String = String.Empty
            Dim route As String = String.Empty
            Dim fltKey As String = String.Empty
            Dim rfs As String = String.Empty
            Dim rtm As String = String.Empty
            Dim lMsg As New List(Of String)
            Dim lTOError As New List(Of String)
            Dim lLDError As New List(Of String)
            Dim XmlResponseContent As XmlElement
            Dim docCalcIn As New XmlDocument
            Dim tfs As XmlDocumentFragment = docCalcIn.CreateDocumentFragment
            Dim lfs As XmlDocumentFragment = docCalcIn.CreateDocumentFragment
            Dim xNEF As XmlElement = docCalcIn.CreateElement("NearFar")
            Dim xe0 As XmlElement = docCalcIn.CreateElement("FUM_CalcInRequest")
            ' If the request has no FUM element this yields Nothing, and the next line throws into
            ' the Catch, where xb stays Nothing.
            xb = basMain.xmlRequest.GetElementsByTagName("FUM")(0)
            flightManager = xb.GetAttribute("Source")
            flightId = xb.GetAttribute("SeqNbr")
            fltKey = xb.GetAttribute("FltKey")
            rfs = xb.GetAttribute("RFS")
            rtm = xb.GetAttribute("RTM")
            strResp = xb.GetAttribute("UpdType")
            ' An empty SeqNbr is only logged; processing continues and the response carries
            ' SeqNbr="".
            If flightId = String.Empty Then basUdp.dbg.Log("Empty SeqNbr") : lMsg.Add("Empty SeqNbr")
            ' Both flags are cleared on every call before either calculation runs.
            bSuccessfulTakeoff = False
            bSuccessfulLanding = False
            If xb.GetElementsByTagName("TFS").Count > 0 Then
                Dim xe As XmlElement = xb.GetElementsByTagName("TFS")(0)
                ' UpdType is copied onto the TFS element itself so TCalcIn receives it inside the
                ' XML it is given. Appending replaces any existing UpdType attribute of the same
                ' name.
                Dim xax As XmlAttribute = basMain.xmlRequest.CreateAttribute("UpdType")
                xax.InnerText = strResp
                xe.Attributes.Append(xax)
                Dim sTemp As String = String.Empty
                TCalcIn(xe.OuterXml, sTemp)
                ' Parsing the returned string as a fragment throws if it is not well-formed XML,
                ' which sends control to the Catch. An empty string leaves the fragment empty.
                tfs.InnerXml = sTemp
            End If
            If xb.GetElementsByTagName("LFS").Count > 0 Then
                Dim xe As XmlElement = xb.GetElementsByTagName("LFS")(0)
                Dim xax As XmlAttribute = basMain.xmlRequest.CreateAttribute("UpdType")
                xax.InnerText = strResp
                xe.Attributes.Append(xax)
                Dim sTemp As String = String.Empty
                LCalcIn(xe.OuterXml, sTemp)
                lfs.InnerXml = sTemp
            End If

            XmlResponseContent = docCalcIn.CreateElement("CalcInResults")
            xa = docCalcIn.CreateAttribute("xmlns")
            xa.InnerText = "http://www.selvovio.com/2010/eagleR"
            XmlResponseContent.Attributes.Append(xa)
            xa = docCalcIn.CreateAttribute("SeqNbr")
            xa.InnerText = flightId
            XmlResponseContent.Attributes.Append(xa)
            XmlResponseContent.AppendChild(tfs)
            XmlResponseContent.AppendChild(lfs)
            docCalcIn.AppendChild(XmlResponseContent)
            ' Server list precedence is fpcTo, then fpcLd, then the single default "DbSql".
            If sql Is Nothing Then
                Dim servers As List(Of String)
                If fpcTo IsNot Nothing Then
                    servers = fpcTo.DbServers
                ElseIf fpcLd IsNot Nothing Then
                    servers = fpcLd.DbServers
                Else
                    servers = New List(Of String)
                    servers.Add("DbSql")
                End If
                sql = New clsSql(servers)
            End If
            ' The comparison is case-insensitive, so "RwsList" or "RSFC" also take this branch.
            If strResp.ToLower = "rwslist" OrElse flightManager.ToLower = "rsfc" Then
                If basMain.SEQ > -1 Then
                    ' Single quotes are doubled to fit the SQL string literals. Only a result of
                    ' exactly 1 counts as success. The insert is skipped when SEQ is -1 or lower.
                    If sql.RunCommand("INSERT INTO PgmState (msg, content, host, SEQ) SELECT 'after CalcIn ', '" & docCalcIn.OuterXml.Replace("'", "''") & "', '" & Environment.MachineName.Replace("'", "''") & "', " & basMain.SEQ) = 1 Then
                        basUdp.dbg.Log("Set PgmState table")
                    Else
                        basUdp.dbg.Log("could not set PgmState table")
                        basUdp.dbg.Log(sql.LastError)
                    End If
                End If
                sw.Stop() : basUdp.dbg.Log("CalcIn took " & sw.ElapsedMilliseconds & "mSec")
                ' Exit Function returns the unassigned function value, Nothing, not strResp.
                Exit Function
            Else
                sw.Stop() : basUdp.dbg.Log("CalcIn took " & sw.ElapsedMilliseconds & "mSec")
                Return docCalcIn.OuterXml
            End If
        Catch ex As Exception
            basUdp.dbg.Log("Exception: CalcIn")
            basUdp.dbg.Log(ex.Message)
            sw.Stop() : basUdp.dbg.Log("CalcIn took " & sw.ElapsedMilliseconds & "mSec")
            ' Fallback result with SeqNbr -1 used when any step above throws.
            Dim sTemp As String = "<CalcInResults SeqNbr='-1'/>"
            ' Here xb supplies the source because flightManager is out of scope; if xb is Nothing,
            ' AndAlso skips the call.
            If strResp.ToLower = "rwslist" OrElse (xb IsNot Nothing AndAlso xb.GetAttribute("Source").ToLower = "rsfc") Then
                ' If SEQ is -1 or lower, or sql was never created, control falls out and Nothing
                ' is returned.
                If basMain.SEQ > -1 AndAlso sql IsNot Nothing Then
                    If sql.RunCommand("INSERT INTO PgmState (msg, content, host, SEQ) SELECT 'after CalcIn ', '" & sTemp.Replace("'", "''") & "', '" & Environment.MachineName.Replace("'", "''") & "', " & basMain.SEQ) = 1 Then
                        basUdp.dbg.Log("Set PgmState table")
                        Return Nothing
                    Else
                        basUdp.dbg.Log("could not set PgmState table")
                        basUdp.dbg.Log(sql.LastError)
                        Return Nothing
                    End If
                End If
            Else
                Return sTemp
            End If
        End Try
    End Function
End Class
