' Holds the form's per-flight state and two kinds of helper: sending a text message over TCP, and
' reading an aircraft's weight and speed units from the AircraftCodes table. The flags record
' which airport roles have succeeded: takeoff, landing, enroute, takeoff alternate, two landing
' alternates and three refile airports. The unit fields repeat one set of inbound direction,
' pressure, speed, temperature and weight types, plus database speed and QNH units, once for each
' role. Every unit field starts as None, and the two lookup functions query the database only
' while their cached field is still None.
#Region " Imports "

Imports ValneMex.basMain
Imports ValneMex.basLegacy
Imports ValneMex.basUdp

#End Region

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

	Private currentSpecVer As String = String.Empty
	Private currentConfig As String = String.Empty ' The NAME of the config, not the acft section of the code
	''' <summary>
	''' Starts at TakeoffAndLanding until something else assigns it.
	''' </summary>
	Public AcceptanceRequirement As AcceptanceRequirements = AcceptanceRequirements.TakeoffAndLanding 'Based on FMS spec
	''' <summary>
	''' These flags all start False; each one belongs to one airport role, matched by its suffix.
	''' </summary>
	Private bSuccessfulTakeoff As Boolean = False
	Private bSuccessfulLanding As Boolean = False
	Private bSuccessfulEnroute As Boolean = False
	Private bSuccessfulTakeAlt As Boolean = False
	Private bSuccessfulLandAlt1 As Boolean = False
	Private bSuccessfulLandAlt2 As Boolean = False
	Private bSuccessfulRefileDest As Boolean = False
	Private bSuccessfulRefileAlt1 As Boolean = False
	Private bSuccessfulRefileAlt2 As Boolean = False
	Private bIsInitialized As Boolean = False
	''' <summary>
	''' System.Timers.Timer raises Elapsed on a thread-pool thread rather than the UI thread, so any
	''' handler that touches controls must marshal back to the form.
	''' </summary>
	Private WithEvents tmrStartUp As New Timers.Timer(500) '0.5 seconds
	'Application settings
	Private inboundArmType As ArmTypes = ArmTypes.None
	Private inboundMomentType As MomentTypes = MomentTypes.None
	Private inboundElevationType As ElevationTypes = ElevationTypes.None
	Private inboundDirectionType As DirectionTypes = DirectionTypes.None
	Private inboundPressureType As PressureTypes = PressureTypes.None
	Private inboundSpeedType As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType As WeightTypes = WeightTypes.None
	'These globals hold the unit settings for alternates and dest
	Private inboundDirectionType_Dest As DirectionTypes = DirectionTypes.None
	Private inboundPressureType_Dest As PressureTypes = PressureTypes.None
	Private inboundSpeedType_Dest As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType_Dest As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType_Dest As WeightTypes = WeightTypes.None
	'These will hold the unit settings for the TakeoffAlternate
	Private inboundDirectionType_ToAlt As DirectionTypes = DirectionTypes.None
	Private inboundPressureType_ToAlt As PressureTypes = PressureTypes.None
	Private inboundSpeedType_ToAlt As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType_ToAlt As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType_ToAlt As WeightTypes = WeightTypes.None
	'These will hold the unit settings for the Landing Alternate 1
	Private inboundDirectionType_LandAlt1 As DirectionTypes = DirectionTypes.None
	Private inboundPressureType_LandAlt1 As PressureTypes = PressureTypes.None
	Private inboundSpeedType_LandAlt1 As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType_LandAlt1 As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType_LandAlt1 As WeightTypes = WeightTypes.None
	'These will hold the unit settings for the Landing Alternate 2
	Private inboundDirectionType_LandAlt2 As DirectionTypes = DirectionTypes.None
	Private inboundPressureType_LandAlt2 As PressureTypes = PressureTypes.None
	Private inboundSpeedType_LandAlt2 As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType_LandAlt2 As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType_LandAlt2 As WeightTypes = WeightTypes.None
	'These will hold the unit settings for the Refile Dest
	Private inboundDirectionType_RefileDest As DirectionTypes = DirectionTypes.None
	Private inboundPressureType_RefileDest As PressureTypes = PressureTypes.None
	Private inboundSpeedType_RefileDest As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType_RefileDest As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType_RefileDest As WeightTypes = WeightTypes.None
	'These will hold the unit settings for the Refile Alternate 1
	Private inboundDirectionType_RefileAlt1 As DirectionTypes = DirectionTypes.None
	Private inboundPressureType_RefileAlt1 As PressureTypes = PressureTypes.None
	Private inboundSpeedType_RefileAlt1 As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType_RefileAlt1 As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType_RefileAlt1 As WeightTypes = WeightTypes.None
	'These will hold the unit settings for the Refile Alternate 2
	Private inboundDirectionType_RefileAlt2 As DirectionTypes = DirectionTypes.None
	Private inboundPressureType_RefileAlt2 As PressureTypes = PressureTypes.None
	Private inboundSpeedType_RefileAlt2 As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType_RefileAlt2 As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType_RefileAlt2 As WeightTypes = WeightTypes.None
	'These will hold the unit settings for the Enroute Alternate
	Private inboundDirectionType_EnrAlt As DirectionTypes = DirectionTypes.None
	Private inboundPressureType_EnrAlt As PressureTypes = PressureTypes.None
	Private inboundSpeedType_EnrAlt As SpeedTypes = SpeedTypes.None
	Private inboundTemperatureType_EnrAlt As TemperatureTypes = TemperatureTypes.None
	Private inboundWeightType_EnrAlt As WeightTypes = WeightTypes.None
	'This global will hold the weight units for accessing the DB
	Private dbWeightType As WeightTypes = WeightTypes.None
	'This global will hold the speed units for accessing the DB
	Private dbSpeedType As SpeedTypes = SpeedTypes.None
	Private dbSpeedType_Dest As SpeedTypes = SpeedTypes.None
	Private dbSpeedType_ToAlt As SpeedTypes = SpeedTypes.None
	Private dbSpeedType_LandAlt1 As SpeedTypes = SpeedTypes.None
	Private dbSpeedType_LandAlt2 As SpeedTypes = SpeedTypes.None
	Private dbSpeedType_RefileDest As SpeedTypes = SpeedTypes.None
	Private dbSpeedType_RefileAlt1 As SpeedTypes = SpeedTypes.None
	Private dbSpeedType_RefileAlt2 As SpeedTypes = SpeedTypes.None
	Private dbSpeedType_EnrAlt As SpeedTypes = SpeedTypes.None
	Private qnhUnit As PressureTypes = PressureTypes.None
	'QNH Unit holds the index to QNH from set to set.
	Private qnhUnit_Dest As PressureTypes = PressureTypes.None
	Private qnhUnit_ToAlt As PressureTypes = PressureTypes.None
	Private qnhUnit_LandAlt1 As PressureTypes = PressureTypes.None
	Private qnhUnit_LandAlt2 As PressureTypes = PressureTypes.None
	Private qnhUnit_RefileDest As PressureTypes = PressureTypes.None
	Private qnhUnit_RefileAlt1 As PressureTypes = PressureTypes.None
	Private qnhUnit_RefileAlt2 As PressureTypes = PressureTypes.None
	Private qnhUnit_EnrAlt As PressureTypes = PressureTypes.None
	'This will hold the various TCP methods.
	Public ResultsXML As String = String.Empty

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
	End Sub

    ''' <summary>
    ''' Returns True only when a write reports success. When TcpSvc exists, its Write result and
    ''' CloseConnection are passed straight through. The fallback path ignores CloseConnection and
    ''' closes its connection every time.
    ''' </summary>
    Private Function WriteTcp(ByVal msg As String, Optional ByVal CloseConnection As Boolean = True) As Boolean

        Try
            If Not TcpSvc Is Nothing Then
                If IsStandAlone Then
                    dbg.Log("StandAlone UDP Write:")
                Else
                    dbg.Log("Core UDP Write:")
                End If

                ' The full message text is logged before it is sent, whichever label was logged
                ' above.
                dbg.Log(msg)
                Return TcpSvc.Write(msg, CloseConnection)
            Else
                ' The TcpClient constructor connects synchronously. A refused or unreachable port
                ' throws, is caught below and yields False.
                Using client As New System.Net.Sockets.TcpClient("127.0.0.1", 2477)
                Using Stream As System.IO.Stream = client.GetStream()
                ' ASCII encoding turns each non-ASCII character into a single '?' byte, so such
                ' text is not sent unchanged.
                Dim bmsg() As Byte = System.Text.Encoding.ASCII.GetBytes(msg)
                Stream.Write(bmsg, 0, bmsg.Length)
                Stream.Close()
                client.Close()
                Return True
                End Using
                End Using
            End If
        Catch ex As Exception
            ' Any exception from either path ends here, and the caller sees only False.
            dbg.Log("Core UDP Write ERROR:")
            dbg.Log(ex.Message)
        End Try

        Return False

    End Function

	''' <summary>
	''' Each argument has its single quotes doubled before it is placed in the query text. For
	''' example, an engine value of A'B becomes 'A''B' inside the literal.
	''' </summary>
	Private Function GetWeightUnitFromDB(ByVal atcCode As String, ByVal config As String, ByVal airframe As String, ByVal engine As String, ByVal aircraft As String) As WeightTypes
		'SELECT WeightType FROM AircraftCodes WHERE aircraft_code = '%s' AND configuration = '%s' AND airframe = '%s' AND engine = '%s' AND aircraft = '%s'

		Try
            ' If a unit is already cached, the database is skipped and the cached value is
            ' returned.
            If dbWeightType = WeightTypes.None Then
                Dim value As String = sql.GetColumn(String.Format("SELECT WeightType FROM AircraftCodes WHERE aircraft_code = '{0}' AND configuration = '{1}' AND airframe = '{2}' AND engine = '{3}' AND aircraft = '{4}'", Replace(atcCode, "'", "''"), Replace(config, "'", "''"), Replace(airframe, "'", "''"), Replace(engine, "'", "''"), Replace(aircraft, "'", "''")))
                ' An empty, missing or non-numeric column value skips the Select and falls through
                ' to return dbWeightType.
                If IsNumeric(value) Then
                    ' A numeric string that does not fit an Integer, such as 1e20, makes CInt
                    ' throw. The Catch then returns None.
                    Select Case CInt(value)
                        ' Only the LB and KG codes are recognised. Any other number falls through
                        ' to the same return as a non-numeric value.
                        Case WeightTypes.LB
                            Return WeightTypes.LB
                        Case WeightTypes.KG
                            Return WeightTypes.KG
                    End Select
                End If
            End If

            ' This return is reached on a cache hit or when no recognised code was found. In the
            ' second case the field is still None, so the caller gets None.
            Return dbWeightType

		Catch ex As Exception
            Return WeightTypes.None
		End Try

	End Function

    ''' <summary>
    ''' The apCode argument is matched against the airframe column. Unlike the weight lookup, this
    ''' one has no engine or aircraft filter.
    ''' </summary>
    Private Function GetSpeedUnitFromDB(ByVal atcCode As String, ByVal config As String, ByVal apCode As String) As SpeedTypes
		Try

            ' As with weight, the query runs only while dbSpeedType is None. The looked-up value
            ' is returned, not stored.
            If dbSpeedType = SpeedTypes.None Then
                Dim value As String = sql.GetColumn(String.Format("SELECT speed_code FROM AircraftCodes WHERE aircraft_code = '{0}' AND configuration = '{1}' AND airframe = '{2}'", Replace(atcCode, "'", "''"), Replace(config, "'", "''"), Replace(apCode, "'", "''")))
                If IsNumeric(value) Then
                    Select Case CInt(value)
                        Case SpeedTypes.MPS
                            Return SpeedTypes.MPS
                        Case SpeedTypes.FPM
                            Return SpeedTypes.FPM
                        Case SpeedTypes.KPH
                            Return SpeedTypes.KPH
                        ' Any numeric code other than MPS, FPM or KPH maps to KT, so an unknown
                        ' number gives KT rather than None. Only a non-numeric or empty value
                        ' falls through to the cached None.
                        Case Else
                            Return SpeedTypes.KT
                    End Select
                End If
            End If

            Return dbSpeedType

		Catch ex As Exception
            ' Overflow in CInt, or any failure in the query, reports None, the same result as not
            ' knowing the unit at all.
            Return SpeedTypes.None
		End Try

    End Function

End Class
