' Wraps a 1000-byte record for one aircraft configuration and reads its fields at fixed offsets.
' Text fields are decoded as ASCII, stripped of NUL bytes and trimmed, while numeric fields are
' decoded with BitConverter. Fuel, crew, passenger, luggage and arm-limit lists are built from the
' same buffer on first request and cached in private lists, so later requests return the same
' objects with their loaded contents. The TotalFuel, TotalPax and TotalWeight setters spread a
' total over those cached stations in list order, and handlers on station events recompute the
' totals and re-raise FuelChanged, PaxNbChanged and WeightChanged. Several getters read
' overlapping byte ranges, and no getter consults pType, so the caller decides which readings fit
' a given record.
Imports System.Text
Imports System.Collections.ObjectModel

Public Class clsAcftConfiguration

    Private pId As Integer
    Private pType As AcftConfType
    ''' <summary>
    ''' Holds indices 0 to 999. Initialize copies Data.Length bytes starting at index 0, so input
    ''' longer than 1000 bytes makes Array.Copy throw, and the error is rewrapped. Shorter input
    ''' leaves the tail as zeros, which the text getters strip as NULs and the numeric getters
    ''' decode as 0.
    ''' </summary>
    Private pData(999) As Byte
    ''' <summary>
    ''' Keyed 1 to 10 by MakeFlList, which fills it only while it is empty. A second call therefore
    ''' cannot hit a duplicate-key error from Dictionary.Add.
    ''' </summary>
    Private pFlList As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Keyed 1 to 10 by MakeSpeedList under the same only-when-empty rule as pFlList.
    ''' </summary>
    Private pSpeedList As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Filled once with six entries by MakeArmsLimitList and exposed only through a
    ''' ReadOnlyCollection wrapper.
    ''' </summary>
    Private pArmsLimitList As New List(Of clsAcftArmLimit)
    ''' <summary>
    ''' The four station caches are each filled by their Make...List method only while empty.
    ''' Station objects, and the weights, pax and crew loaded into them, therefore survive repeated
    ''' Get...Stations calls.
    ''' </summary>
    Private pFuelStationsList As New List(Of clsAcftStation)
    Private pCrewStationsList As New List(Of clsAcftStation)
    Private pPaxStationsList As New List(Of clsAcftStation)
    Private pLuggageStationsList As New List(Of clsAcftStation)
    ''' <summary>
    ''' Starts as True and is not assigned anywhere in this class. MakeCrewStationsList reads it and
    ''' passes it to GetCrewStationArm.
    ''' </summary>
    Private pDryMassInclCrew As Boolean = True
    ''' <summary>
    ''' The three totals are written by their property setters only after the matching fill has
    ''' returned without throwing. The station event handlers also refresh them by assigning the
    ''' recomputed sum.
    ''' </summary>
    Private pTotalPax As Integer
    Private pTotalWeight As Double
    Private pTotalFuel As Double
    ''' <summary>
    ''' Lower bound that FillFuelFromTotalFuel checks. It defaults to 0, so it must be set before
    ''' TotalFuel if it is to be enforced.
    ''' </summary>
    Private pMinReqFuel As Integer
    Private pMaxFuel As Integer
    Private pFuelBurnKg As Integer
    Private pGainLossString As String

    ''' <summary>
    ''' Each event is raised by its handler after the matching total has been stored, so a
    ''' subscriber that reads TotalPax, TotalWeight or TotalFuel inside the event sees the new
    ''' value.
    ''' </summary>
    Public Event PaxNbChanged()
    Public Event WeightChanged()
    Public Event FuelChanged()

#Region "Construction"
    ''' <summary>
    ''' With no data, pData stays all zeros. Text getters then return "", numeric getters return 0,
    ''' and the FL and speed lists stay empty until MakeFlList or GetSpeed is called.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal Data() As Byte)
        MyClass.Initialize(Data)
    End Sub
    ''' <summary>
    ''' The FL and speed lists are built eagerly here. All other lists wait for their Get... call,
    ''' which is why the fuel and luggage fills see an empty cache until GetFuelStations or
    ''' GetLuggageStations has run.
    ''' </summary>
    Private Sub Initialize(ByVal Data() As Byte)
        Try
            ' copy the array containing the configuration data
            Array.Copy(Data, 0, pData, 0, Data.Length)

            ' make the list of FLs for this configuration
            MakeFlList()

            ' make list of speeds for this configuration
            MakeSpeedList()

        Catch ex As Exception
            ' Rethrows with the original's ToString text as the message, so the exception type is
            ' lost. A caller catching a specific type here only ever sees Exception.
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Public and re-entrant: the Count check makes repeat calls a no-op. Each of the ten entries
    ''' is a 2-byte Int16 decoded in the platform's byte order and widened to Integer when added, so
    ''' negative values are kept.
    ''' </summary>
    Public Sub MakeFlList()
        Dim NewArr(1) As Byte
        Try
            If FlList.Count = 0 Then
                For FlIndex As Integer = 1 To 10
                    ' The offset is 99 + (FlIndex - 1) * 30, which gives 99 for index 1, 129 for
                    ' index 2 and 369 for index 10. Each read takes bytes i and i+1.
                    Dim i As Integer = 100 + (FlIndex * 30 - 30) - 1
                    Array.Copy(pData, i, NewArr, 0, NewArr.Length)
                    Dim FL As Short = ByteArrayToshort(NewArr)
                    FlList.Add(FlIndex, FL)
                    ' Array.Copy overwrites both bytes on every pass, so no bytes from the
                    ' previous entry carry into the next decode.
                    NewArr.Initialize()
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same pattern as MakeFlList with a stride of 40 instead of 30. The Count guard
    ''' lets GetSpeed call it on every lookup without re-adding keys.
    ''' </summary>
    Private Sub MakeSpeedList()
        Dim NewArr(1) As Byte
        Try
            If SpeedList.Count = 0 Then
                For FlIndex As Integer = 1 To 10
                    ' The offset is 99 + (FlIndex - 1) * 40, which gives 99, 139 and so on up to
                    ' 459 for index 10.
                    Dim i As Integer = 100 + (FlIndex * 40 - 40) - 1
                    Array.Copy(pData, i, NewArr, 0, NewArr.Length)
                    Dim Speed As Short = ByteArrayToshort(NewArr)
                    SpeedList.Add(FlIndex, Speed)
                    NewArr.Initialize()
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
#End Region
#Region "Properties"
    Public Property Id() As Integer
        Get
            Return Me.pId
        End Get

        Set(ByVal Value As Integer)
            Me.pId = Value
        End Set
    End Property
    ''' <summary>
    ''' This and the other delegating read-only properties re-read pData through their Get function
    ''' on every access. Nothing is cached, so a change written into the Data array shows up on the
    ''' next read.
    ''' </summary>
    Public ReadOnly Property EngineTypes() As String
        Get
            Return Me.GetEngineTypes
        End Get
    End Property
    Public ReadOnly Property PPSName() As String
        Get
            Return Me.GetPPSName
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return Me.GetName
        End Get
    End Property
    Public ReadOnly Property TailNumber() As String
        Get
            Return Me.GetTailnumber
        End Get
    End Property
    Public ReadOnly Property EROPSDistNM() As Integer
        Get
            Return Me.GetEROPSDistNM
        End Get
    End Property
    Public ReadOnly Property EROPSMins() As Integer
        Get
            Return Me.GetEROPSMins
        End Get
    End Property
    Public ReadOnly Property MinAltRwyLength() As Integer
        Get
            Return Me.GetMinAltRwyLength
        End Get
    End Property
    Public ReadOnly Property PhoneNb() As String
        Get
            Return Me.GetPhoneNb
        End Get
    End Property
    Public ReadOnly Property RouteType() As String
        Get
            Return Me.GetRouteType
        End Get
    End Property
    Public ReadOnly Property CostPrHr() As Single
        Get
            Return Me.GetCostPrHour
        End Get
    End Property
    Public ReadOnly Property Ident() As String
        Get
            Return Me.GetIdent
        End Get
    End Property
    Public ReadOnly Property TOF() As String
        Get
            Return Me.GetTOF
        End Get
    End Property
    Public ReadOnly Property Rules() As String
        Get
            Return Me.GetRules
        End Get
    End Property
    Public ReadOnly Property OtherInfo() As String
        Get
            Return Me.GetOtherInfo
        End Get
    End Property
    Public ReadOnly Property ACType() As String
        Get
            Return Me.GetACType
        End Get
    End Property
    Public ReadOnly Property Equip() As String
        Get
            Return Me.GetEquip
        End Get
    End Property
    Public ReadOnly Property WTC() As String
        Get
            Return Me.GetWTC
        End Get
    End Property
    Public ReadOnly Property SSR() As String
        Get
            Return Me.GetSSR
        End Get
    End Property
    Public ReadOnly Property Radio() As String
        Get
            Return Me.GetRadio
        End Get
    End Property
    Public ReadOnly Property Surv() As String
        Get
            Return Me.GetSurv
        End Get
    End Property
    Public ReadOnly Property Jacket() As String
        Get
            Return Me.GetJacket
        End Get
    End Property
    Public ReadOnly Property Ding() As String
        Get
            Return Me.GetDing
        End Get
    End Property
    Public ReadOnly Property Cap() As String
        Get
            Return Me.GetCap
        End Get
    End Property
    Public ReadOnly Property Cover() As String
        Get
            Return Me.GetCover
        End Get
    End Property
    Public ReadOnly Property DingColour() As String
        Get
            Return Me.GetDingColour
        End Get
    End Property
    Public ReadOnly Property AcftColour() As String
        Get
            Return Me.GetAcftColour
        End Get
    End Property
    ''' <summary>
    ''' Builds the six arm limits on first access. Later reads return a new read-only wrapper over
    ''' the same cached list.
    ''' </summary>
    Public ReadOnly Property ArmsLimitList() As ReadOnlyCollection(Of clsAcftArmLimit)
        Get
            Return Me.GetArmsLimitList
        End Get
    End Property
    Public ReadOnly Property MaxZFM() As Integer
        Get
            ' Math.Round with no mode rounds halves to even, so 70000.5 becomes 70000 and 70001.5
            ' becomes 70002. CInt then converts the already whole value. The same rounding applies
            ' to MTOW, MaxRamp, MaxLanding, MinAltFuel, MaxFuel and DryMass.
            Return CInt(Math.Round(Me.GetZeroFuelMass, 0))
        End Get
    End Property
    Public ReadOnly Property MTOW() As Integer
        Get
            Return CInt(Math.Round(Me.GetMaxTakeoffMass, 0))
        End Get
    End Property
    Public ReadOnly Property MaxRamp() As Integer
        Get
            Return CInt(Math.Round(Me.GetRampMass, 0))
        End Get
    End Property
    Public ReadOnly Property MaxLanding() As Integer
        Get
            Return CInt(Math.Round(Me.GetMaxLandingMass, 0))
        End Get
    End Property
    Public ReadOnly Property MinAltFuel() As Integer
        Get
            Return CInt(Math.Round(Me.GetMinAltFuel, 0))
        End Get
    End Property
    Public ReadOnly Property CompFuel() As Single
        Get
            Return Me.GetCompFuel
        End Get
    End Property
    Public ReadOnly Property Pantry() As String
        Get
            Return Me.GetPantry
        End Get
    End Property
    Public ReadOnly Property Ballast() As String
        Get
            Return Me.GetBallast
        End Get
    End Property
    ''' <summary>
    ''' The getter rounds to 2 decimals. The setter spreads the value over the fuel stations and
    ''' then stores it raw, so it can throw TotalFuelWeightExceededException or
    ''' TotalFuelWeightLessThanMinReqException, in which case nothing is stored.
    ''' </summary>
    Public Property TotalFuel() As Double
        Get
            Return Math.Round(Me.pTotalFuel, 2)
        End Get

        Set(ByVal Value As Double)
            MyClass.FillFuelFromTotalFuel(Value)
            Me.pTotalFuel = Value
        End Set
    End Property
    ''' <summary>
    ''' FillFuelFromTotalFuel compares against this value only when the requested total differs from
    ''' the current station sum, so an unchanged total is never rejected.
    ''' </summary>
    Public Property MinReqFuel() As Integer
        Get
            Return Me.pMinReqFuel
        End Get

        Set(ByVal Value As Integer)
            Me.pMinReqFuel = Value
        End Set
    End Property
    ''' <summary>
    ''' Sums MaxWeightKg over the cached fuel stations, so it reads 0 until GetFuelStations has
    ''' built them.
    ''' </summary>
    Public ReadOnly Property MaxFuel() As Integer
        Get
            Return CInt(Math.Round(MyClass.GetMaxFuel, 0))
        End Get
    End Property
    Public Property FuelBurnKg() As Integer
        Get
            Return Me.pFuelBurnKg
        End Get

        Set(ByVal Value As Integer)
            Me.pFuelBurnKg = Value
        End Set
    End Property
    Public Property GainLossString() As String
        Get
            Return Me.pGainLossString
        End Get

        Set(ByVal Value As String)
            Me.pGainLossString = Value
        End Set
    End Property
    ''' <summary>
    ''' The fill runs before the field is stored, so a failed fill leaves pTotalPax unchanged. A
    ''' capacity overflow reaches the caller as a plain Exception whose message carries the
    ''' TotalPaxExceededException text, because FillPaxFromTotalPax rewraps everything.
    ''' </summary>
    Public Property TotalPax() As Integer
        Get
            Return Me.pTotalPax
        End Get

        Set(ByVal Value As Integer)
            MyClass.FillPaxFromTotalPax(Value)
            Me.pTotalPax = Value
        End Set
    End Property
    ''' <summary>
    ''' Sums WeightKg over the cached pax stations. It does not build the list, so it returns 0
    ''' before the first GetPaxStations call.
    ''' </summary>
    Public ReadOnly Property TotalPaxWeight() As Double
        Get
            Return MyClass.GetTotalPaxWeight
        End Get
    End Property
    ''' <summary>
    ''' Each category getter sums the per-station count over GetPaxStations, which builds the list
    ''' on first use. The Male, Female and Children setters first turn every pax of that category
    ''' back into an adult and then reassign; the Adult and Infants setters assign directly.
    ''' </summary>
    Public Property AdultPax() As Integer
        Get
            Return MyClass.GetAdultPax
        End Get

        Set(ByVal Value As Integer)
            MyClass.SetAdultPax(Value)
        End Set
    End Property
    Public Property ChildrenPax() As Integer
        Get
            Return MyClass.GetChildrenPax
        End Get

        Set(ByVal Value As Integer)
            MyClass.SetChildrenPax(Value)
        End Set
    End Property
    Public Property MalePax() As Integer
        Get
            Return MyClass.GetMalePax
        End Get

        Set(ByVal Value As Integer)
            MyClass.SetMalePax(Value)
        End Set
    End Property
    Public Property FemalePax() As Integer
        Get
            Return MyClass.GetFemalePax
        End Get

        Set(ByVal Value As Integer)
            MyClass.SetFemalePax(Value)
        End Set
    End Property
    Public Property InfantsPax() As Integer
        Get
            Return MyClass.GetInfantsPax
        End Get

        Set(ByVal Value As Integer)
            MyClass.SetInfantsPax(Value)
        End Set
    End Property
    Public ReadOnly Property ConfName() As String
        Get
            Return Me.GetConfName
        End Get
    End Property
    ''' <summary>
    ''' Reads the same four bytes at offset 0 as MaxRamp, so on any record both properties return
    ''' the same value.
    ''' </summary>
    Public ReadOnly Property DryMass() As Integer
        Get
            Return CInt(Math.Round(Me.GetDryMass, 0))
        End Get
    End Property
    Public ReadOnly Property DryArm() As Single
        Get
            Return Me.GetDryArm
        End Get
    End Property
    ''' <summary>
    ''' Returns the live dictionary rather than a copy. Adding or removing entries from outside
    ''' changes what GetSpeed and later MakeFlList calls see, since MakeFlList skips a non-empty
    ''' dictionary.
    ''' </summary>
    Public ReadOnly Property FlList() As Dictionary(Of Integer, Integer)
        Get
            Return Me.pFlList
        End Get
    End Property
    Public ReadOnly Property SpeedList() As Dictionary(Of Integer, Integer)
        Get
            Return Me.pSpeedList
        End Get
    End Property
    ''' <summary>
    ''' Returns the internal array itself. Writing into it changes what every getter and every
    ''' not-yet-built station list will decode.
    ''' </summary>
    Public ReadOnly Property Data() As Byte()
        Get
            Return Me.pData
        End Get
    End Property
    ''' <summary>
    ''' Stays at the enum's default value until SetConfType assigns one of its mapped cases.
    ''' </summary>
    Public ReadOnly Property Type() As AcftConfType
        Get
            Return Me.pType
        End Get
    End Property
    Public ReadOnly Property TypeName() As String
        Get
            Return Me.pType.ToString
        End Get
    End Property
    Public ReadOnly Property DryMassInclCrew() As Boolean
        Get
            Return Me.pDryMassInclCrew
        End Get
    End Property
    ''' <summary>
    ''' This holds the luggage total: the setter distributes the value over the luggage stations
    ''' before storing it. An overflow surfaces as TotalLuggageExceededException, because this
    ''' setter adds no wrapping of its own.
    ''' </summary>
    Public Property TotalWeight() As Double
        Get
            Return Math.Round(Me.pTotalWeight, 2)
        End Get

        Set(ByVal Value As Double)
            MyClass.FillLuggageFromTotalLuggage(Value)
            Me.pTotalWeight = Value
        End Set
    End Property
#End Region
#Region "Data retrieval"

#Region "Binary data transformations"
    ''' <summary>
    ''' Decodes four bytes from index 0 in the platform's byte order. Callers widen the Single to
    ''' Double, which keeps the binary value, so 0.1 stored as Single reads back as about
    ''' 0.100000001490116.
    ''' </summary>
    Private Function ByteArrayToSingle(ByVal Arr() As Byte) As Single
        Try
            Return BitConverter.ToSingle(Arr, 0)
        Catch ex As Exception
            ' Unlike the other catch blocks, these helpers keep the original exception as
            ' InnerException and only add a fixed message.
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function
    Private Function ByteArrayToInteger(ByVal Arr() As Byte) As Integer
        Try
            Return BitConverter.ToInt32(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function
    ''' <summary>
    ''' Reads two bytes from index 0. Callers pass exactly two-byte arrays except the priority-free
    ''' paths, so a shorter array would throw ArgumentException, which is wrapped here.
    ''' </summary>
    Private Function ByteArrayToshort(ByVal Arr() As Byte) As Short
        Try
            Return BitConverter.ToInt16(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Builds six limits from 30-byte blocks. Block i holds three Singles at 117, 121 and 125 plus
    ''' (i - 1) * 30, so block 1 reads 117/121/125 and block 6 reads 267/271/275. Every block is
    ''' added whatever its values, unlike the station builders, which drop zero-capacity entries.
    ''' </summary>
    Private Sub MakeArmsLimitList()
        ' DoubleByteSize is 4 and each value is decoded as a Single, then widened into the Double
        ' locals.
        Const LimStart As Integer = 117, AftLimStart As Integer = 121, FwdLimStart As Integer = 125, BytesPrConf As Integer = 30, NbConfs As Integer = 6, DoubleByteSize As Integer = 4
        Dim NewArr(DoubleByteSize - 1) As Byte
        Dim Lim, AftLim, FwdLim As Double
        Dim ArmsLimit As clsAcftArmLimit
        Try
            If pArmsLimitList.Count = 0 Then
                For i As Integer = 1 To NbConfs
                    ' get Limit
                    Array.Copy(Data, LimStart + (i * BytesPrConf - BytesPrConf), NewArr, 0, DoubleByteSize)
                    Lim = ByteArrayToSingle(NewArr)
                    Array.Clear(NewArr, 0, NewArr.Length)
                    ' get Aft Limit
                    Array.Copy(Data, AftLimStart + (i * BytesPrConf - BytesPrConf), NewArr, 0, DoubleByteSize)
                    AftLim = ByteArrayToSingle(NewArr)
                    Array.Clear(NewArr, 0, NewArr.Length)
                    ' get Fwd Limit
                    Array.Copy(Data, FwdLimStart + (i * BytesPrConf - BytesPrConf), NewArr, 0, DoubleByteSize)
                    FwdLim = ByteArrayToSingle(NewArr)
                    Array.Clear(NewArr, 0, NewArr.Length)

                    ' make the new limit object and add it to the list
                    ArmsLimit = New clsAcftArmLimit(Lim, AftLim, FwdLim)
                    pArmsLimitList.Add(ArmsLimit)
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reads nine 30-byte tank blocks. The name takes 10 bytes at 99, the maximum weight is a
    ''' Single at 109 and the arm is a Single at 113, each plus (StationIndex - 1) * 30; tank 2
    ''' therefore reads 129, 139 and 143.
    ''' </summary>
    Private Sub MakeFuelStationsList()
        Const TankNameStart As Integer = 99, TankNameBytesPrConf As Integer = 30, TankNameBytesReserved As Integer = 10, TankMaxWeightStart As Integer = 109, TankDoubleArmBytesReserved As Integer = 4, TankArmStart As Integer = 113
        Dim NewTankNameArr(TankNameBytesReserved - 1) As Byte
        Dim NewDoubleArr(TankDoubleArmBytesReserved - 1) As Byte
        Dim TankName As String
        Dim TankMAXWeight, TankARM As Double
        Dim FuelSt As clsAcftStation
        Const NbTanks As Integer = 9
        Try
            If pFuelStationsList.Count = 0 Then
                For StationIndex As Integer = 1 To NbTanks
                    ' Retreive the TankName
                    Array.Copy(Data, TankNameStart + (StationIndex * TankNameBytesPrConf - TankNameBytesPrConf), NewTankNameArr, 0, TankNameBytesReserved)
                    ' Encoding.ASCII turns bytes above 127 into '?'. NULs are removed but, unlike
                    ' the field getters, the name is not trimmed, so padding spaces stay in the
                    ' station name.
                    TankName = Encoding.ASCII.GetString(NewTankNameArr).Replace(Chr(0), "")
                    Array.Clear(NewTankNameArr, 0, NewTankNameArr.Length)

                    ' Retreive the TankMAXWeight
                    Array.Copy(Data, TankMaxWeightStart + (StationIndex * TankNameBytesPrConf - TankNameBytesPrConf), NewDoubleArr, 0, TankDoubleArmBytesReserved)
                    TankMAXWeight = ByteArrayToSingle(NewDoubleArr)
                    Array.Clear(NewDoubleArr, 0, NewDoubleArr.Length)

                    ' Retreive the TankARM
                    Array.Copy(Data, TankArmStart + (StationIndex * TankNameBytesPrConf - TankNameBytesPrConf), NewDoubleArr, 0, TankDoubleArmBytesReserved)
                    TankARM = ByteArrayToSingle(NewDoubleArr)
                    Array.Clear(NewDoubleArr, 0, NewDoubleArr.Length)

                    ' Create the FuelStation
                    If TankMAXWeight > 0 Then
                        FuelSt = New clsAcftStation(StationIndex, TankName, TankARM, AcftstationType.Fuel, 0, TankMAXWeight)
                        ' Each kept tank reports through HandleFuelChanged, which keeps pTotalFuel
                        ' in step with the sum of the tank weights.
                        AddHandler FuelSt.FuelChanged, AddressOf HandleFuelChanged
                        pFuelStationsList.Add(FuelSt)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Assigning the recomputed sum goes through the TotalFuel setter. Because the value equals
    ''' GetTotalFuel, FillFuelFromTotalFuel skips its refill and MinReqFuel check, so the handler
    ''' only stores the total before raising FuelChanged.
    ''' </summary>
    Private Sub HandleFuelChanged()
        Try
            TotalFuel = MyClass.GetTotalFuel
            RaiseEvent FuelChanged()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one single-seat station per crew member from the crew count. A count of 1 gives Pilot
    ''' and 2 adds Co-Pilot. A count of 3 to 7 adds NbCrew - 2 cabin attendant stations, while 8 or
    ''' more adds five cabin attendants and then NbCrew - 7 'Add. Crew' stations. A count of 0 leaves
    ''' the list empty. Example: 5 gives Pilot, Co-Pilot and three Cabin Att., numbered 1 to 5.
    ''' </summary>
    Private Sub MakeCrewStationsList()
        Try
            If pCrewStationsList.Count = 0 Then
                ' Read once so that every crew station of this build receives the same flag.
                Dim IsDryMassInclCrew As Boolean = MyClass.DryMassInclCrew
                Dim NewSt As clsAcftStation
                Dim StationIndex As Integer = 1
                ' Returns 0 when the crew field is not numeric. In that case none of the branches
                ' below runs and the list stays empty, so the next GetCrewStations call tries
                ' again.
                Dim NbCrew As Integer = MyClass.GetCrewNumber
                If NbCrew > 0 Then
                    ' Pilot station
                    NewSt = New clsAcftStation(StationIndex, "Pilot", MyClass.GetCrewStationArm(CrewRole:=AcftCrewRole.Captain, DryMassInclCrew:=IsDryMassInclCrew), AcftstationType.Crew)
                    NewSt.MaxCrew = 1
                    NewSt.AddCrew(1, AcftCrewRole.Captain)
                    pCrewStationsList.Add(NewSt)
                End If
                If NbCrew > 1 Then
                    StationIndex = StationIndex + 1
                    NewSt = New clsAcftStation(StationIndex, "Co-Pilot", MyClass.GetCrewStationArm(CrewRole:=AcftCrewRole.Copilot, DryMassInclCrew:=IsDryMassInclCrew), AcftstationType.Crew)
                    NewSt.MaxCrew = 1
                    NewSt.AddCrew(1, AcftCrewRole.Copilot)
                    pCrewStationsList.Add(NewSt)
                End If
                If NbCrew > 2 Then
                    Dim NbCabinAttd As Integer
                    NbCabinAttd = NbCrew - 2
                    ' Caps cabin attendants at five. With NbCrew 9, for example, this gives five
                    ' attendants, and the block below adds 9 - 7 = 2 'Add. Crew' stations, for
                    ' nine stations in total.
                    If NbCabinAttd > 5 Then NbCabinAttd = 5
                    For i As Integer = 1 To NbCabinAttd
                        StationIndex = StationIndex + 1
                        NewSt = New clsAcftStation(StationIndex, "Cabin Att.", MyClass.GetCrewStationArm(CrewRole:=AcftCrewRole.CabinAttendant, DryMassInclCrew:=IsDryMassInclCrew), AcftstationType.Crew)
                        NewSt.MaxCrew = 1
                        NewSt.AddCrew(1, AcftCrewRole.CabinAttendant)
                        pCrewStationsList.Add(NewSt)
                    Next
                End If
                ' Starts at 8 because 7 is the count already covered by Pilot, Co-Pilot and the
                ' five capped attendant stations.
                If NbCrew >= 8 Then
                    Dim NbOtherCrew As Integer
                    NbOtherCrew = NbCrew - 7
                    For i As Integer = 1 To NbOtherCrew
                        StationIndex = StationIndex + 1
                        NewSt = New clsAcftStation(StationIndex, "Add. Crew", MyClass.GetCrewStationArm(CrewRole:=AcftCrewRole.Other, DryMassInclCrew:=IsDryMassInclCrew), AcftstationType.Crew)
                        NewSt.MaxCrew = 1
                        NewSt.AddCrew(1, AcftCrewRole.Other)
                        pCrewStationsList.Add(NewSt)
                    Next
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Every path returns 0: each listed role returns it, and any other value falls out of the
    ''' Select to the Double default. As a result, every crew station is created with arm 0.
    ''' </summary>
    Private Function GetCrewStationArm(ByVal CrewRole As AcftCrewRole, ByVal DryMassInclCrew As Boolean) As Double
        Try
            Select Case CrewRole
                Case AcftCrewRole.Captain
                    Return 0
                Case AcftCrewRole.Copilot
                    Return 0
                Case AcftCrewRole.CabinAttendant
                    Return 0
                Case AcftCrewRole.Other
                    Return 0
            End Select
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Reads nine 44-byte blocks. Each block holds an 8-byte name at 99, an Int16 maximum pax at
    ''' 107, a Single arm at 109 and a 1-byte priority at 113, each plus (StationIndex - 1) * 44;
    ''' station 3 reads 187, 195, 197 and 201.
    ''' </summary>
    Private Sub MakePaxStationsList()
        Const PaxStationNameStart As Integer = 99, PaxStationNameBytesPrStation As Integer = 44, PaxStationNameBytesReserved As Integer = 8, PaxStationMaxPaxStart As Integer = 107, PaxStationMaxPaxBytesReserved As Integer = 2, PaxStationArmStart As Integer = 109, PaxStationArmBytesReserved As Integer = 4, paxstationpriorityStart As Integer = 113, paxstationpriorityBytesReserved As Integer = 1
        Dim NewPaxStationNameArr(PaxStationNameBytesReserved - 1) As Byte
        Dim NewPaxStationMaxPaxArr(PaxStationMaxPaxBytesReserved - 1) As Byte
        Dim NewPaxStationArmArr(PaxStationArmBytesReserved - 1) As Byte
        Dim NewPaxStationPriorityArr(paxstationpriorityBytesReserved - 1) As Byte
        Dim PaxStationName, Paxstationpriority As String
        Dim PaxstationMaxPax As Integer
        Dim PaxstationArm As Double
        Dim PaxSt As clsAcftStation
        Const NbPaxTanks As Integer = 9
        Try
            If pPaxStationsList.Count = 0 Then
                For StationIndex As Integer = 1 To NbPaxTanks
                    ' Retreive the station name
                    Array.Copy(Data, PaxStationNameStart + (StationIndex * PaxStationNameBytesPrStation - PaxStationNameBytesPrStation), NewPaxStationNameArr, 0, PaxStationNameBytesReserved)
                    ' The buffers are not cleared between stations, but each Array.Copy overwrites
                    ' the full buffer, so nothing from the previous station remains.
                    PaxStationName = Encoding.ASCII.GetString(NewPaxStationNameArr).Replace(Chr(0), "")

                    ' Retreive the station max pax
                    Array.Copy(Data, PaxStationMaxPaxStart + (StationIndex * PaxStationNameBytesPrStation - PaxStationNameBytesPrStation), NewPaxStationMaxPaxArr, 0, PaxStationMaxPaxBytesReserved)
                    PaxstationMaxPax = ByteArrayToshort(NewPaxStationMaxPaxArr)

                    ' Retreive the station ARM
                    Array.Copy(Data, PaxStationArmStart + (StationIndex * PaxStationNameBytesPrStation - PaxStationNameBytesPrStation), NewPaxStationArmArr, 0, PaxStationArmBytesReserved)
                    PaxstationArm = ByteArrayToSingle(NewPaxStationArmArr)

                    ' Retreive the paxstationpriority
                    Array.Copy(Data, paxstationpriorityStart + (StationIndex * PaxStationNameBytesPrStation - PaxStationNameBytesPrStation), NewPaxStationPriorityArr, 0, paxstationpriorityBytesReserved)
                    ' A single character such as "1" or "B". A NUL byte yields "", which
                    ' UsePriorityToFillPaxStations and both ordering functions treat as having no
                    ' priority.
                    Paxstationpriority = Encoding.ASCII.GetString(NewPaxStationPriorityArr).Replace(Chr(0), "")

                    ' Create the passenger station
                    If PaxstationMaxPax > 0 Then
                        PaxSt = New clsAcftStation(StationIndex, PaxStationName, PaxstationArm, AcftstationType.Passenger, PaxstationMaxPax, Paxstationpriority)
                        AddHandler PaxSt.PaxNbChanged, AddressOf HandlePaxNbChanged
                        pPaxStationsList.Add(PaxSt)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Assigning the recount goes through the TotalPax setter, and FillPaxFromTotalPax skips the
    ''' refill because the counts already match. The handler therefore just stores the new count and
    ''' raises PaxNbChanged.
    ''' </summary>
    Private Sub HandlePaxNbChanged()
        Try
            TotalPax = MyClass.GetTotalPax
            RaiseEvent PaxNbChanged()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reads nine 44-byte blocks starting at 114: a 5-byte name at 114, a Single maximum weight at
    ''' 119 and a Single arm at 123, each plus (StationIndex - 1) * 44. Station 2 reads 158, 163 and
    ''' 167.
    ''' </summary>
    Private Sub MakeLuggageStationsList()
        Const LuggageStationNameStart As Integer = 114, LuggageStationNameBytesPrStation As Integer = 44, LuggageStationNameBytesReserved As Integer = 5, LuggageStationmaxWeightStart As Integer = LuggageStationNameStart + LuggageStationNameBytesReserved, LuggageStationmaxWeightBytesReserved As Integer = 4, LuggageStationArmStart As Integer = LuggageStationmaxWeightStart + LuggageStationmaxWeightBytesReserved, LuggageStationArmBytesReserved As Integer = 4
        Dim NewLuggageStationNameArr(LuggageStationNameBytesReserved - 1) As Byte
        Dim NewLuggageStationmaxWeightArr(LuggageStationmaxWeightBytesReserved - 1) As Byte
        Dim NewLuggageStationArmArr(LuggageStationArmBytesReserved - 1) As Byte
        Dim LuggageStationName As String
        Dim LuggageStationmaxWeight As Integer
        Dim LuggageStationArm As Double
        Dim LuggageSt As clsAcftStation
        Const NbLuggageTanks As Integer = 9
        Try
            If pLuggageStationsList.Count = 0 Then
                For StationIndex As Integer = 1 To NbLuggageTanks
                    ' Retreive the luggage station name
                    Array.Copy(Data, LuggageStationNameStart + (StationIndex * LuggageStationNameBytesPrStation - LuggageStationNameBytesPrStation), NewLuggageStationNameArr, 0, LuggageStationNameBytesReserved)
                    LuggageStationName = Encoding.ASCII.GetString(NewLuggageStationNameArr).Replace(Chr(0), "")

                    ' Retreive the luggage station maximum weight
                    Array.Copy(Data, LuggageStationmaxWeightStart + (StationIndex * LuggageStationNameBytesPrStation - LuggageStationNameBytesPrStation), NewLuggageStationmaxWeightArr, 0, LuggageStationmaxWeightBytesReserved)
                    ' The Single is stored into an Integer, and that conversion rounds halves to
                    ' even: 12.5 becomes 12 and 13.6 becomes 14. Luggage capacities are therefore
                    ' whole kilograms.
                    LuggageStationmaxWeight = ByteArrayToSingle(NewLuggageStationmaxWeightArr)

                    ' Retreive the luggage station ARM
                    Array.Copy(Data, LuggageStationArmStart + (StationIndex * LuggageStationNameBytesPrStation - LuggageStationNameBytesPrStation), NewLuggageStationArmArr, 0, LuggageStationArmBytesReserved)
                    LuggageStationArm = ByteArrayToSingle(NewLuggageStationArmArr)

                    ' Create the luggage Station
                    If LuggageStationmaxWeight > 0 Then
                        LuggageSt = New clsAcftStation(StationIndex, LuggageStationName, LuggageStationArm, AcftstationType.Luggage, 0, LuggageStationmaxWeight)
                        AddHandler LuggageSt.WeightChanged, AddressOf HandleWeightChanged
                        pLuggageStationsList.Add(LuggageSt)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Assigning the recomputed sum goes through the TotalWeight setter, where
    ''' FillLuggageFromTotalLuggage sees an equal total and skips redistribution. The handler then
    ''' raises WeightChanged.
    ''' </summary>
    Private Sub HandleWeightChanged()
        Try
            TotalWeight = MyClass.GetTotalLuggage
            RaiseEvent WeightChanged()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same pattern as the other text getters. It copies a fixed window, decodes it as
    ''' ASCII, removes NULs anywhere in it ("AB" NUL "CD" becomes "ABCD"), then trims spaces at both
    ''' ends. An all-zero window gives "".
    ''' </summary>
    Public Function GetEngineTypes() As String
        Const EngTypeStart As Integer = 257, EngTypeBytesReserved As Integer = 30
        Dim NewArr(EngTypeBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, EngTypeStart, NewArr, 0, EngTypeBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Function GetPPSName() As String
        ' returns the PPS name from the ppsaircr2.ns3 file decompiled and loaded into pData
        ' pData is loaded from the clsAcftConfList.BuildConfigList:
        ' pData = ppsfile.XmlDocument.VB6Rec.FirstChild.ItemOf(ConfIndex - 1)
        Const PPSNameStart As Integer = 226, PPSNameBytesReserved As Integer = 30
        Dim NewArr(PPSNameBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, PPSNameStart, NewArr, 0, PPSNameBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Function GetName() As String
        ' returns the PPS names from the pplport2.ns3 file decompiled and loaded into pData
        ' pData is loaded from the clsAcftConfList.BuildConfigList:
        ' pData = ppsfile.XmlDocument.VB6Rec.FirstChild.ItemOf(ConfIndex - 1)
        Const NameStart As Integer = 99, NameBytesReserved As Integer = 20
        Dim NewArr(NameBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, NameStart, NewArr, 0, NameBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetTailnumber() As String
        Const TailnumberStart As Integer = 212, TailnumberBytesReserved As Integer = 12
        Dim NewArr(TailnumberBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, TailnumberStart, NewArr, 0, TailnumberBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Parses four ASCII characters as a number. Empty or non-numeric text yields 0, and CInt
    ''' rounds a fractional text such as "2.5" to 2 under round-half-to-even.
    ''' </summary>
    Public Function GetEROPSDistNM() As Integer
        Const EROPSDistNMStart As Integer = 186, EROPSDistNMBytesReserved As Integer = 4
        Dim NewArr(EROPSDistNMBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, EROPSDistNMStart, NewArr, 0, EROPSDistNMBytesReserved)
            Dim Str As String
            Str = Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
            If Str = "" Then
                Return 0
            ElseIf IsNumeric(Str) Then
                Return CInt(Str)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same parse-or-zero rule as GetEROPSDistNM, over the four bytes at 190.
    ''' </summary>
    Public Function GetEROPSMins() As Integer
        Const EROPSminsStart As Integer = 190, EROPSminsBytesReserved As Integer = 4
        Dim NewArr(EROPSminsBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, EROPSminsStart, NewArr, 0, EROPSminsBytesReserved)
            Dim Str As String
            Str = Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
            If Str = "" Then
                Return 0
            ElseIf IsNumeric(Str) Then
                Return CInt(Str)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same parse-or-zero rule over five bytes at 194, so values up to 99999 fit.
    ''' </summary>
    Public Function GetMinAltRwyLength() As Integer
        Const MinAltLengthStart As Integer = 194, MinAltLengthBytesReserved As Integer = 5
        Dim NewArr(MinAltLengthBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, MinAltLengthStart, NewArr, 0, MinAltLengthBytesReserved)
            Dim Str As String
            Str = Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
            If Str = "" Then
                Return 0
            ElseIf IsNumeric(Str) Then
                Return CInt(Str)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetPhoneNb() As String
        Const PhoneNbStart As Integer = 353, PhoneNbBytesReserved As Integer = 15
        Dim NewArr(PhoneNbBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, PhoneNbStart, NewArr, 0, PhoneNbBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetRouteType() As String
        Const RouteTypeStart As Integer = 159, RouteTypeBytesReserved As Integer = 1
        Dim NewArr(RouteTypeBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, RouteTypeStart, NewArr, 0, RouteTypeBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Returned unrounded as a Single. The CostPrHr property passes it through as is.
    ''' </summary>
    Public Function GetCostPrHour() As Single
        Const CostPrHourStart As Integer = 132, CostPrHourBytesReserved As Integer = 4
        Dim NewArr(CostPrHourBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, CostPrHourStart, NewArr, 0, CostPrHourBytesReserved)
            Return MyClass.ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' The seven bytes at 0 overlap the four bytes that GetRampMass and GetDryMass decode as a
    ''' Single. Both readings come from the same storage.
    ''' </summary>
    Public Function GetIdent() As String
        Const IdentStart As Integer = 0, IdentBytesReserved As Integer = 7
        Dim NewArr(IdentBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, IdentStart, NewArr, 0, IdentBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' TOF and Rules are one character each at bytes 8 and 7. Byte 8 is also the first byte of the
    ''' Single that GetZeroFuelMass decodes.
    ''' </summary>
    Public Function GetTOF() As String
        Const TOFStart As Integer = 8, TOFBytesReserved As Integer = 1
        Dim NewArr(TOFBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, TOFStart, NewArr, 0, TOFBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetRules() As String
        Const RulesStart As Integer = 7, RulesBytesReserved As Integer = 1
        Dim NewArr(RulesBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, RulesStart, NewArr, 0, RulesBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Reads three 54-byte rows at 74, 128 and 182. Non-empty rows are joined with one space, so
    ''' rows "A", "", "C" give "A C". If row 1 is empty but row 2 is not, the result starts with a
    ''' space, because the later rows are always appended with a leading separator.
    ''' </summary>
    Public Function GetOtherInfo() As String
        Const OtherInfoStart As Integer = 74, OtherInfoBytesPrRow As Integer = 54
        Dim NewArr(OtherInfoBytesPrRow - 1) As Byte
        Dim OtherInfoRow1, OtherInfoRow2, OtherInfoRow3 As String
        Dim OtherInfo As New StringBuilder
        Try
            ' Row1
            Array.Copy(Data, OtherInfoStart + (0 * OtherInfoBytesPrRow), NewArr, 0, OtherInfoBytesPrRow)
            OtherInfoRow1 = Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
            OtherInfoRow1 = OtherInfoRow1.Replace(Chr(0), "").Trim
            Array.Clear(NewArr, 0, NewArr.Length)

            ' Row2
            Array.Copy(Data, OtherInfoStart + (1 * OtherInfoBytesPrRow), NewArr, 0, OtherInfoBytesPrRow)
            OtherInfoRow2 = Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
            OtherInfoRow2 = OtherInfoRow2.Replace(Chr(0), "").Trim
            Array.Clear(NewArr, 0, NewArr.Length)

            ' Row3
            Array.Copy(Data, OtherInfoStart + (2 * OtherInfoBytesPrRow), NewArr, 0, OtherInfoBytesPrRow)
            OtherInfoRow3 = Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
            OtherInfoRow3 = OtherInfoRow3.Replace(Chr(0), "").Trim

            ' assemble the OtherInfo string
            If OtherInfoRow1 <> "" Then
                OtherInfo.AppendFormat("{0}", OtherInfoRow1)
            End If
            If OtherInfoRow2 <> "" Then
                OtherInfo.AppendFormat(" {0}", OtherInfoRow2)
            End If
            If OtherInfoRow3 <> "" Then
                OtherInfo.AppendFormat(" {0}", OtherInfoRow3)
            End If

            ' return value
            Return OtherInfo.ToString
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetACType() As String
        Const ACTypeStart As Integer = 9, ACTypeBytesReserved As Integer = 4
        Dim NewArr(ACTypeBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, ACTypeStart, NewArr, 0, ACTypeBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetEquip() As String
        Const EquipStart As Integer = 14, EquipBytesReserved As Integer = 12
        Dim NewArr(EquipBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, EquipStart, NewArr, 0, EquipBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetWTC() As String
        Const WTCStart As Integer = 13, WTCBytesReserved As Integer = 1
        Dim NewArr(WTCBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, WTCStart, NewArr, 0, WTCBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetSSR() As String
        Const SSRStart As Integer = 26, SSRBytesReserved As Integer = 1
        Dim NewArr(SSRBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, SSRStart, NewArr, 0, SSRBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetRadio() As String
        Const RadioStart As Integer = 27, RadioBytesReserved As Integer = 3
        Dim NewArr(RadioBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, RadioStart, NewArr, 0, RadioBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetSurv() As String
        Const SurvStart As Integer = 30, SurvBytesReserved As Integer = 4
        Dim NewArr(SurvBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, SurvStart, NewArr, 0, SurvBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetJacket() As String
        Const JacketStart As Integer = 34, JacketBytesReserved As Integer = 4
        Dim NewArr(JacketBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, JacketStart, NewArr, 0, JacketBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetDing() As String
        Const DingStart As Integer = 38, DingBytesReserved As Integer = 2
        Dim NewArr(DingBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, DingStart, NewArr, 0, DingBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetCap() As String
        Const CapStart As Integer = 40, CapBytesReserved As Integer = 3
        Dim NewArr(CapBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, CapStart, NewArr, 0, CapBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetCover() As String
        Const CoverStart As Integer = 43, CoverBytesReserved As Integer = 1
        Dim NewArr(CoverBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, CoverStart, NewArr, 0, CoverBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetDingColour() As String
        Const DingColourStart As Integer = 44, DingColourBytesReserved As Integer = 10
        Dim NewArr(DingColourBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, DingColourStart, NewArr, 0, DingColourBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetAcftColour() As String
        Const AcftColourStart As Integer = 54, AcftColourBytesReserved As Integer = 20
        Dim NewArr(AcftColourBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, AcftColourStart, NewArr, 0, AcftColourBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Builds the arm limits on first use, then wraps them in a read-only view.
    ''' </summary>
    Public Function GetArmsLimitList() As ReadOnlyCollection(Of clsAcftArmLimit)
        Try
            Return MyClass.GetArmsLimits
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Decodes the same four bytes at offset 0 as GetDryMass, so the two always agree.
    ''' </summary>
    Public Function GetRampMass() As Single
        Const RampStart As Integer = 0, RampBytesReserved As Integer = 4
        Dim NewArr(RampBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, RampStart, NewArr, 0, RampBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Bytes 4 to 7 are the same range that GetDryArm decodes, so MTOW and DryArm return the same
    ''' number.
    ''' </summary>
    Public Function GetMaxTakeoffMass() As Single
        Const MTOWStart As Integer = 4, MTOWBytesReserved As Integer = 4
        Dim NewArr(MTOWBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, MTOWStart, NewArr, 0, MTOWBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Bytes 8 to 11 also hold the TOF character at 8 and the first three ACType characters at 9 to
    ''' 11, under their text readings.
    ''' </summary>
    Public Function GetZeroFuelMass() As Single
        Const ZFMStart As Integer = 8, ZFMBytesReserved As Integer = 4
        Dim NewArr(ZFMBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, ZFMStart, NewArr, 0, ZFMBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetMaxLandingMass() As Single
        Const LandingStart As Integer = 12, LandingBytesReserved As Integer = 4
        Dim NewArr(LandingBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, LandingStart, NewArr, 0, LandingBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetMinAltFuel() As Single
        Const MinAltFuelStart As Integer = 16, MinAltFuelBytesReserved As Integer = 4
        Dim NewArr(MinAltFuelBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, MinAltFuelStart, NewArr, 0, MinAltFuelBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetCompFuel() As Single
        Const FuelStart As Integer = 20, FuelBytesReserved As Integer = 4
        Dim NewArr(FuelBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, FuelStart, NewArr, 0, FuelBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Pantry reads the same two bytes as GetDing, and Ballast reads byte 40, the first of GetCap's
    ''' three bytes. A layout change at these offsets affects both readings of each pair.
    ''' </summary>
    Public Function GetPantry() As String
        Const PantryStart As Integer = 38, PantryBytesReserved As Integer = 2
        Dim NewArr(PantryBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, PantryStart, NewArr, 0, PantryBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetBallast() As String
        Const BallastStart As Integer = 40, BallastBytesReserved As Integer = 1
        Dim NewArr(BallastBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, BallastStart, NewArr, 0, BallastBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Returns the cached list itself. Callers that add, remove or reorder stations change the
    ''' order that FillFuelFromTotalFuel fills them in.
    ''' </summary>
    Public Function GetFuelStations() As List(Of clsAcftStation)
        Try
            MyClass.MakeFuelStationsList()
            Return Me.pFuelStationsList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Decodes two ASCII characters at 34, the same bytes that begin GetJacket's window. NULs are
    ''' removed without trimming, and IsNumeric accepts surrounding spaces, so " 5" gives 5;
    ''' non-numeric text gives 0.
    ''' </summary>
    Public Function GetCrewNumber() As Integer
        Const CrewNumStart As Integer = 34, CrewNumbytes As Integer = 2
        Dim NewArr(CrewNumbytes - 1) As Byte
        Dim CrewNum As String
        Try
            Array.Copy(Data, CrewNumStart, NewArr, 0, CrewNumbytes)
            CrewNum = Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "")
            If IsNumeric(CrewNum) Then
                Return CInt(CrewNum)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetCrewStations() As List(Of clsAcftStation)
        Try
            MyClass.MakeCrewStationsList()
            Return Me.pCrewStationsList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Sums ActualCrewNb over the cache only, so it reads 0 until GetCrewStations has built the
    ''' stations.
    ''' </summary>
    Public Function GetTotalCrew() As Integer
        Dim TotalPax As Integer = 0
        Try
            If Not pCrewStationsList Is Nothing AndAlso pCrewStationsList.Count > 0 Then
                For Each Station As clsAcftStation In pCrewStationsList
                    TotalPax += Station.ActualCrewNb
                Next
            End If
            Return TotalPax
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Fills crew stations greedily in list order. With the builder's MaxCrew of 1, a total of 3
    ''' over five stations gives 1, 1, 1, 0, 0. A total above the combined capacity fills every
    ''' station and leaves the surplus unassigned without throwing.
    ''' </summary>
    Public Sub SetTotalCrew(ByVal TotalCrew As Integer)
        Dim RemainCrewNb As Integer
        Try
            RemainCrewNb = TotalCrew
            If Not pCrewStationsList Is Nothing AndAlso pCrewStationsList.Count > 0 Then
                For Each CrewSt As clsAcftStation In pCrewStationsList
                    If CrewSt.MaxCrew <= RemainCrewNb Then
                        CrewSt.ActualCrewNb = CrewSt.MaxCrew
                        RemainCrewNb = RemainCrewNb - CrewSt.MaxCrew
                    ElseIf CrewSt.MaxCrew > RemainCrewNb Then
                        CrewSt.ActualCrewNb = RemainCrewNb
                        RemainCrewNb = 0
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Sums WeightKg of the cached crew stations and returns 0 while the cache is empty.
    ''' </summary>
    Public Function GetTotalCrewWeight() As Double
        Dim CrewWeigkt As Double = 0
        Try
            If Not pCrewStationsList Is Nothing AndAlso pCrewStationsList.Count > 0 Then
                For Each Station As clsAcftStation In pCrewStationsList
                    CrewWeigkt += Station.WeightKg
                Next
            End If
            Return CrewWeigkt
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Builds the pax list on first call. Most pax methods go through here, so they also trigger
    ''' that build.
    ''' </summary>
    Public Function GetPaxStations() As List(Of clsAcftStation)
        Try
            MyClass.MakePaxStationsList()
            Return Me.pPaxStationsList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Counts the entries in each station's PaxList rather than reading a stored count. A station
    ''' with a null or empty PaxList adds nothing.
    ''' </summary>
    Private Function GetTotalPax() As Integer
        ' return the sum of PaxNb from all pax stations
        Dim TotalPax As Integer = 0
        Try
            If Not pPaxStationsList Is Nothing AndAlso pPaxStationsList.Count > 0 Then
                For Each PaxStation As clsAcftStation In pPaxStationsList
                    If Not PaxStation.PaxList Is Nothing AndAlso PaxStation.PaxList.Count > 0 Then
                        For Each Pax As clsAcftPax In PaxStation.PaxList
                            TotalPax += 1
                        Next
                    End If
                Next
            End If
            Return TotalPax
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetTotalPaxWeight() As Double
        Dim PaxWeigkt As Double = 0
        Try
            If Not pPaxStationsList Is Nothing AndAlso pPaxStationsList.Count > 0 Then
                For Each Station As clsAcftStation In pPaxStationsList
                    PaxWeigkt += Station.WeightKg
                Next
            End If
            Return PaxWeigkt
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' The equality guard makes a same-count assignment, such as the one from HandlePaxNbChanged, a
    ''' no-op. Otherwise the first priority found among the stations picks the strategy: 1 for
    ''' numbers, 2 for letters, and anything else goes to FillPaxFromTotalPaxByBestCG.
    ''' </summary>
    Public Sub FillPaxFromTotalPax(ByVal TotalPax As Integer)
        Try
            If Not TotalPax = MyClass.GetTotalPax Then
                If MyClass.UsePriorityToFillPaxStations = 1 Then
                    MyClass.FillPaxFromTotalPaxByNumberPriority(TotalPax)
                ElseIf MyClass.UsePriorityToFillPaxStations = 2 Then
                    MyClass.FillPaxFromTotalPaxByLetterPriority(TotalPax)
                Else
                    MyClass.FillPaxFromTotalPaxByBestCG(TotalPax)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The first station with a non-empty priority decides: digits give 1, and a first character
    ''' from A to Z gives 2. A station whose priority is neither, such as lowercase "b", is skipped
    ''' and the next one is checked. If no station decides, the function returns its Integer default
    ''' 0, so priorities "", "b", "C" give 2.
    ''' </summary>
    Private Function UsePriorityToFillPaxStations() As Integer
        ' if number priority is used the priority is 1
        ' if letter priority is used the priority is 2
        ' if no priority is used the priority is 0
        Try
            Dim PaxStationList As List(Of clsAcftStation) = MyClass.GetPaxStations
            For Each PaxStation As clsAcftStation In PaxStationList
                If PaxStation.PaxPriority <> "" Then
                    If IsNumeric(PaxStation.PaxPriority) Then
                        Return 1
                    ElseIf PaxStation.PaxPriority.Length >= 1 AndAlso Asc(PaxStation.PaxPriority.Substring(0, 1)) >= 65 And Asc(PaxStation.PaxPriority.Substring(0, 1)) <= 90 Then
                        Return 2
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Sub FillPaxFromTotalPaxByBestCG(ByVal TotalPax As Integer)

    End Sub
    ''' <summary>
    ''' Orders the stations by number, sums their MaxPax, and throws if TotalPax exceeds that sum.
    ''' Otherwise it empties each station and fills them greedily. With MaxPax 4, 6, 3 in priority
    ''' order and 8 pax, the stations receive 4, 4 and 0.
    ''' </summary>
    Public Sub FillPaxFromTotalPaxByNumberPriority(ByVal TotalPax As Integer)
        Dim PaxStationList As List(Of clsAcftStation)
        Dim TotalPaxSt As Integer
        Dim RemainPaxNb As Integer
        Try
            ' if number of pax are changed from what it was
            If TotalPax <> MyClass.GetTotalPax Then
                PaxStationList = MyClass.OrderByPaxNumberPriority(MyClass.GetPaxStations)
                For Each PaxSt As clsAcftStation In PaxStationList
                    TotalPaxSt += PaxSt.MaxPax
                Next
                If TotalPax > TotalPaxSt Then
                    Throw New TotalPaxExceededException
                Else
                    RemainPaxNb = TotalPax
                    For Each PaxSt As clsAcftStation In PaxStationList
                        ' The event flag is cleared before ClearPax and UpdatePax and set back
                        ' afterwards. This happens for every station, including those left empty
                        ' once RemainPaxNb reaches 0.
                        PaxSt.RaisePaxNbChangedEvent = False
                        PaxSt.ClearPax()
                        If RemainPaxNb > 0 Then
                            If RemainPaxNb >= PaxSt.MaxPax Then
                                PaxSt.UpdatePax(PaxSt.MaxPax)
                                RemainPaxNb = RemainPaxNb - PaxSt.MaxPax
                            Else
                                PaxSt.UpdatePax(RemainPaxNb)
                                RemainPaxNb = 0
                            End If
                        End If
                        PaxSt.RaisePaxNbChangedEvent = True
                    Next
                End If
            End If
        Catch ex As TotalPaxExceededException
            ' Rethrown with the same message so the type survives this method. FillPaxFromTotalPax
            ' then wraps it into a plain Exception.
            Throw New TotalPaxExceededException(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Sub FillPaxFromTotalPaxByLetterPriority(ByVal TotalPax As Integer)
        ' a: number of passenger stations.
        ' b: list of stations ordered by letterpriority: A<B<C<Z - i.e. with AA - ZZ being last 
        '    if no letter priority is given in the configuration.
        ' say TotalPax = 7
        ' a = 4 stations
        ' let assume that the pax number are equal to 3, 3, 2, and 2 for the stations a, b, c, and d
        ' then we want to get 2, 2, 2, 1 when re-allocating the pax
        Dim PaxStationList As List(Of clsAcftStation)
        Dim TotalPaxSt As Integer
        Dim NbStations As Integer
        Dim NbPaxStation As Integer
        Dim RemainPaxNb As Integer
        Dim RemainPaxStation As Integer
        Try
            ' if number of pax are changed from what it was
            If TotalPax <> MyClass.GetTotalPax Then
                PaxStationList = MyClass.OrderByPaxLetterPriority(MyClass.GetPaxStations)
                ' get the total pax number from the configuration
                ' and pax number from the qualified stations
                For Each PaxSt As clsAcftStation In PaxStationList
                    TotalPaxSt += PaxSt.MaxPax
                Next

                ' An empty station list has capacity 0, so any positive TotalPax throws here,
                ' before the integer division by NbStations further down can run.
                If TotalPax > TotalPaxSt Then

                    ' throw exception
                    Throw New TotalPaxExceededException

                Else
                    ' else fill the qualified pax stations with pax
                    ' get the pax number to be placed in the qualified stations
                    ' i.e. TotalPax
                    RemainPaxNb = TotalPax

                    ' get the station number of qualified pax stations
                    ' i.e. a = 4 stations
                    NbStations = PaxStationList.Count

                    ' get the max number of pax pr qualified station
                    ' i.e. 7 div 4 = 1
                    NbPaxStation = TotalPax \ NbStations

                    ' if NbPaxstation * NbStations < TotalPax
                    ' then put the rest on the first stations
                    ' i.e. 1*4 < 7:
                    ' NbPaxstation = 1 * 4 = 4
                    ' RemainPaxStation = 7 - 4
                    If NbPaxStation * NbStations < TotalPax Then
                        ' The per-station share is TotalPax \ NbStations, which divides down.
                        ' 7 pax on 4 stations gives 1 with remainder 3. 9 on 4 gives 2 with
                        ' remainder 1. 10 on 4 gives 2 with remainder 2.
                        RemainPaxStation = TotalPax - NbPaxStation * NbStations
                    End If

                    ' go through each shift
                    For Each PaxSt As clsAcftStation In PaxStationList
                        ' As in the number fill, the flag is off only while this station is
                        ' cleared and refilled.
                        PaxSt.RaisePaxNbChangedEvent = False
                        PaxSt.ClearPax()
                        If RemainPaxNb > 0 Then
                            ' if pax number pr qualified pax station is
                            ' bigger or equal to each pax stations max pax number
                            ' then fill in that stations max pax and adjust RemainPaxNb and Remainpaxstation
                            If NbPaxStation >= PaxSt.MaxPax Then

                                ' if RemainPaxNb >= PaxSt.Maxpax then fill the stations max pax in the shift
                                ' and adjust the Remainpaxnb and RemainPaxstation
                                If RemainPaxNb >= PaxSt.MaxPax Then
                                    ' When the even share meets or exceeds this station's MaxPax,
                                    ' the station is filled to MaxPax and the unused share
                                    ' (NbPaxStation - MaxPax) is added to RemainPaxStation for
                                    ' later stations. A share of 3 on a 2-seat station, for
                                    ' example, places 2 and adds 1.
                                    PaxSt.UpdatePax(PaxSt.MaxPax)
                                    RemainPaxNb = RemainPaxNb - PaxSt.MaxPax
                                    RemainPaxStation = RemainPaxStation + (NbPaxStation - PaxSt.MaxPax)
                                Else
                                    ' else if RemainPaxNb < PaxSt.MaxPax then fill the remain pax in the shift
                                    ' and set the remain pax nb to 0 - i.e. done
                                    PaxSt.UpdatePax(RemainPaxNb)
                                    RemainPaxNb = 0
                                End If

                            Else
                                ' else if pax number pr qualified pax station is smaller than each pax stations max pax number
                                ' then fill in pax number pr qualified station
                                PaxSt.UpdatePax(NbPaxStation)
                                ' The station first gets the even share. The remaining extras then
                                ' top it up as far as its MaxPax allows.
                                RemainPaxNb = RemainPaxNb - NbPaxStation

                                ' then fill in the RemainPaxStations in the current and next shifts
                                If RemainPaxStation > 0 Then

                                    ' fill as much as possible in the current station
                                    If RemainPaxStation + NbPaxStation > PaxSt.MaxPax Then
                                        ' Trace with 7 pax on four 3-seat stations: share 1,
                                        ' extras 3. Station one gets 1, then is topped to 3, so
                                        ' RemainPaxNb goes 7 to 6 to 4 and the extras go 3 to 1.
                                        ' Station two gets 1 and then PaxNb + 1, taking
                                        ' RemainPaxNb to 2. Stations three and four take 1 each,
                                        ' ending at 0.
                                        If RemainPaxNb >= PaxSt.MaxPax - NbPaxStation Then
                                            PaxSt.UpdatePax(PaxSt.MaxPax)
                                            RemainPaxNb = RemainPaxNb - (PaxSt.MaxPax - NbPaxStation)
                                            RemainPaxStation = RemainPaxStation - (PaxSt.MaxPax - NbPaxStation)
                                        ElseIf RemainPaxNb >= PaxSt.MaxPax Then
                                            PaxSt.UpdatePax(PaxSt.MaxPax)
                                            RemainPaxNb = RemainPaxNb - PaxSt.MaxPax
                                            RemainPaxStation = RemainPaxStation + NbPaxStation
                                        ElseIf RemainPaxNb >= NbPaxStation Then
                                            PaxSt.UpdatePax(PaxSt.PaxNb + NbPaxStation)
                                            RemainPaxNb = RemainPaxNb - NbPaxStation
                                        End If
                                    Else
                                        ' The remaining extras fit within this station's MaxPax,
                                        ' so they all go here and no extras remain for later
                                        ' stations.
                                        PaxSt.UpdatePax(PaxSt.PaxNb + RemainPaxStation)
                                        RemainPaxNb = RemainPaxNb - RemainPaxStation
                                        RemainPaxStation = 0
                                    End If


                                End If
                            End If
                        End If
                        PaxSt.RaisePaxNbChangedEvent = True
                    Next
                End If
            End If
        Catch ex As TotalPaxExceededException
            ' Rethrown under the same type and message. FillPaxFromTotalPax then turns it into a
            ' plain Exception.
            Throw New TotalPaxExceededException(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Orders stations by numeric priority through a SortedList keyed on that number, so keys must
    ''' be unique. Two stations with the same number make Add throw, and the fill then fails with a
    ''' plain Exception. Stations without a numeric priority follow the sorted ones in list order.
    ''' </summary>
    Private Function OrderByPaxNumberPriority(ByVal PaxStationList As List(Of clsAcftStation)) As List(Of clsAcftStation)
        Dim PaxStationlistby As New SortedList(Of Integer, clsAcftStation)
        Dim NoPriorityStations As New List(Of clsAcftStation)
        Try
            For Each PaxStation As clsAcftStation In PaxStationList
                If PaxStation.PaxPriority <> "" Then
                    If IsNumeric(PaxStation.PaxPriority) Then
                        PaxStationlistby.Add(CInt(PaxStation.PaxPriority), PaxStation)
                    Else
                        NoPriorityStations.Add(PaxStation)
                    End If
                Else
                    NoPriorityStations.Add(PaxStation)
                End If
            Next
            ' SortedList.Values comes out in ascending key order. Priorities "3", "", "1"
            ' therefore give the "1" station, then the "3" station, then the blank one.
            Dim OrderedStations As New List(Of clsAcftStation)(PaxStationlistby.Values)
            OrderedStations.AddRange(NoPriorityStations)
            Return OrderedStations
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Keys each station by the first character of its priority, and stations without one get "Z".
    ''' SortedList.Add throws on a duplicate key, so two stations with the same letter, or two
    ''' stations without a priority, make the letter fill fail with a plain Exception.
    ''' </summary>
    Private Function OrderByPaxLetterPriority(ByVal PaxStationList As List(Of clsAcftStation)) As List(Of clsAcftStation)
        Dim PaxStationlistby As New SortedList(Of String, clsAcftStation)
        Try
            For Each PaxStation As clsAcftStation In PaxStationList
                If PaxStation.PaxPriority.Trim <> "" Then
                    If PaxStation.PaxPriority.Length >= 1 Then
                        PaxStationlistby.Add(PaxStation.PaxPriority.Substring(0, 1), PaxStation)
                    Else
                        PaxStationlistby.Add("Z", PaxStation)
                    End If
                Else
                    PaxStationlistby.Add("Z", PaxStation)
                End If
            Next
            Return New List(Of clsAcftStation)(PaxStationlistby.Values)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Always returns four entries in the order Adult, Female, Child, Infant. Pax types other than
    ''' Female and Child, Male included, are counted as Adult, and infants come from each station's
    ''' InfantsPax rather than its PaxList. A station holding Male, Female and Adult with InfantsPax
    ''' 1 gives 2, 1, 0, 1.
    ''' </summary>
    Public Function GetPaxCategories() As List(Of clsPaxCategory)
        Dim PaxCatList As New List(Of clsPaxCategory)
        Dim AdultCat As New clsPaxCategory(PersonType.Adult)
        Dim FemaleCat As New clsPaxCategory(PersonType.Female)
        Dim ChildCat As New clsPaxCategory(PersonType.Child)
        Dim InfantCat As New clsPaxCategory(PersonType.Infant)
        Try
            For Each PaxSt As clsAcftStation In MyClass.GetPaxStations
                If Not PaxSt.PaxList Is Nothing Then
                    For Each PaxPerson As clsAcftPax In PaxSt.PaxList
                        Select Case PaxPerson.Type
                            Case PersonType.Adult
                                AdultCat.Number += 1
                            Case PersonType.Female
                                FemaleCat.Number += 1
                            Case PersonType.Child
                                ChildCat.Number += 1
                            Case Else
                                AdultCat.Number += 1
                        End Select
                    Next
                End If
                InfantCat.Number += PaxSt.InfantsPax
            Next
            ' assemble the list and return
            PaxCatList.Add(AdultCat)
            PaxCatList.Add(FemaleCat)
            PaxCatList.Add(ChildCat)
            PaxCatList.Add(InfantCat)
            Return PaxCatList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetAdultPax() As Integer
        Dim TotalAdult As Integer = 0
        Try
            For Each PaxSt As clsAcftStation In MyClass.GetPaxStations
                TotalAdult += PaxSt.AdultPax
            Next
            Return TotalAdult
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the Male, Female and Children setters, there is no RemoveAllPax step, so the value is
    ''' added on top of the adults already seated.
    ''' </summary>
    Public Sub SetAdultPax(ByVal Value As Integer)
        Try
            MyClass.SetPaxCategory(PersonType.Adult, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetMalePax() As Integer
        Dim TotalCat As Integer = 0
        Try
            For Each PaxSt As clsAcftStation In MyClass.GetPaxStations
                TotalCat += PaxSt.MalePax
            Next
            Return TotalCat
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Resetting every male to adult first makes the new value absolute rather than added to the
    ''' old count. Males 3 followed by Males 2 leaves 2 males, not 5.
    ''' </summary>
    Public Sub SetMalePax(ByVal Value As Integer)
        Try
            MyClass.RemoveAllPax(PersonType.Male)
            MyClass.SetPaxCategory(PersonType.Male, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetFemalePax() As Integer
        Dim TotalCat As Integer = 0
        Try
            For Each PaxSt As clsAcftStation In MyClass.GetPaxStations
                TotalCat += PaxSt.FemalePax
            Next
            Return TotalCat
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Sub SetFemalePax(ByVal Value As Integer)
        Try
            MyClass.RemoveAllPax(PersonType.Female)
            MyClass.SetPaxCategory(PersonType.Female, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetChildrenPax() As Integer
        Dim TotalCat As Integer = 0
        Try
            For Each PaxSt As clsAcftStation In MyClass.GetPaxStations
                TotalCat += PaxSt.ChildrenPax
            Next
            Return TotalCat
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Sub SetChildrenPax(ByVal Value As Integer)
        Try
            MyClass.RemoveAllPax(PersonType.Child)
            MyClass.SetPaxCategory(PersonType.Child, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetInfantsPax() As Integer
        Dim TotalCat As Integer = 0
        Try
            For Each PaxSt As clsAcftStation In MyClass.GetPaxStations
                TotalCat += PaxSt.InfantsPax
            Next
            Return TotalCat
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Infants are not checked against seat capacity here. SetPaxCategory passes them straight to
    ''' the first pax station.
    ''' </summary>
    Public Sub SetInfantsPax(ByVal Value As Integer)
        Try
            MyClass.SetPaxCategory(PersonType.Infant, Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Changes Pax.Type in place while enumerating. The PaxList collection itself is not modified,
    ''' so the For Each stays valid.
    ''' </summary>
    Private Sub RemoveAllPax(ByVal Type As PersonType)
        ' turn all pax of the given category back into adults
        Try
            For Each PaxSt As clsAcftStation In MyClass.GetPaxStations
                If PaxSt.ActualPaxNb > 0 AndAlso PaxSt.PaxList.Count > 0 Then
                    For Each Pax As clsAcftPax In PaxSt.PaxList
                        If Pax.Type = Type Then
                            Pax.Type = PersonType.Adult
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Infants go to station 0, which throws if there are no pax stations. The error is wrapped
    ''' like every other failure. For other types, the capacity check counts only seats beyond the
    ''' current adults: with MaxPax 10, TotalPax 6 and AdultPax 6, setting Female 3 checks 6 + 3 - 6
    ''' = 3 against 10.
    ''' </summary>
    Private Sub SetPaxCategory(ByVal Type As PersonType, ByVal Value As Integer)
        Dim RemainPax As Integer
        Try
            If Type = PersonType.Infant Then
                ' if type is an infant then it has to be allocated to a adult on the first station
                MyClass.GetPaxStations(0).SetPaxCategory(PersonType.Infant, Value)
            Else
                ' chek that news total pax number remains inside config max limit
                If TotalPax + Value - AdultPax <= MyClass.GetMaxPax Then
                    ' there are enough free seat to expand the adults pax category with the given pax number
                    ' allocate the pax in the shifts
                    RemainPax = Value
                    ' For Adult, seats are added in free space station by station. For other
                    ' types, existing adults are converted station by station: Female 3 over
                    ' stations with AdultPax 2 and 4 converts 2 in the first and 1 in the second.
                    For Each PaxSt As clsAcftStation In MyClass.GetPaxStations
                        If Type = PersonType.Adult Then
                            If PaxSt.AdultPax < PaxSt.MaxPax Then
                                If PaxSt.MaxPax - PaxSt.AdultPax >= RemainPax Then
                                    PaxSt.SetPaxCategory(Type, RemainPax)
                                    RemainPax = 0
                                Else
                                    ' RemainPax is reduced before the station call, so both lines
                                    ' use AdultPax as it was before this station's change.
                                    RemainPax = RemainPax - (PaxSt.MaxPax - PaxSt.AdultPax)
                                    PaxSt.SetPaxCategory(Type, PaxSt.MaxPax - PaxSt.AdultPax)
                                End If
                            End If
                        Else
                            ' substract pax number from pax category
                            If PaxSt.AdultPax > 0 Then
                                If PaxSt.AdultPax >= RemainPax Then
                                    PaxSt.SetPaxCategory(Type, RemainPax)
                                    RemainPax = 0
                                Else
                                    RemainPax = RemainPax - PaxSt.AdultPax
                                    PaxSt.SetPaxCategory(Type, PaxSt.AdultPax)
                                End If
                            End If
                        End If
                    Next
                    ' Both capacity failures here are caught by the catch-all below and leave as a
                    ' plain Exception carrying the TotalPaxExceededException text. Stations
                    ' already updated in this loop keep their new categories.
                    If RemainPax > 0 Then Throw New TotalPaxExceededException
                Else
                    Throw New TotalPaxExceededException
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Sums MaxPax over the cached list only. SetPaxCategory evaluates AdultPax, which builds the
    ''' list, before it calls this.
    ''' </summary>
    Public Function GetMaxPax() As Integer
        Dim TotalPax As Integer = 0
        Try
            If Not pPaxStationsList Is Nothing AndAlso pPaxStationsList.Count > 0 Then
                For Each Station As clsAcftStation In pPaxStationsList
                    TotalPax += Station.MaxPax
                Next
            End If
            Return TotalPax
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Sums tank weights from the cache. HandleFuelChanged and the equality guard in
    ''' FillFuelFromTotalFuel both compare against this sum.
    ''' </summary>
    Public Function GetTotalFuel() As Double
        Dim FuelWeigkt As Double = 0
        Try
            If Not pFuelStationsList Is Nothing AndAlso pFuelStationsList.Count > 0 Then
                For Each Station As clsAcftStation In pFuelStationsList
                    FuelWeigkt += Station.WeightKg
                Next
            End If
            Return FuelWeigkt
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetMaxFuel() As Double
        Dim FuelWeigkt As Double = 0
        Try
            If Not pFuelStationsList Is Nothing AndAlso pFuelStationsList.Count > 0 Then
                For Each Station As clsAcftStation In pFuelStationsList
                    FuelWeigkt += Station.MaxWeightKg
                Next
            End If
            Return FuelWeigkt
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Tanks are filled in list order, each to its maximum until the total runs out. Tanks of 500,
    ''' 800 and 300 with 1000 requested receive 500, 500 and 0. The capacity check runs before the
    ''' MinReqFuel check, and the remainder is tracked as Decimal.
    ''' </summary>
    Public Sub FillFuelFromTotalFuel(ByVal TotalFuel As Double)
        Dim TotalFuelSt, GuidedTotalFuel As Decimal
        Dim FuelStList As List(Of clsAcftStation)
        Try
            If Not TotalFuel = MyClass.GetTotalFuel Then
                ' get the station list and calculate max total fuel - order can be changed in comp conf.
                FuelStList = pFuelStationsList
                For Each FuelSt As clsAcftStation In FuelStList
                    TotalFuelSt += FuelSt.MaxWeightKg
                Next
                If TotalFuel > TotalFuelSt Then
                    Throw New TotalFuelWeightExceededException
                ElseIf TotalFuel < Me.MinReqFuel Then
                    Throw New TotalFuelWeightLessThanMinReqException
                Else
                    GuidedTotalFuel = CDec(TotalFuel)
                    ' SetFuelWeight for each FuelStation
                    For Each FuelSt As clsAcftStation In FuelStList
                        FuelSt.ClearWeight()
                        If GuidedTotalFuel > 0 Then
                            ' Reduce SetFuel to .. if SetFuel > TotalFuel left to distribute
                            If GuidedTotalFuel >= FuelSt.MaxWeightKg Then
                                FuelSt.AddWeight(FuelSt.MaxWeightKg)
                                GuidedTotalFuel = GuidedTotalFuel - FuelSt.MaxWeightKg
                            Else
                                FuelSt.AddWeight(GuidedTotalFuel)
                                GuidedTotalFuel = 0
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As TotalFuelWeightLessThanMinReqException
            ' Both fuel exceptions are rethrown as the same objects so callers can catch their
            ' types. Throw ex restarts the stack trace at this line.
            Throw ex
        Catch ex As TotalFuelWeightExceededException
            Throw ex
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the luggage list on first call and returns the cached list, whose order drives
    ''' FillLuggageFromTotalLuggage.
    ''' </summary>
    Public Function GetLuggageStations() As List(Of clsAcftStation)
        Try
            MyClass.MakeLuggageStationsList()
            Return Me.pLuggageStationsList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Sums luggage weights from the cache. This is the value that HandleWeightChanged stores and
    ''' that the fill's equality guard compares against.
    ''' </summary>
    Public Function GetTotalLuggage() As Double
        Dim LuggageWeigkt As Double = 0
        Try
            If Not pLuggageStationsList Is Nothing AndAlso pLuggageStationsList.Count > 0 Then
                For Each Station As clsAcftStation In pLuggageStationsList
                    LuggageWeigkt += Station.WeightKg
                Next
            End If
            Return LuggageWeigkt
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Splits the total evenly across the luggage stations, then pushes any overflow and rounding
    ''' remainder onto the stations that still have room. An empty list has capacity 0, so a
    ''' positive total throws before the division by the station count.
    ''' </summary>
    Public Sub FillLuggageFromTotalLuggage(ByVal TotalLuggage As Double)
        ' The filling of the luggage stations is equal for all configurations.
        ' If, for any particular configurations, there is need to change (e.g. if some
        ' stations are locked for any reason), then a PrFlt should be made before the
        ' flight can go ahead.
        Dim LuggageStList As List(Of clsAcftStation)
        Dim TotalLuggageSt, LuggageStWeight, LuggageStWeightRest As Double
        Dim GuidedTotalLuggage As Double
        Try
            If Not TotalLuggage = MyClass.GetTotalLuggage Then
                ' get the station list and calculate max total luggage - order can be changed in comp conf.
                LuggageStList = pLuggageStationsList
                For Each LuggageSt As clsAcftStation In LuggageStList
                    TotalLuggageSt += LuggageSt.MaxWeightKg
                Next
                If TotalLuggage > TotalLuggageSt Then
                    Throw New TotalLuggageExceededException()
                Else
                    GuidedTotalLuggage = TotalLuggage
                    ' AddWeight for each Luggageation
                    LuggageStWeight = CInt(Fix(TotalLuggage / LuggageStList.Count * 100)) / 100
                    If LuggageStWeight * LuggageStList.Count < TotalLuggage Then
                        ' CInt rounds the remainder to whole hundredths, which absorbs
                        ' floating-point noise such as 0.0100000000000051 becoming 0.01.
                        LuggageStWeightRest = CInt((TotalLuggage - LuggageStWeight * LuggageStList.Count) * 100) / 100
                    End If
                    For Each LuggageSt As clsAcftStation In LuggageStList
                        LuggageSt.RaiseWeightChangedEvent = False
                        LuggageSt.ClearWeight()
                        If GuidedTotalLuggage > 0 Then
                            ' Reduce Luggage weight to .. if Luggage weight > Luggage weight left
                            If LuggageStWeight >= LuggageSt.MaxWeightKg Then
                                If GuidedTotalLuggage >= LuggageSt.MaxWeightKg Then
                                    LuggageSt.AddWeight(LuggageSt.MaxWeightKg)
                                    GuidedTotalLuggage = GuidedTotalLuggage - LuggageSt.MaxWeightKg
                                    LuggageStWeightRest = LuggageStWeightRest + (LuggageStWeight - LuggageSt.MaxWeightKg)
                                Else
                                    LuggageSt.AddWeight(GuidedTotalLuggage)
                                    GuidedTotalLuggage = 0
                                End If
                            Else
                                LuggageSt.AddWeight(LuggageStWeight)
                                GuidedTotalLuggage = GuidedTotalLuggage - LuggageStWeight
                                ' now fill the LuggageStWeightRest into 2 stations
                                If LuggageStWeightRest > 0 Then
                                    ' Continuing the 100 kg example with 50 kg stations: 0.01 +
                                    ' 33.33 fits, so the first station gets 33.34, the rest
                                    ' becomes 0, and the other two stations get 33.33 each.
                                    If LuggageStWeightRest + LuggageStWeight > LuggageSt.MaxWeightKg Then
                                        ' Luggage station can only be filled to the station MaxWeight - hence the rest has to be redistributed
                                        If GuidedTotalLuggage >= LuggageSt.MaxWeightKg - LuggageStWeight Then
                                            LuggageSt.AddWeight(LuggageSt.MaxWeightKg - LuggageStWeight)
                                            GuidedTotalLuggage = GuidedTotalLuggage - (LuggageSt.MaxWeightKg - LuggageStWeight)
                                            LuggageStWeightRest = LuggageStWeightRest - (LuggageSt.MaxWeightKg - LuggageStWeight)
                                        ElseIf GuidedTotalLuggage >= LuggageSt.MaxWeightKg Then
                                            LuggageSt.AddWeight(LuggageSt.MaxWeightKg)
                                            GuidedTotalLuggage = GuidedTotalLuggage - LuggageSt.MaxWeightKg
                                            LuggageStWeightRest = LuggageStWeightRest + LuggageStWeight
                                        ElseIf GuidedTotalLuggage >= LuggageStWeight Then
                                            LuggageSt.AddWeight(LuggageStWeight)
                                            GuidedTotalLuggage = GuidedTotalLuggage - LuggageStWeight
                                        End If
                                    Else
                                        LuggageSt.AddWeight(LuggageStWeightRest)
                                        GuidedTotalLuggage = GuidedTotalLuggage - LuggageStWeightRest
                                        LuggageStWeightRest = 0
                                    End If
                                End If
                            End If
                        End If
                        ' The event flag is restored for every station, including those left empty
                        ' after the total was used up.
                        LuggageSt.RaiseWeightChangedEvent = True
                    Next
                End If
            End If
        Catch ex As TotalLuggageExceededException
            ' Rethrown under the same type with its message. The TotalWeight setter passes it on
            ' unchanged.
            Throw New TotalLuggageExceededException(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Sums MaxWeightKg over the cached luggage stations. This is the same capacity that
    ''' FillLuggageFromTotalLuggage checks against.
    ''' </summary>
    Public Function GetMaxLuggage() As Double
        Dim MaxLuggage As Double = 0
        Try
            If Not pLuggageStationsList Is Nothing AndAlso pLuggageStationsList.Count > 0 Then
                For Each Station As clsAcftStation In pLuggageStationsList
                    MaxLuggage += Station.MaxWeightKg
                Next
            End If
            Return MaxLuggage
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Maps record numbers to types. Numbers 4 to 9 map to User, and 12 to 17 map to Cruise or
    ''' EropsEtops depending on the cruise profile name. Numbers 11, 20, anything above 21, and 0 or
    ''' below match no branch and leave pType unchanged.
    ''' </summary>
    Public Sub SetConfType(ByVal ConfNumber As Integer)
        Try
            Select Case ConfNumber
                Case 1
                    Me.pType = AcftConfType.General
                Case 2
                    Me.pType = AcftConfType.ATC
                Case 3
                    Me.pType = AcftConfType.Basic
                Case 10
                    Me.pType = AcftConfType.Climb
                Case 18
                    Me.pType = AcftConfType.DescentHolding
                Case 19
                    Me.pType = AcftConfType.Takeoff
                Case 21
                    Me.pType = AcftConfType.Landing
                Case Else
                    If ConfNumber >= 4 And ConfNumber <= 9 Then
                        Me.pType = AcftConfType.User
                    ElseIf ConfNumber >= 12 And ConfNumber <= 17 Then
                        If MyClass.GetCruiseProfileName Is Nothing Then
                            Me.pType = AcftConfType.Cruise
                        ElseIf MyClass.GetCruiseProfileName.ToUpper.IndexOf("EROPS") >= 0 Or MyClass.GetCruiseProfileName.ToUpper.IndexOf("ETOPS") >= 0 Then
                            Me.pType = AcftConfType.EropsEtops
                        Else
                            Me.pType = AcftConfType.Cruise
                        End If
                    End If
            End Select
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetConfName() As String
        ' returns the config name from the ppspport2.ns3 file decompiled and loaded into pData
        ' pData is loaded from the clsAcftConfList.BuildConfigList:
        ' pData = ppsfile.XmlDocument.VB6Rec.FirstChild.ItemOf(ConfIndex - 1)
        Const ConfNameStart As Integer = 36, ConfNameBytesReserved As Integer = 20
        Dim NewArr(ConfNameBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, ConfNameStart, NewArr, 0, ConfNameBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetCruiseProfileName() As String
        ' returns the cruise profile name from the ppspport2.ns3 file decompiled and loaded into pData
        ' pData is loaded from the clsAcftConfList.BuildConfigList:
        ' pData = ppsfile.XmlDocument.VB6Rec.FirstChild.ItemOf(ConfIndex - 1)
        Const ConfNameStart As Integer = 12, ConfNameBytesReserved As Integer = 20
        Dim NewArr(ConfNameBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, ConfNameStart, NewArr, 0, ConfNameBytesReserved)
            Return Encoding.ASCII.GetString(NewArr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Both lists are ensured before the lookup, so this works on an instance made with the
    ''' parameterless constructor after data is present. A key outside 1 to 10 raises
    ''' KeyNotFoundException, which leaves as a plain Exception.
    ''' </summary>
    Public Function GetSpeed(ByVal FlIndex As Integer) As Integer
        Try
            MyClass.MakeFlList()
            MyClass.MakeSpeedList()
            Return Me.SpeedList.Item(FlIndex)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' The three index values are Singles at 24, 28 and 32. These bytes also fall inside the text
    ''' windows read by GetSSR, GetRadio, GetSurv and GetJacket.
    ''' </summary>
    Public Function GetIndexArm() As Single
        Const IndexArmStart As Integer = 24, IndexArmBytesReserved As Integer = 4
        Dim NewArr(IndexArmBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, IndexArmStart, NewArr, 0, IndexArmBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetIndexFrac() As Single
        Const IndexFracStart As Integer = 28, IndexFracBytesReserved As Integer = 4
        Dim NewArr(IndexFracBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, IndexFracStart, NewArr, 0, IndexFracBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetIndex() As Single
        Const IndexStart As Integer = 32, IndexBytesReserved As Integer = 4
        Dim NewArr(IndexBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, IndexStart, NewArr, 0, IndexBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Returns a new station on every call. The dry mass goes in the constructor's fifth argument,
    ''' the slot where pax stations pass MaxPax, and 0 goes in the sixth.
    ''' </summary>
    Public Function GetEmptyStation() As clsAcftStation
        Try
            Return New clsAcftStation(1, "Empty", MyClass.GetDryArm, AcftstationType.Empty, MyClass.GetDryMass, 0)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Bytes 4 to 7 are also decoded by GetMaxTakeoffMass.
    ''' </summary>
    Public Function GetDryArm() As Single
        Const DryArmStart As Integer = 4, DryArmBytesReserved As Integer = 4
        Dim NewArr(DryArmBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, DryArmStart, NewArr, 0, DryArmBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetDryMass() As Double
        Const DryMassStart As Integer = 0, DryMassBytesReserved As Integer = 4
        Dim NewArr(DryMassBytesReserved - 1) As Byte
        Try
            Array.Copy(Data, DryMassStart, NewArr, 0, DryMassBytesReserved)
            Return ByteArrayToSingle(NewArr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' ReadOnlyCollection wraps the cached list without copying it. Callers cannot add or remove
    ''' limits, but the limit objects themselves are the shared instances.
    ''' </summary>
    Public Function GetArmsLimits() As ReadOnlyCollection(Of clsAcftArmLimit)
        Try
            MyClass.MakeArmsLimitList()
            Return New System.Collections.ObjectModel.ReadOnlyCollection(Of clsAcftArmLimit)(Me.pArmsLimitList)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Empty builds a fresh station each time. Fuel, Crew, Passenger and Luggage return the live
    ''' cached lists, building them first if needed. Any other type returns a new empty list.
    ''' </summary>
    Public Function GetStations(ByVal Type As AcftstationType) As List(Of clsAcftStation)
        ' Gets a list of stations based on AcftStationType
        Dim List As New List(Of clsAcftStation)
        Try
            Select Case Type
                Case AcftstationType.Empty
                    List.Add(New clsAcftStation(1, "Empty", MyClass.GetDryArm, AcftstationType.Empty, MyClass.GetDryMass, 0))
                Case AcftstationType.Fuel
                    List = MyClass.GetFuelStations
                Case AcftstationType.Crew
                    List = MyClass.GetCrewStations
                Case AcftstationType.Passenger
                    List = MyClass.GetPaxStations
                Case AcftstationType.Luggage
                    List = MyClass.GetLuggageStations
            End Select
            Return List
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
#End Region


End Class
