' Holds one stored route record and converts it to and from a fixed-width text line. The
' one-string constructor parses the columns into properties, and GetStoredRouteFileLine writes
' them back at the same offsets, using MakeField to pad or cut each value.
' UpdateValidationValuesInSource rewrites the record's line, chosen by Id, in the file named by
' Source. DeleteFromDB removes the row with that Id through a connection from GetAMEXSYConn.
' SetValue and GetValue reach a subset of the properties by field name, Clone copies them by
' reflection, and FormatPrintFriendlyRoute wraps the route text for display.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports PPSData.PPSData.Attributes
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy

Public Class ClsRouteListItem
	''' <summary>
	''' Backing field for Route; it starts empty, so the first assignment records "" as OldRoute.
	''' </summary>
	Private pRoute As String = ""
	''' <summary>
	''' Backing field for ValidateError; it starts as Nothing, so the first assignment stores
	''' Nothing in OldValidateError.
	''' </summary>
	Private pValidateError As String
	<DoNotImport>
	Public Property Selected As Boolean
	<DoNotImport>
	Public Property Id As Integer = -1
	Public Property Adep As String = ""
	Public Property Dest As String = ""
	Public Property Route() As String
		Get
			Return pRoute
		End Get
		Set(value As String)
			' The previous value is captured before it is overwritten, so each assignment,
			' including those in the constructors and in Clone, shifts the current route into
			' OldRoute.
			Me.OldRoute = pRoute
			pRoute = value
		End Set
	End Property
	<DoNotImport>
	Public Property OldRoute As String = ""
	<DoNotImport>
	Public Property PPSName As String = ""
	<DoNotImport>
	Public Property Failed As Boolean?
	<DoNotImport>
	Public Property OldFailed As Boolean?
	Public Property Flightlevel As String
	<DoNotImport>
	Public Property CruiseFlightlevel As String
	<DoNotImport>
	Public Property ValidateError() As String
		Get
			Return pValidateError
		End Get
		Set(value As String)
			' Same pattern as Route: the value being replaced moves into OldValidateError.
			OldValidateError = pValidateError
			pValidateError = value
		End Set
	End Property
	<DoNotImport>
	Public Property OldValidateError As String
	<DoNotImport>
	Public Property ValidForNAVCycle As String
	Public Property Dist As Double
	Public Property RouteName As String = ""
	<DoNotImport>
	Public Property Source As String = ""
	''' <summary>
	''' MinValue and MaxValue on the date fields mean open-ended. GetStoredRouteFileLine writes them
	''' as blank columns and Initialize turns blank columns back into them, so the defaults survive
	''' a round trip.
	''' </summary>
	Public Property ValidFrom As Date = Date.MinValue
	<DoNotImport>
	Public ReadOnly Property ValidFromString() As String
		Get
			Return Me.ValidFrom.ToString("yyyyMMdd")
		End Get
	End Property
	Public Property ValidTo As Date = Date.MaxValue
	<DoNotImport>
	Public ReadOnly Property ValidToString() As String
		Get
			Return Me.ValidTo.ToString("yyyyMMdd")
		End Get
	End Property
	<DoNotImport>
	Public Property OprValidFrom As Date = Date.MinValue
	<DoNotImport>
	Public ReadOnly Property OprValidFromString() As String
		Get
			Return Me.OprValidFrom.ToString("yyyyMMdd")
		End Get
	End Property
	<DoNotImport>
	Public Property OprValidTo As Date = Date.MaxValue
	<DoNotImport>
	Public ReadOnly Property OprValidToString() As String
		Get
			Return Me.OprValidTo.ToString("yyyyMMdd")
		End Get
	End Property
	Public Property Alt1 As String = ""
	Public Property Alt1FL As String = ""
	Public Property Alt2 As String = ""
	Public Property Alt2FL As String = ""
	Public Property Remarks As String = ""
	Public Property MinFL As String = ""
	Public Property MaxFL As String = ""
	Public Property DOW As String = ""
	Public Property DOLF As Date = Date.MinValue
	<DoNotImport>
	Public ReadOnly Property DOLFString() As String
		Get
			Return Me.DOLF.ToString("yyyyMMdd")
		End Get
	End Property
	Public Property RouteType As String = ""
	Public Property RouteVariant As String = ""
	Public Property RouteUniqueId As String = ""
	<DoNotImport>
	Public Property DepPoint As clsMapItem
	<DoNotImport>
	Public Property SaveCopy As Boolean
	Public Property UseSpecifiedATCRoutingForFiling As Boolean?
	Public Property SIDIdent As String = ""
	Public Property STARIdent As String = ""

	Public Sub New()

	End Sub

	''' <summary>
	''' Assigns through the property setters, so after construction OldRoute is "" and
	''' OldValidateError is Nothing.
	''' </summary>
	Public Sub New(ByVal Source As String, ByVal Id As Integer, ByVal Adep As String, ByVal Dest As String, ByVal Route As String, ByVal PPSName As String, ByVal Flightlevel As String, ByVal ValidForNAVCycle As String, ByVal ValidateError As String, ByVal RouteName As String)
		Me.Source = Source
		Me.Id = Id
		Me.Adep = Adep
		Me.Dest = Dest
		Me.Route = Route
		Me.PPSName = PPSName
		Me.Flightlevel = Flightlevel
		Me.ValidForNAVCycle = ValidForNAVCycle
		Me.ValidateError = ValidateError
		Me.RouteName = RouteName
	End Sub

	Public Sub New(ByVal Source As String, ByVal Id As Integer, ByVal Adep As String, ByVal Dest As String, ByVal Route As String, ByVal PPSName As String, ByVal Flightlevel As String, ByVal ValidForNAVCycle As String, ByVal ValidateError As String, ByVal RouteName As String, ByVal DepPoint As clsMapItem)
		' Chains to the ten-argument constructor, then adds the departure map item.
		Me.New(Source, Id, Adep, Dest, Route, PPSName, Flightlevel, ValidForNAVCycle, ValidateError, RouteName)
		Me.DepPoint = DepPoint
	End Sub

	''' <summary>
	''' Parses one fixed-width line; Initialize holds the column layout and the minimum length.
	''' </summary>
	Public Sub New(ByVal PPSStoredRoute As String)
		Me.Initialize(PPSStoredRoute)
	End Sub

	''' <summary>
	''' Reads each field from a fixed column offset matching GetStoredRouteFileLine and trims the
	''' padding. Substring throws on a line shorter than 300 characters, because the final
	''' Substring(300) needs that much. Any failure is rethrown as a plain Exception whose message
	''' carries the original exception text. Fields not read here keep their defaults.
	''' </summary>
	Private Sub Initialize(PPSStoredRoute As String)
		Try
			' Columns 167 to 202 hold a 36-character identifier; a blank one gets a fresh Guid, so
			' each parsed item has a non-empty RouteUniqueId.
			Me.RouteUniqueId = PPSStoredRoute.Substring(167, 36).Trim()
			If String.IsNullOrEmpty(Me.RouteUniqueId) Then
				Me.RouteUniqueId = Guid.NewGuid().ToString()
			End If
			Me.Adep = PPSStoredRoute.Substring(0, 5).Trim
			Me.Dest = PPSStoredRoute.Substring(5, 5).Trim
			' The 15-column name field holds a 10-character name, a one-character type at
			' position 11 and a one-character variant at position 12. Only trailing spaces are
			' trimmed before splitting, so a blank name keeps the type and variant in place. A
			' trimmed value under 10 characters is taken wholly as the name.
			Dim RouteNameString As String = PPSStoredRoute.Substring(10, 15).TrimEnd
			If RouteNameString Is Nothing Then
				Me.RouteName = ""
			ElseIf RouteNameString.Length >= 10 Then
				Me.RouteName = RouteNameString.Substring(0, 10).Trim
				If RouteNameString.Length >= 11 Then
					Me.RouteType = RouteNameString.Substring(10, 1).Trim
				End If
				If RouteNameString.Length >= 12 Then
					Me.RouteVariant = RouteNameString.Substring(11, 1).Trim
				End If
			Else
				Me.RouteName = RouteNameString.Trim
			End If
			Me.Flightlevel = PPSStoredRoute.Substring(25, 5).Trim
			Me.Alt1 = PPSStoredRoute.Substring(30, 5).Trim
			Me.Alt1FL = PPSStoredRoute.Substring(35, 5).Trim
			Me.Alt2 = PPSStoredRoute.Substring(40, 5).Trim
			Me.Alt2FL = PPSStoredRoute.Substring(45, 5).Trim
			Me.Remarks = PPSStoredRoute.Substring(50, 30).Trim
			Me.MinFL = PPSStoredRoute.Substring(80, 5).Trim
			Me.MaxFL = PPSStoredRoute.Substring(85, 5).Trim
			Me.DOW = PPSStoredRoute.Substring(90, 10).Trim
			' Dates accept eight digits as yyyyMMdd, or six digits as yyMMdd with "20" put in
			' front of the year. Any other length, non-numeric text, or an impossible month or day
			' falls back to MinValue. The same pattern repeats for the other four date columns.
			Dim DOLFString As String = PPSStoredRoute.Substring(100, 10).Trim
			Select Case DOLFString
				Case ""
					Me.DOLF = Date.MinValue
				Case Else
					If IsNumeric(DOLFString) Then
						If DOLFString.Length = 8 Then
							Try
								Me.DOLF = New Date(CInt(DOLFString.Substring(0, 4)), CInt(DOLFString.Substring(4, 2)), CInt(DOLFString.Substring(6, 2)))
							Catch
								Me.DOLF = Date.MinValue
							End Try
						ElseIf DOLFString.Length = 6 Then
							Try
								Me.DOLF = New Date(CInt("20" & DOLFString.Substring(0, 2)), CInt(DOLFString.Substring(2, 2)), CInt(DOLFString.Substring(4, 2)))
							Catch
								Me.DOLF = Date.MinValue
							End Try
						Else
							Me.DOLF = Date.MinValue
						End If
					Else
						Me.DOLF = Date.MinValue
					End If
			End Select
			Dim ValidFromString As String = PPSStoredRoute.Substring(110, 10).Trim
			Select Case ValidFromString
				Case ""
					Me.ValidFrom = Date.MinValue
				Case Else
					If IsNumeric(ValidFromString) Then
						If ValidFromString.Length = 8 Then
							Try
								Me.ValidFrom = New Date(CInt(ValidFromString.Substring(0, 4)), CInt(ValidFromString.Substring(4, 2)), CInt(ValidFromString.Substring(6, 2)))
							Catch
								Me.ValidFrom = Date.MinValue
							End Try
						ElseIf ValidFromString.Length = 6 Then
							Try
								Me.ValidFrom = New Date(CInt("20" & ValidFromString.Substring(0, 2)), CInt(ValidFromString.Substring(2, 2)), CInt(ValidFromString.Substring(4, 2)))
							Catch
								Me.ValidFrom = Date.MinValue
							End Try
						Else
							Me.ValidFrom = Date.MinValue
						End If
					Else
						Me.ValidFrom = Date.MinValue
					End If
			End Select

			' The end dates fall back to MaxValue instead of MinValue, so a blank or unreadable
			' end leaves the range open.
			Dim ValidToString As String = PPSStoredRoute.Substring(120, 10).Trim
			Select Case ValidToString
				Case ""
					Me.ValidTo = Date.MaxValue
				Case Else
					If IsNumeric(ValidToString) Then
						If ValidToString.Length = 8 Then
							Try
								Me.ValidTo = New Date(CInt(ValidToString.Substring(0, 4)), CInt(ValidToString.Substring(4, 2)), CInt(ValidToString.Substring(6, 2)))
							Catch
								Me.ValidTo = Date.MaxValue
							End Try
						ElseIf ValidToString.Length = 6 Then
							Try
								Me.ValidTo = New Date(CInt("20" & ValidToString.Substring(0, 2)), CInt(ValidToString.Substring(2, 2)), CInt(ValidToString.Substring(4, 2)))
							Catch
								Me.ValidTo = Date.MaxValue
							End Try
						Else
							Me.ValidTo = Date.MaxValue
						End If
					Else
						Me.ValidTo = Date.MaxValue
					End If
			End Select

			Me.ValidForNAVCycle = PPSStoredRoute.Substring(130, 10).Trim

			Dim OprValidFromString As String = PPSStoredRoute.Substring(140, 10).Trim
			Select Case OprValidFromString
				Case ""
					Me.OprValidFrom = Date.MinValue
				Case Else
					If IsNumeric(OprValidFromString) Then
						If OprValidFromString.Length = 8 Then
							Try
								Me.OprValidFrom = New Date(CInt(OprValidFromString.Substring(0, 4)), CInt(OprValidFromString.Substring(4, 2)), CInt(OprValidFromString.Substring(6, 2)))
							Catch
								Me.OprValidFrom = Date.MinValue
							End Try
						ElseIf OprValidFromString.Length = 6 Then
							Try
								Me.OprValidFrom = New Date(CInt("20" & OprValidFromString.Substring(0, 2)), CInt(OprValidFromString.Substring(2, 2)), CInt(OprValidFromString.Substring(4, 2)))
							Catch
								Me.OprValidFrom = Date.MinValue
							End Try
						Else
							Me.OprValidFrom = Date.MinValue
						End If
					Else
						Me.OprValidFrom = Date.MinValue
					End If
			End Select


			Dim OprValidToString As String = PPSStoredRoute.Substring(150, 10).Trim
			Select Case OprValidToString
				Case ""
					Me.OprValidTo = Date.MaxValue
				Case Else
					If IsNumeric(OprValidToString) Then
						If OprValidToString.Length = 8 Then
							Try
								Me.OprValidTo = New Date(CInt(OprValidToString.Substring(0, 4)), CInt(OprValidToString.Substring(4, 2)), CInt(OprValidToString.Substring(6, 2)))
							Catch
								Me.OprValidTo = Date.MaxValue
							End Try
						ElseIf OprValidToString.Length = 6 Then
							Try
								Me.OprValidTo = New Date(CInt("20" & OprValidToString.Substring(0, 2)), CInt(OprValidToString.Substring(2, 2)), CInt(OprValidToString.Substring(4, 2)))
							Catch
								Me.OprValidTo = Date.MaxValue
							End Try
						Else
							Me.OprValidTo = Date.MaxValue
						End If
					Else
						Me.OprValidTo = Date.MaxValue
					End If
			End Select
			' Distance takes five columns. A numeric value is rounded to a whole number with
			' Math.Round's default round-to-even rule, so 12.5 becomes 12, and blank or
			' non-numeric text gives 0.
			Dim DistString As String = PPSStoredRoute.Substring(160, 5).Trim
			Select Case DistString
				Case ""
					Me.Dist = 0
				Case Else
					If IsNumeric(DistString) Then
						Me.Dist = CInt(Math.Round(CDbl(DistString), 0))
					Else
						Me.Dist = 0
					End If
			End Select

			' One-character flag: "1" is True, "0" is False and blank is Nothing. Any other
			' character matches no case and leaves Failed at its Nothing default.
			Select Case PPSStoredRoute.Substring(165, 1).Trim
				Case ""
					Me.Failed = Nothing
				Case "1"
					Me.Failed = True
				Case "0"
					Me.Failed = False
			End Select

			' Same three-state encoding as Failed, read from column 204.
			Select Case PPSStoredRoute.Substring(204, 1).Trim
				Case ""
					Me.UseSpecifiedATCRoutingForFiling = Nothing
				Case "1"
					Me.UseSpecifiedATCRoutingForFiling = True
				Case "0"
					Me.UseSpecifiedATCRoutingForFiling = False
			End Select
			Me.SIDIdent = PPSStoredRoute.Substring(206, 8).Trim()
			Me.STARIdent = PPSStoredRoute.Substring(215, 8).Trim()
			' GetStoredRouteFileLine puts the route at column 320 after space padding, so reading
			' from 300 picks up that padding, which Trim removes.
			Me.Route = PPSStoredRoute.Substring(300).Trim
			' Assigned through the setter, so OldValidateError takes the earlier value, which is
			' Nothing on a fresh instance.
			Me.ValidateError = ""
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' Writes the validation results for the database row with this Id. Dist is sent divided by 10,
	''' so a stored 1234 goes to the database as 123.4.
	''' </summary>
	Private Sub UpdateValidationValuesInDB()
		Try
			Using AMEXSYConn As clsSQLConnection = GetAMEXSYConn()
				AMEXSYConn.AddParameter(ParameterDirection.Input, "@Id", Id)
				AMEXSYConn.AddParameter(ParameterDirection.Input, "@ValidForNAVCycle", ValidForNAVCycle)
				AMEXSYConn.AddParameter(ParameterDirection.Input, "@ValidateError", ValidateError)
				AMEXSYConn.AddParameter(ParameterDirection.Input, "@Dist", (Me.Dist / 10))
				Dim SQL As String = "UPDATE Routes SET ValidForNavCycle = @ValidForNAVCycle, ValidationError = @ValidateError, Dist = @Dist WHERE ID = @Id"
				AMEXSYConn.ExecuteNonQuery(SQL)
			End Using
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' Rewrites the Source file in place: all lines are read first, the line at zero-based index Id
	''' is replaced by GetStoredRouteFileLine, and the whole text is written back. A missing file
	''' makes it return without writing, and an Id outside the line range throws when the list is
	''' indexed.
	''' </summary>
	Private Sub UpdateValidationValuesInFile()
		Dim FileLines As New List(Of String)()
		Dim Line As String
		Try
			Using FileStreamReader As StreamReader = LoadStreamReader(Me.Source)
				If FileStreamReader Is Nothing Then
					Return
				End If
				Line = FileStreamReader.ReadLine()
				While (Line IsNot Nothing)
					FileLines.Add(Line)
					Line = FileStreamReader.ReadLine()
				End While
			End Using
			Line = GetStoredRouteFileLine()
			FileLines(Id) = Line
			Dim OutFileText As New StringBuilder()
			For Each Line In FileLines
				' AppendLine adds a newline after every line, including the last, so the written
				' file always ends with a line break.
				OutFileText.AppendLine(Line)
			Next
			File.WriteAllText(Source, OutFileText.ToString)
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' Returns Nothing when the file does not exist, which lets the caller skip the update. Open
	''' failures are wrapped with a fixed message, with the original as the inner exception.
	''' </summary>
	Private Function LoadStreamReader(ByVal fileName As [String]) As StreamReader
		Try
			If File.Exists(fileName) Then
				' FileShare.Read lets other readers open the file while this stream is open, but
				' blocks writers.
				Dim fs = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
				Return New StreamReader(DirectCast(fs, Stream))
			End If
		Catch Excep As Exception
			Throw New Exception("PPSData - clsDatFile", Excep)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Shorthand for the four-argument overload: left-aligned and unquoted.
	''' </summary>
	Public Function MakeField(ByVal Value As String, ByVal Length As Integer) As String
		Try
			Return Me.MakeField(Value, Length, False)
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

	End Function

	Public Function MakeField(ByVal Value As String, ByVal Length As Integer, ByVal RightAlign As Boolean) As String
		Try
			Return Me.MakeField(Value, Length, RightAlign, "")
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

	End Function

	''' <summary>
	''' Make a field as the AS-2000-PPS file format requires
	''' </summary>
	''' <param name="Value"></param>
	''' <param name="Length"></param>
	''' <param name="RightAlign"></param>
	''' <param name="TextQualifier">Some fields must be quoted with a " (ex.: routenames) or with a ' (ex.: routes)</param>
	''' <returns></returns>
	Public Function MakeField(ByVal Value As String, _
				ByVal Length As Integer, ByVal RightAlign As Boolean, _
				ByVal TextQualifier As String) As String
		' Pads with spaces, then cuts to exactly Length characters. Left alignment keeps the
		' start: "ABC" at width 5 gives "ABC  " and "ABCDEFG" gives "ABCDE". Right alignment keeps
		' the end: "42" gives "   42" and "ABCDEFG" gives "CDEFG". The qualifier is added outside
		' the width, so a quoted field is Length plus two characters. VB concatenation treats a
		' Nothing Value as empty, and a negative Length makes Space throw.
		Dim Field As String = ""

		Try

			Select Case RightAlign
				Case True
					Field = Space(Length) & Value
					Field = Field.Substring(Field.Length - Length)
				Case Else
					Field = Value & Space(Length)
					Field = Field.Substring(0, Length)
			End Select
			If Not TextQualifier = "" Then
				Field = TextQualifier & Field & TextQualifier
			End If

			Return Field
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

	End Function

	''' <summary>
	''' Removes the database row matching Id; the file named by Source is untouched.
	''' </summary>
	Public Sub DeleteFromDB()
		Try
			Dim SQL As String
			Using AMEXSYConn As clsSQLConnection = GetAMEXSYConn()
				AMEXSYConn.AddParameter(ParameterDirection.Input, "@Id", Id)
				SQL = "DELETE FROM Routes "
				SQL &= "WHERE ID = @Id"
				AMEXSYConn.ExecuteNonQuery(SQL)
			End Using
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Each call creates a new connection object from the "CONNECT_AMEXSY" setting; callers wrap it
	''' in Using so it is disposed after one command.
	''' </summary>
	Public Shared Function GetAMEXSYConn() As clsSQLConnection
		Try
			Return New clsSQLConnection("CONNECT_AMEXSY")
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

	End Function

	''' <summary>
	''' Updates only the file copy; the database update method is not called here.
	''' </summary>
	Public Sub UpdateValidationValuesInSource()
		Try
			UpdateValidationValuesInFile()
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Builds the fixed-width line that Initialize reads back. Columns: 0 Adep, 5 Dest, 10 name
	''' block (10 name, 1 type, 1 variant, padded to 15), 25 flight level, 30 to 49 alternates, 50
	''' remarks (30), 80 min FL, 85 max FL, 90 DOW (10), 100 to 159 six ten-column date and cycle
	''' fields, 160 distance (5, right-aligned), 165 failed flag plus a space, 167 unique id (36),
	''' 204 ATC flag, 206 SID and 215 STAR. MakeField cuts values longer than their column.
	''' </summary>
	Public Function GetStoredRouteFileLine() As String
		Dim result As New StringBuilder()
		Try
			Dim RouteNameString As String = MakeField(Me.RouteName, 10)
			RouteNameString &= MakeField(Me.RouteType, 1)
			RouteNameString &= MakeField(Me.RouteVariant, 1)
			result.AppendFormat("{0}{1}{2}{3}", MakeField(Me.Adep, 5), MakeField(Me.Dest, 5), MakeField(RouteNameString, 15), MakeField(Me.Flightlevel, 5))
			result.AppendFormat("{0}{1}{2}{3}", MakeField(Me.Alt1, 5), MakeField(Me.Alt1FL, 5), MakeField(Me.Alt2, 5), MakeField(Me.Alt2FL, 5))
			result.AppendFormat("{0}{1}{2}{3}", MakeField(Me.Remarks, 30), MakeField(Me.MinFL, 5), MakeField(Me.MaxFL, 5), MakeField(Me.DOW, 10))
			Dim DOLFString As String = ""
			' Sentinel dates become blank columns, so Initialize restores them as MinValue or
			' MaxValue.
			If Me.DOLF <> Date.MinValue Then
				DOLFString = Me.DOLF.ToString("yyyyMMdd")
			End If
			Dim ValidFromString As String = ""
			If Me.ValidFrom <> Date.MinValue Then
				ValidFromString = Me.ValidFrom.ToString("yyyyMMdd")
			End If
			Dim ValidToString As String = ""
			If Me.ValidTo <> Date.MaxValue Then
				ValidToString = Me.ValidTo.ToString("yyyyMMdd")
			End If
			result.AppendFormat("{0}{1}{2}{3}", MakeField(DOLFString, 10), MakeField(ValidFromString, 10), MakeField(ValidToString, 10), MakeField(Me.ValidForNAVCycle, 10))
			Dim OprValidFromString As String = ""
			If Me.OprValidFrom <> Date.MinValue Then
				OprValidFromString = Me.OprValidFrom.ToString("yyyyMMdd")
			End If
			Dim OprValidToString As String = ""
			If Me.OprValidTo <> Date.MaxValue Then
				OprValidToString = Me.OprValidTo.ToString("yyyyMMdd")
			End If
			' Distance is rounded to a whole number and right-aligned in five columns. A value of
			' more than five digits keeps only its last five, so 123456 is written as "23456".
			result.AppendFormat("{0}{1}{2}", MakeField(OprValidFromString, 10), MakeField(OprValidToString, 10), MakeField(CInt(Math.Round(Me.Dist, 0)).ToString(), 5, True))
			Dim FailedStr As String
			If Not Me.Failed.HasValue Then
				FailedStr = " "
			ElseIf Me.Failed.Value Then
				FailedStr = "1"
			Else
				FailedStr = "0"
			End If
			' Width 2 puts the flag at column 165 and a space at 166, so the unique id starts at
			' 167, where Initialize reads it. FailedStr is then reused for the ATC flag.
			result.AppendFormat("{0}{1}", MakeField(FailedStr, 2), MakeField(Me.RouteUniqueId, 36))
			If Not Me.UseSpecifiedATCRoutingForFiling.HasValue Then
				FailedStr = " "
			ElseIf Me.UseSpecifiedATCRoutingForFiling.Value Then
				FailedStr = "1"
			Else
				FailedStr = "0"
			End If
			' Each one-space separator keeps the next field at the offset Initialize expects: ATC
			' flag at 204, SID at 206 and STAR at 215.
			result.AppendFormat("{0}{1}", MakeField(" ", 1), MakeField(FailedStr, 1))
			result.AppendFormat("{0}{1}", MakeField(" ", 1), MakeField(Me.SIDIdent, 8))
			result.AppendFormat("{0}{1}", MakeField(" ", 1), MakeField(Me.STARIdent, 8))
			Const RoutePosition As Integer = 680
			' The fixed fields end at 223 characters, so this pads 1000 - 680 - 223 = 97 spaces
			' and places the route at column 320.
			result.AppendFormat("{0}", MakeField(" ", 1000 - RoutePosition - result.Length))
			' The route gets 678 columns and longer routes are cut, which gives a line of 998
			' characters.
			result.AppendFormat("{0}", MakeField(Me.Route, RoutePosition - 2))
			Return result.ToString()
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	''' <summary>
	''' Splits Route into lines of at most MaxLineLength, each followed by a newline. When a chunk
	''' does not end in a space, the last space within its final 20 characters becomes the break:
	''' the space is dropped and the next chunk starts right after it. With no space in that range,
	''' the chunk is cut hard. Example with "AAA BBB CCC" and width 5: "AAA B" breaks to "AAA" and
	''' the start moves from 5 back to 4. "BBB C" then breaks to "BBB", and start 8 is within one
	''' width of the end, so "CCC" is appended whole.
	''' </summary>
	Public Function FormatPrintFriendlyRoute(ByVal MaxLineLength As Integer) As String
		Dim printFriendlyRoute As New StringBuilder()
		Try
			Dim LineLengthSplitIncr As Integer = 0
			Dim Temp As String

			' The loop variable is shifted back by the characters held over from the previous
			' break, so the fixed Step still lands on the right start. An empty route, or one
			' whose length is an exact multiple of the width, ends with one empty line.
			For LineLengthSplitPosition As Integer = 0 To Route.Length Step MaxLineLength
				LineLengthSplitPosition -= LineLengthSplitIncr
				LineLengthSplitIncr = 0
				If Route.Length < LineLengthSplitPosition + (MaxLineLength) Then
					printFriendlyRoute.Append(Route.Substring(LineLengthSplitPosition))
					printFriendlyRoute.AppendLine()
				Else
					Temp = Route.Substring(LineLengthSplitPosition, MaxLineLength)
					If Not Temp.EndsWith(" ") Then
						For J As Integer = 1 To Math.Min(20, Temp.Length)
							If Not Temp.Substring(Temp.Length - J, 1) = " " Then
								Continue For
							End If
							' The J - 1 characters after the space carry over to the next line;
							' cutting J characters from Temp removes them and the space itself.
							LineLengthSplitIncr = J - 1
							Temp = Temp.Substring(0, Temp.Length - LineLengthSplitIncr - 1)
							Exit For
						Next
					End If

					printFriendlyRoute.Append(Temp)
					printFriendlyRoute.AppendLine()
				End If
			Next
			Return printFriendlyRoute.ToString()
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	''' <summary>
	''' Matches FieldName case-insensitively against the names of StoredRouteImportFields members,
	''' and unknown names are ignored. Values are converted with CStr, CDate or CDbl, so an
	''' unconvertible value throws and is rewrapped.
	''' </summary>
	Public Sub SetValue(FieldName As String, Value As [Object])
		Try
			Select Case FieldName.ToUpper()
				Case StoredRouteImportFields.RouteName.ToString().ToUpper()
					Me.RouteName = CStr(Value)
				Case StoredRouteImportFields.RouteType.ToString().ToUpper()
					Me.RouteType = CStr(Value)
				Case StoredRouteImportFields.RouteVariant.ToString().ToUpper()
					Me.RouteVariant = CStr(Value)
				Case StoredRouteImportFields.Adep.ToString().ToUpper()
					Me.Adep = CStr(Value)
				Case StoredRouteImportFields.Dest.ToString().ToUpper()
					Me.Dest = CStr(Value)
				Case StoredRouteImportFields.Route.ToString().ToUpper()
					Me.Route = CStr(Value)
				Case StoredRouteImportFields.Remarks.ToString().ToUpper()
					Me.Remarks = CStr(Value)
				Case StoredRouteImportFields.Alt1.ToString().ToUpper()
					Me.Alt1 = CStr(Value)
				Case StoredRouteImportFields.Alt1FL.ToString().ToUpper()
					Me.Alt1FL = CStr(Value)
				Case StoredRouteImportFields.Alt2.ToString().ToUpper()
					Me.Alt2 = CStr(Value)
				Case StoredRouteImportFields.Alt2FL.ToString().ToUpper()
					Me.Alt2FL = CStr(Value)
				Case StoredRouteImportFields.DOW.ToString().ToUpper()
					Me.DOW = CStr(Value)
				Case StoredRouteImportFields.DOLF.ToString().ToUpper()
					' DOLF, Dist, ValidFrom and ValidTo are the only non-string targets.
					Me.DOLF = CDate(Value)
				Case StoredRouteImportFields.Dist.ToString().ToUpper()
					Me.Dist = CDbl(Value)
				Case StoredRouteImportFields.Flightlevel.ToString().ToUpper()
					Me.Flightlevel = CStr(Value)
				Case StoredRouteImportFields.MinFL.ToString().ToUpper()
					Me.MinFL = CStr(Value)
				Case StoredRouteImportFields.MaxFL.ToString().ToUpper()
					Me.MaxFL = CStr(Value)
				Case StoredRouteImportFields.ValidFrom.ToString().ToUpper()
					Me.ValidFrom = CDate(Value)
				Case StoredRouteImportFields.ValidTo.ToString().ToUpper()
					Me.ValidTo = CDate(Value)
			End Select
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Uses the same case-insensitive name matching as SetValue and returns the property boxed, as
	''' Date or Double for the non-string fields. An unknown name returns Nothing.
	''' </summary>
	Public Function GetValue(FieldName As String) As [Object]
		Try
			Select Case FieldName.ToUpper()
				Case StoredRouteImportFields.RouteName.ToString().ToUpper()
					Return Me.RouteName
				Case StoredRouteImportFields.RouteType.ToString().ToUpper()
					Return Me.RouteType
				Case StoredRouteImportFields.RouteVariant.ToString().ToUpper()
					Return Me.RouteVariant
				Case StoredRouteImportFields.Adep.ToString().ToUpper()
					Return Me.Adep
				Case StoredRouteImportFields.Dest.ToString().ToUpper()
					Return Me.Dest
				Case StoredRouteImportFields.Route.ToString().ToUpper()
					Return Me.Route
				Case StoredRouteImportFields.Remarks.ToString().ToUpper()
					Return Me.Remarks
				Case StoredRouteImportFields.Alt1.ToString().ToUpper()
					Return Me.Alt1
				Case StoredRouteImportFields.Alt1FL.ToString().ToUpper()
					Return Me.Alt1FL
				Case StoredRouteImportFields.Alt2.ToString().ToUpper()
					Return Me.Alt2
				Case StoredRouteImportFields.Alt2FL.ToString().ToUpper()
					Return Me.Alt2FL
				Case StoredRouteImportFields.DOW.ToString().ToUpper()
					Return Me.DOW
				Case StoredRouteImportFields.DOLF.ToString().ToUpper()
					Return Me.DOLF
				Case StoredRouteImportFields.Dist.ToString().ToUpper()
					Return Me.Dist
				Case StoredRouteImportFields.Flightlevel.ToString().ToUpper()
					Return Me.Flightlevel
				Case StoredRouteImportFields.MinFL.ToString().ToUpper()
					Return Me.MinFL
				Case StoredRouteImportFields.MaxFL.ToString().ToUpper()
					Return Me.MaxFL
				Case StoredRouteImportFields.ValidFrom.ToString().ToUpper()
					Return Me.ValidFrom
				Case StoredRouteImportFields.ValidTo.ToString().ToUpper()
					Return Me.ValidTo
			End Select
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Copies every public readable property whose counterpart on the new instance is writable, so
	''' the read-only date string views are skipped and recomputed from the copied dates. Reference
	''' values such as DepPoint are shared, not duplicated. Setting Route and ValidateError
	''' overwrites OldRoute and OldValidateError, so the copied Old values depend on the order
	''' GetProperties returns, and that order is not promised.
	''' </summary>
	Public Function Clone() As ClsRouteListItem
		Try
			Dim bRet As New ClsRouteListItem
			Dim props As PropertyInfo() = Me.GetType().GetProperties()
			For Each aProp As PropertyInfo In props
				If (aProp.CanRead AndAlso bRet.GetType().GetProperty(aProp.Name).CanWrite) Then
					bRet.GetType().GetProperty(aProp.Name).SetValue(bRet, aProp.GetValue(Me, Nothing), Nothing)
				End If
			Next
			Return bRet
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try

	End Function
End Class
