' Writes a "KEY;value" text file named Fastrouting.ini and returns its path in double quotes, for
' use as a command-line argument. Both public GetFastRoutingArgs overloads call
' GenerateFastRoutingIniFile. The object overload reduces the airports to their Identifier and the
' aircraft to its Name, then forwards to the string overload, which builds and writes the file.
' One shared instance is created lazily under a lock. The target directory comes from IniFileDir,
' which falls back to a default folder unless a caller sets it first, and each call overwrites the
' same file there.
Imports System.IO
Imports SelnoTix.Utility.ASIoUtility
Imports System.Text
Imports SelnoTix.Domain.Aircraft
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.NavigationDatabase.Interfaces
Public Class FastroutingIniFactory
    Public Enum StartUpMode
        Normal
        ShowRoute
        ShowAirway
    End Enum
    ''' <summary>
    ''' Backing field for IniFileDir; stays Nothing until the first read or an explicit set.
    ''' </summary>
    Private m_IniFileDir As ASDirectory
    Private Shared m_Instance As FastroutingIniFactory
    ''' <summary>
    ''' Guards creation of m_Instance so concurrent first calls all receive the same object.
    ''' </summary>
    Private Shared m_InstanceLock As Object = New Object

    Private Sub New()
        'singleton class
    End Sub

    ''' <summary>
    ''' The lock makes the Nothing check and the creation one step, so at most one instance is ever
    ''' built.
    ''' </summary>
    Public Shared Function Instance() As FastroutingIniFactory
        SyncLock m_InstanceLock
            If m_Instance Is Nothing Then m_Instance = New FastroutingIniFactory
            Return m_Instance
        End SyncLock
    End Function

    ''' <summary>
    ''' Quoting keeps a path with spaces together as one argument, e.g. C:\a b\Fastrouting.ini
    ''' becomes "C:\a b\Fastrouting.ini"; an empty string is returned if the file is not found after
    ''' generation.
    ''' </summary>
    Public Function GetFastRoutingArgs(ByVal StartUpMode As StartUpMode, user As IUser, uniqueId As Guid, ADEP As IAirport, DEST As IAirport, Flightlevel As Integer, DepartureTime As DateTime, Aircraft As EAircraft, OutputDir As ASDirectory, isExOPSFlight As Boolean, eropsAirportList As String, ATCRoute As String, AirwayId As String) As String
        Dim FastRoutingArgs As String = ""
        Dim FastRoutingIni As String = GenerateFastRoutingIniFile(StartUpMode, user, uniqueId, ADEP, DEST, Flightlevel, DepartureTime, Aircraft, OutputDir, isExOPSFlight, eropsAirportList, ATCRoute, AirwayId)
        If (File.Exists(FastRoutingIni)) Then
            FastRoutingArgs = String.Format("""{0}""", FastRoutingIni)
        End If
        Return FastRoutingArgs
    End Function

    ''' <summary>
    ''' Same flow as the other overload, but airport and aircraft identifiers are passed directly as
    ''' strings.
    ''' </summary>
    Public Function GetFastRoutingArgs(ByVal StartUpMode As StartUpMode, user As IUser, uniqueId As Guid, ADEPString As String, DESTString As String, Flightlevel As Integer, DepartureTime As DateTime, AircraftIdent As String, OutputDir As ASDirectory, isExOPSFlight As Boolean, eropsAirportList As String, ATCRoute As String, AirwayId As String) As String
        Dim FastRoutingArgs As String = ""
        Dim FastRoutingIni As String = GenerateFastRoutingIniFile(StartUpMode, user, uniqueId, ADEPString, DESTString, Flightlevel, DepartureTime, AircraftIdent, OutputDir, isExOPSFlight, eropsAirportList, ATCRoute, AirwayId)
        If (File.Exists(FastRoutingIni)) Then
            FastRoutingArgs = String.Format("""{0}""", FastRoutingIni)
        End If
        Return FastRoutingArgs
    End Function

    Private Function GenerateFastRoutingIniFile(ByVal StartUpMode As StartUpMode, user As IUser, uniqueId As Guid, ADEP As IAirport, DEST As IAirport, Flightlevel As Integer, DepartureTime As DateTime, Aircraft As EAircraft, OutputDir As ASDirectory, isExOPSFlight As Boolean, eropsAirportList As String, ATCRoute As String, AirwayId As String) As String
        ' ADEP, DEST and Aircraft must not be Nothing, since their members are read before
        ' forwarding.
        Return GenerateFastRoutingIniFile(StartUpMode, user, uniqueId, ADEP.Identifier, DEST.Identifier, Flightlevel, DepartureTime, Aircraft.Name, OutputDir, isExOPSFlight, eropsAirportList, ATCRoute, AirwayId)
    End Function

    Private Function GenerateFastRoutingIniFile(ByVal StartUpMode As StartUpMode, user As IUser, uniqueId As Guid, ADEPString As String, DESTString As String, Flightlevel As Integer, DepartureTime As DateTime, AircraftIdent As String, OutputDir As ASDirectory, isExOPSFlight As Boolean, eropsAirportList As String, ATCRoute As String, AirwayId As String) As String
        'Static FileName: Fastrouting.ini
        If Not IniFileDir.Exists Then
            ' Raised before any content is built, when the directory that will hold the file
            ' (IniFileDir) does not exist.
            Throw New Exception(String.Format("Error generating FastRouting ini file - the Output dir {0} doesn't exist", OutputDir))
        End If

        Dim sb As New StringBuilder
        ' ShowRoute and ShowAirway each add one leading line; with no value given, the line ends
        ' at the semicolon, as in "SHOWROUTE;".
        If StartUpMode = FastroutingIniFactory.StartUpMode.ShowRoute Then
            If String.IsNullOrEmpty(ATCRoute) Then
                sb.AppendLine("SHOWROUTE;")
            Else
                sb.AppendLine(String.Format("SHOWROUTE;{0}", ATCRoute))
            End If
        End If

        If StartUpMode = FastroutingIniFactory.StartUpMode.ShowAirway Then
            If String.IsNullOrEmpty(AirwayId) Then
                sb.AppendLine("SHOWAIRWAY;")
            Else
                sb.AppendLine(String.Format("SHOWAIRWAY;{0}", AirwayId))
            End If
        End If

        ' The shared keys follow in a fixed order, one per line.
        sb.AppendLine(String.Format("UniqueId;{0}", uniqueId.ToString))

        sb.AppendLine(String.Format("ADEP;{0}", ADEPString))
        sb.AppendLine(String.Format("DEST;{0}", DESTString))
        sb.AppendLine(String.Format("FLIGHTLEVEL;{0}", Flightlevel.ToString))
        ' Twelve digits with invariant culture, so hour 14 and minute 7 end the value with 1407,
        ' whatever the machine's locale.
        sb.AppendLine(String.Format("STD;{0}", DepartureTime.ToString("yyyyMMddHHmm", System.Globalization.CultureInfo.InvariantCulture)))
        sb.AppendLine(String.Format("ACFT;{0}", AircraftIdent))
        ' Only Normal mode writes ATCROUTE, and an empty route becomes the placeholder NewRoute.
        If StartUpMode = FastroutingIniFactory.StartUpMode.Normal Then
            If String.IsNullOrEmpty(ATCRoute) Then
                sb.AppendLine(String.Format("ATCROUTE;{0}", "NewRoute"))
            Else
                sb.AppendLine(String.Format("ATCROUTE;{0}", ATCRoute))
            End If
        End If
        sb.AppendLine(String.Format("OUTPUTDIR;{0}", OutputDir.Path))
        sb.AppendLine(String.Format("ISEROPSFLIGHT;{0}", isExOPSFlight.ToString()))
        sb.AppendLine(String.Format("EROPSAIRPORTLIST;{0}", eropsAirportList))
        ' Both user and its UserName must be set, or this line throws.
        sb.AppendLine(String.Format("USER;{0}", user.UserName.UserName))

        ' The fixed name means every call replaces the file written by the previous call in that
        ' directory.
        Dim FastRoutingIni As String = Path.Combine(IniFileDir.Path, "Fastrouting.ini")
        File.WriteAllText(FastRoutingIni, sb.ToString)
        ' Turns a file that is still absent after writing into an exception rather than a bad
        ' path.
        If (Not File.Exists(FastRoutingIni)) Then
            Throw New Exception("Error writing Fastrouting ini file")
        End If
        Return FastRoutingIni
    End Function

    ''' <summary>
    ''' The first read fills in the default; a value set before that read is used instead, and
    ''' setting Nothing makes the next read rebuild the default.
    ''' </summary>
    Public Property IniFileDir As ASDirectory
        Get
            If m_IniFileDir Is Nothing Then
                m_IniFileDir = GetDefaultIniFileDir()
            End If
            Return m_IniFileDir
        End Get
        Set(value As ASDirectory)
            m_IniFileDir = value
        End Set
    End Property

    Public Function GetDefaultIniFileDir() As ASDirectory
        ' A new ASDirectory object is built on every call, under the temp communications folder.
        Return New ASDirectory(SelnoTix.Legacy.MFileLocationsManager.Instance.TempCommunicationsFolder, "Fastrouting", True)
    End Function
End Class
