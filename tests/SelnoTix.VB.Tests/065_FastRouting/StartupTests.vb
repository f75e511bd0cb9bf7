Imports System.Reflection
Imports FastRouting
Imports PPSData.FastroutingData

Namespace FastRoutingTests
    ' The start-up data that clsMain.Main takes from PPS: the command-line argument and the ini file
    ' (the user's aircraft file on the installation of the collection).
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class StartupTests
        Private Shared Function Invoke(ByVal name As String, ParamArray args As Object()) As Object
            ' The view that Main gives the map before it reads the start-up data.
            If Map.ViewHandler.CurrentView Is Nothing Then Map.ViewHandler.CurrentView = New PPSData.clsView
            Try
                Return GetType(clsMain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function

        ' PPS's argument: each marker's value up to the next "/", the route from its marker to the end
        ' (underscores as spaces), a 12-digit STD, /SHOWROUTE/ choosing show-route mode with the waypoints on,
        ' and the user's aircraft giving the type, the cruise speed at the level and the ETOPS certifications.
        <Fact>
        Public Sub CommandLineArgumentFillsStartData()
            MainFormTests.InstallAircraft()
            ' (unset, as in a new program: the starts of other tests leave theirs)
            StartData.Speed = 0
            StartData.EtopsCertifications.Clear()
            Assert.Equal(PPSData.FastroutingMode.ShowRoute, Invoke("LoadStartupDataFromCommandLineArgs", "/ATCADEP/EGLL/ATCDEST/LFPG/FLIGHTLEVEL/350/SCHTIMEDEP/202612241530/ACFT/A320TEST/USER/LONanna/SHOWROUTE/ATCROUTE/DVR_UL9_KONAN/"))
            Assert.Equal("EGLL", StartData.StrAdep)
            Assert.Equal("LFPG", StartData.StrDest)
            Assert.Equal(350, StartData.FlightLevel)
            Assert.Equal(New Date(2026, 12, 24, 15, 30, 0), StartData.STDDate)
            Assert.Equal("A320TEST", StartData.ACFT)
            Assert.Equal("A320", StartData.ACFTType.Trim())
            Assert.Equal(460, StartData.Speed)
            Assert.Equal({"60 NM 0060 min", "90 NM 0120 min"}, StartData.EtopsCertifications.Select(Function(c) c.Distance & " NM " & c.Minutes & " min"))
            Assert.Equal("DVR UL9 KONAN", StartData.ATCRoute)
            Assert.True(Map.ViewHandler.ShowRouteWaypoints)
            ' A marker's value without its closing "/" can't be cut out.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Invoke("LoadStartupDataFromCommandLineArgs", "/ATCADEP/EGLL"))
            ' An 8-digit STD is MMddHHmm of this year (of the next for January and February from October on).
            Invoke("SetSTD", "03011200")
            Assert.Equal(New Date(Today.Year, 3, 1, 12, 0, 0), StartData.STDDate)
            Assert.Throws(Of Exception)(Sub() Invoke("SetSTD", "0301AB00"))
        End Sub

        ' An ini file that PPS wrote (on a drive-qualified path) is a normal, show-route or show-airway
        ' file by its keys; other arguments are no ini file.
        <Fact>
        Public Sub IniFilesFillStartData()
            Dim dir = Path.Combine(Path.GetTempPath(), "p065", Guid.NewGuid().ToString("N"), "C:")
            Directory.CreateDirectory(dir)
            Dim ini = Path.Combine(dir, "flt.ini")
            File.WriteAllLines(ini, {"UNIQUEID;6f9619ff-8b86-d011-b42d-00c04fc964ff", "ADEP;EDDF", "DEST;KJFK", "FLIGHTLEVEL;370",
                                     "STD;202701051000", "ATCROUTE;", "OUTPUTDIR;" & dir, "ISEROPSFLIGHT;1", "EROPSAIRPORTLIST;BIKF,CYQX",
                                     "ISPDPFLIGHT;true", "PDPPOINT;PDP1", "PDPPOINTLAT;52.5", "PDPPOINTLON;-20.25", "FLIGHTRULES;ifr"})
            Dim drivePath = Path.GetDirectoryName(dir) & "/C:\flt.ini"
            Assert.True(CBool(Invoke("ParseIniFile", drivePath)))
            Assert.Equal(Guid.Parse("6f9619ff-8b86-d011-b42d-00c04fc964ff"), StartData.UniqueFlightId)
            Assert.Equal("EDDF", StartData.StrAdep)
            Assert.Equal(370, StartData.FlightLevel)
            Assert.Equal(New Date(2027, 1, 5, 10, 0, 0), StartData.STDDate)
            Assert.Equal("NEWROUTE", StartData.ATCRoute)
            Assert.Equal(dir, StartData.OutputDir)
            Assert.True(Map.ViewHandler.DrawEropsCircles)
            Assert.Equal("BIKF,CYQX", StartData.ETOPSAirportList)
            Assert.True(StartData.IsPDPFlight)
            Assert.Equal(-20.25, StartData.PDPPointLon, 6)
            Assert.Equal("IFR", StartData.FlightRules)

            File.WriteAllLines(ini, {"SHOWAIRWAY;MAINID = 42", "STD;202701051000"})
            Assert.True(CBool(Invoke("ParseIniFile", drivePath)))
            Assert.Equal(PPSData.FastroutingMode.ShowAirway, StartData.StartUpMode)
            Assert.Equal(42, StartData.AirwayMainId)

            File.WriteAllLines(ini, {"SHOWROUTE;", "ADEP;LOWW", "DEST;LIRF", "ATCROUTE;SNU UL604 TEDGO/"})
            Assert.True(CBool(Invoke("ParseIniFile", drivePath)))
            Assert.Equal(PPSData.FastroutingMode.ShowRoute, StartData.StartUpMode)
            Assert.Equal("SNU UL604 TEDGO", StartData.ATCRoute)

            ' Without a drive letter, or not an ini file: a plain argument.
            Assert.False(CBool(Invoke("ParseIniFile", ini)))
            Assert.False(CBool(Invoke("ParseIniFile", "/ATCADEP/EGLL/")))
            Directory.Delete(Path.GetDirectoryName(dir), True)
        End Sub
    End Class
End Namespace
