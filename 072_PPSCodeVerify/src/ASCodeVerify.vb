' Two classes turn the price-list codes licensed to an account, as returned by the customer code
' web service, into read-only module flags, area strings and weight limits. Verify does its work
' in the constructor through GetCustomerCodes. That method loads a cached XML copy of Codes and
' downloads again when the cache is missing, unreadable, from another UTC day, or when ForceUpdate
' is set. A download rewrites the XML cache and a second file holding two encoded lines. Most
' failures are reported through Succeded, ErrorMessage and UseOldCustomerCodes rather than thrown.
' VerifyWeb always queries the service in its constructor, with no cache, and maps a smaller set
' of roles. Both keep all state in one private Codes object that every property reads.
Imports System.IO
Imports SelnoTix.Foundation
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Domain
Imports SelnoTix.Legacy

''' <summary>
''' Every ILicensedModules member delegates to the private Codes object. Only the constructors call
''' GetCustomerCodes, so an instance never refreshes its codes after it has been created.
''' </summary>
Public Class Verify
    Implements ASInterfaces.UserInterfaces.ILicensedModules

    ''' <summary>
    ''' Starts as a default instance and is replaced whole, either by deserialization in
    ''' GetCodesFromFile or by a fresh object at the start of a download. When the constructor stops
    ''' early because the network is down, callers read this default instance.
    ''' </summary>
    Private Property Codes As Codes = New Codes()
    ''' <summary>
    ''' Comes from cc.CustomerID after a download, or from the cached XML when today's file is
    ''' reused.
    ''' </summary>
    Public ReadOnly Property CustomerID As Integer
        Get
            Return Codes.CustomerID
        End Get
    End Property
    ''' <summary>
    ''' Each flag below reads Codes directly. During a download a flag becomes True only when some
    ''' returned item carries the matching PPSRoule (14 here), and no item sets a flag back to
    ''' False.
    ''' </summary>
    Public ReadOnly Property ACUKWIK As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.ACUKWIK
        Get
            Return Codes.ACUKWIK
        End Get
    End Property

    ''' <summary>
    ''' Set by items with PPSRoule 15.
    ''' </summary>
    Public ReadOnly Property AMEXSY_SMS As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.AMEXSY_SMS
        Get
            Return Codes.AMEXSY_SMS
        End Get
    End Property

    ''' <summary>
    ''' Set by items with PPSRoule 8.
    ''' </summary>
    Public ReadOnly Property AMEXSY As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.AMEXSY
        Get
            Return Codes.AMEXSY
        End Get
    End Property


    ''' <summary>
    ''' Set by PPSRoule 9; those items' price list IDs also go into the description string that is
    ''' encoded to the second file.
    ''' </summary>
    Public ReadOnly Property PriceCalc As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.PriceCalc
        Get
            Return Codes.PriceCalc
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 10, whose IDs are also added to the description string.
    ''' </summary>
    Public ReadOnly Property FBO As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.FBO
        Get
            Return Codes.FBO
        End Get
    End Property


    ''' <summary>
    ''' Set by PPSRoule 2.
    ''' </summary>
    Public ReadOnly Property ADS As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.ADS
        Get
            Return Codes.ADS
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 3.
    ''' </summary>
    Public ReadOnly Property NOTAM As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.NOTAM
        Get
            Return Codes.NOTAM
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 6.
    ''' </summary>
    Public ReadOnly Property Crewbriefing As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.Crewbriefing
        Get
            Return Codes.Crewbriefing
        End Get
    End Property
    ''' <summary>
    ''' Set by PPSRoule 13, whose IDs are also added to the description string.
    ''' </summary>
    Public ReadOnly Property Overflight As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.Overflight
        Get
            Return Codes.Overflight
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 7, whose IDs are also added to the description string.
    ''' </summary>
    Public ReadOnly Property EROPSETOPS As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.EROPSETOPS
        Get
            Return Codes.EROPSETOPS
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 12.
    ''' </summary>
    Public ReadOnly Property RECALC As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.RECALC
        Get
            Return Codes.RECALC
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 5. The same items also raise MaxWeightServiceProvider.
    ''' </summary>
    Public ReadOnly Property ScheduleFlightPlanning As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.ScheduleFlightPlanning
        Get
            Return Codes.ScheduleFlightPlanning
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 18.
    ''' </summary>
    Public ReadOnly Property MissionManager As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.MissionManager
        Get
            Return Codes.MissionManager
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 23.
    ''' </summary>
    Public ReadOnly Property RaimPrediction As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.RaimPrediction
        Get
            Return Codes.RaimPrediction
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 21.
    ''' </summary>
    Public ReadOnly Property FlightAgenda As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.FlightAgenda
        Get
            Return Codes.FlightAgenda
        End Get
    End Property

    ''' <summary>
    ''' The public name is singular but reads Codes.CountryBorderIntersections, which PPSRoule 22
    ''' sets.
    ''' </summary>
    Public ReadOnly Property CountryBorderIntersection As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.CountryBorderIntersection
        Get
            Return Codes.CountryBorderIntersections
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 20.
    ''' </summary>
    Public ReadOnly Property APGRunwayAnalysis As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.APGRunwayAnalysis
        Get
            Return Codes.APGRunwayAnalysis
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 25.
    ''' </summary>
    Public ReadOnly Property ICAOFlightPlanning As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.ICAOFlightPlanning
        Get
            Return Codes.ICAOFlightPlanning
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 26.
    ''' </summary>
    Public ReadOnly Property RouteOptimization As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.RouteOptimization
        Get
            Return Codes.RouteOptimization
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 27.
    ''' </summary>
    Public ReadOnly Property WSIFusionIntegration As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.WSIFusionIntegration
        Get
            Return Codes.WSIFusionIntegration
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 28.
    ''' </summary>
    Public ReadOnly Property GarneRixRunwayAnalysis As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.GarneRixRunwayAnalysis
        Get
            Return Codes.GarneRixRunwayAnalysis
        End Get
    End Property
    ''' <summary>
    ''' Set by PPSRoule 29.
    ''' </summary>
    Public ReadOnly Property GarneRixDriftdown As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.GarneRixDriftdown
        Get
            Return Codes.GarneRixDriftdown
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 30.
    ''' </summary>
    Public ReadOnly Property AutoDispatch As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.AutoDispatch
        Get
            Return Codes.AutoDispatch
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 31.
    ''' </summary>
    Public ReadOnly Property RunwayToRunway As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.RunwayToRunway
        Get
            Return Codes.RunwayToRunway
        End Get
    End Property

    ''' <summary>
    ''' Set by PPSRoule 32.
    ''' </summary>
    Public ReadOnly Property RiskAssessment As Boolean Implements ASInterfaces.UserInterfaces.ILicensedModules.RiskAssessment
        Get
            Return Codes.RiskAssessment
        End Get
    End Property

    ''' <summary>
    ''' Concatenates, with no separator and in service order, the AreaCode of every PPSRoule 4 item.
    ''' For example, "EU" then "NA" gives "EUNA". The same strings also land in AreaCode.
    ''' </summary>
    Public ReadOnly Property GeoCoverage() As String
        Get
            Return Codes.GeoCoverage
        End Get
    End Property

    ''' <summary>
    ''' Concatenates every non-empty item AreaCode, whatever its role, with no separator. It is one
    ''' of the parts of the encoded code line.
    ''' </summary>
    Public ReadOnly Property AreaCode() As String
        Get
            Return Codes.AreaCode
        End Get
    End Property

    ''' <summary>
    ''' Taken from cc.TreeLetterCode when that is non-empty. It follows " PRFX" at the end of the
    ''' encoded code line.
    ''' </summary>
    Public ReadOnly Property TreeLetterCode() As String
        Get
            Return Codes.TreeLetterCode
        End Get
    End Property

    ''' <summary>
    ''' Holds the largest MaxWeight among PPSRoule 1 items. For example, items with 5700 and 12000
    ''' leave 12000. With no role 1 item it keeps the value the new Codes started with.
    ''' </summary>
    Public ReadOnly Property MaxWeight() As Integer
        Get
            Return Codes.MaxWeight
        End Get
    End Property

    ''' <summary>
    ''' Same running maximum as MaxWeight, but taken over PPSRoule 5 items only.
    ''' </summary>
    Public ReadOnly Property MaxWeightServiceProvider() As Integer
        Get
            Return Codes.MaxWeightServiceProvider
        End Get
    End Property


    ''' <summary>
    ''' Holds the Message of the last exception caught while reading the cache or downloading. A
    ''' later successful download does not clear it.
    ''' </summary>
    Private _ErrorMessage As String = String.Empty
    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal value As String)
            _ErrorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Becomes True only after both cache files are written in the same call. It stays False when
    ''' today's cache is reused without a download, so it reports a completed download rather than
    ''' whether codes are available.
    ''' </summary>
    Private _Succeded As Boolean = False
    Public Property Succeded() As Boolean
        Get
            Return _Succeded
        End Get
        Set(ByVal value As Boolean)
            _Succeded = value
        End Set
    End Property

    ''' <summary>
    ''' Set when a download was wanted but the second connectivity check failed or the download
    ''' threw.
    ''' </summary>
    Private _UseOldCustomerCodes As Boolean = False
    Public Property UseOldCustomerCodes() As Boolean
        Get
            Return _UseOldCustomerCodes
        End Get
        Set(ByVal value As Boolean)
            _UseOldCustomerCodes = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the cached codes whenever they were written on the current UTC day.
    ''' </summary>
    Public Sub New(ByVal PPSName As String)
        GetCustomerCodes(PPSName, False)
    End Sub

    ''' <summary>
    ''' With ForceUpdate True a readable cache is downloaded again even if it was written today. A
    ''' missing cache is downloaded either way.
    ''' </summary>
    Public Sub New(ByVal PPSName As String, ByVal ForceUpdate As Boolean)
        GetCustomerCodes(PPSName, ForceUpdate)
    End Sub

    ''' <summary>
    ''' VB runs field initializers before the constructor body, so log is ready when the
    ''' constructors call GetCustomerCodes even though it is declared after them.
    ''' </summary>
    Private log As ASLog = ASLogManager.Instance.GetLogger(GetType(Verify))

    ''' <summary>
    ''' Linear search of Codes.List that stops at the first match. An empty list gives False, and
    ''' duplicate IDs change nothing.
    ''' </summary>
    Private Function ExistCode(ByVal CodeNumber As Integer) As Boolean
        ' See if this code (user has a code) is in the list of codes !

        Dim _Exist As Boolean = False
        For Each C As Integer In Codes.List
            If CodeNumber = C Then
                _Exist = True
                Exit For
            End If
        Next

        Return _Exist
    End Function

    ''' <summary>
    ''' Runs an offline check, then a cache read, then a freshness decision, then an optional
    ''' download that rebuilds Codes and writes both files. Results go into the properties and
    ''' status fields.
    ''' </summary>
    Private Function GetCustomerCodes(ByVal PPSName As String, ByVal ForceUpdate As Boolean) As Boolean

        ' Check if the user codes are up to date and if so, verify the user codes against the User Code List

        Dim CurrentCodes As New StringWriter()
        Dim xDoc As New Xml.XmlDocument()
        Dim CodeDescription As String
        Dim CurrentCode As String
        Dim CodeFileName As String
        Dim serializer As New Xml.Serialization.XmlSerializer(Codes.GetType)
        Dim DownloadNewCustomerCodes As Boolean = False

        ' Checked before any file access. When offline, the cache is not even read, Codes stays
        ' the default instance, and a localized message is queued with PPSName put in place of
        ' "&temp".
        If Not Connectivity.Network.IsConnected Then
            ASMessage.Instance.Add(ASLocalization.GUICheck.ModuleCodesOutOfDate.Replace("&temp", PPSName))
            Return False ' Not up to date but no connection :-(
        End If

        ' Lets try to find the following or download:
        ' xxxxxxxcodes.xml (to be review to xxxxxxxx.xml)
        ' C06.xxx
        ' And check date created is the same as today !

        Dim acc As ASInterfaces.UserInterfaces.IAccount = MSettingsManager.Instance.GetAccountByPPSName(PPSName)
        ' The cache path depends on the account found by PPSName, so each account keeps its own
        ' XML file.
        CodeFileName = MFileLocationsManager.Instance.UserCodeXMLFilePath(acc)
        ' On success this has already replaced Codes with the cached copy, which the date check
        ' below reads.
        If GetCodesFromFile(CodeFileName) Then
            'Possible but not valid if the ForceUpdate is true and it is xx days
            If Not Codes Is Nothing Then
                ' Compares calendar days in UTC. A file stamped late on one UTC day is therefore
                ' downloaded again on the first construction after UTC midnight.
                If Codes.CreatedDate.Date <> Date.UtcNow.Date Then DownloadNewCustomerCodes = True Else DownloadNewCustomerCodes = ForceUpdate
            End If
        Else
            ' A missing file, or an exception while reading it, both land here and force a
            ' download.
            DownloadNewCustomerCodes = True
        End If
        If DownloadNewCustomerCodes Then
            ' The connection is tested again because the cache read may take time, and the earlier
            ' result is not reused.
            If isConnected() Then
                Try
                    log.Debug("Download customer codes data - Account: " & acc.Name)
                    ' A new object replaces Codes, so roles accumulate only from this response.
                    ' Its CreatedDate becomes the basis for the freshness check on later runs.
                    Codes = New Codes() With {.CreatedDate = Date.UtcNow}
                    Dim cc As CustomerCodeServiceReference.CustomerCodes = WebServiceFactoryFacade.GetCustomerCodeService().GetCustomerCodes(PPSName)
                    ' This test reads the new object's starting TreeLetterCode. The service value
                    ' is copied only when it is non-empty, and Nothing becomes an empty string.
                    If Codes.TreeLetterCode.Length = 0 Then
                        If cc.TreeLetterCode Is Nothing Then
                            Codes.TreeLetterCode = String.Empty
                        Else
                            If cc.TreeLetterCode.Length > 0 Then Codes.TreeLetterCode = cc.TreeLetterCode
                        End If
                    End If

                    Codes.CustomerID = cc.CustomerID

                    CodeDescription = String.Empty
                    ' When the service returns no Items, every flag keeps its default and an empty
                    ' code list is still cached for the day.
                    If Not cc.Items Is Nothing Then
                        For Each s As CustomerCodeServiceReference.CustomerCode In cc.Items
                            ' Every price list ID is recorded whatever its role; ExistCode
                            ' searches this list.
                            Codes.List.Add(s.PriceListID)
                            ' A Nothing AreaCode throws here, and the Catch below then records the
                            ' error instead of writing files.
                            If s.AreaCode.Length > 0 Then
                                Codes.AreaCode += s.AreaCode
                            End If

                            ' Roles not listed (for example 11, 17, 19, 24 or above 32) add only
                            ' their ID to List and their area code to AreaCode.
                            Select Case s.PPSRoule

                                Case 1 ' 1: Aircraft
                                    ' Roles 1, 5, 7, 9, 10, 13 and 16 append the ID and a space,
                                    ' for example "101 205 ".
                                    CodeDescription += s.PriceListID.ToString + " "
                                    If Codes.MaxWeight < s.MaxWeight Then Codes.MaxWeight = s.MaxWeight
                                Case 2 ' 2 is ADS
                                    Codes.ADS = True
                                Case 3 ' 3 is NOTAM
                                    Codes.NOTAM = True
                                Case 4 'is Geo Coverage
                                    Codes.GeoCoverage += s.AreaCode
                                Case 5 ' 5 Schedule Flight Planning
                                    CodeDescription += s.PriceListID.ToString + " "
                                    If Codes.MaxWeightServiceProvider < s.MaxWeight Then Codes.MaxWeightServiceProvider = s.MaxWeight
                                    Codes.ScheduleFlightPlanning = True
                                Case 6 ' 6 is CrewBriefing
                                    Codes.Crewbriefing = True
                                Case 7 ' 7 is InstantBooking EROPS/ETOPS
                                    Codes.EROPSETOPS = True
                                    CodeDescription += s.PriceListID.ToString + " "
                                Case 8 ' 8 is I_AMEXsy
                                    Codes.AMEXSY = True
                                Case 9 ' 9 is Price_HOG / Price_HON
                                    Codes.PriceCalc = True
                                    CodeDescription += s.PriceListID.ToString + " "
                                Case 10 ' 10 is FBO
                                    Codes.FBO = True
                                    CodeDescription += s.PriceListID.ToString + " "
                                Case 12 ' 12 is ReCalc
                                    Codes.RECALC = True
                                Case 13 ' 13 is Overflight
                                    Codes.Overflight = True
                                    CodeDescription += s.PriceListID.ToString + " "
                                Case 14 ' 14 is ACUKWIK
                                    Codes.ACUKWIK = True
                                Case 15
                                    Codes.AMEXSY_SMS = True
                                Case 16
                                    CodeDescription += s.PriceListID.ToString + " "
                                Case 18
                                    Codes.MissionManager = True
                                Case 20
                                    Codes.APGRunwayAnalysis = True
                                Case 21
                                    Codes.FlightAgenda = True
                                Case 22
                                    Codes.CountryBorderIntersections = True
                                Case 23
                                    Codes.RaimPrediction = True
                                Case 25
                                    Codes.ICAOFlightPlanning = True
                                Case 26
                                    Codes.RouteOptimization = True
                                Case 27
                                    Codes.WSIFusionIntegration = True
                                Case 28
                                    Codes.GarneRixRunwayAnalysis = True
                                Case 29
                                    Codes.GarneRixDriftdown = True
                                Case 30
                                    Codes.AutoDispatch = True
                                Case 31
                                    Codes.RunwayToRunway = True
                                Case 32
                                    Codes.RiskAssessment = True
                            End Select

                        Next
                    End If
                    ' We have a list of CustomerCode
                    ' We can verify the list wo we have save
                    CurrentCode = (PPSName + "," + AreaCode + "," + CodeDescription + " PRFX" + TreeLetterCode)

                    ' Codes is serialized to a string, loaded into an XmlDocument and saved over
                    ' the cache file. GetCodesFromFile reads it back with the same serializer
                    ' type.
                    serializer.Serialize(CurrentCodes, Codes)
                    xDoc.InnerXml = CurrentCodes.ToString
                    xDoc.PreserveWhitespace = True
                    xDoc.Save(CodeFileName)

                    'NEW Code is now saves as C06.ACC
                    Dim t As String = Encryption.ASEncode(PPS2CBSettings.PPSName(Nothing))
                    ' The code line reads PPSName, AreaCode, the ID list, " PRFX" and
                    ' TreeLetterCode. For example, "ABC", "EU", "101 205 " and "XYZ" give
                    ' "ABC,EU,101 205  PRFXXYZ", with two spaces before PRFX. That line is encoded
                    ' before writing.
                    CurrentCode = Encryption.ASEncode(CurrentCode)


                    ' Append is False, so the file is overwritten. Line one holds the encoded code
                    ' line and line two the encoded value of PPS2CBSettings.PPSName(Nothing).
                    Dim swCodeFile As New StreamWriter(MFileLocationsManager.Instance().UserCodeCO6FilePath(acc), False)
                    swCodeFile.WriteLine(CurrentCode)
                    swCodeFile.WriteLine(t)
                    swCodeFile.Flush()
                    swCodeFile.Close()
                    ' Reached only when the service call, the XML save and both writes have all
                    ' completed.
                    Succeded = True
                Catch ex As Exception
                    ' Catches failures from the service, from item fields and from either file
                    ' write. Callers read them through ErrorMessage and UseOldCustomerCodes.
                    ErrorMessage = ex.Message
                    Succeded = False
                    UseOldCustomerCodes = True
                End Try
            Else
                ' A download was needed but the connection dropped after the first check, so no
                ' files change.
                UseOldCustomerCodes = True
            End If
        End If

    End Function

    Private Function isConnected() As Boolean
        Return Connectivity.Network.IsConnected
    End Function

    ''' <summary>
    ''' Returns True only when the file exists and deserializes. On any exception it falls through
    ''' to End Function and yields the Boolean default False, which the caller treats like a missing
    ''' file.
    ''' </summary>
    Private Function GetCodesFromFile(ByVal codeFileName As String) As Boolean
        ' Get the Code file and check it format (Create Date)

        Dim xDoc As New Xml.XmlDocument
        Dim serializer As New Xml.Serialization.XmlSerializer(Codes.GetType)
        Try
            Dim fi As New FileInfo(codeFileName)
            If fi.Exists Then
                xDoc.Load(fi.FullName)
                xDoc.PreserveWhitespace = True
                ' Replaces the whole Codes object, so its CreatedDate drives the caller's
                ' freshness check.
                Codes = serializer.Deserialize(New StringReader(xDoc.InnerXml))
                Return True
            Else
                Return False

            End If
        Catch ex As Exception
            ErrorMessage = ex.Message
            Succeded = False
            ' To be review - the code should be check otherwise at the PPS side

        End Try
    End Function


End Class

''' <summary>
''' Builds the codes straight from the service in its constructor, with no cache, no connectivity
''' check and no Try, so service and data exceptions reach whoever creates it. It maps only roles 1
''' to 15.
''' </summary>
Public Class VerifyWeb
    ''' <summary>
    ''' Starts as a default instance that the constructor fills in place. Unlike Verify, it is never
    ''' replaced.
    ''' </summary>
    Private Property Codes As Codes = New Codes()
    Public ReadOnly Property ACUKWIK As Boolean
        Get
            Return Codes.ACUKWIK
        End Get
    End Property

    Public ReadOnly Property AMEXSY_SMS As Boolean
        Get
            Return Codes.AMEXSY_SMS
        End Get
    End Property

    Public ReadOnly Property AMEXSY As Boolean
        Get
            Return Codes.AMEXSY
        End Get
    End Property


    Public ReadOnly Property GeoCoverage() As String
        Get
            Return Codes.GeoCoverage
        End Get
    End Property

    Public ReadOnly Property PriceCalc As Boolean
        Get
            Return Codes.PriceCalc
        End Get
    End Property

    Public ReadOnly Property FBO As Boolean
        Get
            Return Codes.FBO
        End Get
    End Property


    Public ReadOnly Property ADS As Boolean
        Get
            Return Codes.ADS
        End Get
    End Property

    Public ReadOnly Property NOTAM As Boolean
        Get
            Return Codes.NOTAM
        End Get
    End Property

    Public ReadOnly Property Crewbriefing As Boolean
        Get
            Return Codes.Crewbriefing
        End Get
    End Property
    Public ReadOnly Property Overflight As Boolean
        Get
            Return Codes.Overflight
        End Get
    End Property

    Public ReadOnly Property EROPSETOPS As Boolean
        Get
            Return Codes.EROPSETOPS
        End Get
    End Property

    Public ReadOnly Property RECALC As Boolean
        Get
            Return Codes.RECALC
        End Get
    End Property
    Public ReadOnly Property AreaCode() As String
        Get
            Return Codes.AreaCode
        End Get
    End Property

    Public ReadOnly Property TreeLetterCode() As String
        Get
            Return Codes.TreeLetterCode
        End Get
    End Property

    Public ReadOnly Property MaxWeight() As Integer
        Get
            Return Codes.MaxWeight
        End Get
    End Property

    Public ReadOnly Property MaxWeightServiceProvider() As Integer
        Get
            Return Codes.MaxWeightServiceProvider
        End Get
    End Property


    Private _ErrorMessage As String = String.Empty
    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal value As String)
            _ErrorMessage = value
        End Set
    End Property

    Private _Succeded As Boolean = False
    Public Property Succeded() As Boolean
        Get
            Return _Succeded
        End Get
        Set(ByVal value As Boolean)
            _Succeded = value
        End Set
    End Property

    Private _UseOldCustomerCodes As Boolean = False
    Public Property UseOldCustomerCodes() As Boolean
        Get
            Return _UseOldCustomerCodes
        End Get
        Set(ByVal value As Boolean)
            _UseOldCustomerCodes = value
        End Set
    End Property

    Public Sub New(ByVal PPSName As String)
        Dim CodeDescription As String = String.Empty
        ' Called on every construction, so each instance costs one service round trip.
        Dim cc As CustomerCodeServiceReference.CustomerCodes = WebServiceFactoryFacade.GetCustomerCodeService().GetCustomerCodes(PPSName)

        ' Same TreeLetterCode rule as in Verify: copied when non-empty, and Nothing becomes an
        ' empty string.
        If Codes.TreeLetterCode.Length = 0 Then
            If cc.TreeLetterCode Is Nothing Then
                Codes.TreeLetterCode = String.Empty
            Else
                If cc.TreeLetterCode.Length > 0 Then Codes.TreeLetterCode = cc.TreeLetterCode
            End If
        End If

        Codes.CustomerID = cc.CustomerID

        ' Items is not checked for Nothing here. In VB, a For Each over Nothing throws, so the
        ' service must return a list.
        For Each s As CustomerCodeServiceReference.CustomerCode In cc.Items
            Codes.List.Add(s.PriceListID)
            If s.AreaCode.Length > 0 Then
                Codes.AreaCode += s.AreaCode
            End If

            ' Role 5 here raises MaxWeightServiceProvider without any scheduling flag. Roles 16
            ' and above, and role 11, add only their ID and area code.
            Select Case s.PPSRoule

                Case 1 ' 1: Aircraft
                    CodeDescription += s.PriceListID.ToString + " "
                    If Codes.MaxWeight < s.MaxWeight Then Codes.MaxWeight = s.MaxWeight
                Case 2 ' 2 is ADS
                    Codes.ADS = True
                Case 3 ' 3 is NOTAM
                    Codes.NOTAM = True
                Case 4 'is Geo Coverage
                    Codes.GeoCoverage += s.AreaCode
                Case 5 ' 5 Schedule Flight Planning
                    CodeDescription += s.PriceListID.ToString + " "
                    If Codes.MaxWeightServiceProvider < s.MaxWeight Then Codes.MaxWeightServiceProvider = s.MaxWeight
                Case 6 ' 6 is CrewBriefing
                    Codes.Crewbriefing = True
                Case 7 ' 7 is InstantBooking EROPS/ETOPS
                    Codes.EROPSETOPS = True
                Case 8 ' 8 is I_AMEXsy
                    Codes.AMEXSY = True
                Case 9 ' 9 is Price_HOG / Price_HON
                    Codes.PriceCalc = True
                Case 10 ' 10 is FBO
                    Codes.FBO = True
                Case 12 ' 12 is ReCalc
                    Codes.RECALC = True
                Case 13 ' 13 is Overflight
                    Codes.Overflight = True
                Case 14 ' 14 is ACUKWIK
                    Codes.ACUKWIK = True
                Case 15
                    Codes.AMEXSY_SMS = True

            End Select

        Next

    End Sub
End Class
