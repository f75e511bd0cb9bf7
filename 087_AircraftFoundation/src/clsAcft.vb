' Loads an aircraft from a binary file by cutting its bytes into 1000-byte blocks, wrapping each
' in a clsAcftConfiguration and storing it under a 1-based key in file order. The other members
' then read fixed blocks by key. Block 1 gives the name, tailnumber, engine, EROPS and cost
' values, and block 2 gives the flight-plan fields that Validate checks. Block 3 gives masses, arm
' limits and fuel, and block 10 gives the flight-level list behind the cruise speed and maximum
' level. Only the path constructor supplies a file to load; an instance without one keeps an empty
' dictionary, so its getters return their fallbacks. Most methods rethrow any failure as a plain
' Exception whose message is the original exception's ToString text, so callers cannot catch by
' the original type.
Imports System.IO
Public Class clsAcft
	Private pId As String = ""
	Private pName As String = ""
	Private pTailnumber As String = ""
	Private pIdent As String = ""
	Private pSpeed As Double
	''' <summary>
	''' LoadFromFile never sets this, so it stays "M" unless a caller assigns another value.
	''' </summary>
	Private pWake As String = "M"
	''' <summary>
	''' Keys are the block numbers that LoadFromFile assigns, starting at 1. The dictionary is
	''' created empty so that the Count checks below work on an unloaded instance.
	''' </summary>
	Private pConfigurations As New Dictionary(Of Integer, clsAcftConfiguration)
	Private pValidationError As String
	''' <summary>
	''' Set only by the path constructor, and only when its argument contains a backslash; otherwise
	''' it stays Nothing and File.Exists reports no file.
	''' </summary>
	Private pFullPath As String
	''' <summary>
	''' Raw content of the whole file, kept after LoadFromFile; Nothing until a file has been read.
	''' </summary>
	Public Bytes() As Byte

	Public Property Id() As String
		Get
			Return pId
		End Get
		Set(ByVal value As String)
			pId = value
		End Set
	End Property
	Public Property Name() As String
		Get
			Return pName
		End Get
		Set(ByVal value As String)
			pName = value
		End Set
	End Property
	Public Property Tailnumber() As String
		Get
			Return pTailnumber
		End Get
		Set(ByVal value As String)
			pTailnumber = value
		End Set
	End Property


	Public Property Ident() As String
		Get
			Return pIdent
		End Get
		Set(ByVal value As String)
			pIdent = value
		End Set
	End Property
	Public Property Speed() As Double
		Get
			Return pSpeed
		End Get
		Set(ByVal value As Double)
			pSpeed = value
		End Set
	End Property
	Public Property Wake() As String
		Get
			Return pWake
		End Get
		Set(ByVal value As String)
			pWake = value
		End Set
	End Property
	Public Property Configurations() As Dictionary(Of Integer, clsAcftConfiguration)
		Get
			Return pConfigurations
		End Get
		Set(ByVal value As Dictionary(Of Integer, clsAcftConfiguration))
			pConfigurations = value
		End Set
	End Property
	Public Property ValidationError() As String
		Get
			Return pValidationError
		End Get
		Set(ByVal value As String)
			pValidationError = value
		End Set
	End Property
	Public ReadOnly Property MaxRamp() As Integer
		Get
			' Reads block 3. When the guard fails, the getter ends without a Return, so VB yields
			' the Integer default 0. The guard checks only the count, so key 3 itself must be
			' present or the lookup throws. MaxZFM and MTOW follow the same rule.
			If Me.Configurations IsNot Nothing AndAlso Me.Configurations.Count > 0 AndAlso Me.Configurations.Count >= 3 Then
				Return Me.Configurations(3).MaxRamp
			End If
		End Get
	End Property
	Public ReadOnly Property MaxZFM() As Integer
		Get
			If Me.Configurations IsNot Nothing AndAlso Me.Configurations.Count > 0 AndAlso Me.Configurations.Count >= 3 Then
				Return Me.Configurations(3).MaxZFM
			End If
		End Get
	End Property
	Public ReadOnly Property MTOW() As Integer
		Get
			If Me.Configurations IsNot Nothing AndAlso Me.Configurations.Count > 0 AndAlso Me.Configurations.Count >= 3 Then
				Return Me.Configurations(3).MTOW
			End If
		End Get
	End Property
	''' <summary>
	''' Leaves the instance unloaded, with no path and no blocks, so every getter returns its empty
	''' or default fallback.
	''' </summary>
	Public Sub New()

	End Sub

	Public Sub New(FullPath As String)
		Dim Pos As Integer
		' A backslash marks a full path: "C:\data\AB123.dat" gives Id "AB123" and the path is kept
		' for loading. A bare "AB123" becomes the Id with no path, so the load below reads
		' nothing.
		Pos = FullPath.IndexOf("\")
		If Pos >= 0 Then
			pFullPath = FullPath
			Id = Path.GetFileNameWithoutExtension(FullPath)
		Else
			Id = FullPath
		End If

		' Runs straight away: a missing file leaves the instance unloaded without an error, but a
		' read or block error surfaces from the constructor.
		LoadFromFile()
	End Sub

	''' <summary>
	''' Checks aircraft data for plausability. Returns false if data is empty of unusable.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function Validate(ConfId As Integer) As Boolean
		' Fields are checked in this fixed order and only the first empty one is reported. All
		' come from block 2 except the tailnumber, which comes from block 1. On success
		' ValidationError is reset to "", so it can be read after either result.
		Dim Valid As Boolean = True
		Try
			If String.IsNullOrEmpty(Me.GetAcftColour()) Then
				Me.ValidationError = "Aircraft colour is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetACType()) Then
				Me.ValidationError = "Aircraft Type is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetCap()) Then
				Me.ValidationError = "Dinghie Capacity is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetCover()) Then
				Me.ValidationError = "Dinghie Cover is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetDing()) Then
				Me.ValidationError = "Number of Dinghies is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetDingColour()) Then
				Me.ValidationError = "Dinghie Colour is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetEquip()) Then
				Me.ValidationError = "Equipment is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetJacket()) Then
				Me.ValidationError = "Jackets is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetRadio()) Then
				Me.ValidationError = "Radio is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetRules()) Then
				Me.ValidationError = "Flight rules is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetSSR()) Then
				Me.ValidationError = "SSR is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetSurv()) Then
				Me.ValidationError = "Survival equipment is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetTailnumber()) Then
				Me.ValidationError = "Tailnumber is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetTOF()) Then
				Me.ValidationError = "Type Of Flight is missing"
				Valid = False
			ElseIf String.IsNullOrEmpty(Me.GetWTC()) Then
				Me.ValidationError = "Wake Turbulence Category is missing"
				Valid = False
			End If
			If Valid Then
				Me.ValidationError = ""
			End If
			Return Valid
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Sub LoadFromFile()
		' Every configuration block is exactly this many bytes; changing it changes how the whole
		' file is split.
		Const BUFFERLEN As Integer = 1000
		Dim FilePath As String
		Dim Buffer(BUFFERLEN - 1) As Byte
		Dim DatFile As clsDatFile
		Dim EOB As Boolean = False
		' Also serves as the stride, and it never changes, so each pass moves BufferPosition on by
		' 1000.
		Dim BytesCopied As Integer = BUFFERLEN
		Dim BufferPosition As Integer
		Dim AcftConf As clsAcftConfiguration
		' Block numbers start at 1 and become the dictionary keys that the getters look up (1, 2,
		' 3 and 10).
		Dim ConfCount As Integer = 1

		Try
			FilePath = pFullPath
			If File.Exists(FilePath) Then
				' LoadByteArray fills Bytes just below. A file shorter than 1000 bytes then exits
				' before any block is added and before Speed, Name, Ident and Tailnumber are set;
				' longer files never take that exit, because both values in its test stay fixed.
				DatFile = New clsDatFile
				'Copy data from file to an array
				Bytes = DatFile.LoadByteArray(FilePath)
				While EOB = False
					'Get next block of BUFFERLEN bytes
					If Bytes.Length < BytesCopied Then Exit Sub
					' Math.Min copies only what is left. The third block of a 2500-byte file takes
					' 500 bytes, and the rest of Buffer stays zero from the clear at the end of
					' the previous pass.
					Array.Copy(Bytes, BufferPosition, Buffer, 0, Math.Min(BytesCopied, Bytes.Length - BufferPosition))
					'Create new configuration and add block
					AcftConf = New clsAcftConfiguration(Buffer)
					' The block's position decides its type, and EROPS/ETOPS blocks also get their
					' name set from the same number.
					AcftConf.SetConfType(ConfCount)
					If AcftConf.Type = AcftConfType.EropsEtops Then
						AcftConf.SetEropsEtopsConfName(ConfCount)
					End If
					' Add throws on a duplicate key, so a second LoadFromFile call on the same
					' instance fails at key 1 and the error is rethrown wrapped.
					Me.Configurations.Add(ConfCount, AcftConf)
					ConfCount += 1
					'Set pointer to buffer position for next byte
					BufferPosition += BytesCopied
					'Clear Buffer array
					Array.Clear(Buffer, 0, BUFFERLEN)
					'Check position against the end of the input data. If near the end it is EOF
					If BufferPosition >= Bytes.Length - 5 Then
						' Loading stops once 5 or fewer bytes remain. A 3000-byte file ends after
						' blocks 1 to 3 at position 3000; a 2005-byte file ends at position 2000,
						' so its last 5 bytes never become a block.
						EOB = True
					End If
				End While
				' These calls run only after all blocks are stored, because they read keys 1, 2
				' and 10. The speed is taken at level 250 and then widened to Double. Because it
				' needs block 10, a file with fewer than ten blocks fails here.
				Me.Speed = Me.GetCruiseSpeed(250)
				Me.Name = Me.GetName()
				Me.Ident = Me.GetIdent
				Me.Tailnumber = Me.GetTailnumber
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Returns 0 when nothing is loaded.
	''' </summary>
	Public Function GetCruiseSpeed(FlightLevel As Integer) As Integer
		Try
			Dim FlDic As Dictionary(Of Integer, Integer)
			Dim FlIndex As Integer
			Dim ValueFL As Integer
			Dim SelectedIndex As Integer
			Dim SelectedSpeed As Integer

			If Me.Configurations.Count > 0 Then
				'1st: getting Flight Level
				FlDic = Me.GetFlList
				' Levels are walked in key order, keeping the last one at or below the request; at
				' the first level above it, that level is chosen only if it is strictly closer.
				' With 100, 200 and 300 under keys 0 to 2, a request of 250 keeps key 1 (the tie
				' of 50 goes to the lower level), while a request of 280 picks key 2.
				' SelectedIndex starts at 0, so key 0 must exist for the distance test.
				For Each FlIndex In FlDic.Keys
					'Look for suitable FL in list
					ValueFL = FlDic(FlIndex)
					If ValueFL > FlightLevel Then
						If Math.Abs(FlightLevel - ValueFL) >= Math.Abs(FlightLevel - FlDic(SelectedIndex)) Then
							Exit For
						Else
							SelectedIndex = FlIndex
							Exit For
						End If
					ElseIf ValueFL <= FlightLevel Or SelectedIndex = 0 Then
						SelectedIndex = FlIndex
					End If

				Next
				'2nd: getting speed for flight level
				SelectedSpeed = Me.GetSpeed(SelectedIndex)
			End If
			Return SelectedSpeed
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetFlList() As Dictionary(Of Integer, Integer)
		Dim Result As New Dictionary(Of Integer, Integer)
		Try
			' Block 10 builds its list before the list is read. If blocks are loaded but key 10 is
			' absent, the lookup throws and the error is rethrown wrapped. An unloaded instance
			' gets a new empty dictionary.
			If Me.Configurations.Count > 0 Then
				'Let CONF 10 make such a list
				Me.Configurations(10).MakeFlList()
				Result = Me.Configurations(10).FlList
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Private Function GetSpeed(FlIndex As Integer) As Integer
		Return 0
	End Function

	Public Function IsProp() As Boolean
		Try

			' Any maximum below level 300 counts as a propeller aircraft, including the -1 that
			' MaxFL returns when no level is set.
			If Me.MaxFL < 300 Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function MaxFL() As Integer
		Try
			Dim FlList As Dictionary(Of Integer, Integer)
			'Iterate from hereon downwards
			Dim FL As Integer = -1
			Dim i As Integer
			FlList = Me.GetFlList()
			' Keys are taken to run from 0 to Count-1 and are scanned from the top for the first
			' nonzero level: {0:100, 1:300, 2:0} gives 300. An empty or all-zero list leaves -1.
			For i = FlList.Count - 1 To 0 Step -1
				If FlList.ContainsKey(i) AndAlso FlList(i) <> 0 Then
					FL = FlList(i)
					Exit For
				End If
			Next
			Return FL
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetEngineTypes() As String
		Try
			' Each block-1 getter checks for key 1 itself, so an absent block gives a fallback
			' instead of an error. The fallback is "" for text here and -1 for the EROPS values.
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetEngineTypes()
			Else
				Return ""
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function
	Public Function GetPPSName() As String
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetPPSName()
			Else
				Return ""
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetName() As String
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetName()
			Else
				Return ""
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetTailnumber() As String
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetTailnumber()
			Else
				Return ""
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetEROPSDistNM() As Integer
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetEROPSDistNM()
			Else
				Return -1
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetEROPSMins() As Integer
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetEROPSMins()
			Else
				Return -1
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetMinAltRwyLength() As Integer
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetMinAltRwyLength()
			Else
				' The fallback here is 0, unlike the -1 used by the EROPS getters.
				Return 0
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetPhoneNb() As String
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetPhoneNb()
			Else
				' The text fallback is the string "-1", not an empty string; GetRouteType does the
				' same.
				Return CStr(-1)
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetRouteType() As String
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetRouteType()
			Else
				Return CStr(-1)
			End If
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	''' <summary>
	''' No return type is declared, so the result is an Object: either the block's value or a boxed
	''' Integer -1.
	''' </summary>
	Public Function GetCostPrHour()
		Try
			If Me.Configurations.ContainsKey(1) Then
				Return Me.Configurations(1).GetCostPrHour()
			Else
				Return -1
			End If

		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetIdent() As String
		Dim Result As String = ""
		Try
			' Unlike the block-1 getters, the block-2 getters test only that the dictionary is
			' non-empty. Once anything is loaded, block 2 must exist or the lookup throws and the
			' error is rethrown wrapped.
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetIdent()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetTOF() As String
		Dim Result As String = ""
		Try
			'Type of flight
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetTOF()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetRules() As String
		Dim Result As String = ""
		Try
			'Flight rule IFR,VFR,Y/Z
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetRules()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetOtherInfo() As String
		Dim Result As String = ""
		Try
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetOtherInfo()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetACType() As String
		Dim Result As String = ""
		Try
			'Aircraft type
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetACType()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetEquip() As String
		Dim Result As String = ""
		Try
			'Various letters indicating capabilities
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetEquip()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetWTC() As String
		Dim Result As String = ""
		Try
			'Wake turbulence category H,J,M,L
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetWTC()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetSSR() As String
		Dim Result As String = ""
		Try
			'SSR equipped
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetSSR()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetRadio() As String
		Dim Result As String = ""
		Try
			'Radio equipment
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetRadio()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetSurv() As String
		Dim Result As String = ""
		Try
			'Survival equipment letters
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetSurv()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetJacket() As String
		Dim Result As String = ""
		Try
			'Life jackets
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetJacket()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetDing() As String
		Dim Result As String = ""
		Try
			'How many dinghies 0-n
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetDing()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetCap() As String
		Dim Result As String = ""
		Try
			'Total dinghies capacity
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetCap()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetCover() As String
		Dim Result As String = ""
		Try
			'Are dinghies covered
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetCover()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetDingColour() As String
		Dim Result As String = ""
		Try
			'Colour of dinghies
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetDingColour()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetAcftColour() As String
		Dim Result As String = ""
		Try
			'Colour of the aircraft
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(2).GetAcftColour()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetFuelConfiguration() As clsAcftConfiguration
		Dim Config As New clsAcftConfiguration
		If Me.Configurations IsNot Nothing Then
			' Keeps the last Basic-type block in enumeration order. If there is none, the empty
			' configuration created above is returned.
			For Each ConfEntry As clsAcftConfiguration In Me.Configurations.Values
				If ConfEntry.Type = AcftConfType.Basic Then
					Config = ConfEntry
				End If
			Next
		End If
		Return Config
	End Function

	Public Function GetArmsLimitList() As List(Of clsAcftArmLimit)
		Dim Result As New List(Of clsAcftArmLimit)
		Try
			' Arm limits, ramp mass, fuel stations and the fuel totals always come from block 3,
			' whatever configuration a caller is working with. An unloaded instance gets an empty
			' list or 0.
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(3).GetArmsLimits()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetRampMass() As Single
		Dim Result As Single
		Try
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(3).GetRampMass()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetStations(ConfIndex As Integer) As List(Of clsAcftStation)
		Dim SList As New List(Of clsAcftStation)
		Try
			' The list is built in a fixed order: block-3 fuel stations, then the empty-weight
			' station, then the crew, passenger and luggage stations of the chosen block. For a
			' ConfIndex of 0 or less, the per-block parts add one fresh empty station and empty
			' lists, so only the fuel stations carry data.
			SList.AddRange(Me.GetFuelStations())
			SList.Add(Me.GetEmptystation(ConfIndex))
			SList.AddRange(Me.GetCrewStations(ConfIndex))
			SList.AddRange(Me.GetPaxStations(ConfIndex))
			SList.AddRange(Me.GetLuggageStations(ConfIndex))
			Return SList
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetEmptystation(ConfIndex As Integer) As clsAcftStation
		Dim Result As New clsAcftStation
		Try
			' ConfIndex is used directly as a block key. A value of 0 or less returns the fresh
			' default, while a positive key that is absent throws and is rethrown wrapped. The
			' crew, passenger and luggage getters below work the same way.
			If Me.Configurations.Count > 0 AndAlso ConfIndex > 0 Then
				Result = Me.Configurations(ConfIndex).GetEmptyStation()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetFuelStations() As List(Of clsAcftStation)
		Dim StatList As New List(Of clsAcftStation)
		Try
			If Me.Configurations.Count > 0 Then
				StatList = Me.Configurations(3).GetFuelStations()
			End If
			Return StatList
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetTotalFuel() As Double
		Dim Result As Double
		Try
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(3).GetTotalFuel()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetMaxFuel() As Double
		Dim Result As Double
		Try
			If Me.Configurations.Count > 0 Then
				Result = Me.Configurations(3).GetMaxFuel()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetCrewStations(ConfIndex As Integer) As List(Of clsAcftStation)
		Dim StatList As New List(Of clsAcftStation)
		Try
			If Me.Configurations.Count > 0 AndAlso ConfIndex > 0 Then
				StatList = Me.Configurations(ConfIndex).GetCrewStations()
			End If
			Return StatList
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetTotalCrew(ConfIndex As Integer) As Integer
		Dim Result As Integer
		Try
			If Me.Configurations.Count > 0 AndAlso ConfIndex > 0 Then
				Result = Me.Configurations(ConfIndex).GetTotalCrew()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetPaxStations(ConfIndex As Integer) As List(Of clsAcftStation)
		Dim StatList As New List(Of clsAcftStation)
		Try
			If Me.Configurations.Count > 0 AndAlso ConfIndex > 0 Then
				StatList = Me.Configurations(ConfIndex).GetPaxStations()
			End If
			Return StatList
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetTotalPax(ConfIndex As Integer) As Integer
		Dim Result As Integer
		Try
			If Me.Configurations.Count > 0 AndAlso ConfIndex > 0 Then
				' Passengers are read from the block's TotalPax property, whereas crew and luggage
				' totals call a method on the block.
				Result = Me.Configurations(ConfIndex).TotalPax
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetLuggageStations(ConfIndex As Integer) As List(Of clsAcftStation)
		Dim StatList As New List(Of clsAcftStation)
		Try
			If Me.Configurations.Count > 0 AndAlso ConfIndex > 0 Then
				StatList = Me.Configurations(ConfIndex).GetLuggageStations()
			End If
			Return StatList
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

	Public Function GetTotalLuggage(ConfIndex As Integer) As Double
		Dim Result As Double
		Try
			If Me.Configurations.Count > 0 AndAlso ConfIndex > 0 Then
				Result = Me.Configurations(ConfIndex).GetTotalLuggage()
			End If
			Return Result
		Catch ex As Exception
			Throw New Exception(ex.ToString)
		End Try
	End Function

End Class
