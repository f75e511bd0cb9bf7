' Wraps one fixed 1000-byte aircraft configuration record and gives typed views of it. Single
' values are decoded on every call from fixed byte offsets, as four-byte Singles, two-byte
' integers or null-padded ASCII text. Fuel, crew, passenger, luggage, arm-limit, flight-level and
' speed tables are parsed from repeating slots into cached lists the first time they are asked
' for. Stations in those lists report load changes through handlers, which refresh the cached
' totals and re-raise PaxNbChanged, WeightChanged or FuelChanged to the owner. Assigning TotalPax,
' TotalWeight or TotalFuel works the other way: the total is spread over the stations by priority,
' by even shares or in list order, and a domain exception is thrown when capacity or the fuel
' minimum would be breached. Totals and maxima only see stations once the matching Get...Stations
' call has built the list, so lists must be built before totals are set or read.
Imports SelnoTixClasses

''' <summary>
''' Instances hold mutable state: the raw record, the cached station lists, which are handed out by
''' reference, and the cached totals. Each Make... builder parses only while its list is empty, so a
''' record that yields no stations is parsed again on every request, and one that yields any is
''' parsed once. Methods wrapped in Try rethrow failures as a plain Exception carrying the
''' original's full text, unless a Catch for a specific domain exception comes first.
''' </summary>
Public Class clsAcftConfiguration

#Region "Constructors"

    ''' <summary>
    ''' Leaves every record byte zero, so numeric getters return 0 and text getters return empty
    ''' strings. The fuel, passenger, luggage and crew lists stay empty, while the arm limits and
    ''' flight levels come out as entries of zero.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Chains to the parameterless constructor so that the field initialisers have created the
    ''' record and the lists before the bytes are copied in.
    ''' </summary>
    Public Sub New(Data As Byte())
        Me.New
        Call Initialize(Data)
    End Sub

    ''' <summary>
    ''' The record is fixed at 1000 bytes. A shorter array fills the front and leaves the tail zero.
    ''' A longer array, or Nothing, makes the copy fail, and that failure is rethrown as a plain
    ''' Exception.
    ''' </summary>
    Private Sub Initialize(Data As Byte())
        Try
            Array.Copy(Data, 0, pData, 0, Data.Length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Private Member Variables"

    Private pId As Integer
    ''' <summary>
    ''' Can be replaced by SetEropsEtopsConfName with the cruise profile text for Erops/Etops
    ''' configurations.
    ''' </summary>
    Private pName As String
    ''' <summary>
    ''' Assigned only by SetConfType, so it holds the enum's default value until that method has
    ''' been called.
    ''' </summary>
    Private pType As AcftConfType
    ''' <summary>
    ''' Raw record with indices 0 to 999; every getter and list builder reads fixed offsets from it.
    ''' </summary>
    Private pData(999) As Byte
    ''' <summary>
    ''' Flight levels keyed 1 to 10 by slot number; filled only by MakeFlList.
    ''' </summary>
    Private pFlList As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Speeds keyed 1 to 10; filled the first time GetSpeed is called.
    ''' </summary>
    Private pSpeedList As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Six aft/rwd/fwd limit triples, one from each of the first six 30-byte slots.
    ''' </summary>
    Private pArmsLimitList As New List(Of clsAcftArmLimit)
    ''' <summary>
    ''' Fuel stations parsed from 30-byte slots; each station's FuelChanged event is wired to
    ''' HandleFuelChanged.
    ''' </summary>
    Private pFuelStationsList As New List(Of clsAcftStation)
    ''' <summary>
    ''' One single-seat station per crew member, in the order captain, copilot, then the rest.
    ''' </summary>
    Private pCrewStationsList As New List(Of clsAcftStation)
    ''' <summary>
    ''' Passenger stations parsed from 44-byte slots; each station's PaxNbChanged event is wired to
    ''' HandlePaxNbChanged.
    ''' </summary>
    Private pPaxStationsList As New List(Of clsAcftStation)
    ''' <summary>
    ''' Luggage stations from the same 44-byte slots as the passengers; each station's WeightChanged
    ''' event is wired to HandleWeightChanged.
    ''' </summary>
    Private pLuggageStationsList As New List(Of clsAcftStation)
    ''' <summary>
    ''' Passed to GetCrewStationArm; no member of this class changes it from True.
    ''' </summary>
    Private pDryMassInclCrew As Boolean = True
    ''' <summary>
    ''' Cached passenger count, written only by the TotalPax setter, either directly or through
    ''' HandlePaxNbChanged.
    ''' </summary>
    Private pTotalPax As Integer
    ''' <summary>
    ''' Cached total written only by the TotalWeight setter; the value it holds is the luggage
    ''' weight that this setter spreads over the luggage stations.
    ''' </summary>
    Private pTotalWeight As Double
    ''' <summary>
    ''' Cached fuel total, written only by the TotalFuel setter after the fill has succeeded.
    ''' </summary>
    Private pTotalFuel As Double
    ''' <summary>
    ''' Lower bound enforced by FillFuelFromTotalFuel. It is zero by default, so until it is set
    ''' only a negative total falls below it.
    ''' </summary>
    Private pMinReqFuel As Integer
    Private pMaxFuel As Integer
    Private pFuelBurnKg As Integer
    Private pGainLossString As String

#End Region

#Region "Events to speed up Rebalancing in Parent Forms"
    ' Declare an event to be fired if Pax nb is changed
    Public Event PaxNbChanged()
    ' Declare an event to be fired if Luggage wt is changed
    Public Event WeightChanged()
    ' Declare an event to be fired if Fuel wt is changed
    Public Event FuelChanged()
#End Region

#Region "Property Methods"

    Public Property Id() As Integer
        Get
            Return pId
        End Get
        Set(ByVal Value As Integer)
            pId = Value
        End Set
    End Property
    ''' <summary>
    ''' Besides direct assignment, SetEropsEtopsConfName can overwrite this with the cruise profile
    ''' name.
    ''' </summary>
    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property
    ''' <summary>
    ''' Empty until MakeFlList has run. The dictionary itself is returned, so entries a caller adds
    ''' or removes change this configuration's table.
    ''' </summary>
    Public ReadOnly Property FlList() As Dictionary(Of Integer, Integer)
        Get
            Return pFlList
        End Get
    End Property
    ''' <summary>
    ''' Filled lazily by GetSpeed through MakeSpeedList, so reading this first gives an empty
    ''' dictionary.
    ''' </summary>
    Public ReadOnly Property SpeedList() As Dictionary(Of Integer, Integer)
        Get
            Return pSpeedList
        End Get
    End Property
    ''' <summary>
    ''' Returns the record array itself, so writes through it change what every getter reads
    ''' afterwards. Station lists that are already built are not parsed again.
    ''' </summary>
    Public ReadOnly Property Data() As Byte()
        Get
            Return pData
        End Get
    End Property
    'Wt&BalConst
    Public ReadOnly Property Type() As AcftConfType
        Get
            Return pType
        End Get
    End Property
    ''' <summary>
    ''' Always True in this class, because the backing field has no setter here.
    ''' </summary>
    Public ReadOnly Property DryMassInclCrew() As Boolean
        Get
            Return pDryMassInclCrew
        End Get
    End Property
    Public Property TotalFuel() As Double
        Get
            ' Rounded to two decimals on read, so 1234.567 is returned as 1234.57; the stored
            ' value keeps full precision.
            Return Math.Round(pTotalFuel, 2)
        End Get
        Set(ByVal Value As Double)
            ' Spread over the fuel stations, then stored. The fill throws
            ' TotalFuelWeightExceededException above the summed station maxima and
            ' TotalFuelWeightLessThanMinReqException below MinReqFuel; then nothing is stored.
            Call FillFuelFromTotalFuel(Value)
            ' Stored only after the fill returns. When HandleFuelChanged is the caller, the value
            ' equals the stations' sum, so the fill does nothing and only this cache changes.
            pTotalFuel = Value
        End Set
    End Property
    Public Property TotalPax() As Integer
        Get
            Return pTotalPax
        End Get
        Set(ByVal Value As Integer)
            ' Spreads the new count over the passenger stations. If the fill throws, pTotalPax
            ' keeps its old value.
            Call FillPaxFromTotalPax(Value)
            pTotalPax = Value
        End Set
    End Property
    ''' <summary>
    ''' Summed from the stations on every read rather than cached.
    ''' </summary>
    Public ReadOnly Property TotalPaxWeight() As Double
        Get
            Return Me.GetTotalPaxWeight
        End Get
    End Property
    ''' <summary>
    ''' The getter sums each station's adults. The setter goes straight to SetPaxCategory without
    ''' first reverting existing passengers, unlike the male, female and child setters.
    ''' </summary>
    Public Property AdultPax() As Integer
        Get
            Return GetAdultPax()
        End Get
        Set(ByVal Value As Integer)
            SetAdultPax(Value)
        End Set
    End Property
    Public Property ChildrenPax() As Integer
        Get
            Return GetChildrenPax()
        End Get
        Set(ByVal Value As Integer)
            SetChildrenPax(Value)
        End Set
    End Property
    ''' <summary>
    ''' Assigning first turns every current male back into an adult before placing the new count, so
    ''' the value replaces the old count rather than adding to it.
    ''' </summary>
    Public Property MalePax() As Integer
        Get
            Return GetMalePax()
        End Get
        Set(ByVal Value As Integer)
            SetMalePax(Value)
        End Set
    End Property
    Public Property FemalePax() As Integer
        Get
            Return GetFemalePax()
        End Get
        Set(ByVal Value As Integer)
            SetFemalePax(Value)
        End Set
    End Property
    ''' <summary>
    ''' Assigning hands the whole infant count to the first passenger station.
    ''' </summary>
    Public Property InfantsPax() As Integer
        Get
            Return GetInfantsPax()
        End Get
        Set(ByVal Value As Integer)
            SetInfantsPax(Value)
        End Set
    End Property
    Public Property TotalWeight() As Double
        Get
            ' Returns the cached luggage total rounded to two decimals. Assigning spreads the new
            ' total over the luggage stations before it is cached.
            Return Math.Round(pTotalWeight, 2)
        End Get
        Set(ByVal Value As Double)
            Call FillLuggageFromTotalLuggage(Value)
            pTotalWeight = Value
        End Set
    End Property
    ''' <summary>
    ''' FillFuelFromTotalFuel refuses totals below this value. Changing it does not re-check fuel
    ''' that is already loaded.
    ''' </summary>
    Public Property MinReqFuel() As Integer
        Get
            Return pMinReqFuel
        End Get
        Set(ByVal Value As Integer)
            pMinReqFuel = Value
        End Set
    End Property
    Public ReadOnly Property MaxFuel() As Integer
        Get
            ' Sum of the fuel station maxima rounded to whole kilograms; it stays 0 until
            ' GetFuelStations has built the stations.
            Return Math.Round(GetMaxFuel(), 0)
        End Get
    End Property
    Public Property FuelBurnKg As Integer
        Get
            Return pFuelBurnKg
        End Get
        Set(ByVal Value As Integer)
            pFuelBurnKg = Value
        End Set
    End Property
    Public ReadOnly Property MaxZFM() As Integer
        Get
            ' A Single from offset 8, rounded half to even before conversion to Integer: 5700.5
            ' gives 5700 and 5701.5 gives 5702. MTOW and MaxRamp round in the same way from
            ' offsets 4 and 0.
            Return Math.Round(GetZeroFuelMass(), 0)
        End Get
    End Property
    Public ReadOnly Property MTOW() As Integer
        Get
            Return Math.Round(GetMaxTakeoffMass(), 0)
        End Get
    End Property
    Public ReadOnly Property MaxRamp() As Integer
        Get
            Return Math.Round(GetRampMass(), 0)
        End Get
    End Property
    Public Property GainLossString() As String
        Get
            Return pGainLossString
        End Get
        Set(ByVal Value As String)
            pGainLossString = Value
        End Set
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Reads the first four bytes of Arr as a Single in the machine's byte order. An array of fewer
    ''' than four bytes makes BitConverter throw; the rethrown exception keeps the original as its
    ''' inner exception instead of only its text.
    ''' </summary>
    Private Function ByteArrayToSingle(ByVal Arr As Byte()) As Single
        Try
            Return BitConverter.ToSingle(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function

    Private Function ByteArrayToInteger(ByVal Arr As Byte()) As Integer
        Try
            Return BitConverter.ToInt32(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function

    ''' <summary>
    ''' Signed two-byte read, so values run from -32768 to 32767; used for flight levels, speeds and
    ''' passenger maxima.
    ''' </summary>
    Private Function ByteArrayToshort(ByVal Arr As Byte()) As Short
        Try
            Return BitConverter.ToInt16(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Fills FlList with ten two-byte values taken from 30-byte slots. It runs only while the
    ''' dictionary is empty, so repeated calls keep the first result.
    ''' </summary>
    Public Sub MakeFlList()
        Dim Index As Integer
        Dim FL As Integer
        Dim TmpArr(1) As Byte

        Try
            If FlList.Count = 0 Then
                For i As Integer = 1 To 10
                    ' Slot i starts at 99 + 30*(i-1): slot 1 at 99, slot 2 at 129, slot 10 at 369.
                    Index = 100 + (i * 30 - 30) - 1
                    Array.Copy(pData, Index, TmpArr, 0, TmpArr.Length)
                    FL = ByteArrayToshort(TmpArr)
                    FlList.Add(i, FL)
                    ' Each pass's Array.Copy overwrites both bytes, so nothing from the previous
                    ' slot carries into the next read.
                    TmpArr.Initialize()
                Next
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as MakeFlList but with a 40-byte stride; only GetSpeed calls it.
    ''' </summary>
    Private Sub MakeSpeedList()
        Dim index As Integer
        Dim Speed As Integer
        Dim TmpArr(1) As Byte

        Try
            If (SpeedList.Count = 0) Then
                For i As Integer = 1 To 10
                    ' Offsets are 99 + 40*(i-1): slot 1 at 99, slot 10 at 459.
                    index = 100 + (i * 40 - 40) - 1
                    Array.Copy(pData, index, TmpArr, 0, TmpArr.Length)
                    Speed = ByteArrayToshort(TmpArr)
                    SpeedList.Add(i, Speed)
                    TmpArr.Initialize()
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds six limit triples in slot order, each value a four-byte Single, and runs only while
    ''' the list is empty.
    ''' </summary>
    Private Sub MakeArmsLimitList()
        Dim indexAftCgLimit As Integer = 117
        Dim indexRwdCgLimit As Integer = 121
        Dim indexFwdCgLimit As Integer = 125

        Dim MaxNumBytes As Integer = 4
        Dim TempBytes(MaxNumBytes - 1) As Byte
        Dim ArmsLimit As clsAcftArmLimit
        Dim AftArmLimit As Double
        Dim RwdArmLimit As Double
        Dim FwdArmLimit As Double

        Try
            If pArmsLimitList.Count = 0 Then
                For StationNb As Integer = 1 To 6
                    ' Station n reads aft at 117 + 30(n-1), rwd at 121 + 30(n-1) and fwd at 125 +
                    ' 30(n-1); for n = 6 these are 267, 271 and 275.
                    Array.Copy(Me.Data, indexAftCgLimit + (StationNb * 30 - 30), TempBytes, 0, MaxNumBytes)
                    AftArmLimit = Me.ByteArrayToSingle(TempBytes)
                    Array.Clear(TempBytes, 0, TempBytes.Length)

                    Array.Copy(Me.Data, indexRwdCgLimit + (StationNb * 30 - 30), TempBytes, 0, MaxNumBytes)
                    RwdArmLimit = Me.ByteArrayToSingle(TempBytes)
                    Array.Clear(TempBytes, 0, TempBytes.Length)

                    Array.Copy(Me.Data, indexFwdCgLimit + (StationNb * 30 - 30), TempBytes, 0, MaxNumBytes)
                    FwdArmLimit = Me.ByteArrayToSingle(TempBytes)
                    Array.Clear(TempBytes, 0, TempBytes.Length)

                    ' clsAcftArmLimit receives the values in aft, rwd, fwd order.
                    ArmsLimit = New clsAcftArmLimit(AftArmLimit, RwdArmLimit, FwdArmLimit)
                    pArmsLimitList.Add(ArmsLimit)
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads nine 30-byte slots starting at 99. Each slot holds a 10-byte name, a four-byte arm and
    ''' a four-byte maximum weight, which sit just before the arm-limit fields that
    ''' MakeArmsLimitList reads from the same slot.
    ''' </summary>
    Private Sub MakeFuelStationsList()
        Dim indexStationName As Integer = 99
        Dim indexStationArm As Integer = 109
        Dim indexStationMaxWt As Integer = 113
        Dim MaxNumBytes As Integer = 10
        Dim MaxNumBytesArm As Integer = 4
        Dim MaxNumBytesMaxWeight As Integer = 4
        Dim TempBytes(MaxNumBytes - 1) As Byte
        Dim TempBytesArm(MaxNumBytesArm - 1) As Byte
        Dim TempBytesMaxWeight(MaxNumBytesMaxWeight - 1) As Byte
        Dim Station As clsAcftStation
        Dim StationName As String
        Dim StationArm As Double
        Dim StationMaxWeight As Double

        Try
            If pFuelStationsList.Count = 0 Then
                For StationNb As Integer = 1 To 9
                    Array.Copy(pData, indexStationName + (StationNb * 30 - 30), TempBytes, 0, MaxNumBytes)
                    ' The name is ASCII with zero bytes dropped, so zero padding disappears. No
                    ' Trim is applied, so any spaces are kept.
                    StationName = System.Text.Encoding.ASCII.GetString(TempBytes).Replace(vbNullChar, "")
                    Array.Clear(TempBytes, 0, TempBytes.Length)

                    Array.Copy(pData, indexStationArm + (StationNb * 30 - 30), TempBytesArm, 0, MaxNumBytesArm)
                    StationArm = ByteArrayToSingle(TempBytesArm)
                    Array.Clear(TempBytesArm, 0, TempBytesArm.Length)

                    Array.Copy(pData, indexStationMaxWt + (StationNb * 30 - 30), TempBytesMaxWeight, 0, MaxNumBytesMaxWeight)
                    StationMaxWeight = ByteArrayToSingle(TempBytesMaxWeight)
                    Array.Clear(TempBytesMaxWeight, 0, TempBytesMaxWeight.Length)

                    ' A slot becomes a station only when its arm is positive, so an all-zero slot
                    ' is skipped. Kept stations keep their slot number as id, so the ids can have
                    ' gaps, for example 1, 2, 5.
                    If StationArm > 0 Then
                        ' Each station starts with 0.0 fuel and the slot's maximum weight.
                        Station = New clsAcftStation(StationNb, StationName, StationArm, AcftStationType.Fuel, 0.0, StationMaxWeight)
                        AddHandler Station.FuelChanged, AddressOf HandleFuelChanged
                        pFuelStationsList.Add(Station)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Runs when a station reports a fuel change. Assigning the stations' current sum to TotalFuel
    ''' makes FillFuelFromTotalFuel see an equal total and skip redistribution, so this step only
    ''' refreshes pTotalFuel before listeners are notified.
    ''' </summary>
    Private Sub HandleFuelChanged()
        Try
            Me.TotalFuel = Me.GetTotalFuel
            RaiseEvent FuelChanged()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one single-seat crew station per crew member from the crew count. The first is a
    ''' captain, the second a copilot, and then come either count minus 2 cabin attendants (for
    ''' counts 3 to 7) or count minus 7 other members (for counts of 8 and up).
    ''' </summary>
    Private Sub MakeCrewStationsList()
        Dim Station As clsAcftStation
        Dim StationNb As Integer
        Dim Name As String = String.Empty

        Try
            If pCrewStationsList.Count = 0 Then
                Dim DryMassInclCrew As Boolean = Me.DryMassInclCrew
                Dim stationindex As Integer = 1
                Dim crewindex As Integer = 0
                Dim indexLoadInCrew As Integer = 44
                Dim indexCrewWt As Integer = 127
                Dim indexStationName As Integer = 559
                Dim StationNameLn As Integer = 10
                ' GetCrewNumber reads two ASCII characters, so counts run from 0 to 99; blank or
                ' non-numeric text gives 0, and then no crew stations are built.
                StationNb = GetCrewNumber()
                If StationNb > 0 Then
                    ' Crew names are 10-byte ASCII fields at 559 + 10*crewindex: crewindex 0 reads
                    ' bytes 559 to 568, crewindex 1 reads 569 to 578. A blank name falls back to a
                    ' role label.
                    Name = System.Text.Encoding.ASCII.GetString(Me.Data, indexStationName + (StationNameLn * crewindex), 10).Replace(vbNullChar, "")
                    If String.IsNullOrEmpty(Name) Then
                        Name = "PIC"
                    End If
                    ' GetCrewStationArm gives 0.0 in every case, so every crew station gets arm
                    ' 0.0.
                    Station = New clsAcftStation(stationindex, Name, GetCrewStationArm(AcftCrewRole.Captain, Me.DryMassInclCrew), AcftstationType.Crew)
                    Station.MaxCrew = 1
                    Station.AddCrew(1, AcftCrewRole.Captain)
                    ' Crew weights are Singles at 127 + 44*crewindex, on the same 44-byte stride
                    ' as the passenger and luggage slots: captain at 127, copilot at 171, third
                    ' member at 215.
                    Station.WeightKg = BitConverter.ToSingle(Me.Data, indexCrewWt + (crewindex * indexLoadInCrew))
                    ' crewindex advances after each member, which keeps names and weights in step
                    ' with the order of creation.
                    crewindex += 1
                    pCrewStationsList.Add(Station)
                End If
                If StationNb > 1 Then
                    stationindex += 1
                    Name = System.Text.Encoding.ASCII.GetString(Me.Data, indexStationName + (StationNameLn * crewindex), 10).Replace(vbNullChar, "")
                    If String.IsNullOrEmpty(Name) Then
                        Name = "FO"
                    End If
                    Station = New clsAcftStation(stationindex, Name, GetCrewStationArm(AcftCrewRole.Copilot, Me.DryMassInclCrew), AcftstationType.Crew)
                    Station.MaxCrew = 1
                    Station.AddCrew(1, AcftCrewRole.Copilot)
                    Station.WeightKg = BitConverter.ToSingle(Me.Data, indexCrewWt + (crewindex * indexLoadInCrew))
                    crewindex += 1
                    pCrewStationsList.Add(Station)
                End If

                ' With 3 to 7 crew, count minus 2 cabin attendants are added; 7 gives captain,
                ' copilot and CA1 to CA5. The cap of 5 equals the largest value this branch can
                ' produce.
                If StationNb > 2 And StationNb < 8 Then
                    Dim index = StationNb - 2
                    If index > 5 Then index = 5
                    For i As Integer = 1 To index
                        stationindex += 1
                        Name = System.Text.Encoding.ASCII.GetString(Me.Data, indexStationName + (StationNameLn * crewindex), 10).Replace(vbNullChar, "")
                        If Name = String.Empty Then
                            Name = "CA" & i.ToString
                        End If
                        Station = New clsAcftStation(stationindex, Name, GetCrewStationArm(AcftCrewRole.CabinAttendant, Me.DryMassInclCrew), AcftstationType.Crew)
                        Station.MaxCrew = 1
                        Station.AddCrew(1, AcftCrewRole.CabinAttendant)
                        Station.WeightKg = BitConverter.ToSingle(Me.Data, indexCrewWt + (crewindex * indexLoadInCrew))
                        crewindex += 1
                        pCrewStationsList.Add(Station)
                    Next
                End If

                ' Counts of 8 and up skip the cabin-attendant branch and add count minus 7 other
                ' members. So 8 gives captain, copilot and ACM1 (three stations), and 10 gives
                ' captain, copilot and ACM1 to ACM3.
                If StationNb >= 8 Then
                    For i As Integer = 1 To StationNb - 7
                        ' Stops once crewindex reaches 20, so at most 18 other members follow the
                        ' captain and copilot. The last weight read is at 127 + 44*19 = 963 and
                        ' the last name at 559 + 10*19 = 749, both inside the record.
                        If crewindex >= 20 Then Exit For
                        stationindex += 1
                        Name = System.Text.Encoding.ASCII.GetString(Me.Data, indexStationName + (StationNameLn * crewindex), 10).Replace(vbNullChar, "")
                        If String.IsNullOrEmpty(Name) Then
                            Name = "ACM" & i.ToString
                        End If
                        Station = New clsAcftStation(stationindex, Name, GetCrewStationArm(AcftCrewRole.Other, Me.DryMassInclCrew), AcftstationType.Crew)
                        Station.MaxCrew = 1
                        Station.AddCrew(1, AcftCrewRole.Other)
                        Station.WeightKg = BitConverter.ToSingle(Me.Data, indexCrewWt + (crewindex * indexLoadInCrew))
                        crewindex += 1
                        pCrewStationsList.Add(Station)
                    Next
                End If

            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Every branch sets 0.0, whatever the role and whatever DryMassInclCrew is, so the result
    ''' never depends on either argument.
    ''' </summary>
    Private Function GetCrewStationArm(CrewRole As AcftCrewRole, DryMassInclCrew As Boolean) As Double
        Try
            Dim Arm As Double
            Select Case CrewRole
                Case AcftCrewRole.Captain
                    If DryMassInclCrew Then
                        Arm = 0.0  '37.5 Arm is already included in Aircraft Dry Arm
                    Else
                        Arm = 0.0
                    End If
                Case AcftCrewRole.Copilot
                    If DryMassInclCrew Then
                        Arm = 0.0  '71.8 Arm is already included in Aircraft Dry Arm
                    Else
                        Arm = 0.0
                    End If
                Case AcftCrewRole.CabinAttendant
                    If DryMassInclCrew Then
                        Arm = 0.0
                    Else
                        Arm = 0.0
                    End If
                Case AcftCrewRole.Other
                    If DryMassInclCrew Then
                        Arm = 0.0
                    Else
                        Arm = 0.0
                    End If
            End Select
            Return Arm
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Reads nine 44-byte slots from 99. Each slot holds an 8-byte name, a two-byte maximum
    ''' passenger count, a four-byte arm and a one-character priority. The luggage fields follow in
    ''' the same slot at 114, and a crew weight at 127.
    ''' </summary>
    Private Sub MakePaxStationsList()
        Dim indexStationName As Integer = 99
        Dim indexStationMaxPax As Integer = 107
        Dim indexStationArm As Integer = 109
        Dim indexStationPaxPriority As Integer = 113
        Dim MaxNumBytes As Integer = 8
        Dim MaxNumBytePaxMax As Integer = 2
        Dim MaxNumBytesArm As Integer = 4
        Dim MaxNumBytesPriority As Integer = 1
        Dim TempBytesName(MaxNumBytes - 1) As Byte
        Dim TempBytesPaxMax(MaxNumBytePaxMax - 1) As Byte
        Dim TempBytesArm(MaxNumBytesArm - 1) As Byte
        Dim TempBytesPriority(MaxNumBytesPriority - 1) As Byte
        Dim Station As clsAcftStation
        Dim StationName As String
        Dim StationMaxPax As Integer
        Dim StationArm As Double
        Dim StationPriority As String

        Try
            If pPaxStationsList.Count = 0 Then
                For StationNb As Integer = 1 To 9
                    ' Slot n starts at 99 + 44*(n-1): slot 1 at 99, slot 2 at 143, slot 9 at 451.
                    ' Each buffer is completely overwritten on every pass, so no clearing is
                    ' needed between slots.
                    Array.Copy(pData, indexStationName + (StationNb * 44 - 44), TempBytesName, 0, MaxNumBytes)
                    StationName = System.Text.Encoding.ASCII.GetString(TempBytesName).Replace(vbNullChar, "")

                    Array.Copy(pData, indexStationMaxPax + (StationNb * 44 - 44), TempBytesPaxMax, 0, MaxNumBytePaxMax)
                    StationMaxPax = ByteArrayToshort(TempBytesPaxMax)

                    Array.Copy(pData, indexStationArm + (StationNb * 44 - 44), TempBytesArm, 0, MaxNumBytesArm)
                    StationArm = ByteArrayToSingle(TempBytesArm)

                    Array.Copy(pData, indexStationPaxPriority + (StationNb * 44 - 44), TempBytesPriority, 0, MaxNumBytesPriority)
                    ' The priority byte becomes one character, or an empty string when the byte is
                    ' zero. That string later decides whether numeric or letter filling is used.
                    StationPriority = System.Text.Encoding.ASCII.GetString(TempBytesPriority).Replace(vbNullChar, "")

                    ' Slots with a maximum of zero or less are not stations. Kept stations keep
                    ' their slot number, so ids can skip numbers.
                    If StationMaxPax > 0 Then
                        ' Each station starts empty, with its maximum and priority. Its
                        ' PaxNbChanged event is routed to HandlePaxNbChanged.
                        Station = New clsAcftStation(StationNb, StationName, StationArm, AcftstationType.Passenger, StationMaxPax, StationPriority)
                        AddHandler Station.PaxNbChanged, AddressOf HandlePaxNbChanged
                        pPaxStationsList.Add(Station)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Same refresh pattern as HandleFuelChanged. The TotalPax setter sees an unchanged count, so
    ''' FillPaxFromTotalPax leaves the stations alone and only pTotalPax changes before PaxNbChanged
    ''' is raised.
    ''' </summary>
    Private Sub HandlePaxNbChanged()
        Try
            Me.TotalPax = Me.GetTotalPax
            RaiseEvent PaxNbChanged()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the luggage part of the nine 44-byte slots: a 5-byte name at 114, a four-byte maximum
    ''' load at 119 and a four-byte arm at 123, each plus 44*(n-1).
    ''' </summary>
    Private Sub MakeLuggageStationsList()
        Dim indexStationName As Integer = 114
        Dim indexStationMaxLoad As Integer = 119
        Dim indexStationArm As Integer = 123
        Dim MaxNumBytesName As Integer = 5
        Dim MaxNumBytesMaxLoad As Integer = 4
        Dim MaxNumBytesArm As Integer = 4
        Dim TempBytesName(MaxNumBytesName - 1) As Byte
        Dim TempBytesMaxLoad(MaxNumBytesMaxLoad - 1) As Byte
        Dim TempBytesArm(MaxNumBytesArm - 1) As Byte
        Dim Station As clsAcftStation
        Dim StationName As String
        Dim StationMaxWeight As Integer
        Dim StationArm As Double

        Try
            If pLuggageStationsList.Count = 0 Then
                For StationNb As Integer = 1 To 9
                    Array.Copy(pData, indexStationName + (StationNb * 44 - 44), TempBytesName, 0, MaxNumBytesName)
                    StationName = System.Text.Encoding.ASCII.GetString(TempBytesName).Replace(vbNullChar, "")

                    Array.Copy(pData, indexStationMaxLoad + (StationNb * 44 - 44), TempBytesMaxLoad, 0, MaxNumBytesMaxLoad)
                    ' The Single maximum is stored in an Integer, so it is rounded to a whole
                    ' number with ties going to even: 99.6 becomes 100, 2.5 becomes 2, and 0.4
                    ' becomes 0, which the check below then drops.
                    StationMaxWeight = ByteArrayToSingle(TempBytesMaxLoad)

                    Array.Copy(pData, indexStationArm + (StationNb * 44 - 44), TempBytesArm, 0, MaxNumBytesArm)
                    StationArm = ByteArrayToSingle(TempBytesArm)

                    If StationMaxWeight > 0 Then
                        ' Each station starts at 0.0 kg with the rounded maximum.
                        Station = New clsAcftStation(StationNb, StationName, StationArm, AcftstationType.Luggage, 0.0, StationMaxWeight)
                        AddHandler Station.WeightChanged, AddressOf HandleWeightChanged
                        pLuggageStationsList.Add(Station)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes pTotalWeight from the luggage sum. The TotalWeight setter sees an equal total and
    ''' does no redistribution.
    ''' </summary>
    Private Sub HandleWeightChanged()
        Try
            Me.TotalWeight = Me.GetTotalLuggage
            RaiseEvent WeightChanged()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
#Region "Weight & Balance Constants"
    ''' <summary>
    ''' Standard weights are Singles read directly at offsets 10 to 30 in steps of 4: male 10,
    ''' female 14, children 18, infant 22, adult 26, luggage 30. Unlike most getters here, these
    ''' have no Try wrapper.
    ''' </summary>
    Public Function GetMaleWeight() As Single
        Return BitConverter.ToSingle(pData, 10)
    End Function
    Public Function GetFemaleWeight() As Single
        Return BitConverter.ToSingle(pData, 14)
    End Function
    Public Function GetChildrenWeight() As Single
        Return BitConverter.ToSingle(pData, 18)
    End Function
    Public Function GetAdultWeight() As Single
        Return BitConverter.ToSingle(pData, 26)
    End Function
    Public Function GetInfantWeight() As Single
        Return BitConverter.ToSingle(pData, 22)
    End Function
    Public Function GetStandardLuggageWeight() As Single
        Return BitConverter.ToSingle(pData, 30)

    End Function
    ''' <summary>
    ''' Eight ASCII bytes at 56, with zero bytes removed and outer spaces trimmed; the female type
    ''' name is read the same way from 64.
    ''' </summary>
    Public Function GetMalePaxTypeName() As String
        Dim Index As Integer = 56
        Dim MaxNumBytes As Integer = 8
        Dim TempBytes(MaxNumBytes - 1) As Byte
        Dim Name As String

        Try
            Array.Copy(Me.Data, Index, TempBytes, 0, MaxNumBytes)
            Name = System.Text.Encoding.ASCII.GetString(TempBytes).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Name
    End Function
    Public Function GetFemalePaxTypeName() As String
        Dim Index As Integer = 64
        Dim MaxNumBytes As Integer = 8
        Dim TempBytes(MaxNumBytes - 1) As Byte
        Dim Name As String

        Try
            Array.Copy(Me.Data, Index, TempBytes, 0, MaxNumBytes)
            Name = System.Text.Encoding.ASCII.GetString(TempBytes).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Name
    End Function
#End Region
    ''' <summary>
    ''' Maps a configuration number to its AcftConfType. 1, 2, 3, 10 to 11, 18, 19 and 21 each have
    ''' a fixed type, 4 to 9 are user configurations, 12 to 17 depend on the cruise profile name,
    ''' and 24 to 26 are Erops/Etops. Any other number, such as 20, 22 or 23, leaves the previous
    ''' type in place.
    ''' </summary>
    Public Sub SetConfType(ConfNumber As Integer)
        Try
            Select Case ConfNumber 'if a configuration has no note (PPSData), then its type will be configured here
                Case 1
                    pType = AcftConfType.General
                Case 2
                    pType = AcftConfType.ATC
                Case 3
                    pType = AcftConfType.Basic
                Case 10, 11
                    pType = AcftConfType.Climb
                Case 18
                    pType = AcftConfType.DescentHolding
                Case 19
                    pType = AcftConfType.Takeoff
                Case 21
                    pType = AcftConfType.Landing
                Case 4 To 9
                    pType = AcftConfType.User
                Case 12 To 17
                    ' Numbers 12 to 17 become Erops/Etops when the cruise profile name contains
                    ' EROPS or ETOPS in any letter case, for example "Etops 120" after ToUpper;
                    ' otherwise they are Cruise.
                    If Me.GetCruiseProfileName Is Nothing Then
                        pType = AcftConfType.Cruise
                    ElseIf Me.GetCruiseProfileName.ToUpper.IndexOf("EROPS") >= 0 Or Me.GetCruiseProfileName.ToUpper.IndexOf("ETOPS") >= 0 Then
                        pType = AcftConfType.EropsEtops
                    Else
                        pType = AcftConfType.Cruise
                    End If
            End Select
            ' This check runs after the Select, and 24, 25 and 26 match no Case above, so this is
            ' the only assignment those numbers get.
            If ConfNumber > 23 And ConfNumber < 27 Then
                pType = AcftConfType.EropsEtops
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Call this only after SetConfType: it acts only when Type is already EropsEtops, and then
    ''' replaces Name with the cruise profile text from offset 12.
    ''' </summary>
    Public Sub SetEropsEtopsConfName(ConfNumber As Integer)
        Try
            If Me.Type = AcftConfType.EropsEtops Then
                Me.Name = Me.GetCruiseProfileName()
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Sub
#Region "Public Methods return configuration equipment items"
    ''' <summary>
    ''' Two ASCII bytes at 34 give the crew count: "2" followed by a zero byte gives 2, "12" gives
    ''' 12, and blank or non-numeric text gives 0.
    ''' </summary>
    Public Function GetCrewNumber() As Integer
        Dim Index As Integer = 34
        Dim MaxNumBytes As Integer = 2
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Crew As String
        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Crew = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "")
            If IsNumeric(Crew) Then Return CType(Crew, Integer)
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Twenty ASCII bytes at 36, with zero bytes removed and outer spaces trimmed; the text getters
    ''' below use the same decoding.
    ''' </summary>
    Public Function GetConfName() As String
        Dim Index As Integer = 36
        Dim MaxNumBytes As Integer = 20
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Name As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Name = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Name
    End Function

    ''' <summary>
    ''' Twenty bytes at 12; both SetConfType and SetEropsEtopsConfName use this text.
    ''' </summary>
    Public Function GetCruiseProfileName() As String
        Dim Index As Integer = 12
        Dim MaxNumBytes As Integer = 20
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Name As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Name = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Name
    End Function

    ''' <summary>
    ''' Builds the speed table on first use and then looks up the slot. Keys run from 1 to 10; any
    ''' other index makes the dictionary throw, and that comes back as a plain Exception.
    ''' </summary>
    Public Function GetSpeed(FlIndex As Integer) As Integer
        Try
            Call MakeSpeedList()
            Return SpeedList(FlIndex)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' The mass, fuel and index figures are four-byte Singles at fixed offsets in steps of 4: ramp
    ''' 0, takeoff 4, zero-fuel 8, landing 12, alternate fuel 16, comp fuel 20, index arm 24, index
    ''' frac 28, index 32.
    ''' </summary>
    Public Function GetRampMass() As Single
        Dim Index As Integer = 0
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim RampMass As Single


        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            RampMass = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return RampMass
    End Function
    Public Function GetMaxTakeoffMass() As Single
        Dim Index As Integer = 4
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim TakeoffMass As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            TakeoffMass = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return TakeoffMass
    End Function

    Public Function GetZeroFuelMass() As Single
        Dim Index As Integer = 8
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim ZeroFulMass As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            ZeroFulMass = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return ZeroFulMass
    End Function

    Public Function GetMaxLandingMass() As Single
        Dim Index As Integer = 12
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim LandingMass As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            LandingMass = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return LandingMass
    End Function

    Public Function GetMinAltFuel() As Single
        Dim Index As Integer = 16
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim AltFuelMass As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            AltFuelMass = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return AltFuelMass
    End Function

    Public Function GetCompFuel() As Single
        Dim Index As Integer = 20
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim CompFuel As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            CompFuel = ByteArrayToSingle(TmpArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return CompFuel
    End Function

    Public Function GetIndexArm() As Single
        Dim Index As Integer = 24
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim IndexArm As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            IndexArm = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return IndexArm
    End Function

    Public Function GetIndexFrac() As Single
        Dim Index As Integer = 28
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim IndexFrac As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            IndexFrac = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return IndexFrac
    End Function

    Public Function GetIndex() As Single
        Dim Index As Integer = 32
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Index1 As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Index1 = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Index1
    End Function

    ''' <summary>
    ''' Pantry is two ASCII bytes at 38 and ballast one byte at 40, both returned with zero bytes
    ''' removed and trimmed, so an unset field gives an empty string.
    ''' </summary>
    Public Function GetPantry() As String
        Dim Index As Integer = 38
        Dim MaxNumBytes As Integer = 2
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    Public Function GetBallast() As String
        Dim Index As Integer = 40
        Dim MaxNumBytes As Integer = 1
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    ''' <summary>
    ''' Fifteen ASCII bytes at 353, with zero bytes removed and outer spaces trimmed.
    ''' </summary>
    Public Function GetPhoneNb() As String
        Dim Index As Integer = 353
        Dim MaxNumBytes As Integer = 15
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim PhoneNb As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            PhoneNb = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return PhoneNb
    End Function

    ''' <summary>
    ''' One character at 160; it is empty when that byte is zero or a space.
    ''' </summary>
    Public Function GetRouteType() As String
        Dim Index As Integer = 160
        Dim MaxNumBytes As Integer = 1
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim RouteType As String


        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            RouteType = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return RouteType
    End Function

    ''' <summary>
    ''' A Single at 132.
    ''' </summary>
    Public Function GetCostPrHour() As Single
        Dim Index As Integer = 132
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim CostPrHour As Single

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            CostPrHour = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return CostPrHour
    End Function

    ''' <summary>
    ''' Builds a new station on every call from the dry arm and dry mass, so changes made to a
    ''' returned station are not kept by this configuration.
    ''' </summary>
    Public Function GetEmptyStation() As clsAcftStation
        Try
            Return New clsAcftStation(1, "Empty", GetDryArm(), AcftstationType.Empty, GetDryMass(), 0.0)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Reads the four bytes at offset 4 as a Single and widens it to Double, so the Single's
    ''' rounding carries over: a stored 0.1 comes back as about 0.10000000149.
    ''' </summary>
    Public Function GetDryArm() As Double
        Dim Index As Integer = 4
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim DryArm As Double

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            DryArm = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return DryArm
    End Function
    ''' <summary>
    ''' Four bytes at offset 0, widened from Single in the same way as in GetDryArm.
    ''' </summary>
    Public Function GetDryMass() As Double
        Dim Index As Integer = 0
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim DryMass As Double

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            DryMass = ByteArrayToSingle(TmpArr)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return DryMass
    End Function
    ''' <summary>
    ''' Builds the arm limits on the first call and returns the cached list itself, so changes a
    ''' caller makes to it persist.
    ''' </summary>
    Public Function GetArmsLimits() As List(Of clsAcftArmLimit)
        Try
            Call MakeArmsLimitList()
            Return pArmsLimitList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Function
    ''' <summary>
    ''' Builds the fuel stations if needed. GetTotalFuel, GetMaxFuel and a TotalFuel assignment read
    ''' the cached list without building it, so this (or GetStations) has to run first.
    ''' </summary>
    Public Function GetFuelStations() As List(Of clsAcftStation)
        Try
            Call MakeFuelStationsList()
            Return pFuelStationsList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Function
    ''' <summary>
    ''' Sums the weights of the cached stations; the result is 0.0 when no fuel station has been
    ''' built or loaded.
    ''' </summary>
    Public Function GetTotalFuel() As Double
        Dim TotalFuel As Double = 0.0
        Try
            If Not pFuelStationsList Is Nothing Then
                If pFuelStationsList.Count > 0 Then
                    For Each Fuel In pFuelStationsList
                        TotalFuel += Fuel.WeightKg
                    Next
                End If
            End If
            Return TotalFuel
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetMaxFuel() As Double
        Dim FuelMaxTotal As Double = 0.0
        Try
            If Not pFuelStationsList Is Nothing Then
                If pFuelStationsList.Count > 0 Then
                    For Each Fuelstation In pFuelStationsList
                        FuelMaxTotal += Fuelstation.MaxWeightKg
                    Next
                End If
            End If
            Return FuelMaxTotal
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Builds the crew stations on the first call. GetTotalCrew and GetTotalCrewWeight read the
    ''' cached list and return 0 until this has run.
    ''' </summary>
    Public Function GetCrewStations() As List(Of clsAcftStation)
        Try
            Call MakeCrewStationsList()
            Return pCrewStationsList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Adds up each station's ActualCrewNb, so it counts the crew placed on stations rather than
    ''' reading the count field from the record.
    ''' </summary>
    Public Function GetTotalCrew() As Integer
        Dim TotalCrew As Integer = 0
        Try
            If Not pCrewStationsList Is Nothing Then
                If pCrewStationsList.Count > 0 Then
                    For Each Crew In pCrewStationsList
                        TotalCrew += Crew.ActualCrewNb
                    Next
                End If
            End If
            Return TotalCrew
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetTotalCrewWeight() As Double
        Dim TotalCrewWeight As Double = 0.0
        Try
            If Not pCrewStationsList Is Nothing Then
                If pCrewStationsList.Count > 0 Then
                    For Each Crew In pCrewStationsList
                        TotalCrewWeight += Crew.WeightKg
                    Next
                End If
            End If
            Return TotalCrewWeight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetPaxStations() As List(Of clsAcftStation)
        Try
            Call MakePaxStationsList()
            Return pPaxStationsList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Counts passenger entries across the stations one by one. The public TotalPax property
    ''' returns the cached pTotalPax instead of calling this.
    ''' </summary>
    Private Function GetTotalPax() As Integer
        Dim TotalPax As Integer = 0
        Try
            If Not pPaxStationsList Is Nothing Then
                If pPaxStationsList.Count > 0 Then
                    For Each Station In pPaxStationsList
                        If Not Station.PaxList Is Nothing Then
                            If Station.PaxList.Count > 0 Then
                                For Each Pax In Station.PaxList
                                    TotalPax += 1
                                Next
                            End If
                        End If
                    Next
                End If
            End If
            Return TotalPax
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Sums each passenger station's WeightKg, so the result reflects whatever weight each station
    ''' reports for its occupants.
    ''' </summary>
    Public Function GetTotalPaxWeight() As Double
        Dim TotalPaxWeight As Double = 0.0
        Try
            If Not pPaxStationsList Is Nothing Then
                If pPaxStationsList.Count > 0 Then
                    For Each Pax In pPaxStationsList
                        TotalPaxWeight += Pax.WeightKg
                    Next
                End If
            End If
            Return TotalPaxWeight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetLuggageStations() As List(Of clsAcftStation)
        Try
            Call MakeLuggageStationsList()
            Return pLuggageStationsList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Sum of the luggage station weights; HandleWeightChanged uses it, and so does the no-change
    ''' test in FillLuggageFromTotalLuggage.
    ''' </summary>
    Public Function GetTotalLuggage() As Double
        Dim TotalLuggageWeight As Double = 0.0
        Try
            If Not pLuggageStationsList Is Nothing Then
                If pLuggageStationsList.Count > 0 Then
                    For Each Luggage In pLuggageStationsList
                        TotalLuggageWeight += Luggage.WeightKg
                    Next
                End If
            End If
            Return TotalLuggageWeight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Dispatches by station type. Empty gets a new one-item list built as in GetEmptyStation, the
    ''' other listed types get this object's cached list (built on demand), and any other value
    ''' gives a new empty list.
    ''' </summary>
    Public Function GetStations(Type As AcftstationType) As List(Of clsAcftStation)
        Dim Stations As New List(Of clsAcftstation)

        Try
            Select Case Type
                Case AcftstationType.Empty
                    Stations.Add(New clsAcftStation(1, "Empty", GetDryArm(), AcftstationType.Empty, GetDryMass(), 0.0))
                Case AcftstationType.Fuel
                    Stations = Me.GetFuelStations
                Case AcftstationType.Crew
                    Stations = Me.GetCrewStations
                Case AcftstationType.Passenger
                    Stations = Me.GetPaxStations
                Case AcftstationType.Luggage
                    Stations = Me.GetLuggageStations
            End Select
            Return Stations
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Four ASCII characters at 186 parsed as a number: "180" gives 180, blank gives 0, non-numeric
    ''' text such as "18A" gives 0, and a decimal like "1.5" is rounded by CType to 2.
    ''' </summary>
    Public Function GetEROPSDistNM() As Integer
        Dim Index As Integer = 186
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Dist As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Dist = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()
            If Dist = "" Then Return 0
            If IsNumeric(Dist) Then Return CType(Dist, Integer)
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Parsed the same way as GetEROPSDistNM, from four bytes at 190.
    ''' </summary>
    Public Function GetEROPSMins() As Integer
        Dim Index As Integer = 190
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Mins As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Mins = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

            If Mins = "" Then Return 0
            If IsNumeric(Mins) Then Return CType(Mins, Integer)
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Function
    ''' <summary>
    ''' Parsed the same way, from five bytes at 194, so values up to 99999 fit.
    ''' </summary>
    Public Function GetMinAltRwyLength() As Integer
        Dim Index As Integer = 194
        Dim MaxNumBytes As Integer = 5
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim RwyLength As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            RwyLength = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

            If RwyLength = "" Then Return 0
            If IsNumeric(RwyLength) Then Return CType(RwyLength, Integer)
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
#End Region

#Region "PPS Config"
    ''' <summary>
    ''' Text fields decoded as ASCII with zero bytes removed and trimmed: PPS name 30 bytes at 226,
    ''' engine types 30 at 257, name 20 at 99, tail number 12 at 212.
    ''' </summary>
    Public Function GetPPSName() As String
        Dim Index As Integer = 226
        Dim MaxNumBytes As Integer = 30
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim PPSName As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            PPSName = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return PPSName
    End Function
    Public Function GetEngineTypes() As String
        Dim Index As Integer = 257
        Dim MaxNumBytes As Integer = 30
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim EngineType As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            EngineType = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return EngineType
    End Function
    Public Function GetName() As String
        Dim Index As Integer = 99
        Dim MaxNumBytes As Integer = 20
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Name As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Name = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Name
    End Function
    Public Function GetTailnumber() As String
        Dim Index As Integer = 212
        Dim MaxNumBytes As Integer = 12
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Tailnumber As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Tailnumber = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Tailnumber
    End Function
#End Region

#Region "clsDep - BfsPlan"
#Region "Header"
    ''' <summary>
    ''' Header fields: ident is seven bytes at 0, rules one byte at 7 and TOF one byte at 8, each
    ''' decoded as trimmed ASCII.
    ''' </summary>
    Public Function GetIdent() As String
        Dim Index As Integer = 0
        Dim MaxNumBytes As Integer = 7
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    Public Function GetTOF() As String
        Dim Index As Integer = 8
        Dim MaxNumBytes As Integer = 1
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    Public Function GetRules() As String
        Dim Index As Integer = 7
        Dim MaxNumBytes As Integer = 1
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function
#End Region

#Region "General Aircraft Info"
    ''' <summary>
    ''' Joins up to four 54-byte text fields with single spaces in the order PPS, destination,
    ''' departure, remarks. Empty fields are skipped, so with only PPS "X" and departure "Y" the
    ''' result is "X Y".
    ''' </summary>
    Public Function GetOtherInfo() As String
        'AcftClass & WTCX already included in ACType & WTC
        Dim MaxNumBytes As Integer = 54
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim PPS, Remarks, DepAdsName, DestAdsName As String
        Dim sb As New System.Text.StringBuilder
        Dim iIndex As Integer = 0

        Try
            'Equip, indexSSR, Surv, Jacket, Ding Option & Cover are found in PPS Config
            'For 1004, 1027 & 1453 PPS is in record 74. These fields are in record 78
            'Note that Remarks appear in record 30
            iIndex = 74 + (0 * MaxNumBytes)
            ' The first three fields sit in consecutive 54-byte blocks from 74: PPS at 74,
            ' departure at 128, destination at 236. The block at 182 is not read.
            Array.Copy(pData, iIndex, TmpArr, 0, MaxNumBytes)
            PPS = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()
            PPS = PPS.Replace(vbNullChar, "").Trim()
            Array.Clear(TmpArr, 0, TmpArr.Length)

            iIndex = 74 + (1 * MaxNumBytes)
            Array.Copy(pData, iIndex, TmpArr, 0, MaxNumBytes)
            DepAdsName = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()
            DepAdsName = DepAdsName.Replace(vbNullChar, "").Trim()
            Array.Clear(TmpArr, 0, TmpArr.Length)

            iIndex = 74 + (3 * MaxNumBytes)
            Array.Copy(pData, iIndex, TmpArr, 0, MaxNumBytes)
            DestAdsName = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()
            DestAdsName = DestAdsName.Replace(vbNullChar, "").Trim()
            Array.Clear(TmpArr, 0, TmpArr.Length)

            ' Remarks come from a separate 54-byte block at 480.
            iIndex = 480  'BfsRec30
            Array.Copy(pData, iIndex, TmpArr, 0, MaxNumBytes)
            Remarks = System.Text.Encoding.ASCII.GetString(TmpArr)
            Remarks = Remarks.Replace(vbNullChar, "").Trim()

            If Not String.IsNullOrEmpty(PPS) Then
                sb.AppendFormat("{0}", PPS)
            End If
            If Not String.IsNullOrEmpty(DestAdsName) Then
                sb.AppendFormat(" {0}", DestAdsName)
            End If
            If Not String.IsNullOrEmpty(DepAdsName) Then
                sb.AppendFormat(" {0}", DepAdsName)
            End If
            If Not String.IsNullOrEmpty(Remarks) Then
                sb.AppendFormat(" {0}", Remarks)
            End If
            ' The final Trim removes the leading space left when PPS is empty, so " D" becomes
            ' "D".
            Return sb.ToString.Trim()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function


    ''' <summary>
    ''' General aircraft fields are short ASCII fields at fixed offsets, with zero bytes removed and
    ''' trimmed: type 4 bytes at 9, WTC 1 at 13, radio 3 at 27, surv 4 at 30, jacket 4 at 34, ding 2
    ''' at 38, cap 3 at 40, cover 1 at 43, ding colour 10 at 44, aircraft colour 20 at 54.
    ''' </summary>
    Public Function GetACType() As String
        Dim Index As Integer = 9
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function
    Public Function GetWTC() As String
        'AcftClass & WTCX already included in ACType & WTC
        Dim Index As Integer = 13
        Dim MaxNumBytes As Integer = 1
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    ''' <summary>
    ''' Uses the 60-byte field at 420 when it has text, and otherwise falls back to 12 bytes at 14.
    ''' </summary>
    Public Function GetEquip() As String
        'Equip, indexSSR, Surv, Jacket, Ding Option & Cover are found in PPS Config
        Dim index As Integer = 420 'BfsRec70
        Dim MaxNumBytes As Integer = 60
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim v As String

        Try
            Array.Copy(pData, index, TmpArr, 0, MaxNumBytes)
            v = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()
            If String.IsNullOrEmpty(v) Then
                ' Only the first 12 bytes are overwritten. The other 48 still hold the first read,
                ' which decoded to nothing but zero bytes and whitespace, so after null removal
                ' and Trim they add nothing.
                Array.Copy(pData, 14, TmpArr, 0, 12)
                v = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()
            End If
            Return v
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Uses 20 bytes at 400, or else the single byte at 26. As in GetEquip, the 19 untouched bytes
    ''' were blank and disappear in the trim.
    ''' </summary>
    Public Function GetSSR() As String
        'Equip, indexSSR, Surv, Jacket, Ding Option & Cover are found in PPS Config
        Dim index As Integer = 400 'BfsRec70
        Dim MaxNumBytes As Integer = 20
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim v As String

        Try
            Array.Copy(pData, index, TmpArr, 0, MaxNumBytes)
            v = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()
            If String.IsNullOrEmpty(v) Then
                Array.Copy(pData, 26, TmpArr, 0, 1)
                v = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()
            End If
            Return v
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetRadio() As String
        Dim Index As Integer = 27
        Dim MaxNumBytes As Integer = 3
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    Public Function GetSurv() As String
        'Equip, indexSSR, Surv, Jacket, Ding Option & Cover are found in PPS Config
        Dim Index As Integer = 30
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    Public Function GetJacket() As String
        'Equip, indexSSR, Surv, Jacket, Ding Option & Cover are found in PPS Config
        Dim Index As Integer = 34
        Dim MaxNumBytes As Integer = 4
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    Public Function GetDing() As String
        'Equip, indexSSR, Surv, Jacket, Ding Option & Cover are found in PPS Config
        Dim Index As Integer = 38
        Dim MaxNumBytes As Integer = 2
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function
    Public Function GetCap() As String
        Dim Index As Integer = 40
        Dim MaxNumBytes As Integer = 3
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    Public Function GetCover() As String
        'Equip, indexSSR, Surv, Jacket, Ding Option & Cover are found in PPS Config
        Dim Index As Integer = 43
        Dim MaxNumBytes As Integer = 1
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function
    Public Function GetDingColour() As String
        Dim Index As Integer = 44
        Dim MaxNumBytes As Integer = 10
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

    Public Function GetAcftColour() As String
        Dim Index As Integer = 54
        Dim MaxNumBytes As Integer = 20
        Dim TmpArr(MaxNumBytes - 1) As Byte
        Dim Value As String

        Try
            Array.Copy(pData, Index, TmpArr, 0, MaxNumBytes)
            Value = System.Text.Encoding.ASCII.GetString(TmpArr).Replace(vbNullChar, "").Trim()

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return Value
    End Function

#End Region
#End Region

    Public Function GetArmsLimitList() As List(Of clsAcftArmLimit)
        Try
            Return GetArmsLimits()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Redistributes passengers only when the requested count differs from the current station
    ''' total. The stations' priority markers pick the strategy: numeric, letter, or
    ''' FillPaxFromTotalPaxByBestCG when neither applies. The catch-all here wraps any failure,
    ''' TotalPaxExceededException included, in a plain Exception.
    ''' </summary>
    Public Sub FillPaxFromTotalPax(TotalPax As Integer)
        Try
            If TotalPax <> GetTotalPax() Then
                If UsePriorityToFillPaxStations() = 1 Then
                    FillPaxFromTotalPaxByNumberPriority(TotalPax)
                ElseIf UsePriorityToFillPaxStations() = 2 Then
                    FillPaxFromTotalPaxByLetterPriority(TotalPax)
                Else
                    FillPaxFromTotalPaxByBestCG(TotalPax)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The first station with a non-blank priority decides: numeric text gives 1, a first character
    ''' from A to Z gives 2, and anything else is passed over. For example, "", "b", "C" gives 2,
    ''' because "b" (code 98) is skipped. If every priority is blank, the result is 0.
    ''' </summary>
    Private Function UsePriorityToFillPaxStations() As Integer
        Try
            Dim PaxStationsList As List(Of clsAcftStation) = GetpaxStations()
            Dim Result As Integer
            For Each Station In PaxStationsList
                If Not Station.PaxPriority = "" Then
                    If IsNumeric(Station.PaxPriority) Then
                        Result = 1
                        Exit For
                    ElseIf Station.PaxPriority.Length >= 1 Then
                        If Asc(Station.PaxPriority.Substring(0, 1)) >= 65 And Asc(Station.PaxPriority.Substring(0, 1)) <= 90 Then
                            Result = 2
                            Exit For
                        End If
                    End If
                End If
            Next
            Return Result
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Sub FillPaxFromTotalPaxByBestCG(TotalPax As Integer)

    End Sub
    ''' <summary>
    ''' Fills stations in priority order, each up to its maximum until the count runs out: maxima 4,
    ''' 6, 2 with 7 passengers give 4, 3, 0. A count above the summed maxima throws before any
    ''' station changes.
    ''' </summary>
    Public Sub FillPaxFromTotalPaxByNumberPriority(TotalPax As Integer)
        Try
            If TotalPax <> GetTotalPax() Then
                Dim PaxStationsList As List(Of clsAcftStation) = OrderByPaxNumberPriority(GetPaxStations)
                Dim MaxTotalPaxNumber As Integer
                For Each Station In PaxStationsList
                    MaxTotalPaxNumber += Station.MaxPax
                Next
                If TotalPax > MaxTotalPaxNumber Then Throw New TotalPaxExceededException
                Dim RemainingPax As Integer = TotalPax
                For Each Station In PaxStationsList
                    ' Station events are off while a station is rewritten, so HandlePaxNbChanged
                    ' does not run for each station. When the TotalPax setter is the caller, it
                    ' stores the final count afterwards.
                    Station.RaisePaxNbChangedEvent = False
                    ' Every station is cleared, including those after the count is used up, so
                    ' none keeps earlier passengers.
                    Station.ClearPax()
                    If RemainingPax > 0 Then
                        If RemainingPax >= Station.MaxPax Then
                            Station.UpdatePax(Station.MaxPax)
                            RemainingPax -= Station.MaxPax
                        Else
                            Station.UpdatePax(RemainingPax)
                            RemainingPax = 0
                        End If

                    End If
                    Station.RaisePaxNbChangedEvent = True
                Next
            End If
        Catch ex As TotalPaxExceededException
            ' Rethrown under its own type so that direct callers can catch it; other failures
            ' become plain Exceptions in the next handler.
            Throw New TotalPaxExceededException(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Gives each station in letter order an even share and carries any shortfall forward. The
    ''' share is TotalPax \ station count, divided down. For example, 7 over 3 stations gives 2
    ''' with 1 left in RemainingPaxin, and 8 over 3 gives 2 with 2 left. A station whose MaxPax is at or below the share is filled
    ''' to MaxPax, and the unused part of its share goes to RemainingPaxin.
    ''' </summary>
    Public Sub FillPaxFromTotalPaxByLetterPriority(TotalPax As Integer)
        Try
            If TotalPax <> GetTotalPax() Then
                Dim PaxStationsList As List(Of clsAcftStation) = OrderByPaxLetterPriority(GetpaxStations)
                Dim MaxTotalPaxNumber As Integer
                For Each Station In PaxStationsList
                    MaxTotalPaxNumber += Station.MaxPax
                Next
                If TotalPax > MaxTotalPaxNumber Then Throw New TotalPaxExceededException
                ' TotalAvailablePax counts the passengers still to be placed. RemainingPaxin is
                ' the pool of unused share that later stations with spare room can absorb.
                Dim TotalAvailablePax As Integer = TotalPax
                Dim WeightUnitPerStation As Integer
                Dim RemainingPaxin As Integer
                WeightUnitPerStation = TotalPax \ PaxStationsList.Count
                If WeightUnitPerStation * PaxStationsList.Count < TotalPax Then RemainingPaxin = TotalPax - WeightUnitPerStation * PaxStationsList.Count

                ' Example with stations A (max 2), B (max 5), C (max 5) and 10 passengers: the
                ' share is 3 and the pool 1. A is filled to 2 and the pool grows to 2; B takes 3
                ' and then the pool of 2 fits, giving 5; C takes 3, so 2 + 5 + 3 = 10.
                For Each Station In PaxStationsList
                    Station.RaisePaxNbChangedEvent = False
                    Station.ClearPax()
                    If TotalAvailablePax > 0 Then
                        If WeightUnitPerStation >= Station.MaxPax Then
                            If TotalAvailablePax >= Station.MaxPax Then
                                Station.UpdatePax(Station.MaxPax)
                                TotalAvailablePax -= Station.MaxPax
                                RemainingPaxin += WeightUnitPerStation - Station.MaxPax
                            Else
                                Station.UpdatePax(TotalAvailablePax)
                                TotalAvailablePax = 0
                            End If
                        Else
                            Station.UpdatePax(WeightUnitPerStation)
                            TotalAvailablePax = TotalAvailablePax - WeightUnitPerStation
                            If RemainingPaxin > 0 Then
                                ' When share plus pool would overflow this station, it is topped
                                ' up to its maximum as long as enough passengers remain, and the
                                ' pool shrinks by the extra it took. Otherwise the whole pool goes
                                ' to this station.
                                If RemainingPaxin + WeightUnitPerStation > Station.MaxPax Then
                                    If TotalAvailablePax >= Station.MaxPax - WeightUnitPerStation Then
                                        Station.UpdatePax(Station.MaxPax)
                                        TotalAvailablePax = TotalAvailablePax - (Station.MaxPax - WeightUnitPerStation)
                                        RemainingPaxin = RemainingPaxin - (Station.MaxPax - WeightUnitPerStation)
                                    ElseIf TotalAvailablePax >= Station.MaxPax Then
                                        Station.UpdatePax(Station.MaxPax)
                                        TotalAvailablePax = TotalAvailablePax - Station.MaxPax
                                        RemainingPaxin += WeightUnitPerStation
                                    Else
                                        If TotalAvailablePax >= WeightUnitPerStation Then
                                            Station.UpdatePax(Station.PaxNb + WeightUnitPerStation)
                                            TotalAvailablePax = TotalAvailablePax - WeightUnitPerStation
                                        End If
                                    End If
                                Else
                                    Station.UpdatePax(Station.PaxNb + RemainingPaxin)
                                    TotalAvailablePax = TotalAvailablePax - RemainingPaxin
                                    RemainingPaxin = 0
                                End If

                            End If
                        End If
                    End If
                    Station.RaisePaxNbChangedEvent = True
                Next
            End If
        Catch ex As TotalPaxExceededException
            Throw New TotalPaxExceededException(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' SortedList keys must be unique. Two stations with the same number make Add throw
    ''' ArgumentException, which surfaces as a plain Exception. A one-byte record field allows the
    ''' digits 0 to 9, so each digit can be used by at most one station. Stations with blank or
    ''' non-numeric priorities follow the sorted ones in list order.
    ''' </summary>
    Private Function OrderByPaxNumberPriority(PaxStationList As List(Of clsAcftStation)) As List(Of clsAcftStation)
        Try
            Dim SortedStationList As New SortedList(Of Integer, clsAcftstation)
            Dim NoPriorityStations As New List(Of clsAcftStation)
            For Each Station In PaxStationList
                If Not Station.PaxPriority = "" Then
                    If IsNumeric(Station.PaxPriority) Then
                        SortedStationList.Add(CInt(Station.PaxPriority), Station)
                    Else
                        NoPriorityStations.Add(Station)
                    End If
                Else
                    NoPriorityStations.Add(Station)
                End If
            Next
            ' SortedList values come out in ascending key order, so priorities 3, 1, 2 give the
            ' stations with 1, 2, 3, followed by the unprioritised ones.
            Dim OrderedStations As New List(Of clsAcftstation)(SortedStationList.Values)
            OrderedStations.AddRange(NoPriorityStations)
            Return OrderedStations
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Orders stations by the first character of the priority under the default string comparer,
    ''' with blank priorities keyed as "Z". Keys must be unique: two blank stations, or a blank one
    ''' and one marked Z, make Add throw, and that comes back as a plain Exception.
    ''' </summary>
    Private Function OrderByPaxLetterPriority(PaxStationList As List(Of clsAcftStation)) As List(Of clsAcftStation)
        Try
            Dim SortedStationList As New SortedList(Of String, clsAcftstation)
            For Each Station In PaxStationList
                If Not Station.PaxPriority = "" Then
                    If Station.PaxPriority.Length >= 1 Then
                        SortedStationList.Add(Station.PaxPriority.Substring(0, 1), Station)
                    Else
                        SortedStationList.Add("Z", Station)
                    End If
                Else
                    SortedStationList.Add("Z", Station)
                End If
            Next
            Return New List(Of clsAcftstation)(SortedStationList.Values)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Spreads a luggage total over the cached luggage stations in list order, using the same
    ''' even-share-and-pool scheme as the letter-priority passenger fill, in kilograms. It reads
    ''' pLuggageStationsList directly, so if no luggage stations have been built, any positive total
    ''' exceeds the zero capacity and throws TotalLuggageExceededException.
    ''' </summary>
    Public Sub FillLuggageFromTotalLuggage(TotalLuggage As Double)
        Try
            If TotalLuggage <> GetTotalLuggage() Then
                Dim LuggageStationsList As List(Of clsAcftStation) = pLuggageStationsList
                Dim WeightUnitPerStation As Double
                Dim MaxTotalWeight As Double
                For Each Station In LuggageStationsList
                    MaxTotalWeight += Station.MaxWeightKg
                Next
                If TotalLuggage > MaxTotalWeight Then Throw New TotalLuggageExceededException
                Dim TotalAvailableWeight As Double = TotalLuggage
                Dim RemainingWeight As Double
                ' The share is truncated to two decimals, and the pool takes the rest rounded to
                ' hundredths: 100 kg over 3 stations gives 33.33 each and a pool of 0.01.
                WeightUnitPerStation = CInt(Fix(TotalLuggage / LuggageStationsList.Count * 100)) / 100
                If WeightUnitPerStation * LuggageStationsList.Count < TotalLuggage Then RemainingWeight = CInt((TotalLuggage - (WeightUnitPerStation * LuggageStationsList.Count)) * 100) / 100
                ' Example with maxima 20, 50, 50 and 100 kg: the first station gets 20 and the
                ' pool rises to 13.34; the second gets 33.33 plus the pool, 46.67; the third gets
                ' 33.33.
                For Each Station In LuggageStationsList
                    ' Events are off during the rewrite, so HandleWeightChanged does not run for
                    ' every AddWeight. When the TotalWeight setter is the caller, it caches the
                    ' total afterwards.
                    Station.RaiseWeightChangedEvent = False
                    Station.ClearWeight()
                    If TotalAvailableWeight > 0 Then
                        If WeightUnitPerStation >= Station.MaxWeightKg Then
                            If TotalAvailableWeight >= Station.MaxWeightKg Then
                                Station.AddWeight(Station.MaxWeightKg)
                                TotalAvailableWeight -= Station.MaxWeightKg
                                RemainingWeight += WeightUnitPerStation - Station.MaxWeightKg
                            Else
                                Station.AddWeight(TotalAvailableWeight)
                                TotalAvailableWeight = 0
                            End If
                        Else
                            Station.AddWeight(WeightUnitPerStation)
                            TotalAvailableWeight -= WeightUnitPerStation
                            If RemainingWeight > 0 Then
                                If RemainingWeight + WeightUnitPerStation > Station.MaxWeightKg Then
                                    If TotalAvailableWeight >= Station.MaxWeightKg - WeightUnitPerStation Then
                                        ' Adds only the gap up to the maximum, because the share
                                        ' has already been added.
                                        Station.AddWeight(Station.MaxWeightKg - WeightUnitPerStation)
                                        TotalAvailableWeight -= Station.MaxWeightKg - WeightUnitPerStation
                                        RemainingWeight -= Station.MaxWeightKg - WeightUnitPerStation
                                    ElseIf TotalAvailableWeight >= Station.MaxWeightKg Then
                                        Station.AddWeight(Station.MaxWeightKg)
                                        TotalAvailableWeight -= Station.MaxWeightKg
                                        RemainingWeight += WeightUnitPerStation
                                    Else
                                        If TotalAvailableWeight >= WeightUnitPerStation Then
                                            Station.AddWeight(WeightUnitPerStation)
                                            TotalAvailableWeight -= WeightUnitPerStation
                                        End If
                                    End If

                                Else
                                    Station.AddWeight(RemainingWeight)
                                    TotalAvailableWeight -= RemainingWeight
                                    RemainingWeight = 0.0
                                End If
                            End If
                        End If
                    End If
                    Station.RaiseWeightChangedEvent = True
                Next

            End If
        Catch ex As TotalLuggageExceededException
            ' Rethrown under its own type so that TotalWeight callers can catch a capacity breach
            ' specifically.
            Throw New TotalLuggageExceededException(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Loads fuel stations in list order, each up to its maximum before the next: maxima 500 and
    ''' 300 with 650 kg give 500 and 150. Both checks run before any station is cleared, so a
    ''' refused total leaves the loaded fuel as it was.
    ''' </summary>
    Public Sub FillFuelFromTotalFuel(TotalFuel As Double)
        Try
            If TotalFuel <> GetTotalFuel() Then
                Dim FuelStationsList As List(Of clsAcftStation) = pFuelStationsList
                Dim MaxTotalFuelKg As Decimal
                For Each Fuelstation In FuelStationsList
                    MaxTotalFuelKg += Fuelstation.MaxWeightKg
                Next
                If TotalFuel > MaxTotalFuelKg Then Throw New TotalFuelWeightExceededException
                If TotalFuel < Me.MinReqFuel Then Throw New TotalFuelWeightLessThanMinReqException
                Dim RemainingFuel As Decimal = TotalFuel
                For Each Fuelstation In FuelStationsList
                    ' Unlike the passenger and luggage fills, this loop leaves station events
                    ' switched on.
                    Fuelstation.ClearWeight()
                    If RemainingFuel > 0 Then
                        If RemainingFuel >= Fuelstation.MaxWeightKg Then
                            Fuelstation.AddWeight(Fuelstation.MaxWeightKg)
                            RemainingFuel -= Fuelstation.MaxWeightKg
                        Else
                            Fuelstation.AddWeight(RemainingFuel)
                            RemainingFuel = 0
                        End If
                    End If
                Next
            End If
        Catch ex As TotalFuelWeightLessThanMinReqException
            ' Both fuel exceptions pass through unchanged so that callers can catch them by type;
            ' any other failure becomes a plain Exception.
            Throw ex
        Catch ex As TotalFuelWeightExceededException
            Throw ex
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Sum of MaxPax over the cached passenger stations, 0 before GetPaxStations has built them;
    ''' SetPaxCategory uses it as the capacity limit.
    ''' </summary>
    Public Function GetMaxPax() As Integer
        Dim MaximumPax As Integer = 0
        Try
            If Not pPaxStationsList Is Nothing Then
                If pPaxStationsList.Count > 0 Then
                    For Each Station In pPaxStationsList
                        MaximumPax += Station.MaxPax
                    Next
                End If
            End If
            Return MaximumPax
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Sum of the luggage station maxima; it stays 0 until GetLuggageStations has built the
    ''' stations.
    ''' </summary>
    Public Function GetMaxLuggage() As Double
        Dim MaxLuggageWeight As Double = 0.0
        Try
            If Not pLuggageStationsList Is Nothing Then
                If pLuggageStationsList.Count > 0 Then
                    For Each Luggage In pLuggageStationsList
                        MaxLuggageWeight += Luggage.MaxWeightKg
                    Next
                End If
            End If
            Return MaxLuggageWeight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
#Region "Getting Categories"
    ''' <summary>
    ''' Counts passengers by type into four categories, returned in the order adult, female, child,
    ''' infant. Any type other than female or child, male included, is counted as adult. Infants
    ''' come from each station's InfantsPax rather than from its passenger list.
    ''' </summary>
    Public Function GetPaxCategories() As List(Of clsPaxCategory)
        Dim PaxCategoryList As New List(Of clsPaxCategory)
        Dim Adult As New clsPaxCategory(PersonType.Adult)
        Dim Female As New clsPaxCategory(PersonType.Female)
        Dim Children As New clsPaxCategory(PersonType.Child)
        Dim Infant As New clsPaxCategory(PersonType.Infant)
        Try
            For Each Station In GetPaxStations()
                If Not Station.PaxList Is Nothing Then
                    For Each Pax In Station.PaxList
                        Select Case Pax.Type
                            Case PersonType.Adult
                                Adult.Number += 1
                            Case PersonType.Female
                                Female.Number += 1
                            Case PersonType.Child
                                Children.Number += 1
                            Case Else
                                Adult.Number += 1
                        End Select
                    Next
                End If
                Infant.Number += Station.InfantsPax
            Next

            PaxCategoryList.Add(Adult)
            PaxCategoryList.Add(Female)
            PaxCategoryList.Add(Children)
            PaxCategoryList.Add(Infant)
            Return PaxCategoryList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Function
    Public Function GetAdultPax() As Integer
        Dim TotalAdultPax As Integer = 0
        Try
            For Each Station In GetPaxStations()
                TotalAdultPax += Station.AdultPax
            Next
            Return TotalAdultPax
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Sub SetAdultPax(Value As Integer)
        Try
            SetPaxCategory(PersonType.Adult, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Function GetMalePax() As Integer
        Dim MalePax As Integer = 0
        Try
            For Each Station In GetPaxStations()
                MalePax += Station.MalePax
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return MalePax
    End Function
    Public Sub SetMalePax(Value As Integer)
        Try
            ' Turning every current male back into an adult first makes the value absolute: with 3
            ' males, SetMalePax(2) leaves 2 males and one more adult.
            RemoveAllPax(PersonType.Male)
            SetPaxCategory(PersonType.Male, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetFemalePax() As Integer
        Dim FemalePax As Integer = 0
        Try
            For Each Station In GetPaxStations()
                FemalePax += Station.FemalePax
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return FemalePax
    End Function
    Public Sub SetFemalePax(Value As Integer)
        Try
            RemoveAllPax(PersonType.Female)
            SetPaxCategory(PersonType.Female, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetChildrenPax() As Integer
        Dim ChildrenPax As Integer = 0
        Try
            For Each Station In GetPaxStations()
                ChildrenPax += Station.ChildrenPax
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ChildrenPax
    End Function
    Public Sub SetChildrenPax(Value As Integer)
        Try
            RemoveAllPax(PersonType.Child)
            SetPaxCategory(PersonType.Child, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetInfantsPax() As Integer
        Dim InfantsPax As Integer = 0
        Try
            For Each Station In GetPaxStations()
                InfantsPax += Station.InfantsPax
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return InfantsPax
    End Function
    Public Sub SetInfantsPax(Value As Integer)
        Try
            SetPaxCategory(PersonType.Infant, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reverts every passenger of the given type to adult, so the passenger count per station stays
    ''' the same.
    ''' </summary>
    Private Sub RemoveAllPax(Type As PersonType)
        Try
            For Each Station In GetPaxStations()
                If Station.ActualPaxNb > 0 Then
                    If Station.PaxList.Count > 0 Then
                        For Each Pax In Station.PaxList
                            If Pax.Type = Type Then Pax.Type = PersonType.Adult
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' All infants go to the first passenger station, so with no passenger stations the index
    ''' fails. For other types, TotalPax + Value - AdultPax is checked against GetMaxPax() first:
    ''' TotalPax 10, AdultPax 6, Value 3 and capacity 12 give 7, which passes.
    ''' </summary>
    Private Sub SetPaxCategory(Type As PersonType, Value As Integer)
        Try
            If Type = PersonType.Infant Then
                GetPaxStations()(0).SetPaxCategory(PersonType.Infant, Value)
            Else
                Dim remainingPax As Integer
                If TotalPax + Value - AdultPax <= GetMaxPax() Then
                    remainingPax = Value
                    For Each Station In GetPaxStations()
                        ' For the PersonType whose value is 0, passengers go into free seats
                        ' (MaxPax minus AdultPax on each station). Any other type is taken from
                        ' existing adults, station by station in list order.
                        If Type = 0 Then
                            If Station.AdultPax < Station.MaxPax Then
                                If Station.MaxPax - Station.AdultPax >= remainingPax Then
                                    Station.SetPaxCategory(Type, remainingPax)
                                    remainingPax = 0
                                Else
                                    remainingPax -= (Station.MaxPax - Station.AdultPax)
                                    Station.SetPaxCategory(Type, Station.MaxPax - Station.AdultPax)
                                End If
                            End If
                        Else
                            If Station.AdultPax > 0 Then
                                If Station.AdultPax >= remainingPax Then
                                    Station.SetPaxCategory(Type, remainingPax)
                                    remainingPax = 0
                                Else
                                    remainingPax -= Station.AdultPax
                                    Station.SetPaxCategory(Type, Station.AdultPax)
                                End If
                            End If
                        End If
                    Next
                Else
                    Throw New TotalPaxExceededException
                End If
                ' Passengers that could not be placed throw TotalPaxExceededException. Like every
                ' failure here, the catch below turns it into a plain Exception carrying its text.
                If remainingPax > 0 Then
                    Throw New TotalPaxExceededException
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
#End Region
#End Region

End Class
