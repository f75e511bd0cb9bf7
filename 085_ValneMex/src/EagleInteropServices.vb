Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' Eagle Interop Services
''' </summary>
Friend Class EagleInteropServices
    ''' <summary>
    ''' The engine instance that every property and method in this class reads or writes. The class
    ''' keeps no copy of the engine's values, so each getter returns whatever fpc holds at that
    ''' moment.
    ''' </summary>
    Private fpc As AdEagleInterop.AdTLCalc
    ''' <summary>
    ''' Receives the server names that LoadRIF extracts. LoadRIF only appends, so entries from an
    ''' earlier call stay in place unless something else clears the list.
    ''' </summary>
    Private _dbServers As List(Of String)
    ''' <summary>
    ''' Hands out the list object itself rather than a copy, so a caller that adds or removes
    ''' entries changes what this instance holds.
    ''' </summary>
    Public ReadOnly Property DbServers As List(Of String)
        Get
            Return _dbServers
        End Get
    End Property

    Private mInitialized As Boolean
    ''' <summary>
    ''' Reports mInitialized as it stands. Outside code can read it, but only code inside this class
    ''' can change the field.
    ''' </summary>
    Public ReadOnly Property Initialized As Boolean
        Get
            Return mInitialized
        End Get
    End Property

    ''' <summary>
    ''' Selects an airport role for the indexed members. Values run from None = 0 through EnrtAlt =
    ''' 8 in declaration order. In Metars, QnhUnit and WindDirUnit, None, Dest and EnrtAlt all route
    ''' to the primary, unsuffixed engine fields, while the other six values route to their own
    ''' families.
    ''' </summary>
    Public Enum ApTypes
        None
        Dest
        TakeAlt
        LandAlt1
        LandAlt2
        RefileDest
        RefileAlt1
        RefileAlt2
        EnrtAlt
    End Enum

    ''' <summary>
    ''' Starts as ApTypes.None, the enum's zero value, until something assigns it.
    ''' </summary>
    Private _apType As ApTypes
    Public ReadOnly Property ApType As ApTypes
        Get
            Return _apType
        End Get
    End Property

    ''' <summary>
    ''' List of metars
    ''' </summary>
    Default Public WriteOnly Property Metars(apType As ApTypes) As ArrayList
        Set(value As ArrayList)
            ' Because this is the class's default property, it can be assigned as
            ' instance(ApTypes.LandAlt1) = list. The role picks which engine METAR list is
            ' replaced: TakeAlt goes to MetarsToAlt, LandAlt1 and LandAlt2 go to MetarsAlt1 and
            ' MetarsAlt2, and the three refile roles go to their refile lists.
            Select Case apType
                Case ApTypes.TakeAlt
                    ' The engine list is emptied first, so the assignment replaces its contents
                    ' instead of appending; assigning a list of three strings leaves exactly those
                    ' three in the engine list. If value is Nothing, the clear has already
                    ' happened when the loop throws, which leaves the engine list empty.
                    fpc.MetarsToAlt.Clear()

                    ' The loop variable is typed String, so each element is converted as it is
                    ' read. An element that cannot be converted raises an exception partway
                    ' through, after the earlier items have already been added.
                    For Each item As String In value
                        fpc.MetarsToAlt.Add(item)
                    Next
                Case ApTypes.LandAlt1
                    fpc.MetarsAlt1.Clear()

                    For Each item As String In value
                        fpc.MetarsAlt1.Add(item)
                    Next
                Case ApTypes.LandAlt2
                    fpc.MetarsAlt2.Clear()

                    For Each item As String In value
                        fpc.MetarsAlt2.Add(item)
                    Next
                Case ApTypes.RefileDest
                    fpc.MetarsRefileDest.Clear()

                    For Each item As String In value
                        fpc.MetarsRefileDest.Add(item)
                    Next
                Case ApTypes.RefileAlt1
                    fpc.MetarsRefileAlt1.Clear()

                    For Each item As String In value
                        fpc.MetarsRefileAlt1.Add(item)
                    Next
                Case ApTypes.RefileAlt2
                    fpc.MetarsRefileAlt2.Clear()

                    For Each item As String In value
                        fpc.MetarsRefileAlt2.Add(item)
                    Next
                ' None, Dest and EnrtAlt all fall here and write to the primary fpc.Metars list.
                Case Else
                    fpc.Metars.Clear()

                    For Each item As String In value
                        fpc.Metars.Add(item)
                    Next
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The list of switch message groups to destination
    ''' </summary>
    Public Property SwitchMessages As ArrayList
        Get
            ' Items are read at positions 1 through Count. Any exception during the read
            ' is logged and passed on to the caller.
            Try
                ' A new ArrayList is built on each read, so adding to or removing from the
                ' returned list has no effect on the engine's collection. To change the engine's
                ' messages, assign a whole list through the setter.
                Dim messages As New ArrayList()
                For swIdx As Integer = 1 To fpc.SwitchMessages.Count
                    messages.Add(fpc.SwitchMessages.item(swIdx))
                Next
                Return messages
            Catch ex As Exception
                dbg.Log(ex.Message)
                Throw
            End Try
        End Get
        Set(value As ArrayList)
            ' Clearing before copying makes the assignment a replacement. If value is Nothing, the
            ' engine list is left empty when the For Each throws, and each item is converted to
            ' String as it is read.
            fpc.SwitchMessages.Clear()

            For Each item As String In value
                fpc.SwitchMessages.Add(item)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The list of switch message groups to Takeoff_alt
    ''' </summary>
    Public Property SwitchMessagesToAlt As ArrayList
        Get
            ' Same read as SwitchMessages: positions 1 through Count, and any failure is
            ' logged and passed on.
            Try
                ' Building a fresh list here, as in SwitchMessages, keeps the engine's take-off
                ' alternate collection untouched by changes the caller makes to the result.
                Dim messages As New ArrayList()
                For swIdx As Integer = 1 To fpc.SwitchMessagesToAlt.Count
                    messages.Add(fpc.SwitchMessagesToAlt.item(swIdx))
                Next
                Return messages
            Catch ex As Exception
                dbg.Log(ex.Message)
                Throw
            End Try
        End Get
        Set(value As ArrayList)
            ' Uses the same replace-by-clearing pattern as the SwitchMessages setter, aimed at the
            ' take-off alternate collection. Assigning an empty list leaves that engine collection
            ' empty.
            fpc.SwitchMessagesToAlt.Clear()

            For Each item As String In value
                fpc.SwitchMessagesToAlt.Add(item)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The list of switch message groups to land_alt1
    ''' </summary>
    Public Property SwitchMessagesAlt1 As ArrayList
        Get
            ' Same read as SwitchMessages: positions 1 through Count, and any failure is
            ' logged and passed on.
            Try
                ' The returned list is a new object filled from the engine's Alt1 collection, so
                ' it must be assigned back through the setter for edits to reach the engine.
                Dim messages As New ArrayList()
                For swIdx As Integer = 1 To fpc.SwitchMessagesAlt1.Count
                    messages.Add(fpc.SwitchMessagesAlt1.item(swIdx))
                Next
                Return messages
            Catch ex As Exception
                dbg.Log(ex.Message)
                Throw
            End Try
        End Get
        Set(value As ArrayList)
            ' Replaces the engine's Alt1 switch messages wholesale; a partial update requires
            ' reading the list, editing it and assigning it back.
            fpc.SwitchMessagesAlt1.Clear()

            For Each item As String In value
                fpc.SwitchMessagesAlt1.Add(item)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The list of switch message groups to land_alt2
    ''' </summary>
    Public Property SwitchMessagesAlt2 As ArrayList
        Get
            ' Same read as SwitchMessages: positions 1 through Count, and any failure is
            ' logged and passed on.
            Try
                Dim messages As New ArrayList()
                For swIdx As Integer = 1 To fpc.SwitchMessagesAlt2.Count
                    messages.Add(fpc.SwitchMessagesAlt2.item(swIdx))
                Next
                Return messages
            Catch ex As Exception
                dbg.Log(ex.Message)
                Throw
            End Try
        End Get
        Set(value As ArrayList)
            ' Replaces the engine's Alt2 switch messages in the caller's order, with each item
            ' converted to String.
            fpc.SwitchMessagesAlt2.Clear()

            For Each item As String In value
                fpc.SwitchMessagesAlt2.Add(item)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The list of switch message groups for booking refile dest
    ''' </summary>
    Public Property SwitchMessagesRefileDest As ArrayList
        Get
            ' Same read as SwitchMessages: positions 1 through Count, and any failure is
            ' logged and passed on.
            Try
                Dim messages As New ArrayList()
                For swIdx As Integer = 1 To fpc.SwitchMessagesRefileDest.Count
                    messages.Add(fpc.SwitchMessagesRefileDest.item(swIdx))
                Next
                Return messages
            Catch ex As Exception
                dbg.Log(ex.Message)
                Throw
            End Try
        End Get
        Set(value As ArrayList)
            ' Replaces the refile destination messages; any conversion failure on an item stops
            ' the copy after the earlier items are added.
            fpc.SwitchMessagesRefileDest.Clear()

            For Each item As String In value
                fpc.SwitchMessagesRefileDest.Add(item)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The list of switch message groups for  refile alt 1
    ''' </summary>
    Public Property SwitchMessagesRefileAlt1 As ArrayList
        Get
            ' Same read as SwitchMessages: positions 1 through Count, and any failure is
            ' logged and passed on.
            Try
                Dim messages As New ArrayList()
                For swIdx As Integer = 1 To fpc.SwitchMessagesRefileAlt1.Count
                    messages.Add(fpc.SwitchMessagesRefileAlt1.item(swIdx))
                Next
                Return messages
            Catch ex As Exception
                dbg.Log(ex.Message)
                Throw
            End Try
        End Get
        Set(value As ArrayList)
            ' Replaces the refile first-alternate messages using the same clear-then-add order.
            fpc.SwitchMessagesRefileAlt1.Clear()

            For Each item As String In value
                fpc.SwitchMessagesRefileAlt1.Add(item)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The list of switch message groups for refile alt 2
    ''' </summary>
    Public Property SwitchMessagesRefileAlt2 As ArrayList
        Get
            ' Same read as SwitchMessages: positions 1 through Count, and any failure is
            ' logged and passed on.
            Try
                Dim messages As New ArrayList()
                For swIdx As Integer = 1 To fpc.SwitchMessagesRefileAlt2.Count
                    messages.Add(fpc.SwitchMessagesRefileAlt2.item(swIdx))
                Next
                Return messages
            Catch ex As Exception
                dbg.Log(ex.Message)
                Throw
            End Try
        End Get
        Set(value As ArrayList)
            ' Replaces the refile second-alternate messages using the same clear-then-add order.
            fpc.SwitchMessagesRefileAlt2.Clear()

            For Each item As String In value
                fpc.SwitchMessagesRefileAlt2.Add(item)
            Next
        End Set
    End Property


    Public ReadOnly Property AircraftData As String
        Get
            Try
                ' Each character with code &HE in the engine's text is swapped for the character
                ' with code &H7, and all other characters pass through. The AircraftData family
                ' and most of the RunwayData family wrap this in Try. Any failure, including a
                ' Nothing value from the engine raising NullReferenceException on Replace,
                ' therefore gives an empty string rather than an exception.
                Return fpc.AircraftData.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                ' The exception is not logged, so the caller cannot tell a failed read from an
                ' engine value that really is empty.
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property AircraftDataRefileDest As String
        Get
            Try
                ' Uses the same swap and empty-string fallback as AircraftData, applied to the
                ' refile destination text.
                Return fpc.AircraftDataRefileDest.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property AircraftDataRefileAlt1 As String
        Get
            Try
                Return fpc.AircraftDataRefileAlt1.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property AircraftDataRefileAlt2 As String
        Get
            Try
                Return fpc.AircraftDataRefileAlt2.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property AircraftDataAlt1 As String
        Get
            Try
                Return fpc.AircraftDataAlt1.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property AircraftDataAlt2 As String
        Get
            Try
                Return fpc.AircraftDataAlt2.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property AircraftDataToAlt As String
        Get
            Try
                Return fpc.AircraftDataToAlt.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property AirportData As String
        Get
            ' Performs the same character swap as AircraftData but without a Try, so an exception
            ' from the engine, or from Replace on a Nothing value, reaches the caller.
            ' AirportDataToAlt is the only member of this family that catches failures and returns
            ' an empty string instead.
            Return fpc.AirportData.Replace(Chr(&HE), Chr(&H7))
        End Get
    End Property

    Public ReadOnly Property AirportDataRefileDest As String
        Get
            Return fpc.AirportDataRefileDest.Replace(Chr(&HE), Chr(&H7))
        End Get
    End Property

    Public ReadOnly Property AirportDataRefileAlt1 As String
        Get
            Return fpc.AirportDataRefileAlt1.Replace(Chr(&HE), Chr(&H7))
        End Get
    End Property

    Public ReadOnly Property AirportDataRefileAlt2 As String
        Get
            Return fpc.AirportDataRefileAlt2.Replace(Chr(&HE), Chr(&H7))
        End Get
    End Property

    Public ReadOnly Property AirportDataAlt1 As String
        Get
            Return fpc.AirportDataAlt1.Replace(Chr(&HE), Chr(&H7))
        End Get
    End Property

    Public ReadOnly Property AirportDataAlt2 As String
        Get
            Return fpc.AirportDataAlt2.Replace(Chr(&HE), Chr(&H7))
        End Get
    End Property

    Public ReadOnly Property AirportDataToAlt As String
        Get
            Try
                ' Unlike the rest of the AirportData family, failures here are caught and turn
                ' into an empty string.
                Return fpc.AirportDataToAlt.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property RunwayData As String
        Get
            Try
                ' Performs the same swap of character &HE for &H7 and returns an empty string if
                ' the read or the replace fails.
                Return fpc.RunwayData.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property


    Public ReadOnly Property RunwayDataRefileDest As String
        Get
            Try
                Return fpc.RunwayDataRefileDest.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property RunwayDataRefileAlt1 As String
        Get
            ' This member of the RunwayData family has no Try, so an exception here propagates to
            ' the caller, while its siblings return an empty string.
            Return fpc.RunwayDataRefileAlt1.Replace(Chr(&HE), Chr(&H7))
        End Get
    End Property

    Public ReadOnly Property RunwayDataRefileAlt2 As String
        Get
            Try
                Return fpc.RunwayDataRefileAlt2.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property RunwayDataAlt1 As String
        Get
            Try
                Return fpc.RunwayDataAlt1.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property RunwayDataAlt2 As String
        Get
            Try
                Return fpc.RunwayDataAlt2.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public ReadOnly Property RunwayDataToAlt As String
        Get
            Try
                Return fpc.RunwayDataToAlt.Replace(Chr(&HE), Chr(&H7))
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

    Public WriteOnly Property MELCDLs As ArrayList
        Set(value As ArrayList)
            ' Replaces the engine's MELCDLs list: the list is cleared and each item, converted to
            ' String, is added in the caller's order. The property is write-only, so the class
            ' gives no way to read this list back; PrevMELCDLs reads a separate engine value.
            fpc.MELCDLs.Clear()

            For Each item As String In value
                fpc.MELCDLs.Add(item)
            Next
        End Set
    End Property

    Public ReadOnly Property PrevMELCDLs As String
        Get
            ' Returns the engine's PrevMELCDL string unchanged. It is a single string, not the
            ' list written by MELCDLs.
            Return fpc.PrevMELCDL
        End Get
    End Property

    Public WriteOnly Property Runways As ArrayList
        Set(value As ArrayList)
            ' Uses replace-by-clearing, as with MELCDLs. Runways and Lengths are filled by
            ' separate setters into separate engine lists, so each must be assigned on its own.
            fpc.Runways.Clear()

            For Each item As String In value
                fpc.Runways.Add(item)
            Next
        End Set
    End Property

    Public WriteOnly Property Lengths As ArrayList
        Set(value As ArrayList)
            ' Lengths go into their own engine list with the same clear-then-add order, and items
            ' are stored as strings.
            fpc.Lengths.Clear()

            For Each item As String In value
                fpc.Lengths.Add(item)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Passes the value straight through to the engine field. VB identifiers are case-insensitive,
    ''' so fpc.atcCode names the same member that fpc.AtcCode would; the same holds for the
    ''' lower-case wind and solution members further down.
    ''' </summary>
    Public Property AtcCode As String
        Get
            Return fpc.atcCode
        End Get
        Set(value As String)
            fpc.atcCode = value
        End Set
    End Property

    Public Property AircraftID As String
        Get
            Return fpc.AircraftID
        End Get
        Set(value As String)
            fpc.AircraftID = value
        End Set
    End Property

    Public Property AircraftType As String
        Get
            Return fpc.AircraftType
        End Get
        Set(value As String)
            fpc.AircraftType = value
        End Set
    End Property

    Public Property EngineType As String
        Get
            Return fpc.EngineType
        End Get
        Set(value As String)
            fpc.EngineType = value
        End Set
    End Property

    ''' <summary>
    ''' A read-write pass-through: whatever string the caller assigns is stored unchanged.
    ''' </summary>
    Public Property PLDWEnrouteAlt As String
        Get
            Return fpc.PLDWEnrouteAlt
        End Get
        Set(value As String)
            fpc.PLDWEnrouteAlt = value
        End Set
    End Property

    ''' <summary>
    ''' The ApCode properties from here through ApCodeEnrtAlt are read-write pass-throughs, one per
    ''' airport role, with no checking or trimming of the value on the way in or out.
    ''' </summary>
    Public Property ApCodeOrigin As String
        Get
            Return fpc.ApCodeOrigin
        End Get
        Set(value As String)
            fpc.ApCodeOrigin = value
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

    Public Property ApCodeToAlt As String
        Get
            Return fpc.ApCodeToAlt
        End Get
        Set(value As String)
            fpc.ApCodeToAlt = value
        End Set
    End Property

    Public Property ApCodeAlt1 As String
        Get
            Return fpc.ApCodeAlt1
        End Get
        Set(value As String)
            fpc.ApCodeAlt1 = value
        End Set
    End Property

    Public Property ApCodeAlt2 As String
        Get
            Return fpc.ApCodeAlt2
        End Get
        Set(value As String)
            fpc.ApCodeAlt2 = value
        End Set
    End Property

    Public Property ApCodeRefileDest As String
        Get
            Return fpc.ApCodeRefileDest
        End Get
        Set(value As String)
            fpc.ApCodeRefileDest = value
        End Set
    End Property

    Public Property ApCodeRefileAlt1 As String
        Get
            Return fpc.ApCodeRefileAlt1
        End Get
        Set(value As String)
            fpc.ApCodeRefileAlt1 = value
        End Set
    End Property

    Public Property ApCodeRefileAlt2 As String
        Get
            Return fpc.ApCodeRefileAlt2
        End Get
        Set(value As String)
            fpc.ApCodeRefileAlt2 = value
        End Set
    End Property

    Public Property ApCodeEnrtAlt As String
        Get
            Return fpc.ApCodeEnrtAlt
        End Get
        Set(value As String)
            fpc.ApCodeEnrtAlt = value
        End Set
    End Property

    Public WriteOnly Property SeqParmsLandEnrouteAlt As String
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Only the primary gust setting can be assigned here. The ToAlt, Alt1, Alt2 and refile
    ''' variants that follow are read-only views of the engine's values.
    ''' </summary>
    Public Property WindGustSet As Single
        Get
            Return fpc.WindGustSet
        End Get
        Set(value As Single)
            fpc.WindGustSet = value
        End Set
    End Property

    Public ReadOnly Property WindGustSetToAlt As Single
        Get
            Return fpc.WindGustSetToAlt
        End Get
    End Property

    Public ReadOnly Property WindGustSetAlt1 As Single
        Get
            Return fpc.WindGustSetAlt1
        End Get
    End Property

    Public ReadOnly Property WindGustSetAlt2 As Single
        Get
            Return fpc.WindGustSetAlt2
        End Get
    End Property

    Public ReadOnly Property WindGustSetRefileDest As Single
        Get
            Return fpc.WindGustSetRefileDest
        End Get
    End Property

    Public ReadOnly Property WindGustSetRefileAlt1 As Single
        Get
            Return fpc.WindGustSetRefileAlt1
        End Get
    End Property

    Public ReadOnly Property WindGustSetRefileAlt2 As Single
        Get
            Return fpc.WindGustSetRefileAlt2
        End Get
    End Property


    ''' <summary>
    ''' The MultiRwyMode family is write-only. Values go into the engine and cannot be read back
    ''' through this class, and no range check is made on the integer.
    ''' </summary>
    Public WriteOnly Property MultiRwyMode As Integer
        Set(value As Integer)
            fpc.MultiRwyMode = value
        End Set
    End Property

    Public WriteOnly Property MultiRwyModeToAlt As Integer
        Set(value As Integer)
            fpc.MultiRwyModeToAlt = value
        End Set
    End Property

    Public WriteOnly Property MultiRwyModeAlt1 As Integer
        Set(value As Integer)
            fpc.MultiRwyModeAlt1 = value
        End Set
    End Property

    Public WriteOnly Property MultiRwyModeAlt2 As Integer
        Set(value As Integer)
            fpc.MultiRwyModeAlt2 = value
        End Set
    End Property

    Public WriteOnly Property MultiRwyModeRefileDest As Integer
        Set(value As Integer)
            fpc.MultiRwyModeRefileDest = value
        End Set
    End Property

    Public WriteOnly Property MultiRwyModeRefileAlt1 As Integer
        Set(value As Integer)
            fpc.MultiRwyModeRefileAlt1 = value
        End Set
    End Property

    Public WriteOnly Property MultiRwyModeRefileAlt2 As Integer
        Set(value As Integer)
            fpc.MultiRwyModeRefileAlt2 = value
        End Set
    End Property


    ''' <summary>
    ''' MRTW and the MRLW family are read-only singles taken straight from the engine, so they
    ''' reflect the engine's state at the moment of the read.
    ''' </summary>
    Public ReadOnly Property MRTW As Single
        Get
            Return fpc.MRTW
        End Get
    End Property

    Public ReadOnly Property MRLW As Single
        Get
            ' Reads fpc.Mrlw, which is the same member as fpc.MRLW because VB names are
            ' case-insensitive.
            Return fpc.Mrlw
        End Get
    End Property

    Public ReadOnly Property MRLWToAlt As Single
        Get
            Return fpc.MRLWToAlt
        End Get
    End Property

    Public ReadOnly Property MRLWAlt1 As Single
        Get
            Return fpc.MRLWAlt1
        End Get
    End Property

    Public ReadOnly Property MRLWAlt2 As Single
        Get
            Return fpc.MRLWAlt2
        End Get
    End Property

    Public ReadOnly Property MRLWRefileDest As Single
        Get
            Return fpc.MRLWRefileDest
        End Get
    End Property

    Public ReadOnly Property MRLWRefileAlt1 As Single
        Get
            Return fpc.MRLWRefileAlt1
        End Get
    End Property

    Public ReadOnly Property MRLWRefileAlt2 As Single
        Get
            Return fpc.MRLWRefileAlt2
        End Get
    End Property


    ''' <summary>
    ''' Each role has a factored and an unfactored landing distance, exposed as a separate pair of
    ''' read-only getters. No relation between the two values is computed or checked here.
    ''' </summary>
    Public ReadOnly Property LandDistFactored As Single
        Get
            Return fpc.LandDistFactored
        End Get
    End Property

    Public ReadOnly Property LandDistUnfactored As Single
        Get
            Return fpc.LandDistUnfactored
        End Get
    End Property


    ''' <summary>
    ''' This is the take-off alternate pair, read directly from the engine like the primary pair
    ''' above.
    ''' </summary>
    Public ReadOnly Property LandDistToAltFactored As Single
        Get
            Return fpc.LandDistToAltFactored
        End Get
    End Property

    Public ReadOnly Property LandDistToAltUnfactored As Single
        Get
            Return fpc.LandDistToAltUnfactored
        End Get
    End Property


    Public ReadOnly Property LandDistAlt1Factored As Single
        Get
            Return fpc.LandDistAlt1Factored
        End Get
    End Property

    Public ReadOnly Property LandDistAlt1Unfactored As Single
        Get
            Return fpc.LandDistAlt1Unfactored
        End Get
    End Property

    Public ReadOnly Property LandDistAlt2Factored As Single
        Get
            Return fpc.LandDistAlt2Factored
        End Get
    End Property

    Public ReadOnly Property LandDistAlt2Unfactored As Single
        Get
            Return fpc.LandDistAlt2Unfactored
        End Get
    End Property


    Public ReadOnly Property LandDistRefileDestFactored As Single
        Get
            Return fpc.LandDistRefileDestFactored
        End Get
    End Property

    Public ReadOnly Property LandDistRefileDestUnfactored As Single
        Get
            Return fpc.LandDistRefileDestUnfactored
        End Get
    End Property


    Public ReadOnly Property LandDistRefileAlt1Factored As Single
        Get
            Return fpc.LandDistRefileAlt1Factored
        End Get
    End Property

    Public ReadOnly Property LandDistRefileAlt1Unfactored As Single
        Get
            Return fpc.LandDistRefileAlt1Unfactored
        End Get
    End Property
    Public ReadOnly Property LandDistRefileAlt2Factored As Single
        Get
            Return fpc.LandDistRefileAlt2Factored
        End Get
    End Property

    Public ReadOnly Property LandDistRefileAlt2Unfactored As Single
        Get
            Return fpc.LandDistRefileAlt2Unfactored
        End Get
    End Property


    ''' <summary>
    ''' The Dispatch group gives, per role, an MRLW value, an MrlwLimitCode and MrlwLimitText pair,
    ''' and factored and unfactored LandDist values, all read directly from the engine with no
    ''' adjustment.
    ''' </summary>
    Public ReadOnly Property MRLWDispatch As Single
        Get
            Return fpc.MRLWDispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeDispatch As String
        Get
            Return fpc.MrlwLimitCodeDispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextDispatch As String
        Get
            Return fpc.MrlwLimitTextDispatch
        End Get
    End Property


    Public ReadOnly Property LandDistFactoredDispatch As Single
        Get
            Return fpc.LandDistFactoredDispatch
        End Get
    End Property

    Public ReadOnly Property LandDistUnFactoredDispatch As Single
        Get
            Return fpc.LandDistUnFactoredDispatch
        End Get
    End Property


    ''' <summary>
    ''' The take-off alternate's Dispatch values follow the same five-member pattern as the primary
    ''' ones.
    ''' </summary>
    Public ReadOnly Property MRLWToAltDispatch As Single
        Get
            Return fpc.MRLWToAltDispatch
        End Get
    End Property


    Public ReadOnly Property MrlwLimitCodeToAltDispatch As String
        Get
            Return fpc.MrlwLimitCodeToAltDispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextToAltDispatch As String
        Get
            Return fpc.MrlwLimitTextToAltDispatch
        End Get
    End Property


    Public ReadOnly Property LandDistToAltFactoredDispatch As Single
        Get
            Return fpc.LandDistToAltFactoredDispatch
        End Get
    End Property

    Public ReadOnly Property LandDistToAltUnFactoredDispatch As Single
        Get
            Return fpc.LandDistToAltUnFactoredDispatch
        End Get
    End Property


    Public ReadOnly Property MRLWAlt1Dispatch As Single
        Get
            Return fpc.MRLWAlt1Dispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeAlt1Dispatch As String
        Get
            Return fpc.MrlwLimitCodeAlt1Dispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextAlt1Dispatch As String
        Get
            Return fpc.MrlwLimitTextAlt1Dispatch
        End Get
    End Property


    Public ReadOnly Property LandDistAlt1FactoredDispatch As Single
        Get
            Return fpc.LandDistAlt1FactoredDispatch
        End Get
    End Property

    Public ReadOnly Property LandDistAlt1UnFactoredDispatch As Single
        Get
            Return fpc.LandDistAlt1UnFactoredDispatch
        End Get
    End Property


    Public ReadOnly Property MRLWAlt2Dispatch As Single
        Get
            Return fpc.MRLWAlt2Dispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeAlt2Dispatch As String
        Get
            Return fpc.MrlwLimitCodeAlt2Dispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextAlt2Dispatch As String
        Get
            Return fpc.MrlwLimitTextAlt2Dispatch
        End Get
    End Property

    Public ReadOnly Property LandDistAlt2FactoredDispatch As Single
        Get
            Return fpc.LandDistAlt2FactoredDispatch
        End Get
    End Property

    Public ReadOnly Property LandDistAlt2UnFactoredDispatch As Single
        Get
            Return fpc.LandDistAlt2UnFactoredDispatch
        End Get
    End Property


    Public ReadOnly Property MRLWRefileDestDispatch As Single
        Get
            Return fpc.MRLWRefileDestDispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeRefileDestDispatch As String
        Get
            Return fpc.MrlwLimitCodeRefileDestDispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextRefileDestDispatch As String
        Get
            Return fpc.MrlwLimitTextRefileDestDispatch
        End Get
    End Property


    Public ReadOnly Property LandDistRefileDestFactoredDispatch As Single
        Get
            Return fpc.LandDistRefileDestFactoredDispatch
        End Get
    End Property
    Public ReadOnly Property LandDistRefileDestUnFactoredDispatch As Single
        Get
            Return fpc.LandDistRefileDestUnFactoredDispatch
        End Get
    End Property


    Public ReadOnly Property MRLWRefileAlt1Dispatch As Single
        Get
            Return fpc.MRLWRefileAlt1Dispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeRefileAlt1Dispatch As String
        Get
            Return fpc.MrlwLimitCodeRefileAlt1Dispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextRefileAlt1Dispatch As String
        Get
            Return fpc.MrlwLimitTextRefileAlt1Dispatch
        End Get
    End Property


    Public ReadOnly Property LandDistRefileAlt1FactoredDispatch As Single
        Get
            Return fpc.LandDistRefileAlt1FactoredDispatch
        End Get
    End Property

    Public ReadOnly Property LandDistRefileAlt1UnFactoredDispatch As Single
        Get
            Return fpc.LandDistRefileAlt1UnFactoredDispatch
        End Get
    End Property


    Public ReadOnly Property MRLWRefileAlt2Dispatch As Single
        Get
            Return fpc.MRLWRefileAlt2Dispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeRefileAlt2Dispatch As String
        Get
            Return fpc.MrlwLimitCodeRefileAlt2Dispatch
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextRefileAlt2Dispatch As String
        Get
            Return fpc.MrlwLimitTextRefileAlt2Dispatch
        End Get
    End Property


    Public ReadOnly Property LandDistRefileAlt2FactoredDispatch As Single
        Get
            Return fpc.LandDistRefileAlt2FactoredDispatch
        End Get
    End Property

    Public ReadOnly Property LandDistRefileAlt2UnFactoredDispatch As Single
        Get
            Return fpc.LandDistRefileAlt2UnFactoredDispatch
        End Get
    End Property


    ''' <summary>
    ''' The Inflight group mirrors the Dispatch group member for member, reading the engine's
    ''' Inflight counterparts without any adjustment.
    ''' </summary>
    Public ReadOnly Property MRLWInflight As Single
        Get
            Return fpc.MRLWInflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeInflight As String
        Get
            Return fpc.MrlwLimitCodeInflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextInflight As String
        Get
            Return fpc.MrlwLimitTextInflight
        End Get
    End Property


    Public ReadOnly Property LandDistFactoredInflight As Single
        Get
            Return fpc.LandDistFactoredInflight
        End Get
    End Property

    Public ReadOnly Property LandDistUnFactoredInflight As Single
        Get
            Return fpc.LandDistUnFactoredInflight
        End Get
    End Property


    Public ReadOnly Property MRLWToAltInflight As Single
        Get
            Return fpc.MRLWToAltInflight
        End Get
    End Property


    Public ReadOnly Property MrlwLimitCodeToAltInflight As String
        Get
            Return fpc.MrlwLimitCodeToAltInflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextToAltInflight As String
        Get
            Return fpc.MrlwLimitTextToAltInflight
        End Get
    End Property


    Public ReadOnly Property LandDistToAltFactoredInflight As Single
        Get
            Return fpc.LandDistToAltFactoredInflight
        End Get
    End Property

    Public ReadOnly Property LandDistToAltUnFactoredInflight As Single
        Get
            Return fpc.LandDistToAltUnFactoredInflight
        End Get
    End Property


    Public ReadOnly Property MRLWAlt1Inflight As Single
        Get
            Return fpc.MRLWAlt1Inflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeAlt1Inflight As String
        Get
            Return fpc.MrlwLimitCodeAlt1Inflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextAlt1Inflight As String
        Get
            Return fpc.MrlwLimitTextAlt1Inflight
        End Get
    End Property


    Public ReadOnly Property LandDistAlt1FactoredInflight As Single
        Get
            Return fpc.LandDistAlt1FactoredInflight
        End Get
    End Property

    Public ReadOnly Property LandDistAlt1UnFactoredInflight As Single
        Get
            Return fpc.LandDistAlt1UnFactoredInflight
        End Get
    End Property


    Public ReadOnly Property MRLWAlt2Inflight As Single
        Get
            Return fpc.MRLWAlt2Inflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeAlt2Inflight As String
        Get
            Return fpc.MrlwLimitCodeAlt2Inflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextAlt2Inflight As String
        Get
            Return fpc.MrlwLimitTextAlt2Inflight
        End Get
    End Property

    Public ReadOnly Property LandDistAlt2FactoredInflight As Single
        Get
            Return fpc.LandDistAlt2FactoredInflight
        End Get
    End Property

    Public ReadOnly Property LandDistAlt2UnFactoredInflight As Single
        Get
            Return fpc.LandDistAlt2UnFactoredInflight
        End Get
    End Property


    Public ReadOnly Property MRLWRefileDestInflight As Single
        Get
            Return fpc.MRLWRefileDestInflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeRefileDestInflight As String
        Get
            Return fpc.MrlwLimitCodeRefileDestInflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextRefileDestInflight As String
        Get
            Return fpc.MrlwLimitTextRefileDestInflight
        End Get
    End Property


    Public ReadOnly Property LandDistRefileDestFactoredInflight As Single
        Get
            Return fpc.LandDistRefileDestFactoredInflight
        End Get
    End Property
    Public ReadOnly Property LandDistRefileDestUnFactoredInflight As Single
        Get
            Return fpc.LandDistRefileDestUnFactoredInflight
        End Get
    End Property


    Public ReadOnly Property MRLWRefileAlt1Inflight As Single
        Get
            Return fpc.MRLWRefileAlt1Inflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeRefileAlt1Inflight As String
        Get
            Return fpc.MrlwLimitCodeRefileAlt1Inflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextRefileAlt1Inflight As String
        Get
            Return fpc.MrlwLimitTextRefileAlt1Inflight
        End Get
    End Property


    Public ReadOnly Property LandDistRefileAlt1FactoredInflight As Single
        Get
            Return fpc.LandDistRefileAlt1FactoredInflight
        End Get
    End Property

    Public ReadOnly Property LandDistRefileAlt1UnFactoredInflight As Single
        Get
            Return fpc.LandDistRefileAlt1UnFactoredInflight
        End Get
    End Property


    Public ReadOnly Property MRLWRefileAlt2Inflight As Single
        Get
            Return fpc.MRLWRefileAlt2Inflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitCodeRefileAlt2Inflight As String
        Get
            Return fpc.MrlwLimitCodeRefileAlt2Inflight
        End Get
    End Property

    Public ReadOnly Property MrlwLimitTextRefileAlt2Inflight As String
        Get
            Return fpc.MrlwLimitTextRefileAlt2Inflight
        End Get
    End Property


    Public ReadOnly Property LandDistRefileAlt2FactoredInflight As Single
        Get
            Return fpc.LandDistRefileAlt2FactoredInflight
        End Get
    End Property

    Public ReadOnly Property LandDistRefileAlt2UnFactoredInflight As Single
        Get
            Return fpc.LandDistRefileAlt2UnFactoredInflight
        End Get
    End Property


    Public ReadOnly Property MQTW As String
        Get
            ' The engine value is replaced with zero when it is exactly the single character with
            ' code &HC or when IsNumeric rejects it; OrElse skips the IsNumeric test once the
            ' first comparison matches. For example, "2500" passes through unchanged, while "abc"
            ' gives zero.
            If fpc.MQTW.ToString() = Chr(&HC) OrElse IsNumeric(fpc.MQTW) = False Then
                ' The property type is String, so the integer 0 is converted and the caller
                ' receives "0", not an empty string.
                Return 0
            Else
                Return fpc.MQTW
            End If
        End Get
    End Property

    Public ReadOnly Property MQTWToAlt As String
        Get
            ' Applies the same zero fallback as MQTW to the take-off alternate value.
            If fpc.MQTWToAlt.ToString() = Chr(&HC) OrElse IsNumeric(fpc.MQTWToAlt) = False Then
                Return 0
            Else
                Return fpc.MQTWToAlt
            End If
        End Get
    End Property

    Public ReadOnly Property MQTWAlt1 As String
        Get
            If fpc.MQTWAlt1.ToString() = Chr(&HC) OrElse IsNumeric(fpc.MQTWAlt1) = False Then
                Return 0
            Else
                Return fpc.MQTWAlt1
            End If
        End Get
    End Property

    Public ReadOnly Property MQTWAlt2 As String
        Get
            If fpc.MQTWAlt2.ToString() = Chr(&HC) OrElse IsNumeric(fpc.MQTWAlt2) = False Then
                Return 0
            Else
                Return fpc.MQTWAlt2
            End If
        End Get
    End Property

    Public ReadOnly Property MQTWRefileDest As String
        Get
            ' Applies the same zero fallback to the refile destination value; a numeric engine
            ' value is returned as text.
            If fpc.MQTWRefileDest.ToString() = Chr(&HC) OrElse IsNumeric(fpc.MQTWRefileDest) = False Then
                Return 0
            Else
                Return fpc.MQTWRefileDest
            End If
        End Get
    End Property

    Public ReadOnly Property MQTWRefileAlt1 As String
        Get
            If fpc.MQTWRefileAlt1.ToString() = Chr(&HC) OrElse IsNumeric(fpc.MQTWRefileAlt1) = False Then
                Return 0
            Else
                Return fpc.MQTWRefileAlt1
            End If
        End Get
    End Property

    Public ReadOnly Property MQTWRefileAlt2 As String
        Get
            If fpc.MQTWRefileAlt2.ToString() = Chr(&HC) OrElse IsNumeric(fpc.MQTWRefileAlt2) = False Then
                Return 0
            Else
                Return fpc.MQTWRefileAlt2
            End If
        End Get
    End Property


    ''' <summary>
    ''' The OAT family consists of read-only singles taken from the engine as they are, with no
    ''' clamping or unit change.
    ''' </summary>
    Public ReadOnly Property OAT As Single
        Get
            Return fpc.OAT
        End Get
    End Property

    Public ReadOnly Property OATToAlt As Single
        Get
            Return fpc.OATToAlt
        End Get
    End Property

    Public ReadOnly Property OATAlt1 As Single
        Get
            Return fpc.OATAlt1
        End Get
    End Property

    Public ReadOnly Property OATAlt2 As Single
        Get
            Return fpc.OATAlt2
        End Get
    End Property

    Public ReadOnly Property OATRefileDest As Single
        Get
            Return fpc.OATRefileDest
        End Get
    End Property

    Public ReadOnly Property OATRefileAlt1 As Single
        Get
            Return fpc.OATRefileAlt1
        End Get
    End Property

    Public ReadOnly Property OATRefileAlt2 As Single
        Get
            Return fpc.OATRefileAlt2
        End Get
    End Property


    ''' <summary>
    ''' Flap settings are returned as singles exactly as the engine reports them.
    ''' </summary>
    Public ReadOnly Property Flap As Single
        Get
            Return fpc.Flap
        End Get
    End Property

    Public ReadOnly Property FlapToAlt As Single
        Get
            Return fpc.FlapToAlt
        End Get
    End Property

    Public ReadOnly Property FlapAlt1 As Single
        Get
            Return fpc.FlapAlt1
        End Get
    End Property

    Public ReadOnly Property FlapAlt2 As Single
        Get
            Return fpc.FlapAlt2
        End Get
    End Property

    Public ReadOnly Property FlapRefileDest As Single
        Get
            Return fpc.FlapRefileDest
        End Get
    End Property

    Public ReadOnly Property FlapRefileAlt1 As Single
        Get
            Return fpc.FlapRefileAlt1
        End Get
    End Property

    Public ReadOnly Property FlapRefileAlt2 As Single
        Get
            Return fpc.FlapRefileAlt2
        End Get
    End Property


    Public ReadOnly Property WindDir As Single
        Get
            ' Any direction above 360 is reported as 0, while 360 itself and everything below,
            ' including negative values, pass through; for example, 999 gives 0 and 270 gives 270.
            ' Only this primary getter applies the check, and the role variants return the engine
            ' value unchanged.
            If fpc.windDir > 360 Then
                Return 0
            Else
                Return fpc.windDir
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returned unchanged; unlike WindDir, no range check is applied to speed.
    ''' </summary>
    Public ReadOnly Property WindSpeed As Single
        Get
            Return fpc.windSpeed
        End Get
    End Property

    ''' <summary>
    ''' WindComp, CrossWindComp and the two gust components are read straight from the engine, with
    ''' no sign change or rounding applied here.
    ''' </summary>
    Public ReadOnly Property WindComp As Single
        Get
            Return fpc.WindComp
        End Get
    End Property


    Public ReadOnly Property CrossWindComp As Single
        Get
            Return fpc.CrossWindComp
        End Get
    End Property

    Public ReadOnly Property GustWindComp As Single
        Get
            Return fpc.GustWindComp
        End Get
    End Property
    Public ReadOnly Property GustCrossWindComp As Single
        Get
            Return fpc.GustCrossWindComp
        End Get
    End Property

    Public ReadOnly Property QNH As Single
        Get
            ' A QNH that is numeric and converts to exactly 1013.2 as a Single is reported as
            ' 1013, and AndAlso keeps CSng from running on a non-numeric value. For example,
            ' "1013.2" and "1013.20" both give 1013, while 1013.25 or 29.92 come back unchanged.
            ' The same rule is repeated in every role's QNH getter.
            If IsNumeric(fpc.QNH) AndAlso CSng(fpc.QNH) = 1013.2F Then
                Return 1013
            Else
                ' The engine value is converted to Single on return.
                Return fpc.QNH
            End If
        End Get
    End Property

    ''' <summary>
    ''' LimitCode and LimitText are passed through as strings, with no trimming or Nothing handling,
    ''' unlike ErrorMessage.
    ''' </summary>
    Public ReadOnly Property LimitCode As String
        Get
            Return fpc.LimitCode
        End Get
    End Property

    Public ReadOnly Property LimitText As String
        Get
            Return fpc.LimitText
        End Get
    End Property


    Public ReadOnly Property WindDirToAlt As Single
        Get
            ' Returned without the above-360 check that WindDir applies to the primary airport.
            Return fpc.windDirToAlt
        End Get
    End Property

    Public ReadOnly Property WindSpeedToAlt As Single
        Get
            Return fpc.windSpeedToAlt
        End Get
    End Property

    ''' <summary>
    ''' Wind comp for alternate field
    ''' </summary>
    Public ReadOnly Property WindCompToAlt As Single
        Get
            Return fpc.windCompToAlt
        End Get
    End Property


    Public ReadOnly Property CrossWindCompToAlt As Single
        Get
            Return fpc.CrossWindCompToAlt
        End Get
    End Property

    Public ReadOnly Property GustWindCompToAlt As Single
        Get
            Return fpc.GustWindCompToAlt
        End Get
    End Property

    Public ReadOnly Property GustCrossWindCompToAlt As Single
        Get
            Return fpc.GustCrossWindCompToAlt
        End Get
    End Property

    Public ReadOnly Property QNHToAlt As Single
        Get
            ' Applies the same 1013.2-to-1013 rule as QNH to the take-off alternate.
            If IsNumeric(fpc.QNHToAlt) AndAlso CSng(fpc.QNHToAlt) = 1013.2F Then
                Return 1013
            Else
                Return fpc.QNHToAlt
            End If
        End Get
    End Property

    Public ReadOnly Property LimitCodeToAlt As String
        Get
            Return fpc.LimitCodeToAlt
        End Get
    End Property

    Public ReadOnly Property LimitTextToAlt As String
        Get
            Return fpc.LimitTextToAlt
        End Get
    End Property

    ''' <summary>
    ''' Wind direction of alternate 1
    ''' </summary>
    Public ReadOnly Property WindDirAlt1 As Single
        Get
            Return fpc.windDirAlt1
        End Get
    End Property

    ''' <summary>
    ''' Wind speed of alternate 1
    ''' </summary>
    Public ReadOnly Property WindSpeedAlt1 As Single
        Get
            Return fpc.windSpeedAlt1
        End Get
    End Property

    Public ReadOnly Property WindCompAlt1 As Single
        Get
            Return fpc.windCompAlt1
        End Get
    End Property

    Public ReadOnly Property CrossWindCompAlt1 As Single
        Get
            Return fpc.CrossWindCompAlt1
        End Get
    End Property

    Public ReadOnly Property GustWindCompAlt1 As Single
        Get
            Return fpc.GustWindCompAlt1
        End Get
    End Property

    Public ReadOnly Property GustCrossWindCompAlt1 As Single
        Get
            Return fpc.GustCrossWindCompAlt1
        End Get
    End Property

    Public ReadOnly Property QNHAlt1 As Single
        Get
            ' Applies the same rule to the first landing alternate: only a value equal to 1013.2
            ' as a Single is changed.
            If IsNumeric(fpc.QNHAlt1) AndAlso CSng(fpc.QNHAlt1) = 1013.2F Then
                Return 1013
            Else
                Return fpc.QNHAlt1
            End If
        End Get
    End Property

    Public ReadOnly Property LimitCodeAlt1 As String
        Get
            Return fpc.LimitCodeAlt1
        End Get
    End Property

    Public ReadOnly Property LimitTextAlt1 As String
        Get
            Return fpc.LimitTextAlt1
        End Get
    End Property


    ''' <summary>
    ''' Wind direction of alternate 2
    ''' </summary>
    Public ReadOnly Property WindDirAlt2 As Single
        Get
            Return fpc.windDirAlt2
        End Get
    End Property

    ''' <summary>
    ''' Wind speed of alternate 2
    ''' </summary>
    Public ReadOnly Property WindSpeedAlt2 As Single
        Get
            Return fpc.windSpeedAlt2
        End Get
    End Property

    Public ReadOnly Property WindCompAlt2 As Single
        Get
            Return fpc.windCompAlt2
        End Get
    End Property

    Public ReadOnly Property CrossWindCompAlt2 As Single
        Get
            Return fpc.CrossWindCompAlt2
        End Get
    End Property

    Public ReadOnly Property GustWindCompAlt2 As Single
        Get
            Return fpc.GustWindCompAlt2
        End Get
    End Property

    Public ReadOnly Property GustCrossWindCompAlt2 As Single
        Get
            Return fpc.GustCrossWindCompAlt2
        End Get
    End Property

    Public ReadOnly Property QNHAlt2 As Single
        Get
            ' Applies the same rule to the second landing alternate.
            If IsNumeric(fpc.QNHAlt2) AndAlso CSng(fpc.QNHAlt2) = 1013.2F Then
                Return 1013
            Else
                Return fpc.QNHAlt2
            End If
        End Get
    End Property

    Public ReadOnly Property LimitCodeAlt2 As String
        Get
            Return fpc.LimitCodeAlt2
        End Get
    End Property

    Public ReadOnly Property LimitTextAlt2 As String
        Get
            Return fpc.LimitTextAlt2
        End Get
    End Property

    Public ReadOnly Property WindDirRefileDest As Single
        Get
            Return fpc.windDirRefileDest
        End Get
    End Property

    ''' <summary>
    ''' Wind speed of refile destination
    ''' </summary>
    Public ReadOnly Property WindSpeedRefileDest As Single
        Get
            Return fpc.windSpeedRefileDest
        End Get
    End Property

    ''' <summary>
    ''' Wind comp of refile destination
    ''' </summary>
    Public ReadOnly Property WindCompRefileDest As Single
        Get
            Return fpc.windCompRefileDest
        End Get
    End Property

    Public ReadOnly Property CrossWindCompRefileDest As Single
        Get
            Return fpc.CrossWindCompRefileDest
        End Get
    End Property

    ''' <summary>
    ''' Gust wind comp of refile destination
    ''' </summary>
    Public ReadOnly Property GustWindCompRefileDest As Single
        Get
            Return fpc.GustWindCompRefileDest
        End Get
    End Property

    Public ReadOnly Property GustCrossWindCompRefileDest As Single
        Get
            Return fpc.GustCrossWindCompRefileDest
        End Get
    End Property

    ''' <summary>
    ''' QNH of refile destination
    ''' </summary>
    Public ReadOnly Property QNHRefileDest As Single
        Get
            ' Applies the same rule to the refile destination; non-numeric values skip the CSng
            ' call and are returned through the Else branch.
            If IsNumeric(fpc.QNHRefileDest) AndAlso CSng(fpc.QNHRefileDest) = 1013.2F Then
                Return 1013
            Else
                Return fpc.QNHRefileDest
            End If
        End Get
    End Property

    Public ReadOnly Property LimitCodeRefileDest As String
        Get
            Return fpc.LimitCodeRefileDest
        End Get
    End Property

    Public ReadOnly Property LimitTextRefileDest As String
        Get
            Return fpc.LimitTextRefileDest
        End Get
    End Property

    ''' <summary>
    ''' Wind direction of refile Alt 1
    ''' </summary>
    Public ReadOnly Property WindDirRefileAlt1 As Single
        Get
            Return fpc.windDirRefileAlt1
        End Get
    End Property

    ''' <summary>
    ''' Wind Speed of refile Alt 1
    ''' </summary>
    Public ReadOnly Property WindSpeedRefileAlt1 As Single
        Get
            Return fpc.windSpeedRefileAlt1
        End Get
    End Property

    Public ReadOnly Property WindCompRefileAlt1 As Single
        Get
            Return fpc.windCompRefileAlt1
        End Get
    End Property

    Public ReadOnly Property CrossWindCompRefileAlt1 As Single
        Get
            Return fpc.CrossWindCompRefileAlt1
        End Get
    End Property

    ''' <summary>
    ''' Gust wind comp of refile alt 1
    ''' </summary>
    Public ReadOnly Property GustWindCompRefileAlt1 As Single
        Get
            Return fpc.GustWindCompRefileAlt1
        End Get
    End Property

    Public ReadOnly Property GustCrossWindCompRefileAlt1 As Single
        Get
            Return fpc.GustCrossWindCompRefileAlt1
        End Get
    End Property

    ''' <summary>
    ''' QNH of refile Alt 1
    ''' </summary>
    Public ReadOnly Property QNHRefileAlt1 As Single
        Get
            If IsNumeric(fpc.QNHRefileAlt1) AndAlso CSng(fpc.QNHRefileAlt1) = 1013.2F Then
                Return 1013
            Else
                Return fpc.QNHRefileAlt1
            End If
        End Get
    End Property

    Public ReadOnly Property LimitCodeRefileAlt1 As String
        Get
            Return fpc.LimitCodeRefileAlt1
        End Get
    End Property

    Public ReadOnly Property LimitTextRefileAlt1 As String
        Get
            Return fpc.LimitTextRefileAlt1
        End Get
    End Property

    ''' <summary>
    ''' Wind direction of refile Alt 2
    ''' </summary>
    Public ReadOnly Property WindDirRefileAlt2 As Single
        Get
            Return fpc.windDirRefileAlt2
        End Get
    End Property

    ''' <summary>
    ''' Wind Speed of refile Alt 2
    ''' </summary>
    Public ReadOnly Property WindSpeedRefileAlt2 As Single
        Get
            Return fpc.windSpeedRefileAlt2
        End Get
    End Property

    Public ReadOnly Property WindCompRefileAlt2 As Single
        Get
            Return fpc.windCompRefileAlt2
        End Get
    End Property

    Public ReadOnly Property CrossWindCompRefileAlt2 As Single
        Get
            Return fpc.CrossWindCompRefileAlt2
        End Get
    End Property

    ''' <summary>
    ''' Gust wind comp of refile alt 2
    ''' </summary>
    Public ReadOnly Property GustWindCompRefileAlt2 As Single
        Get
            Return fpc.GustWindCompRefileAlt2
        End Get
    End Property

    Public ReadOnly Property GustCrossWindCompRefileAlt2 As Single
        Get
            Return fpc.GustCrossWindCompRefileAlt2
        End Get
    End Property


    ''' <summary>
    ''' QNH of refile Alt 2
    ''' </summary>
    Public ReadOnly Property QNHRefileAlt2 As Single
        Get
            If IsNumeric(fpc.QNHRefileAlt2) AndAlso CSng(fpc.QNHRefileAlt2) = 1013.2F Then
                Return 1013
            Else
                Return fpc.QNHRefileAlt2
            End If
        End Get
    End Property

    Public ReadOnly Property LimitCodeRefileAlt2 As String
        Get
            Return fpc.LimitCodeRefileAlt2
        End Get
    End Property

    Public ReadOnly Property LimitTextRefileAlt2 As String
        Get
            Return fpc.LimitTextRefileAlt2
        End Get
    End Property


    ''' <summary>
    ''' Runway is the only member of its family that can be assigned; the role variants below are
    ''' read-only.
    ''' </summary>
    Public Property Runway As String
        Get
            Return fpc.Runway
        End Get
        Set(value As String)
            fpc.Runway = value
        End Set
    End Property

    Public ReadOnly Property RunwayToAlt As String
        Get
            Return fpc.RunwayToAlt
        End Get
    End Property

    Public ReadOnly Property RunwayAlt1 As String
        Get
            Return fpc.RunwayAlt1
        End Get
    End Property

    Public ReadOnly Property RunwayAlt2 As String
        Get
            Return fpc.RunwayAlt2
        End Get
    End Property

    Public ReadOnly Property RunwayRefileDest As String
        Get
            Return fpc.RunwayRefileDest
        End Get
    End Property

    Public ReadOnly Property RunwayRefileAlt1 As String
        Get
            Return fpc.RunwayRefileAlt1
        End Get
    End Property

    Public ReadOnly Property RunwayRefileAlt2 As String
        Get
            Return fpc.RunwayRefileAlt2
        End Get
    End Property

    Public Property System As String
        Get
            Return fpc.System
        End Get
        Set(value As String)
            fpc.System = value
        End Set
    End Property

    Public ReadOnly Property SolutionID As String
        Get
            ' Returns fpc.SolutionID whatever fpc.TorL holds, because both branches read the same
            ' member.
            If fpc.TorL = "D" Then
                Return fpc.SolutionID
            Else
                Return fpc.SolutionID
            End If
        End Get
    End Property

    Public ReadOnly Property SolutionIDToAlt As String
        Get
            ' The role variants read lower-case engine names such as solutionIDToAlt, which VB
            ' matches without regard to case.
            Return fpc.solutionIDToAlt
        End Get
    End Property

    Public ReadOnly Property SolutionIDAlt1 As String
        Get
            Return fpc.solutionIDAlt1
        End Get
    End Property

    Public ReadOnly Property SolutionIDAlt2 As String
        Get
            Return fpc.solutionIDAlt2
        End Get
    End Property

    Public ReadOnly Property SolutionIDRefileDest As String
        Get
            Return fpc.solutionIDRefileDest
        End Get
    End Property

    Public ReadOnly Property SolutionIDRefileAlt1 As String
        Get
            Return fpc.solutionIDRefileAlt1
        End Get
    End Property

    Public ReadOnly Property SolutionIDRefileAlt2 As String
        Get
            Return fpc.solutionIDRefileAlt2
        End Get
    End Property

    Public Property Username As String
        Get
            Return fpc.Username
        End Get
        Set(value As String)
            fpc.Username = value
        End Set
    End Property

    Public ReadOnly Property SkipLoadingPrevParms As Boolean
        Get
            ' Read-only, so the class gives callers no way to change this engine flag.
            Return fpc.SkipLoadingPrevParms
        End Get
    End Property

    Public Property ErrorMessage As String
        Get
            ' A non-Nothing message is converted to text and trimmed of surrounding white space,
            ' and Nothing gives an empty string, so this getter never returns Nothing.
            If Not fpc.ErrorMessage Is Nothing Then
                Return fpc.ErrorMessage.ToString().Trim()
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            ' The setter stores the value untrimmed and only the getter trims, so assigning " x "
            ' and reading it back gives "x".
            fpc.ErrorMessage = value
        End Set
    End Property

    Public ReadOnly Property InfoMessage As String
        Get
            If Not fpc.InfoMessage Is Nothing Then
                ' Converted to text but not trimmed, unlike ErrorMessage.
                Return fpc.InfoMessage.ToString()
            Else
                Return String.Empty
            End If
        End Get
    End Property


    ''' <summary>
    ''' The QNH unit
    ''' </summary>
    Public ReadOnly Property QnhUnit(apType As ApTypes) As Integer
        Get
            ' Returns 2 when the selected QNH is numeric and below 100, and 1 when it is 100 or
            ' more; for example, 29.92 gives 2, 1013 gives 1 and exactly 100 gives 1. None, Dest
            ' and EnrtAlt all test the primary QNH.
            Select Case apType
                Case ApTypes.None, ApTypes.Dest
                    If IsNumeric(fpc.QNH) Then
                        If fpc.QNH < 100 Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
                Case ApTypes.TakeAlt
                    If IsNumeric(fpc.QNHToAlt) Then
                        If fpc.QNHToAlt < 100 Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
                Case ApTypes.LandAlt1
                    If IsNumeric(fpc.QNHAlt1) Then
                        If fpc.QNHAlt1 < 100 Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
                Case ApTypes.LandAlt2
                    If IsNumeric(fpc.QNHAlt2) Then
                        If fpc.QNHAlt2 < 100 Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
                Case ApTypes.RefileDest
                    If IsNumeric(fpc.QNHRefileDest) Then
                        If fpc.QNHRefileDest < 100 Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
                Case ApTypes.RefileAlt1
                    If IsNumeric(fpc.QNHRefileAlt1) Then
                        If fpc.QNHRefileAlt1 < 100 Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
                Case ApTypes.RefileAlt2
                    If IsNumeric(fpc.QNHRefileAlt2) Then
                        If fpc.QNHRefileAlt2 < 100 Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
                ' The class has no separate en-route alternate QNH member, so EnrtAlt reads the
                ' primary value and always gets the same result as Dest.
                Case ApTypes.EnrtAlt
                    If IsNumeric(fpc.QNH) Then
                        If fpc.QNH < 100 Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
            End Select
            ' Reached for any case whose value is not numeric, which gives 2.
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' The wind dir unit
    ''' </summary>
    Public Property WindDirUnit(apType As ApTypes) As Integer
        Get
            ' The engine stores units one lower than this property exposes, so an engine value of
            ' 0 is returned as 1 and 1 as 2. None, Dest and EnrtAlt fall to Case Else and use the
            ' primary windDirUnit.
            Select Case apType
                Case ApTypes.TakeAlt
                    Return fpc.WindDirUnitToAlt + 1
                Case ApTypes.LandAlt1
                    Return fpc.WindDirUnitAlt1 + 1
                Case ApTypes.LandAlt2
                    Return fpc.WindDirUnitAlt2 + 1
                Case ApTypes.RefileDest
                    Return fpc.WindDirUnitRefileDest + 1
                Case ApTypes.RefileAlt1
                    Return fpc.WindDirUnitRefileAlt1 + 1
                Case ApTypes.RefileAlt2
                    Return fpc.WindDirUnitRefileAlt2 + 1
                Case Else
                    Return fpc.windDirUnit + 1
            End Select
        End Get
        Set(value As Integer)
            ' The reverse of Get: the value is shifted down by one for the engine.
            Select Case apType
                Case ApTypes.TakeAlt
                    fpc.WindDirUnitToAlt = value - 1
                Case ApTypes.LandAlt1
                    fpc.WindDirUnitAlt1 = value - 1
                Case ApTypes.LandAlt2
                    fpc.WindDirUnitAlt2 = value - 1
                Case ApTypes.RefileDest
                    fpc.WindDirUnitRefileDest = value - 1
                Case ApTypes.RefileAlt1
                    fpc.WindDirUnitRefileAlt1 = value - 1
                Case ApTypes.RefileAlt2
                    fpc.WindDirUnitRefileAlt2 = value - 1
                ' Assigning 1 for None, Dest or EnrtAlt stores 0 in windDirUnit, so a later read
                ' returns 1 again.
                Case Else
                    fpc.windDirUnit = value - 1
            End Select
        End Set
    End Property


    ''' <summary>
    ''' The engine's multi-runway objects are returned as the engine provides them, with no wrapping
    ''' or conversion.
    ''' </summary>
    Public ReadOnly Property MultiRwys As AdEagleInterop.clsMultiRunways
        Get
            Return fpc.MultiRwys
        End Get
    End Property

    Public ReadOnly Property MultiRwysToAlt As AdEagleInterop.clsMultiRunways
        Get
            Return fpc.MultiRwysToAlt
        End Get
    End Property

    Public ReadOnly Property MultiRwysAlt1 As AdEagleInterop.clsMultiRunways
        Get
            Return fpc.MultiRwysAlt1
        End Get
    End Property

    Public ReadOnly Property MultiRwysAlt2 As AdEagleInterop.clsMultiRunways
        Get
            Return fpc.MultiRwysAlt2
        End Get
    End Property

    Public ReadOnly Property MultiRwysRefileDest As AdEagleInterop.clsMultiRunways
        Get
            Return fpc.MultiRwysRefileDest
        End Get
    End Property

    Public ReadOnly Property MultiRwysRefileAlt1 As AdEagleInterop.clsMultiRunways
        Get
            Return fpc.MultiRwysRefileAlt1
        End Get
    End Property

    Public ReadOnly Property MultiRwysRefileAlt2 As AdEagleInterop.clsMultiRunways
        Get
            Return fpc.MultiRwysRefileAlt2
        End Get
    End Property

    ''' <summary>
    ''' Option code objects are passed through per role in the same way as the multi-runway objects.
    ''' </summary>
    Public ReadOnly Property OptionCodes As AdEagleInterop.clsOptionCodes
        Get
            Return fpc.OptionCodes
        End Get
    End Property

    Public ReadOnly Property OptionCodesToAlt As AdEagleInterop.clsOptionCodes
        Get
            Return fpc.OptionCodesToAlt
        End Get
    End Property

    Public ReadOnly Property OptionCodesAlt1 As AdEagleInterop.clsOptionCodes
        Get
            Return fpc.OptionCodesAlt1
        End Get
    End Property

    Public ReadOnly Property OptionCodesAlt2 As AdEagleInterop.clsOptionCodes
        Get
            Return fpc.OptionCodesAlt2
        End Get
    End Property

    Public ReadOnly Property OptionCodesRefileDest As AdEagleInterop.clsOptionCodes
        Get
            Return fpc.OptionCodesRefileDest
        End Get
    End Property

    Public ReadOnly Property OptionCodesRefileAlt1 As AdEagleInterop.clsOptionCodes
        Get
            Return fpc.OptionCodesRefileAlt1
        End Get
    End Property

    Public ReadOnly Property OptionCodesRefileAlt2 As AdEagleInterop.clsOptionCodes
        Get
            Return fpc.OptionCodesRefileAlt2
        End Get
    End Property

    ''' <summary>
    ''' Load RIF
    ''' </summary>
    Private Function LoadRIF() As Boolean
        ' Reads RIF.DAT from the common application data folder, turns each byte into a character
        ' and scans the result for the first line that carries a server list. Returns True once
        ' such a line is found and its entries are appended to _dbServers. Returns False when the
        ' file is empty, has no such line, or when anything throws, including a missing file.
        ' Later lines after the first match are ignored.
        Try
            Dim rifdata As String = String.Empty
            Dim br() As Byte

            ' Load RIF.DAT
            br = My.Computer.FileSystem.ReadAllBytes(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.DAT"))

            ' ReadAllBytes returns an empty array for an empty file, so this guard sends that case
            ' to the no-data log and a False result.
            If Not br Is Nothing AndAlso br.Length > 0 Then
                Dim Temp As String = String.Empty
                For i As Integer = 0 To br.Length - 1
                    ' Each byte b becomes Chr(255 - b), so a byte of 0 becomes character 255 and a
                    ' byte of 255 becomes character 0. Chr interprets codes from 128 to 255
                    ' through the current ANSI code page, so the resulting text for high codes
                    ' depends on system settings.
                    Temp += Chr(255 - br(i))
                Next
                ' The whole converted content goes to the debug log before any parsing, so the log
                ' shows exactly what the parser sees.
                dbg.Log("RIF file content :: " & Temp)

                ' Characters with code &H13 are stripped before splitting, so they cannot end up
                ' inside a server name.
                Temp = Temp.Replace(Chr(&H13), "")
                ' Lines are split on character &HD; with no such character the whole text is one
                ' line. Split never returns an empty array, so the Length test always passes.
                Dim dbLines As String() = Temp.Split(Chr(&HD))
                If dbLines.Length > 0 Then
                    For Each ln As String In dbLines
                        ' Only a line containing character &H15 is treated as the server-list
                        ' line, and lines without it are skipped.
                        Dim idx As Integer = ln.IndexOf(Chr(&H15))
                        If idx <> -1 Then
                            ' The list starts after the first character &H16. If the line has
                            ' none, IndexOf gives -1, so Substring(0) keeps the whole line.
                            Dim dbList As String = ln.Substring(ln.IndexOf(Chr(&H16)) + 1)
                            ' Loop through each server in the list
                            For Each dbSrv As String In dbList.Split(";"c)
                                ' Each semicolon-separated piece is cut at its first character
                                ' &H18. A piece without that character, including the empty piece
                                ' after a trailing semicolon, makes IndexOf return -1 and
                                ' Substring throw. Control then goes to the Catch and a False
                                ' result, with any names already added left in _dbServers.
                                dbSrv = dbSrv.Substring(0, dbSrv.IndexOf(Chr(&H18)))
                                _dbServers.Add(dbSrv)
                            Next
                            ' Logs the total count in _dbServers, which includes any names left
                            ' from earlier calls.
                            dbg.Log("dbSrvsList :: " & Me._dbServers.Count & " RIF databases found")
                            Return True
                        End If
                    Next
                End If
            End If
            ' Reached when the file is empty or no line contains character &H15.
            dbg.Log("EagleInteropServices -> Initialize: Error no rif data found")
            Return False
        Catch ex As Exception
            ' A missing or unreadable file lands here as well as parse failures; the message is
            ' logged and False is returned.
            dbg.Log("EagleInteropServices -> Initialize exception on rif read")
            dbg.Log(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Add multi runway
    ''' </summary>
    Public Function AddMultiRunway(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
        ' Passes the four arguments to the engine's AddMultiRwy and returns its result. If the
        ' engine throws, the empty Catch swallows the exception and the function ends without a
        ' Return, which in VB yields False, the default Boolean value.
        Try
            Return fpc.AddMultiRwy(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Add multi runway to alt
    ''' </summary>
    Public Function AddMultiRunwayToAlt(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
        ' Has the same shape for the take-off alternate: a thrown exception becomes a False result
        ' with nothing logged.
        Try
            Return fpc.AddMultiRwyToAlt(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' This is the first landing alternate variant; an engine exception gives False with no log
    ''' entry.
    ''' </summary>
    Public Function AddMultiRunwayAlt1(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
        Try
            Return fpc.AddMultiRwyAlt1(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' This is the second landing alternate variant; an engine exception gives False with no log
    ''' entry.
    ''' </summary>
    Public Function AddMultiRunwayAlt2(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
        Try
            Return fpc.AddMultiRwyAlt2(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' This is the refile destination variant, with the same False result on any exception.
    ''' </summary>
    Public Function AddMultiRunwayRefileDest(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
        Try
            Return fpc.AddMultiRwyRefileDest(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' This is the refile first-alternate variant, with the same False result on any exception.
    ''' </summary>
    Public Function AddMultiRunwayRefileAlt1(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
        Try
            Return fpc.AddMultiRwyRefileAlt1(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' This is the refile second-alternate variant, with the same False result on any exception.
    ''' </summary>
    Public Function AddMultiRunwayRefileAlt2(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
        Try
            Return fpc.AddMultiRwyRefileAlt2(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Unlike the AddMultiRunway methods, which turn failures into False, this method does not
    ''' swallow them.
    ''' </summary>
    Public Sub ClearAlt()
        Try
            ' Any exception from the engine is logged and passed on to the caller.
            fpc.ClearAltEntries()
        Catch ex As Exception
            dbg.Log(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Takeoff is 0 and Landing, numbered implicitly, is 1.
    ''' </summary>
    Public Enum CalcTypes
        Takeoff = 0
        Landing
    End Enum

    ''' <summary>
    ''' Several names share a value because VB continues numbering from the previous member: Show =
    ''' -1, NonInteract = 0 and Interact = 1, then standard and FromIP = 0, FromWBL and FromLD = 1,
    ''' and FromMassLimit and Direct = 2. Members with the same number compare equal, so a value of
    ''' 0 matches NonInteract, standard and FromIP alike, and ToString returns only one of those
    ''' names.
    ''' </summary>
    Public Enum FormModes
        Show = -1
        NonInteract
        Interact
        standard = 0
        FromWBL = 1
        FromMassLimit = 2
        FromIP = 0
        FromLD = 1
        Direct = 2
    End Enum

    ''' <summary>
    ''' Implicit numbering gives CustomWithTitle = -98, then MissingLdParms = -2, MissingToParms =
    ''' -1, None = 0, Cancel = 1, BadParm = 2, CalcFailure = 3, EngFailure = 4, System = 5 and Init
    ''' = 6. Success is set explicitly to 0, the same value as None, so the two compare equal and
    ''' cannot be told apart once stored.
    ''' </summary>
    Public Enum ErrCodes
        CutomNoTitle = -99
        CustomWithTitle
        AircraftOOS = -3
        MissingLdParms
        MissingToParms
        None
        Cancel
        BadParm
        CalcFailure
        EngFailure
        System
        Init
        Success = 0
    End Enum

    ''' <summary>
    ''' Failure = -1, Available = 0 and NotAvailable = 1, so a default-initialised Availability
    ''' variable holds Available, not Failure.
    ''' </summary>
    Public Enum Availability
        Failure = -1
        Available
        NotAvailable
    End Enum
End Class
