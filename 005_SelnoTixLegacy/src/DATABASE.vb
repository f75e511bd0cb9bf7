' Resolves per-database connection strings from local machine settings and runs the
' flight-briefing queries built on them. SqlConnStr turns a DataBases value into a connection
' string, and each query method here opens its own connection through it.
' GetAnyFlightRelatedMessages drives message collection: it calls
' CollectAnyFlightRelatedMsgs_ToRlvtRecipient once per recipient category. Every call shares one
' timestamp, one caller-owned DataSet filled in place, and one ArrayList of collected message IDs
' that stops a message being added twice. GetBLOBAsStream separately reads a binary column into a
' MemoryStream.
Imports System.Data.SqlClient
Imports System.IO
Imports SelnoTix

Public Class DataBase
	Public Shared DefaultChartConnString As String = "Data Source=.\PPSClient;AttachDbFilename=C:\PPSTemp\PPSChart.mdf;Integrated Security=True;Connect Timeout=120;User Instance=True"
	Public Shared ms As MemoryStream
	Public Shared CHARTConnString As String

	'*******************************************************************************
	' CONNECTION STRING IS STORED IN LOCAL MACHINE "APPLICATION ENVIRONMENT VARIABLES" SELNOTIX
	'*******************************************************************************

	'*******************************************************************************
	' PUBLIC EVENTS 
	'*******************************************************************************
	Public Shared Event DatabaseNotify(ByVal Timeout As Integer, ByVal tipTitle As String, ByVal tipText As String, ByVal tipIcon As System.Windows.Forms.ToolTipIcon, ByVal ShowAsMessageBoxIfNotSilent As Boolean)

	''' <summary>
	''' Maps each DataBases value to a local machine setting name and returns that setting's text. A
	''' missing setting, or a value with no Case here, yields an empty string, and a SqlConnection
	''' built from it fails only when Open is called.
	''' </summary>
	Public Shared Function SqlConnStr(ByVal DataBase As DataBases) As String
		Dim strReturn As String = ""
		Select Case DataBase
			Case DataBases.selnotix
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_SQLUSER", ""), String)
			Case DataBases.crewbriefing
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_CB", ""), String)
			Case DataBases.files
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_FILES", ""), String)
			Case DataBases.hotline
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_HOTLINE", ""), String)
			Case DataBases.sms
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_SMS", ""), String)
			Case DataBases.wx
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_WX", ""), String)
			Case DataBases.ftplog
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_FTPLOG", ""), String)
			Case DataBases.fax
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_FAX", ""), String)
			Case DataBases.aftn
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_AFTN", ""), String)
			Case DataBases.CB_CrewBriefingMaxPcktSz
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CB_CNCT_CB_MaxPcktSz", ""), String)
			Case DataBases.acukwik
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_ACUKWIK", ""), String)
			Case DataBases.apg
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_APG", ""), String)
			Case DataBases.FPL
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_FPL", ""), String)
			Case DataBases.ASDataTrans
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_ASDATATRANS", ""), String)
			Case DataBases.AS_DB
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_AS_DB", ""), String)
			Case DataBases.DrasaVia
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_DRASAVIA", ""), String)
			Case DataBases.PLANNINGAPP
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_PLANNINGAPP", ""), String)
			Case DataBases.SELNOTIX_WEB
				strReturn = CType(BackEndServerSettings.GetLocalMachineAppVarSetting("CONNECT_SELNOTIX_WEB", ""), String)
		End Select
		Return strReturn
	End Function

	''' <summary>
	''' The statement is assembled from the given texts as they stand, so sSQLWhereClause is the
	''' condition without the WHERE keyword. sSQLBLOBFieldName must be the only selected column,
	''' because the bytes are read from ordinal 0. If several rows match, their bytes are appended
	''' one after another into the same stream; no rows gives an empty stream.
	''' </summary>
	Public Shared Function GetBLOBAsStream(ByVal eASDatabase As DataBases, ByVal sSQLTableName As String, ByVal sSQLBLOBFieldName As String, ByVal sSQLWhereClause As String) As MemoryStream
		Dim bf As New MemoryStream()
		Dim ssql = "Select " & sSQLBLOBFieldName & " FROM " & sSQLTableName & " WITH (NOLOCK)" & " WHERE " & sSQLWhereClause
		Using cn As New SqlClient.SqlConnection(SqlConnStr(eASDatabase))
			Using cmdf As New SqlClient.SqlCommand(ssql, cn)
				cn.Open()

				' SequentialAccess streams the column instead of loading the whole row, which is
				' why the bytes are pulled with GetBytes at rising offsets.
				Using dr As SqlClient.SqlDataReader = cmdf.ExecuteReader(CommandBehavior.SequentialAccess)
					' Write the stream to memory stream.

					Dim chunkSize As Integer = 100
					Dim buffer(chunkSize - 1) As Byte
					Dim fileOffset As Long
					Dim bytesRead As Long

					While dr.Read()
						' The writer is only flushed, never disposed, since disposing it would
						' also close bf, which is returned.
						Dim bw As New BinaryWriter(bf)
						fileOffset = 0
						bytesRead = dr.GetBytes(0, fileOffset, buffer, 0, chunkSize)
						' A full chunk means more may follow. For a 250-byte value the reads
						' return 100, 100 and 50, so two full buffers are written here and the
						' last 50 after the loop. For exactly 200 bytes the third read returns 0
						' and nothing more is written.
						Do While bytesRead = chunkSize
							bw.Write(buffer)
							bw.Flush()
							fileOffset += chunkSize
							bytesRead = dr.GetBytes(0, fileOffset, buffer, 0, chunkSize)
						Loop
						' Writes only the bytes of the final read, since the buffer's tail still
						' holds the previous chunk.
						bw.Write(buffer, 0, CInt(bytesRead))
						bw.Flush()
					End While
				End Using
			End Using
		End Using
		' Position is left at the end of the written data, so a caller has to seek back to 0
		' before reading.
		Return bf
	End Function


	''' <summary>
	''' Queries once per category, in order: flight ID, each crew code, departure, destination, TOA
	''' and aircraft registration. Results build up in dsFlightRelatedMsgsFound and
	''' alsIDsCollectedMsgs, which must already hold what the collector writes to. The DataSet
	''' returned is the same object that was passed in.
	''' </summary>
	Public Shared Function GetAnyFlightRelatedMessages(ByVal sPPSName As String, ByVal sFlightID As String, ByVal sCrewInitials As String, ByVal sDepICAO As String, ByVal sDestICAO As String, ByVal sTOA As String, ByVal sAcftRegNumber As String, ByVal dsFlightRelatedMsgsFound As System.Data.DataSet, ByRef alsIDsCollectedMsgs As ArrayList, ByVal boFlightGroupFlag As Boolean, ByVal iFlightIDInt As Integer, Optional boGetGuidsForAllMessages As Boolean = False) As System.Data.DataSet
		' *************************************************************************************************
		' parameters IN: 
		' -------------- 
		' sPPSName		 PPS who calls in this code. 
		' Retrieving all messages that are relevant for this flight (depending on depICAO, destICAO, etc...) and
		' returning the flights messages to calling unit; for further processing!
		' ________________________________________________________
		' return: ds containing GUIDs of flight relevant messages
		' *************************************************************************************************

		Dim sNow As String = Format(Now, "yyyyMMddHHmm")
		' sNow is a 12-digit yyyyMMddHHmm stamp taken once and passed as @Now to every lookup, so
		' all categories are judged against the same minute. The return value is ignored because
		' the DataSet is filled in place.
		CollectAnyFlightRelatedMsgs_ToRlvtRecipient(sFlightID, "FlightID", sPPSName, sNow, sFlightID, dsFlightRelatedMsgsFound, alsIDsCollectedMsgs, boFlightGroupFlag, iFlightIDInt, boGetGuidsForAllMessages)

		sCrewInitials = Trim(sCrewInitials)
		' The initials only decide whether crew are looked up: after trimming, "###" skips crew.
		' Any other value, empty included, fetches crew codes by the numeric flight ID, not by the
		' initials.
		If sCrewInitials <> "###" Then
			Dim alsCrewCodes As ArrayList = GetCrewCodesForFlight(iFlightIDInt)
			For Each sCrewCode As String In alsCrewCodes
				CollectAnyFlightRelatedMsgs_ToRlvtRecipient(sCrewCode, "Crew", sPPSName, sNow, sFlightID, dsFlightRelatedMsgsFound, alsIDsCollectedMsgs, boFlightGroupFlag, iFlightIDInt, boGetGuidsForAllMessages)
			Next
		End If

		CollectAnyFlightRelatedMsgs_ToRlvtRecipient(sDepICAO, "DepICAO", sPPSName, sNow, sFlightID, dsFlightRelatedMsgsFound, alsIDsCollectedMsgs, boFlightGroupFlag, iFlightIDInt, boGetGuidsForAllMessages)

		CollectAnyFlightRelatedMsgs_ToRlvtRecipient(sDestICAO, "DestICAO", sPPSName, sNow, sFlightID, dsFlightRelatedMsgsFound, alsIDsCollectedMsgs, boFlightGroupFlag, iFlightIDInt, boGetGuidsForAllMessages)

		CollectAnyFlightRelatedMsgs_ToRlvtRecipient(sTOA, "TOA", sPPSName, sNow, sFlightID, dsFlightRelatedMsgsFound, alsIDsCollectedMsgs, boFlightGroupFlag, iFlightIDInt, boGetGuidsForAllMessages)

		CollectAnyFlightRelatedMsgs_ToRlvtRecipient(sAcftRegNumber, "AcftRegNumber", sPPSName, sNow, sFlightID, dsFlightRelatedMsgsFound, alsIDsCollectedMsgs, boFlightGroupFlag, iFlightIDInt, boGetGuidsForAllMessages)

		Return dsFlightRelatedMsgsFound
	End Function

	''' <summary>
	''' Returns the first column of each row as text, in the order the procedure returns them; no
	''' rows gives an empty list.
	''' </summary>
	Public Shared Function GetCrewCodesForFlight(ByVal iFlightIDInt As Integer) As ArrayList
		Dim alsCrewCodes As New ArrayList
		Dim sStoredProcName As String = "as_WebCB_GetCrewCodesForFlight"
		Using oSqlConn As New SqlClient.SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
			Using oSqlCmd As New SqlClient.SqlCommand
				With oSqlCmd
					.CommandText = sStoredProcName
					.Connection = oSqlConn
					.CommandType = CommandType.StoredProcedure
					.Parameters.AddWithValue("@iFlightIDInt", iFlightIDInt)
				End With
				oSqlConn.Open()
				Using SDR As SqlDataReader = oSqlCmd.ExecuteReader()
					Do While SDR.Read()
						alsCrewCodes.Add(SDR.GetString(0))
					Loop
				End Using
			End Using
		End Using
		Return alsCrewCodes
	End Function

	''' <summary>
	''' The first procedure lists candidate messages; for each one, a second procedure fetches the
	''' full record. Row 0 of dtFlightRelatedMsgsFound must already exist, because its column 9 is a
	''' running flag. Rows are added only when boGetAllGuids is True; otherwise only that flag
	''' changes.
	''' </summary>
	Public Shared Function CollectAnyFlightRelatedMsgs_ToRlvtRecipient(ByVal sRlvtRecipient As String, ByVal sRlvtRecipCat As String, ByVal sPPSName As String, ByVal sNow As String, ByVal sFlightID As String, ByVal dsFlightRelatedMsgsFound As System.Data.DataSet, ByRef alsIDsCollectedMsgs As ArrayList, ByVal boFlightGroupFlag As Boolean, ByVal iFlightIDInt As Integer, Optional boGetAllGuids As Boolean = False) As System.Data.DataSet
		Dim sStoredProcName As String = "as_PdfMaker_GetMsgsToRecipient"
		Using oSqlConn As New SqlClient.SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
			Using oSqlCmd As New SqlClient.SqlCommand
				With oSqlCmd
					.CommandText = sStoredProcName
					.Connection = oSqlConn
					.CommandType = CommandType.StoredProcedure
					.Parameters.AddWithValue("@MsgRecipient", sRlvtRecipient)
					.Parameters.AddWithValue("@RecipCat", sRlvtRecipCat)
					.Parameters.AddWithValue("@PPSName", sPPSName)
					.Parameters.AddWithValue("@Now", sNow)
				End With
				Using oDataAdapter As New SqlDataAdapter
					oDataAdapter.SelectCommand = oSqlCmd
					Dim dtFailedMessagesFound As New DataTable("tblMsgsFound")
					' Opening before Fill makes the adapter leave the connection open, so each
					' per-message command below reuses it. Fill has finished reading by then, so
					' only one reader is open at a time.
					oSqlConn.Open()
					oDataAdapter.Fill(dtFailedMessagesFound)
					For iMsgCnt As Integer = 0 To dtFailedMessagesFound.Rows.Count - 1 'full list of ALL GUIDS to all messages which are still relevant for specified "Recipient"
						Dim gMsgID As Guid = CType(dtFailedMessagesFound.Rows(iMsgCnt)(1), Guid)
						Dim sStoredProcName2 As String = "as_PdfMaker_GetMsgRecord"
						Using oSqlCmd2 As New SqlClient.SqlCommand
							With oSqlCmd2
								.CommandText = sStoredProcName2
								.Connection = oSqlConn
								.CommandType = CommandType.StoredProcedure
								.Parameters.AddWithValue("@MsgID", gMsgID)
							End With
							Using SDR As SqlDataReader = oSqlCmd2.ExecuteReader()
								' If the caller's DataSet lacks this table the lookup gives
								' Nothing and the row access below throws.
								Dim dtMsgsTable As DataTable = dsFlightRelatedMsgsFound.Tables("dtFlightRelatedMsgsFound")
								If SDR.Read Then
									' The flag is sticky: a message with non-blank remarks (record
									' field 7) sets "Important", and later messages only write
									' "Ordinary" while it is not already "Important". For remarks
									' blank, "urgent", blank the flag ends as "Important".
									If Trim(SDR.GetString(7)) <> "" Then 'Remarks NOT empty!
										dtMsgsTable.Rows(0).Item(9) = "Important"
									ElseIf dtMsgsTable.Rows(0).Item(9) <> "Important" Then
										dtMsgsTable.Rows(0).Item(9) = "Ordinary"
									End If
									If boGetAllGuids = True Then
										gMsgID = SDR.GetGuid(0)
										Dim sMsgID As String = gMsgID.ToString
										Dim newDR As DataRow
										' The grouping row is added before the duplicate check, so
										' a message found under both DepICAO and TOA gets two rows
										' here but one in the messages table.
										If boFlightGroupFlag Then
											Dim dtGroupTable As DataTable = dsFlightRelatedMsgsFound.Tables("dt1FlightRelevance_Ungrouped")
											newDR = dtGroupTable.NewRow
											newDR.Item(1) = sMsgID
											newDR.Item(2) = iFlightIDInt
											dtGroupTable.Rows.Add(newDR)
											dtGroupTable.AcceptChanges()
										End If
										If Not alsIDsCollectedMsgs.Contains(sMsgID) Then
											' Record fields 1 to 8 fill columns 3 to 10, except
											' that field 4 is not copied and column 6 is set
											' empty. Column 9 of these rows therefore holds the
											' message's remarks, not the flag kept in row 0.
											newDR = dtMsgsTable.NewRow
											newDR.Item(1) = sFlightID
											newDR.Item(2) = sMsgID
											newDR.Item(3) = SDR.GetString(1)
											newDR.Item(4) = SDR.GetString(2)
											newDR.Item(5) = SDR.GetString(3)
											newDR.Item(6) = ""
											newDR.Item(7) = SDR.GetString(5)
											newDR.Item(8) = SDR.GetString(6)
											newDR.Item(9) = SDR.GetString(7)
											newDR.Item(10) = SDR.GetString(8)
											dtMsgsTable.Rows.Add(newDR)
											dtMsgsTable.AcceptChanges()
											alsIDsCollectedMsgs.Add(newDR.Item(2))
										End If
									End If
								End If
								dtMsgsTable = Nothing
							End Using
						End Using
					Next
				End Using
			End Using
		End Using
		Return dsFlightRelatedMsgsFound
	End Function

End Class
