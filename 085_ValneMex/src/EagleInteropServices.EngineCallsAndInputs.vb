''' <summary>
''' The engine's start and the inputs that the requests hand on to it unchanged.
''' </summary>
Partial Friend Class EagleInteropServices
    ''' <summary>
    ''' The log text names the same TagValid field as FLD_TAG_VALID, so renaming the field constant
    ''' also calls for the message to be changed to match.
    ''' </summary>
    Public Const FLD_TAG_VALID As String = "TagValid"
    Public Const LOG_NO_TAG_VALID_FLAG As String = "Release sent: no TagValid flag"

    ''' <summary>
    ''' Starts the takeoff and landing engine and reads the database servers of RIF.DAT;
    ''' Initialized tells whether any were found.
    ''' </summary>
    Public Sub New()
        ' The start follows the en-route wrapper's order but builds the takeoff and landing
        ' engine: fpc first, then an empty server list, then LoadRIF, whose Boolean result becomes
        ' mInitialized.
        fpc = New AdEagleInterop.AdTLCalc
        _dbServers = New List(Of String)
        mInitialized = LoadRIF()
    End Sub

    ''' <summary>Forgets the last flight's inputs and results.</summary>
    Public Sub Clear()
        ' Clear only forwards to fpc. None of the properties below store anything in this class,
        ' so after Clear they read whatever fpc then holds.
        fpc.Clear()
    End Sub

    ''' <summary>Runs the takeoff (and landing) calculation.</summary>
    Public Function CalcTakeoffWeight(mode As FormModes) As ErrCodes
        ' mode is handed on unchanged. Each setter below writes straight into fpc, so the inputs
        ' must be set before this call to be in fpc when it runs.
        Return CType(fpc.CalcTakeoffWeight(mode), ErrCodes)
    End Function

    ''' <summary>Runs the landing calculation.</summary>
    Public Function CalcLandingWeight(mode As FormModes) As ErrCodes
        ' This works like CalcTakeoffWeight, including the unchecked CType of the engine's return
        ' code into ErrCodes, where a code with no named member comes back as its bare number.
        Return CType(fpc.CalcLandingWeight(mode), ErrCodes)
    End Function

    ''' <summary>Submits the flight's report request (release data) to the engine.</summary>
    Public Function RequestReport() As ErrCodes
        ' It takes no arguments, so nothing reaches the engine through the call itself; any value
        ' the request needs must already have been set on fpc.
        Return CType(fpc.RequestReport(), ErrCodes)
    End Function

    ''' <summary>
    ''' From here on each property is a plain pass-through to the same-named member of fpc, in the
    ''' same type, with no range check, rounding or unit conversion in this class.
    ''' </summary>
    Public Property CostIndex As Integer
        Get
            Return fpc.CostIndex
        End Get
        Set(value As Integer)
            fpc.CostIndex = value
        End Set
    End Property

    ''' <summary>
    ''' The four CruiseInitial inputs are Integers, so a caller with fractional values has to
    ''' convert them before setting; nothing here rounds.
    ''' </summary>
    Public Property CruiseAltInitial As Integer
        Get
            Return fpc.CruiseAltInitial
        End Get
        Set(value As Integer)
            fpc.CruiseAltInitial = value
        End Set
    End Property

    Public Property CruiseIsaDevInitial As Integer
        Get
            Return fpc.CruiseIsaDevInitial
        End Get
        Set(value As Integer)
            fpc.CruiseIsaDevInitial = value
        End Set
    End Property

    Public Property CruiseWindDirInitial As Integer
        Get
            Return fpc.CruiseWindDirInitial
        End Get
        Set(value As Integer)
            fpc.CruiseWindDirInitial = value
        End Set
    End Property

    Public Property CruiseWindSpeedInitial As Integer
        Get
            Return fpc.CruiseWindSpeedInitial
        End Get
        Set(value As Integer)
            fpc.CruiseWindSpeedInitial = value
        End Set
    End Property

    ''' <summary>
    ''' EDD is a String while ETD is an Integer. Each is handed to fpc in its own type, with no
    ''' parsing or format check here.
    ''' </summary>
    Public Property EDD As String
        Get
            Return fpc.EDD
        End Get
        Set(value As String)
            fpc.EDD = value
        End Set
    End Property

    Public Property ETD As Integer
        Get
            Return fpc.ETD
        End Get
        Set(value As Integer)
            fpc.ETD = value
        End Set
    End Property

    ''' <summary>
    ''' EnrouteFuel, FuelBias, ReserveFuel, TaxiFuel and the minimum and maximum totals are Singles
    ''' passed as given; no unit is attached and none is converted.
    ''' </summary>
    Public Property EnrouteFuel As Single
        Get
            Return fpc.EnrouteFuel
        End Get
        Set(value As Single)
            fpc.EnrouteFuel = value
        End Set
    End Property

    ''' <summary>
    ''' The seven EnrouteSolutionID properties, like the seven PLDW and the seven landing SeqParms
    ''' below, are told apart only by their names. Each value must therefore go to the property
    ''' whose name matches its airport.
    ''' </summary>
    Public Property EnrouteSolutionIDDest As String
        Get
            Return fpc.EnrouteSolutionIDDest
        End Get
        Set(value As String)
            fpc.EnrouteSolutionIDDest = value
        End Set
    End Property

    Public Property EnrouteSolutionIDDestAlt1 As String
        Get
            Return fpc.EnrouteSolutionIDDestAlt1
        End Get
        Set(value As String)
            fpc.EnrouteSolutionIDDestAlt1 = value
        End Set
    End Property

    Public Property EnrouteSolutionIDDestAlt2 As String
        Get
            Return fpc.EnrouteSolutionIDDestAlt2
        End Get
        Set(value As String)
            fpc.EnrouteSolutionIDDestAlt2 = value
        End Set
    End Property

    Public Property EnrouteSolutionIDRefileAlt1 As String
        Get
            Return fpc.EnrouteSolutionIDRefileAlt1
        End Get
        Set(value As String)
            fpc.EnrouteSolutionIDRefileAlt1 = value
        End Set
    End Property

    Public Property EnrouteSolutionIDRefileAlt2 As String
        Get
            Return fpc.EnrouteSolutionIDRefileAlt2
        End Get
        Set(value As String)
            fpc.EnrouteSolutionIDRefileAlt2 = value
        End Set
    End Property

    Public Property EnrouteSolutionIDRefileDest As String
        Get
            Return fpc.EnrouteSolutionIDRefileDest
        End Get
        Set(value As String)
            fpc.EnrouteSolutionIDRefileDest = value
        End Set
    End Property

    Public Property EnrouteSolutionIDTakeAlt As String
        Get
            Return fpc.EnrouteSolutionIDTakeAlt
        End Get
        Set(value As String)
            fpc.EnrouteSolutionIDTakeAlt = value
        End Set
    End Property

    Public Property FlightNum As String
        Get
            Return fpc.FlightNum
        End Get
        Set(value As String)
            fpc.FlightNum = value
        End Set
    End Property

    Public Property FuelBias As Single
        Get
            Return fpc.FuelBias
        End Get
        Set(value As Single)
            fpc.FuelBias = value
        End Set
    End Property

    ''' <summary>
    ''' IsUnattended is a Boolean stored only in fpc; this class never reads it itself.
    ''' </summary>
    Public Property IsUnattended As Boolean
        Get
            Return fpc.IsUnattended
        End Get
        Set(value As Boolean)
            fpc.IsUnattended = value
        End Set
    End Property

    ''' <summary>
    ''' The report step in frmMain converts weights between KG and LB only on the values it writes
    ''' out. Nothing in this class converts MTOW, MFPTOW or the other weight inputs.
    ''' </summary>
    Public Property MFPTOW As Single
        Get
            Return fpc.MFPTOW
        End Get
        Set(value As Single)
            fpc.MFPTOW = value
        End Set
    End Property

    Public Property MTOW As Single
        Get
            Return fpc.MTOW
        End Get
        Set(value As Single)
            fpc.MTOW = value
        End Set
    End Property

    Public Property MaxTotalFuel As Single
        Get
            Return fpc.MaxTotalFuel
        End Get
        Set(value As Single)
            fpc.MaxTotalFuel = value
        End Set
    End Property

    ''' <summary>
    ''' MfptowLimitCode is the one text input among the weight limits. It passes to fpc as given,
    ''' with no check against known codes.
    ''' </summary>
    Public Property MfptowLimitCode As String
        Get
            Return fpc.MfptowLimitCode
        End Get
        Set(value As String)
            fpc.MfptowLimitCode = value
        End Set
    End Property

    Public Property MinTotalFuel As Single
        Get
            Return fpc.MinTotalFuel
        End Get
        Set(value As Single)
            fpc.MinTotalFuel = value
        End Set
    End Property

    ''' <summary>
    ''' OATForecast and OATSet are separate inputs; nothing here picks one over the other or copies
    ''' one into the other.
    ''' </summary>
    Public Property OATForecast As Single
        Get
            Return fpc.OATForecast
        End Get
        Set(value As Single)
            fpc.OATForecast = value
        End Set
    End Property

    Public Property OATSet As Single
        Get
            Return fpc.OATSet
        End Get
        Set(value As Single)
            fpc.OATSet = value
        End Set
    End Property

    Public Property OEW As Single
        Get
            Return fpc.OEW
        End Get
        Set(value As Single)
            fpc.OEW = value
        End Set
    End Property

    Public Property OewArm As Single
        Get
            Return fpc.OewArm
        End Get
        Set(value As Single)
            fpc.OewArm = value
        End Set
    End Property

    ''' <summary>
    ''' PLDW with no suffix sits beside six suffixed PLDW inputs; all seven are Singles passed
    ''' unchanged.
    ''' </summary>
    Public Property PLDW As Single
        Get
            Return fpc.PLDW
        End Get
        Set(value As Single)
            fpc.PLDW = value
        End Set
    End Property

    Public Property PLDWAlt1 As Single
        Get
            Return fpc.PLDWAlt1
        End Get
        Set(value As Single)
            fpc.PLDWAlt1 = value
        End Set
    End Property

    Public Property PLDWAlt2 As Single
        Get
            Return fpc.PLDWAlt2
        End Get
        Set(value As Single)
            fpc.PLDWAlt2 = value
        End Set
    End Property

    Public Property PLDWRefileAlt1 As Single
        Get
            Return fpc.PLDWRefileAlt1
        End Get
        Set(value As Single)
            fpc.PLDWRefileAlt1 = value
        End Set
    End Property

    Public Property PLDWRefileAlt2 As Single
        Get
            Return fpc.PLDWRefileAlt2
        End Get
        Set(value As Single)
            fpc.PLDWRefileAlt2 = value
        End Set
    End Property

    Public Property PLDWRefileDest As Single
        Get
            Return fpc.PLDWRefileDest
        End Get
        Set(value As Single)
            fpc.PLDWRefileDest = value
        End Set
    End Property

    Public Property PLDWTakeAlt As Single
        Get
            Return fpc.PLDWTakeAlt
        End Get
        Set(value As Single)
            fpc.PLDWTakeAlt = value
        End Set
    End Property

    Public Property PTOW As Single
        Get
            Return fpc.PTOW
        End Get
        Set(value As Single)
            fpc.PTOW = value
        End Set
    End Property

    ''' <summary>
    ''' QNHSet takes any Single with no range check, so values above and below 100 both pass
    ''' through. The report writer in frmMain formats a QNH result differently on each side of 100.
    ''' </summary>
    Public Property QNHSet As Single
        Get
            Return fpc.QNHSet
        End Get
        Set(value As Single)
            fpc.QNHSet = value
        End Set
    End Property

    ''' <summary>
    ''' ReleaseID and RequestID are plain strings with no format check. RequestID exists on both
    ''' engine wrappers, and each wrapper writes to its own fpc.
    ''' </summary>
    Public Property ReleaseID As String
        Get
            Return fpc.ReleaseID
        End Get
        Set(value As String)
            fpc.ReleaseID = value
        End Set
    End Property

    ''' <summary>
    ''' ReportOutPath is not checked here for existence or form; the string goes to fpc as given.
    ''' </summary>
    Public Property ReportOutPath As String
        Get
            Return fpc.ReportOutPath
        End Get
        Set(value As String)
            fpc.ReportOutPath = value
        End Set
    End Property

    Public Property RequestID As String
        Get
            Return fpc.RequestID
        End Get
        Set(value As String)
            fpc.RequestID = value
        End Set
    End Property

    Public Property ReserveFuel As Single
        Get
            Return fpc.ReserveFuel
        End Get
        Set(value As Single)
            fpc.ReserveFuel = value
        End Set
    End Property

    Public Property SDD As String
        Get
            Return fpc.SDD
        End Get
        Set(value As String)
            fpc.SDD = value
        End Set
    End Property

    Public Property SMLDW As Single
        Get
            Return fpc.SMLDW
        End Get
        Set(value As Single)
            fpc.SMLDW = value
        End Set
    End Property

    Public Property STD As String
        Get
            Return fpc.STD
        End Get
        Set(value As String)
            fpc.STD = value
        End Set
    End Property

    ''' <summary>
    ''' SeqParmsTakeoff and the seven SeqParmsLand inputs are Integers held only in fpc. Nothing
    ''' here links them to the solution ids above.
    ''' </summary>
    Public Property SeqParmsLandDest As Integer
        Get
            Return fpc.SeqParmsLandDest
        End Get
        Set(value As Integer)
            fpc.SeqParmsLandDest = value
        End Set
    End Property

    Public Property SeqParmsLandDestAlt1 As Integer
        Get
            Return fpc.SeqParmsLandDestAlt1
        End Get
        Set(value As Integer)
            fpc.SeqParmsLandDestAlt1 = value
        End Set
    End Property

    Public Property SeqParmsLandDestAlt2 As Integer
        Get
            Return fpc.SeqParmsLandDestAlt2
        End Get
        Set(value As Integer)
            fpc.SeqParmsLandDestAlt2 = value
        End Set
    End Property

    Public Property SeqParmsLandRefileAlt1 As Integer
        Get
            Return fpc.SeqParmsLandRefileAlt1
        End Get
        Set(value As Integer)
            fpc.SeqParmsLandRefileAlt1 = value
        End Set
    End Property

    Public Property SeqParmsLandRefileAlt2 As Integer
        Get
            Return fpc.SeqParmsLandRefileAlt2
        End Get
        Set(value As Integer)
            fpc.SeqParmsLandRefileAlt2 = value
        End Set
    End Property

    Public Property SeqParmsLandRefileDest As Integer
        Get
            Return fpc.SeqParmsLandRefileDest
        End Get
        Set(value As Integer)
            fpc.SeqParmsLandRefileDest = value
        End Set
    End Property

    Public Property SeqParmsLandTakeAlt As Integer
        Get
            Return fpc.SeqParmsLandTakeAlt
        End Get
        Set(value As Integer)
            fpc.SeqParmsLandTakeAlt = value
        End Set
    End Property

    Public Property SeqParmsTakeoff As Integer
        Get
            Return fpc.SeqParmsTakeoff
        End Get
        Set(value As Integer)
            fpc.SeqParmsTakeoff = value
        End Set
    End Property

    Public Property TaxiFuel As Single
        Get
            Return fpc.TaxiFuel
        End Get
        Set(value As Single)
            fpc.TaxiFuel = value
        End Set
    End Property

    ''' <summary>
    ''' UserWeight is a Single like the other weights and is not converted here.
    ''' </summary>
    Public Property UserWeight As Single
        Get
            Return fpc.UserWeight
        End Get
        Set(value As Single)
            fpc.UserWeight = value
        End Set
    End Property

    ''' <summary>
    ''' Version is a read-write string on fpc; this class only stores it there, reads it back and
    ''' compares it with nothing.
    ''' </summary>
    Public Property Version As String
        Get
            Return fpc.Version
        End Get
        Set(value As String)
            fpc.Version = value
        End Set
    End Property

    ''' <summary>
    ''' WindDirSet and WindSpeedSet are Integers passed as given. The KT and MPS scaling in frmMain
    ''' applies only to wind values it writes into the report, not to these inputs.
    ''' </summary>
    Public Property WindDirSet As Integer
        Get
            Return fpc.WindDirSet
        End Get
        Set(value As Integer)
            fpc.WindDirSet = value
        End Set
    End Property

    Public Property WindSpeedSet As Integer
        Get
            Return fpc.WindSpeedSet
        End Get
        Set(value As Integer)
            fpc.WindSpeedSet = value
        End Set
    End Property
End Class
