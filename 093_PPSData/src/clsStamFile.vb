' Loads routing and map options for the current user's company. Two strings of legacy flags come
' from the comma-separated PPSStam.dat in the company configuration directory. Each option is
' looked up first in FastRoutingSettings. When that stored setting is empty, Load derives the
' value from the flags or from a built-in default and writes it back to FastRoutingSettings, so
' later runs read the stored value instead. The results land in the plain properties of the
' STARTUP DATA region, and callers read them after calling Load. Until Load runs, those properties
' keep their type defaults.
Imports System.IO
Imports ConfigurationUtilities
Imports ASIoUtility
Imports SelnoTix.Legacy

Public Class clsStamFile
    ''' <summary>
    ''' Stays False until Load sets it from the NEWROUTE path flag or from the PPS version check.
    ''' </summary>
    Private pNewStoredRoutes As Boolean = False
    Private pCurrentUser As ASInterfaces.UserInterfaces.IUser = Nothing
    ''' <summary>
    ''' When the constructor was given Nothing, the first access fetches the user from
    ''' PPS2CBSettings.GetCurrentUser and caches it. Load uses its CurrentAccount to find the
    ''' company configuration directory.
    ''' </summary>
    Private ReadOnly Property CurrentUser As ASInterfaces.UserInterfaces.IUser
        Get
            If pCurrentUser Is Nothing Then
                pCurrentUser = PPS2CBSettings.GetCurrentUser
            End If
            Return pCurrentUser
        End Get
    End Property
    ''' <summary>
    ''' The given user is kept as it is. Passing Nothing defers the user lookup to the first
    ''' CurrentUser access.
    ''' </summary>
    Public Sub New(ByVal user As ASInterfaces.UserInterfaces.IUser)
        MyBase.New()
        pCurrentUser = user
    End Sub

    Public Property NewStoredRoutes() As Boolean
        Get
            Return pNewStoredRoutes
        End Get
        Set(ByVal value As Boolean)
            pNewStoredRoutes = value
        End Set
    End Property

    ''' <summary>
    ''' The fields of every line are joined into one flat array, so positions count across lines.
    ''' Field 54 holds the path option flags and field 85 holds the chart option letters. A file
    ''' with fewer than 86 fields makes one of those index reads throw, and the error is rewrapped
    ''' at the end.
    ''' </summary>
    Public Sub Load()

        Dim arr() As String = Nothing
        Dim arr2() As String
        Try
            If System.IO.File.Exists(System.IO.Path.Combine(PPS2CBSettings.CompanyConfigurationDir(CurrentUser.CurrentAccount), "PPSStam.dat")) Then
                ' Fields are split on commas with quoted fields honoured, so a comma inside quotes
                ' does not start a new field.
                Using Reader As New Microsoft.VisualBasic.FileIO.TextFieldParser(System.IO.Path.Combine(PPS2CBSettings.CompanyConfigurationDir(CurrentUser.CurrentAccount), "PPSStam.dat"))
                Reader.SetDelimiters(",")
                Reader.HasFieldsEnclosedInQuotes = True
                Do While Not Reader.EndOfData
                    arr2 = Reader.ReadFields
                    If arr Is Nothing Then
                        arr = arr2
                    Else
                        ' How the array grows: a first line of 3 fields fills indices 0 to 2. A
                        ' second line of 4 fields starts at 3, and the ReDim to 2 + 4 = 6 makes
                        ' room for indices 3 to 6.
                        Dim start As Integer = UBound(arr) + 1
                        ReDim Preserve arr(UBound(arr) + arr2.Length)
                        System.Array.Copy(arr2, 0, arr, start, arr2.Length)
                    End If
                Loop
                Reader.Close()
                End Using
            Else
                ' Without the file, 101 empty strings stand in, so indices 54 and 85 both read as
                ' "" and every flag-derived fallback comes out False.
                ReDim arr(100)
                Dim input As Integer
                For input = 0 To arr.Length - 1
                    arr(input) = ""
                Next input
            End If

            ' A null or empty configured value becomes "", and commas turn into spaces, so
            ' "AAAA,BBBB" is stored as "AAAA BBBB".
            Me.AvoidFIR = ConfigurationHelper.GetConfiguration(CurrentUser).Features.AvoidFIRCommaSeparated
            If String.IsNullOrEmpty(Me.AvoidFIR) Then
                Me.AvoidFIR = ""
            End If

            Me.AvoidFIR = Me.AvoidFIR.Replace(",", " ")

            'Homepath bzw. USROPT:
            Dim pfad As String = arr(54).Replace("""", "")
            If pfad.ToUpperInvariant.IndexOf("HOMEPATH") >= 0 Then
                Me.UseHomepath = True
            Else
                Me.UseHomepath = False
            End If

            'Create INTDEP subfolder
            Dim section = FastRoutingSettings.CreateInitDep()
            ' Each boolean option below follows this pattern. An empty stored setting means
            ' nothing has been saved yet, so the value comes from the legacy flags and is written
            ' back. Any stored text other than "TRUE" in any letter case counts as False and is
            ' left unchanged in the store.
            If section = "" Then
                If pfad.IndexOf("ADEP") >= 0 Then
                    Me.CreateInitDep = True
                    FastRoutingSettings.CreateInitDep = True
                Else
                    Me.CreateInitDep = False
                    FastRoutingSettings.CreateInitDep = False
                End If
            Else
                If section.ToUpperInvariant = "TRUE" Then
                    Me.CreateInitDep = True
                Else
                    Me.CreateInitDep = False
                End If
            End If

            'Draw SID/STARS
            If (pfad.IndexOf("LSS") >= 0) Or (pfad.IndexOf("FSS") >= 0) Then
                Me.DrawSIDSTAR = True
            Else
                Me.DrawSIDSTAR = False
            End If

            'Kartenoptionen:
            Me.ChartVer = arr(85).Replace("""", "")

            'Load TACAN Routes:
            section = FastRoutingSettings.LoadTACANRoutes()
            If section = "" Then
                If Me.ChartVer.IndexOf("T") >= 0 Then
                    Me.LoadTacanRoutes = True
                    FastRoutingSettings.LoadTACANRoutes = True
                Else
                    Me.LoadTacanRoutes = False
                    FastRoutingSettings.LoadTACANRoutes = False
                End If
            Else
                If section.ToUpperInvariant = "TRUE" Then
                    Me.LoadTacanRoutes = True
                Else
                    Me.LoadTacanRoutes = False
                End If
            End If

            'Draw FIR boundaries:
            section = FastRoutingSettings.DrawFIR()
            ' The single DrawFIR setting drives both LoadFIR and DrawFIR, so the two always hold
            ' the same value after Load.
            If section = "" Then
                If Me.ChartVer.IndexOf("F") >= 0 Then
                    Me.LoadFIR = True
                    Me.DrawFIR = True
                    FastRoutingSettings.DrawFIR = True
                Else
                    Me.LoadFIR = False
                    Me.DrawFIR = False
                    FastRoutingSettings.DrawFIR = False
                End If
            Else
                If section.ToUpperInvariant = "TRUE" Then
                    Me.LoadFIR = True
                    Me.DrawFIR = True
                Else
                    Me.LoadFIR = False
                    Me.DrawFIR = False
                End If
            End If

            'Draw grid placed MORA
            section = FastRoutingSettings.DrawGridMora
            If section = "" Then
                If Me.ChartVer.IndexOf("G") >= 0 Then
                    Me.LoadGRIDMora = True
                    FastRoutingSettings.DrawGridMora = True
                Else
                    Me.LoadGRIDMora = False
                    FastRoutingSettings.DrawGridMora = False
                End If
            Else
                If section.ToUpperInvariant = "TRUE" Then
                    Me.LoadGRIDMora = True
                Else
                    Me.LoadGRIDMora = False
                End If
            End If

            'Draw airwaylabels
            section = FastRoutingSettings.DrawAWYLabels()
            If section = "" Then
                If Me.ChartVer.IndexOf("A") >= 0 Then
                    Me.ShowAirwayLabels = True
                    FastRoutingSettings.DrawAWYLabels = True
                Else
                    Me.ShowAirwayLabels = False
                    FastRoutingSettings.DrawAWYLabels = False
                End If
            Else
                If section.ToUpperInvariant = "TRUE" Then
                    Me.ShowAirwayLabels = True
                Else
                    Me.ShowAirwayLabels = False
                End If
            End If

            'Draw Waypointlabels
            section = FastRoutingSettings.ShowWaypointInfo()
            If section = "" Then
                If Me.ChartVer.IndexOf("W") >= 0 Then
                    Me.ShowWaypointInfo = True
                    FastRoutingSettings.ShowWaypointInfo = True
                Else
                    Me.ShowWaypointInfo = False
                    FastRoutingSettings.ShowWaypointInfo = False
                End If
            Else
                If section.ToUpperInvariant = "TRUE" Then
                    Me.ShowWaypointInfo = True
                Else
                    Me.ShowWaypointInfo = False
                End If
            End If

            'Calc method
            section = FastRoutingSettings.DistCalcMethod()
            ' Stored text is matched case-insensitively against the enum names. An empty setting
            ' is saved as the upper-cased Distance name. Unrecognised text falls back to Distance
            ' without being overwritten in the store.
            If section = "" Then
                Me.DistCalcMethod = CalcMethod.Distance
                FastRoutingSettings.DistCalcMethod = Me.DistCalcMethod.ToString.ToUpperInvariant
            Else
                If section.ToUpperInvariant = CalcMethod.Distance.ToString.ToUpperInvariant Then
                    Me.DistCalcMethod = CalcMethod.Distance
                ElseIf section.ToUpperInvariant = CalcMethod.CALVELIA.ToString.ToUpperInvariant Then
                    Me.DistCalcMethod = CalcMethod.CALVELIA
                Else
                    Me.DistCalcMethod = CalcMethod.Distance
                End If
            End If


            'Kartenausschnitt
            section = FastRoutingSettings.MapAreaBuffer()
            ' Numeric options follow this pattern: an empty or non-numeric stored value is
            ' replaced by the default, and the default is written back. A numeric value with a
            ' fraction is rounded by CInt, and one too large for Integer throws and is rewrapped.
            If section = "" Then
                Me.GCRouteDistanceBuffer = 200
                FastRoutingSettings.MapAreaBuffer = Me.GCRouteDistanceBuffer.ToString
            Else
                If IsNumeric(section) Then
                    Me.GCRouteDistanceBuffer = CInt(section)
                Else
                    Me.GCRouteDistanceBuffer = 200
                    FastRoutingSettings.MapAreaBuffer = Me.GCRouteDistanceBuffer.ToString
                End If
            End If

            'Max Airwaydistance to empty ADEP/DEST
            section = FastRoutingSettings.MaxDepDestAwyDist()
            If section = "" Then
                Me.MaxDepDestAirwayDist = 200
                FastRoutingSettings.MaxDepDestAwyDist = Me.MaxDepDestAirwayDist.ToString
            Else
                If IsNumeric(section) Then
                    Me.MaxDepDestAirwayDist = CInt(section)
                Else
                    Me.MaxDepDestAirwayDist = 200
                    FastRoutingSettings.MaxDepDestAwyDist = Me.MaxDepDestAirwayDist.ToString
                End If
            End If

            'Get the STAM Settings:
            section = FastRoutingSettings.UseNATTracks()
            ' Unlike the flag-derived options, NAT tracks and the CDR2Closed setting below default
            ' to True when nothing is stored, and the STAM file plays no part in them.
            If section = "" Then
                Me.LoadNAT = True
                FastRoutingSettings.UseNATTracks = True
            Else
                If section.ToUpperInvariant = "TRUE" Then
                    Me.LoadNAT = True
                Else
                    Me.LoadNAT = False
                End If
            End If

            'Get the STAM Settings:
            section = FastRoutingSettings.CDR2Closed()
            If section = "" Then
                Me.CDR2Closed = True
                FastRoutingSettings.CDR2Closed = True
            Else
                If section.ToUpperInvariant = "TRUE" Then
                    Me.CDR2Closed = True
                Else
                    Me.CDR2Closed = False
                End If
            End If

            'Autoroute
            'Darf lower ats nahe dest verwendet werden:
            section = FastRoutingSettings.UseLowerAwyNearDest()
            If section = "" Then
                Me.AutorouteUseLowerAwysNearDest = True
                FastRoutingSettings.UseLowerAwyNearDest = True
            Else
                If section.ToUpper = "TRUE" Then
                    Me.AutorouteUseLowerAwysNearDest = True
                Else
                    Me.AutorouteUseLowerAwysNearDest = False
                End If
            End If
            'Max Routedist factor
            section = FastRoutingSettings.MaxRouteDistFactor()
            ' Same numeric pattern. The defaults are 30 for the route distance factor, 70 for the
            ' course difference, 25 for the STAR arrival stop distance and 100 for the arrival
            ' stop distance.
            If section = "" Then
                Me.AutorouteMaxRouteDistFactor = 30
                FastRoutingSettings.MaxRouteDistFactor = Me.AutorouteMaxRouteDistFactor.ToString
            Else
                If IsNumeric(section) Then
                    Me.AutorouteMaxRouteDistFactor = CInt(section)
                Else
                    Me.AutorouteMaxRouteDistFactor = 30
                    FastRoutingSettings.MaxRouteDistFactor = Me.AutorouteMaxRouteDistFactor.ToString
                End If
            End If
            'Max Course distance
            section = FastRoutingSettings.MaxCourseDiff()
            If section = "" Then
                Me.AutorouteMaxCourseDiff = 70
                FastRoutingSettings.MaxCourseDiff = Me.AutorouteMaxCourseDiff.ToString
            Else
                If IsNumeric(section) Then
                    Me.AutorouteMaxCourseDiff = CInt(section)
                Else
                    Me.AutorouteMaxCourseDiff = 70
                    FastRoutingSettings.MaxCourseDiff = Me.AutorouteMaxCourseDiff.ToString
                End If
            End If
            'Arrival distances:
            section = FastRoutingSettings.STARARRStopDistance()
            If section = "" Then
                Me.AutorouteStarArrDist = 25
                FastRoutingSettings.STARARRStopDistance = Me.AutorouteStarArrDist.ToString
            Else
                If IsNumeric(section) Then
                    Me.AutorouteStarArrDist = CInt(section)
                Else
                    Me.AutorouteStarArrDist = 25
                    FastRoutingSettings.STARARRStopDistance = Me.AutorouteStarArrDist.ToString
                End If
            End If

            section = FastRoutingSettings.ARRStopDistance()
            If section = "" Then
                Me.AutorouteArrDist = 100
                FastRoutingSettings.ARRStopDistance = Me.AutorouteArrDist.ToString
            Else
                If IsNumeric(section) Then
                    Me.AutorouteArrDist = CInt(section)
                Else
                    Me.AutorouteArrDist = 100
                    FastRoutingSettings.ARRStopDistance = Me.AutorouteArrDist.ToString
                End If
            End If

            ' The NEWROUTE flag is consulted only when PPSVersion32Bit equals "NO". Any other
            ' value sets NewStoredRoutes to True whatever the flags say.
            If SelnoTix.Legacy.PPSSettings.PPSVersion32Bit = "NO" Then
                If pfad.IndexOf("NEWROUTE") >= 0 Then
                    Me.NewStoredRoutes = True
                Else
                    Me.NewStoredRoutes = False
                End If
            Else
                Me.NewStoredRoutes = True
            End If
        Catch ex As Exception
            ' Any failure in Load, including a short field array or a failed CInt, is rethrown
            ' with the original exception as its inner exception.
            Throw New Exception("PPSData - clsStamData", ex)
        End Try
    End Sub

#Region "STARTUP  DATA"

    ''' <summary>
    ''' These fields back the public properties below. Load assigns every one of them except _Views.
    ''' </summary>
    Private _Views As Hashtable
    Private _AutorouteArrDist As Integer
    Private _AutorouteStarArrDist As Integer
    Private _AutorouteMaxCourseDiff As Integer
    Private _AutorouteMaxRouteDistFactor As Integer
    Private _AutorouteUseLowerAwysNearDest As Boolean
    Private _CDR2Closed As Boolean
    Private _LoadNAT As Boolean
    Private _MaxDepDestAirwayDist As Integer
    Private _GCRouteDistanceBuffer As Integer
    Private _DistCalcMethod As CalcMethod
    Private _ShowWaypointInfo As Boolean
    Private _ShowAirwayLabels As Boolean
    Private _LoadGRIDMora As Boolean
    Private _DrawFIR As Boolean
    Private _LoadFIR As Boolean
    Private _LoadTacanRoutes As Boolean
    Private _ChartVer As String
    Private _DrawSIDSTAR As Boolean
    Private _CreateInitDep As Boolean
    Private _UseHomepath As Boolean
    Private _AvoidFIR As String

    ''' <summary>
    ''' Load never assigns this property, so it holds whatever a caller sets and is Nothing
    ''' otherwise.
    ''' </summary>
    Public Property Views() As Hashtable
        Get
            Return Me._Views
        End Get
        Set(ByVal Value As Hashtable)
            Me._Views = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled by Load from the ARRStopDistance setting, defaulting to 100.
    ''' </summary>
    Public Property AutorouteArrDist() As Integer
        Get
            Return Me._AutorouteArrDist
        End Get
        Set(ByVal Value As Integer)
            Me._AutorouteArrDist = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from STARARRStopDistance, defaulting to 25.
    ''' </summary>
    Public Property AutorouteStarArrDist() As Integer
        Get
            Return Me._AutorouteStarArrDist
        End Get
        Set(ByVal Value As Integer)
            Me._AutorouteStarArrDist = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from MaxCourseDiff, defaulting to 70.
    ''' </summary>
    Public Property AutorouteMaxCourseDiff() As Integer
        Get
            Return Me._AutorouteMaxCourseDiff
        End Get
        Set(ByVal Value As Integer)
            Me._AutorouteMaxCourseDiff = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from MaxRouteDistFactor, defaulting to 30.
    ''' </summary>
    Public Property AutorouteMaxRouteDistFactor() As Integer
        Get
            Return Me._AutorouteMaxRouteDistFactor
        End Get
        Set(ByVal value As Integer)
            Me._AutorouteMaxRouteDistFactor = value
        End Set
    End Property

    ''' <summary>
    ''' Filled from UseLowerAwyNearDest, which is True when nothing is stored.
    ''' </summary>
    Public Property AutorouteUseLowerAwysNearDest() As Boolean
        Get
            Return Me._AutorouteUseLowerAwysNearDest
        End Get
        Set(ByVal Value As Boolean)
            Me._AutorouteUseLowerAwysNearDest = Value
        End Set
    End Property

    Public Property CDR2Closed() As Boolean
        Get
            Return Me._CDR2Closed
        End Get
        Set(ByVal Value As Boolean)
            Me._CDR2Closed = Value
        End Set
    End Property

    Public Property LoadNAT() As Boolean
        Get
            Return Me._LoadNAT
        End Get
        Set(ByVal Value As Boolean)
            Me._LoadNAT = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from MaxDepDestAwyDist, defaulting to 200.
    ''' </summary>
    Public Property MaxDepDestAirwayDist() As Integer
        Get
            Return Me._MaxDepDestAirwayDist
        End Get
        Set(ByVal Value As Integer)
            Me._MaxDepDestAirwayDist = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from MapAreaBuffer, defaulting to 200.
    ''' </summary>
    Public Property GCRouteDistanceBuffer() As Integer
        Get
            Return Me._GCRouteDistanceBuffer
        End Get
        Set(ByVal Value As Integer)
            Me._GCRouteDistanceBuffer = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds only Distance or CALVELIA after Load, because unknown stored text falls back to
    ''' Distance.
    ''' </summary>
    Public Property DistCalcMethod() As CalcMethod
        Get
            Return Me._DistCalcMethod
        End Get
        Set(ByVal Value As CalcMethod)
            Me._DistCalcMethod = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the stored setting, or from the letter W in ChartVer when nothing is stored.
    ''' </summary>
    Public Property ShowWaypointInfo() As Boolean
        Get
            Return Me._ShowWaypointInfo
        End Get
        Set(ByVal Value As Boolean)
            Me._ShowWaypointInfo = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the stored setting, or from the letter A in ChartVer when nothing is stored.
    ''' </summary>
    Public Property ShowAirwayLabels() As Boolean
        Get
            Return Me._ShowAirwayLabels
        End Get
        Set(ByVal Value As Boolean)
            Me._ShowAirwayLabels = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from DrawGridMora, or from the letter G in ChartVer when nothing is stored.
    ''' </summary>
    Public Property LoadGRIDMora() As Boolean
        Get
            Return Me._LoadGRIDMora
        End Get
        Set(ByVal Value As Boolean)
            Me._LoadGRIDMora = Value
        End Set
    End Property

    ''' <summary>
    ''' Always set together with LoadFIR from the single DrawFIR setting, falling back to the letter
    ''' F in ChartVer.
    ''' </summary>
    Public Property DrawFIR() As Boolean
        Get
            Return Me._DrawFIR
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawFIR = Value
        End Set
    End Property

    Public Property LoadFIR() As Boolean
        Get
            Return Me._LoadFIR
        End Get
        Set(ByVal Value As Boolean)
            Me._LoadFIR = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from LoadTACANRoutes, or from the letter T in ChartVer when nothing is stored.
    ''' </summary>
    Public Property LoadTacanRoutes() As Boolean
        Get
            Return Me._LoadTacanRoutes
        End Get
        Set(ByVal Value As Boolean)
            Me._LoadTacanRoutes = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds field 85 of the STAM data with quotes removed, or "" when the file is missing.
    ''' </summary>
    Public Property ChartVer() As String
        Get
            Return Me._ChartVer
        End Get
        Set(ByVal Value As String)
            Me._ChartVer = Value
        End Set
    End Property
    ''' <summary>
    ''' Recomputed on every Load from LSS or FSS in the path flags, since it has no stored setting.
    ''' </summary>
    Public Property DrawSIDSTAR() As Boolean
        Get
            Return Me._DrawSIDSTAR
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawSIDSTAR = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the CreateInitDep setting, or from the ADEP path flag when nothing is stored.
    ''' </summary>
    Public Property CreateInitDep() As Boolean
        Get
            Return Me._CreateInitDep
        End Get
        Set(ByVal Value As Boolean)
            Me._CreateInitDep = Value
        End Set
    End Property
    ''' <summary>
    ''' True when the path flags contain HOMEPATH in any letter case.
    ''' </summary>
    Public Property UseHomepath() As Boolean
        Get
            Return Me._UseHomepath
        End Get
        Set(ByVal Value As Boolean)
            Me._UseHomepath = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the company's configured FIR list with commas replaced by spaces, and never Nothing
    ''' after Load.
    ''' </summary>
    Public Property AvoidFIR() As String
        Get
            Return Me._AvoidFIR
        End Get
        Set(ByVal Value As String)
            Me._AvoidFIR = Value
        End Set
    End Property


#End Region


End Class
