''' <summary>
''' The en-route engine's start, its calls and the inputs that the requests hand on to it unchanged.
''' </summary>
Partial Friend Class EaglERInteropServices
    ''' <summary>
    ''' Starts the en-route engine and reads the database servers of RIF.DAT; Initialized tells
    ''' whether any were found.
    ''' </summary>
    Public Sub New()
        ' fpc is created first because every member of this class, Clear and all properties
        ' included, calls straight into it. The server list then starts empty, and LoadRIF's
        ' Boolean result becomes mInitialized.
        fpc = New AdEaglERInterop.AdErCalc
        _dbServers = New List(Of String)
        mInitialized = LoadRIF()
    End Sub

    ''' <summary>Forgets the last flight's inputs and results.</summary>
    Public Sub Clear()
        fpc.Clear()
    End Sub

    ''' <summary>Reads the user's en-route parameters.</summary>
    Public Function GetEnrouteUserParms(mode As FormModes) As ErrCodes
        ' CType turns the engine's numeric return into ErrCodes without checking it, so a code
        ' with no named ErrCodes member still comes back as that bare number.
        Return CType(fpc.GetEnrouteUserParms(mode), ErrCodes)
    End Function

    ''' <summary>Runs the en-route calculation; XmlResults holds its result.</summary>
    Public Function CalcEnroute() As ErrCodes
        ' Set the inputs below before calling this; each setter writes straight into fpc, so they
        ' are already in fpc when the calculation starts.
        Return CType(fpc.CalcEnroute(), ErrCodes)
    End Function

    ''' <summary>
    ''' No property here keeps a value of its own. The getter reads back fpc's member, so after
    ''' Clear or on a fresh instance it returns whatever fpc then holds.
    ''' </summary>
    Public Property AltType As AlternateTypes
        Get
            Return fpc.AltType
        End Get
        Set(value As AlternateTypes)
            fpc.AltType = value
        End Set
    End Property

    Public Property ApCodeAlt As String
        Get
            Return fpc.ApCodeAlt
        End Get
        Set(value As String)
            fpc.ApCodeAlt = value
        End Set
    End Property

    Public Property ApCodeDest As String
        Get
            Return fpc.ApCodeDest
        End Get
        Set(value As String)
            fpc.ApCodeDest = value
        End Set
    End Property

    Public Property CalcMethod As CalcMethods
        Get
            Return fpc.CalcMethod
        End Get
        Set(value As CalcMethods)
            fpc.CalcMethod = value
        End Set
    End Property

    Public Property CalcType As CalcTypes
        Get
            Return fpc.CalcType
        End Get
        Set(value As CalcTypes)
            fpc.CalcType = value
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

    ''' <summary>
    ''' Left, Top and TopMost go to fpc unchanged; this class does nothing else with them.
    ''' </summary>
    Public Property Left As Integer
        Get
            Return fpc.Left
        End Get
        Set(value As Integer)
            fpc.Left = value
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

    Public Property SDD As String
        Get
            Return fpc.SDD
        End Get
        Set(value As String)
            fpc.SDD = value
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

    Public Property Top As Integer
        Get
            Return fpc.Top
        End Get
        Set(value As Integer)
            fpc.Top = value
        End Set
    End Property

    Public Property TopMost As Boolean
        Get
            Return fpc.TopMost
        End Get
        Set(value As Boolean)
            fpc.TopMost = value
        End Set
    End Property
End Class
