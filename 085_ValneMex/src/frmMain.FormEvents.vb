Option Strict On

Imports System.Threading
Imports System.Xml

Imports ValneMex.basMain
Imports ValneMex.basUdp
Imports ValneMex.basBroadcast
Imports ValneMex.SIGNONLib

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''the Eagle(TM) Interop object for the Takeoff FPC
    ''the Eagle(TM) Interop object for the Landing FPC
    ''the Eagle(TM) Interop object for the Enroute FPC
    ''the sql object to execute db commands
    ''specifies what this copy of PelvaRex is concerned with - ie Takeoff and landing calcs, or Enroute calcs
    ''whether we have ever successfully completed a Takeoff calc
    ''whether we have ever successfully completed a Landing calc
    ''thread to check for completed parms responses from our 2-minute timer.
    ''strange little field that holds the results as XML so external client apps can get
    ''at our temporary Enroute data (that has not been recorded to the DB yet)

    Private Sub btnCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles btnCancel.Click
        ''this code is very encoded to allow a remote app to still
        ''pick up our enroute data after a user clicks cancel
        ''eventually they will pick it up from the DB, but the enroute
        ''temp data isn't known until after the user clicks Done (at least in the
        ''code as of the date of this comment)
        Try
            Try
                If tPrevParms IsNot Nothing AndAlso tPrevParms.IsAlive Then
                    ' The parms thread is stopped before the decline is built, so it cannot pick
                    ' up results from the cancelled request while the decline is being sent.
                    tPrevParms.Abort()
                End If
            Catch ex As Exception
                ''can happen if we go into "Takeoff Wait" - from the DB tab,
                ''the two minute parms timer goes off, and the database
                ''is actually quicker than the code that says "kill the parms
                ''thread".
            End Try
            Dim x As XmlDocument = New XmlDocument
            Dim xDecline As XmlElement
            ' GetElementsByTagName returns an empty list when there is no ENROUTE element, so
            ' xMain is Nothing and the first GetAttribute call throws. The outer Catch then clears
            ' ResultsXML and nothing is sent.
            Dim xMain As XmlElement = CType(basMain.xmlRequest.GetElementsByTagName("ENROUTE")(0), XmlElement)
            xDecline = x.CreateElement("DECLINE")

            Dim xAtt As XmlAttribute = x.CreateAttribute("SEQ")
            ' The message always carries SEQ -1. The real sequence number travels separately, as
            ' the last argument of the DECLINE command.
            xAtt.InnerText = "-1"
            xDecline.Attributes.Append(xAtt)

            xAtt = x.CreateAttribute("ENGINEEXIT")
            ' GetAttribute returns an empty string for a missing attribute, so a request without
            ' ENGINEEXIT still yields a decline with ENGINEEXIT="".
            xAtt.InnerText = xMain.GetAttribute("ENGINEEXIT")
            xDecline.Attributes.Append(xAtt)

            xAtt = x.CreateAttribute("USER")
            xAtt.InnerText = "PELVAREX - User Declined"
            xDecline.Attributes.Append(xAtt)

            Dim xChild As XmlElement = x.CreateElement("ERROR")
            xChild.InnerText = "Code: 186 - User Declined or cancelled the Enroute function."
            xDecline.AppendChild(xChild)
            ' DECLINE is the only root, so x.OuterXml is one element, such as <DECLINE SEQ="-1"
            ' ENGINEEXIT="..." USER="PELVAREX - User Declined"><ERROR>...</ERROR></DECLINE>.
            x.AppendChild(xDecline)
            dbg.Log(x.OuterXml)
            ' sql is created once and kept for later cancels. The server list comes from the first
            ' interop object that exists, in takeoff, landing, enroute order, and falls back to a
            ' single "INTRANET" entry.
            If sql Is Nothing Then
                Dim dbServers As List(Of String)
                If fpcTo IsNot Nothing Then
                    dbServers = fpcTo.DbServers
                ElseIf fpcLd IsNot Nothing Then
                    dbServers = fpcLd.DbServers
                ElseIf fpcEr IsNot Nothing Then
                    dbServers = fpcEr.DbServers
                Else
                    dbServers = New List(Of String)
                    dbServers.Add("INTRANET")
                End If
                sql = New clsSql(dbServers)
            End If

            ''if the DB is currently Enroute, it is holding a req_enroute.
            ''tell the DB to get rid of it now...
            If xMain.GetAttribute("IFENGINEEXIT").ToLower = "true" Then
                ' A SEQ of -1 or less sends nothing. This branch never sets ResultsXML, so it
                ' keeps whatever it held before.
                If SEQ > -1 Then
                    ' The command is "DECLINE ", the XML, the machine name and SEQ, joined by
                    ' spaces. With SEQ 12 it ends in " <machine name> 12". Only a return of 1
                    ' counts as success.
                    If sql.RunCommand("DECLINE " & x.OuterXml & _
                            " " & Environment.MachineName & " " & SEQ) = 1 Then
                        dbg.Log("Database declined: ")
                    Else
                        dbg.Log("Database FAIL: ")
                        dbg.Log(sql.LastError)
                    End If
                End If
            ElseIf xMain.GetAttribute("OPTYPE").ToLower = "enroute" OrElse _
                        xMain.GetAttribute("OPTYPE").ToLower = "enroutetemp" Then
                ''if the aircraft is currently not Enroute, then the DB is holding
                ''an "enroutetemp" pak. However, we also want to send our
                ''decline pak IF WE'RE TESTING <b>NOT</b> LIVE.
                If SEQ > -1 Then
                    If sql.RunCommand("DECLINE " & x.OuterXml & _
                            " " & Environment.MachineName & " " & SEQ) = 1 Then
                        dbg.Log("Database declined: ")
                        ''could use ..InvokeLiveMessage() for this, but if someone has
                        ''WorldEagle open in LIVE mode, the LIVE message would come done
                        ''to him after the cancel as well. Don't want that, so redirect
                        ''the message to the port CrewMgrPort2.
                        ''don't use our port, because our defaults point to CrewMgrPort
                        WriteTcp(x.OuterXml, True)

                        ''used by the tmrParms_Elapsed event to determine that it should return
                        ''this data to an external API Copy-mode caller
                        Me.ResultsXML = x.OuterXml
                    Else
                        dbg.Log("Database FAIL: ")
                        dbg.Log(sql.LastError)
                    End If
                End If
            Else
                ' For any other OPTYPE nothing goes to the database or network, but the decline is
                ' still kept for outside callers.
                Me.ResultsXML = x.OuterXml
            End If
        Catch ex As Exception
            dbg.Log("frmMain.btnCancel_Click() :")
            dbg.Log(ex.Message)
            ' Clearing ResultsXML on any error keeps callers from reading a partial or earlier
            ' result.
            Me.ResultsXML = String.Empty
        End Try
        ''see above... decline just like a normal reqtakeoff
        If fpcTo IsNot Nothing Then fpcTo.Clear()
        If fpcLd IsNot Nothing Then fpcLd.Clear()
        IsMainActive = False
        btnTakeoff.Tag = Nothing
        btnLanding.Tag = Nothing
        ' Done is disabled only for takeoff and landing work, so a new successful calculation is
        ' needed before it comes back.
        If AcceptanceRequirement = AcceptanceRequirements.TakeoffAndLanding Then _
            btnDone.Enabled = False
        ''if we are using this form to start the app up, reset these bools...
        bSuccessfulTakeoff = False
        bSuccessfulLanding = False
        Me.Hide()
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ''frmMain is canceling a Minimize-on-close here.
        Try
            ' Cancelling the close keeps the form and its interop objects alive, so it can be
            ' shown again. The reset below mirrors the cancel path.
            e.Cancel = True
            If fpcTo IsNot Nothing Then fpcTo.Clear()
            If fpcLd IsNot Nothing Then fpcLd.Clear()
            If fpcEr IsNot Nothing Then fpcEr.Clear()
            IsMainActive = False
            btnTakeoff.Tag = Nothing
            btnLanding.Tag = Nothing
            If AcceptanceRequirement = AcceptanceRequirements.TakeoffAndLanding Then _
                btnDone.Enabled = False
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tmrStartUp_Elapsed(ByVal sender As Object, _
                                   ByVal e As System.Timers.ElapsedEventArgs) _
                                   Handles tmrStartUp.Elapsed
        ''the XML was loaded in Sub=Main() when PelvaRex was started
        Try
            ' Stopping first makes the startup work run once, since the timer would otherwise keep
            ' firing.
            tmrStartUp.Stop()
            ''User can't use Done until they do a successful Ld or Er
            If AcceptanceRequirement <> AcceptanceRequirements.None Then
                btnDone.Enabled = False
            Else
                btnDone.Enabled = True
            End If
            Me.BringToFront()
            Me.Activate()
            tPrevParms = New Thread(AddressOf CheckPrevParms)
            ' As a background thread it does not keep the process alive once the foreground
            ' threads end.
            tPrevParms.IsBackground = True
            ''when frmMain is closed, no static thread stops! so track
            ''it and close it just b/4 we close frmMain
            tPrevParms.Start()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs)
        ' Load only starts the timer. The startup work runs in tmrStartUp_Elapsed.
        tmrStartUp.Start()
    End Sub

#Region "'Eagle ST to legacy' bridge code"

    ' Eagle ST updates to the UI will be comma delimited strings, with all FPC data being disjoint.
    ' The lagacy application will fire an event for *ANY* FPC.  Eagle ST discriminates for particular phases
    ' and task-related messages.  Since Eagle COM's EagleEvents routines require to throwing COM events using 
    ' the prefix in their names ((e.g., Te_SetMrlw) we have to build bridge functions to avoid code bloat
    Private Sub UpdateMrtw(ByVal weight As String)
        ' Every update ends the wait for its field. An empty weight hides the box rather than
        ' showing a blank, and errors are ignored so one bad update does not stop the rest.
        Try
            imgWaitMrtw.Visible = False
            If weight <> String.Empty Then
                txtLimitMrtw.Text = weight
                txtLimitMrtw.Visible = True
            Else
                txtLimitMrtw.Text = String.Empty
                txtLimitMrtw.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateMrlw(ByVal weight As String)
        Try
            imgWaitMrlw.Visible = False
            If weight <> String.Empty Then
                txtLimitMrlw.Text = weight
                txtLimitMrlw.Visible = True
            Else
                txtLimitMrlw.Text = String.Empty
                txtLimitMrlw.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateMrlwToAlt(ByVal weight As String)
        Try
            imgWaitMrlwToAlt.Visible = False
            If weight <> String.Empty Then
                txtLimitMrlwToAlt.Text = weight
                txtLimitMrlwToAlt.Visible = True
            Else
                txtLimitMrlwToAlt.Text = String.Empty
                txtLimitMrlwToAlt.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateMrlwAlt1(ByVal weight As String)
        Try
            imgWaitMrlwAlt1.Visible = False
            If weight <> String.Empty Then
                txtLimitMrlwAlt1.Text = weight
                txtLimitMrlwAlt1.Visible = True
            Else
                txtLimitMrlwAlt1.Text = String.Empty
                txtLimitMrlwAlt1.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateMrlwAlt2(ByVal weight As String)
        Try
            imgWaitMrlwAlt2.Visible = False
            If weight <> String.Empty Then
                txtLimitMrlwAlt2.Text = weight
                txtLimitMrlwAlt2.Visible = True
            Else
                txtLimitMrlwAlt2.Text = String.Empty
                txtLimitMrlwAlt2.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateMrlwRefileDest(ByVal weight As String)
        Try
            imgWaitMrlwRefileDest.Visible = False
            If weight <> String.Empty Then
                txtLimitMrlwRefileDest.Text = weight
                txtLimitMrlwRefileDest.Visible = True
            Else
                txtLimitMrlwRefileDest.Text = String.Empty
                txtLimitMrlwRefileDest.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateMrlwRefileAlt1(ByVal weight As String)
        Try
            imgWaitMrlwRefileAlt1.Visible = False
            If weight <> String.Empty Then
                txtLimitMrlwRefileAlt1.Text = weight
                txtLimitMrlwRefileAlt1.Visible = True
            Else
                txtLimitMrlwRefileAlt1.Text = String.Empty
                txtLimitMrlwRefileAlt1.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateMrlwRefileAlt2(ByVal weight As String)
        Try
            imgWaitMrlwRefileAlt2.Visible = False
            If weight <> String.Empty Then
                txtLimitMrlwRefileAlt2.Text = weight
                txtLimitMrlwRefileAlt2.Visible = True
            Else
                txtLimitMrlwRefileAlt2.Text = String.Empty
                txtLimitMrlwRefileAlt2.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
