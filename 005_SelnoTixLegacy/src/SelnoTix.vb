' Shared helpers for the PPS code. PPSDate converts DateTime values to and from 14-digit or dashed
' timestamp text. A group of exception types carries limit, validation and sync failures.
' PPSFileSystem and PPSSettings get the home path and stored PPS options through the Instance() of
' two manager classes, and Serialization turns objects into XML strings and back. PPSSettings
' keeps one lazily fetched settings manager for all its properties, and setting PPSVersion32Bit
' also rewrites platform.win in the home path that PPSFileSystem returns.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml

'*************************************************************************************************
'******************************* PPS.NET common classes ******************************************
'*************************************************************************************************

''' <summary>
''' Format conversion for PPS dates and DateTime timestamps
''' </summary>
''' <remarks></remarks>
Public Class PPSDate
    ''' <summary>
    ''' NumbersOnly produces "yyyyMMddHHmmss" and Formattet produces "yyyy-MM-dd HH:mm:ss"; any
    ''' other value falls back to the numbers-only form.
    ''' </summary>
    Public Enum DateFormat
        NumbersOnly = 0
        Formattet = 1
    End Enum
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Stamps the current local time by passing DateTime.Now to the overload below.
    ''' </summary>
    Public Shared Function PPSDateFromDate(Optional ByVal DFormat As DateFormat = DateFormat.NumbersOnly) As String
        Return PPSDateFromDate(DateTime.Now, DFormat)
    End Function
    ''' <summary>
    ''' Example: 7 March 2015 14:05:09 gives "20150307140509" or "2015-03-07 14:05:09". Milliseconds
    ''' are dropped, and both forms parse back through DateFromPPSDate.
    ''' </summary>
    Public Shared Function PPSDateFromDate(ByVal DDate As DateTime, Optional ByVal DFormat As DateFormat = DateFormat.NumbersOnly) As String
        Select Case DFormat
            Case DateFormat.Formattet
                Return Format(DDate, "yyyy-MM-dd HH:mm:ss")
            Case Else
                Return Format(DDate, "yyyyMMddHHmmss")
        End Select
    End Function
    ''' <summary>
    ''' Reads fixed positions once separators are removed: year 1-4, month 5-6, day 7-8, hour 9-10,
    ''' minute 11-12, second 13-14 and millisecond digits 15-16. Example: "2015-03-07 14:05:09"
    ''' becomes "20150307140509" and yields 2015-03-07 14:05:09.000.
    ''' </summary>
    Public Shared Function DateFromPPSDate(ByVal PPSDate As String) As DateTime
        Dim y As Int16 = 0
        Dim M As Int16 = 0
        Dim d As Int16 = 0
        Dim h As Int16 = 0
        Dim m1 As Int16 = 0
        Dim s1 As Int16 = 0
        Dim ms1 As Int16 = 0

        ' Removing dashes, colons and spaces lets the Formattet output and the compact form share
        ' one parser.
        PPSDate = Replace(PPSDate, "-", "")
        PPSDate = Replace(PPSDate, ":", "")
        PPSDate = Replace(PPSDate, " ", "")

        Try
            ' Mid past the end of the string returns an empty string, and Val reads only the
            ' leading numeric part, so empty or non-numeric text gives 0. The range checks below
            ' turn that 0 into a usable value, so a short input like "2015" yields 1 January 2015
            ' at midnight.
            y = Val(Mid(PPSDate, 1, 4))
        Catch
            y = Now.Year
        End Try
        ' Years before 2003 become the current year and years after 2099 are capped, so a zero
        ' year from missing digits never reaches the DateTime constructor.
        If y < 2003 Then y = Now.Year
        If y > 2099 Then y = 2099

        Try
            M = Val(Mid(PPSDate, 5, 2))
        Catch
            M = Now.Month
        End Try
        ' Month and day are clamped to 1-12 and 1-31, each on its own.
        If M < 1 Then M = 1
        If M > 12 Then M = 12

        Try
            d = Val(Mid(PPSDate, 7, 2))
        Catch
            d = Now.Day
        End Try
        If d < 1 Then d = 1
        If d > 31 Then d = 31

        Try
            h = Val(Mid(PPSDate, 9, 2))
        Catch
            h = 12
        End Try
        ' Hour is clamped to 0-23; minutes and seconds are passed through as read.
        If h < 0 Then h = 0
        If h > 23 Then h = 23

        Try
            m1 = Val(Mid(PPSDate, 11, 2))
        Catch
            m1 = 0
        End Try

        Try
            s1 = Val(Mid(PPSDate, 13, 2))
        Catch
            s1 = 0
        End Try

        ' Only two digits are read here, so "2015030714050912" gives 12 milliseconds. A 14-digit
        ' input leaves ms1 at 0.
        Try
            ms1 = Val(Mid(PPSDate, 15, 2))
        Catch
            ' ignore (just for backward compatibility) 1.1.5 and lower has no milliseconds
        End Try

        Return New DateTime(y, M, d, h, m1, s1, ms1)
    End Function
End Class

''' <summary>
''' Exception thrown for critical errors that can not corrected
''' </summary>
''' <remarks></remarks>
Public Class PPSException
    Inherits System.Exception
    ''' <summary>
    ''' Public field that stays False unless set after construction; no constructor here takes it.
    ''' </summary>
    Public Critical As Boolean = False
End Class
''' <summary>
''' For this and the three limit exceptions below, the parameterless constructor supplies a fixed
''' English message, and the other two pass the message and inner exception to Exception unchanged.
''' </summary>
Public Class TotalPaxExceededException
    Inherits Exception
    Public Sub New()
        MyBase.New("Total number of passengers is exceeding the Max Pax limit for this aircraft configuration")
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

Public Class TotalLuggageExceededException
    Inherits Exception
    Public Sub New()
        MyBase.New("Total weight of luggage is exceeding the Max Luggage limit for this aircraft configuration")
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

Public Class TotalFuelWeightExceededException
    Inherits Exception
    Public Sub New()
        MyBase.New("Total weight of Fuel is exceeding the Max Fuel limit for this aircraft configuration")
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

Public Class TotalFuelWeightLessThanMinReqException
    Inherits Exception
    Public Sub New()
        MyBase.New("Total weight of Fuel is less than the Min Req Fuel for this aircraft on this flight")
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

'''<Summary>
''' VB version of ValidationException
''' </Summary> 
Public Class ValidationException
    Inherits System.Exception
#Region "Constructors"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The text is stored only in ValidationError. The base Message keeps its default, so handlers
    ''' should read the property.
    ''' </summary>
    Public Sub New(ByVal ValidationError As String)
        Me.New()
        Me.ValidationError = ValidationError
    End Sub
#End Region
#Region "Public Members"
    Public Property ValidationError() As String
        Get
            Return pValidationError
        End Get
        Set(ByVal Value As String)
            pValidationError = Value
        End Set
    End Property
#End Region
#Region "Private Data"
    Private pValidationError As String
#End Region
End Class

''' <summary>
''' Adds no members to Exception; only its type tells it apart.
''' </summary>
Public Class SyncFailedException
    Inherits Exception
End Class

''' <summary>
''' File system Access for PPS files
''' </summary>
''' <remarks></remarks>
Public Class PPSFileSystem
    Public Sub New()

    End Sub
    Public Shared Function GetHomepath() As String
        ' Asks the file locations manager on every call; nothing is cached here.
        Return MFileLocationsManager.Instance().Homepath()
    End Function
    ''' <summary>
    ''' Returns Nothing when the home path is empty, so callers must check the result before wiring
    ''' up events.
    ''' </summary>
    Public Shared Function GetHomepathFileSystemWatcher() As FileSystemWatcher
        Dim path As String = ""
        Dim fsw As FileSystemWatcher = Nothing
        Try
            path = GetHomepath()
            If Not path = "" Then
                fsw = New FileSystemWatcher(path)
            End If
        Catch ex As System.Exception
            ' Any failure is rethrown as a plain Exception whose message is the original's full
            ' text. An example is a home path that does not exist, which makes the
            ' FileSystemWatcher constructor throw. The original exception type can no longer be
            ' caught.
            Throw New Exception(ex.ToString)
        End Try
        Return fsw
    End Function
End Class

''' <summary>
''' Neu Settings Configuration, zentrale Instanz
''' </summary>
''' <remarks></remarks>
Public Class PPSSettings
    ''' <summary>
    ''' Filled on first access through SettingsManager and reused by every property afterwards.
    ''' </summary>
    Private Shared m_SettingsManager As MSettingsManager
    Private Shared ReadOnly Property SettingsManager() As MSettingsManager
        Get
            If (m_SettingsManager Is Nothing) Then
                m_SettingsManager = MSettingsManager.Instance()
            End If
            Return m_SettingsManager
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Gets or sets a value that indicates if the PPS run by DoCommand is 32 or 16 bit
    ''' </summary>
    ''' <value>"NO" 16Bit, otherwise 32Bit</value>
    ''' <returns>"NO" 16Bit, otherwise 32Bit</returns>
    ''' <remarks>default is empty</remarks>
    Public Shared Property PPSVersion32Bit() As String
        Get
            Dim sversion As String = ""
            Try
                ' Any exception while reading leaves the empty default, which
                ' UpdatePPSPlatformText treats as 32-bit.
                sversion = SettingsManager.GetSetting("PPS", "PPS", "PPS_VERSION_32BIT", "").ToString
            Catch
            End Try
            Return sversion
        End Get
        Set(ByVal Value As String)
            ' Saving also rewrites platform.win at once, so the file matches the stored setting.
            SettingsManager.SaveSetting("PPS", "PPS", "PPS_VERSION_32BIT", Value)
            UpdatePPSPlatformText()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets PPS Command Switch String for starting the PPS.exe in DoCommand
    ''' </summary>
    ''' <value>PPS CommandSwitch String</value>
    ''' <returns>PPS CommandSwitch String</returns>
    ''' <remarks>default is empty</remarks>
    Public Shared Property PPSCommandSwitch() As String
        Get
            Dim scommand As String = ""
            Try
                ' Errors are swallowed and yield an empty string.
                scommand = SettingsManager.GetSetting("PPS", "PPS", "PPS_COMMAND_SWITCH", "").ToString
            Catch
            End Try
            Return scommand
        End Get
        Set(ByVal Value As String)
            SettingsManager.SaveSetting("PPS", "PPS", "PPS_COMMAND_SWITCH", Value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the PPS Codepage Switch for dos call (-c850 etc.)
    ''' </summary>
    ''' <value>code page</value>
    ''' <returns>code page</returns>
    ''' <remarks>850 default codepage</remarks>
    Public Shared Property PPSCodePage() As Integer
        Get
            Dim icp As Integer = 850
            Try
                ' CInt throws on stored text that is not numeric, and the catch keeps 850.
                icp = CInt(SettingsManager.GetSetting("PPS", "DOS", "CODEPAGE", "850"))
            Catch
            End Try
            Return icp
        End Get
        Set(ByVal Value As Integer)
            SettingsManager.SaveSetting("PPS", "DOS", "CODEPAGE", Value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the PPS Export Path, where to export Plane and Flight Records to
    ''' </summary>
    ''' <value>Path (needs to end with \)</value>
    ''' <returns>Path (needs to end with \)</returns>
    ''' <remarks>Empty (does not decide) default</remarks>
    Public Shared Property PPSExportPath() As String
        Get
            Dim spath As String = ""
            Try
                ' Returned exactly as stored; no trailing backslash is added here.
                spath = SettingsManager.GetSetting("PPS", "Export", "Path", "").ToString()
            Catch
            End Try
            Return spath
        End Get
        Set(ByVal Value As String)
            SettingsManager.SaveSetting("PPS", "Export", "Path", Value)
        End Set
    End Property
    ''' <summary>
    ''' UpdatePPSPlatformText
    '''   Update platform.win file in the PPS home directory to match the PPS Version to be run (config)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub UpdatePPSPlatformText()
        Dim i As Int32 = 32
        Try
            ' The value is read back through PPSVersion32Bit, so when called from that setter it
            ' sees the value just saved. Only an exact "NO" selects 16; empty or any other value
            ' selects 32.
            If PPSVersion32Bit = "NO" Then
                i = 16
            Else
                i = 32
            End If
            ' Replaces the whole file with the text "16" or "32". Failures such as a missing home
            ' path or access errors are swallowed, so callers get no signal.
            File.WriteAllText(Path.Combine(PPSFileSystem.GetHomepath, "platform.win"), i.ToString)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Serialization helper functions
''' </summary>
''' <remarks></remarks>
Public Class Serialization
    Public Sub New()

    End Sub

    ''' <summary>
    ''' convert xml to object
    ''' </summary>
    ''' <param name="input"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DeserializeXMLToObject(input As String, type As Type) As Object
        Dim Obj As Object = Nothing
        ' The serializer is built outside the Try, so a type it cannot map throws to the caller.
        ' Parse or mapping failures inside the Try return Nothing instead.
        Dim XmlDeser As XmlSerializer = New XmlSerializer(type)
        Try
            Dim reader As XmlTextReader = New XmlTextReader(New StringReader(input))
            ' With the resolver cleared, the reader does not fetch external resources that the
            ' input refers to.
            reader.XmlResolver = Nothing
            Obj = XmlDeser.Deserialize(reader)
        Catch ex As Exception
        End Try
        Return Obj
    End Function

    ''' <summary>
    ''' serialize object to XML string
    ''' </summary>
    ''' <param name="input"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SerializeObjectToXML(input As Object, type As Type) As String
        Dim result As String = String.Empty
        ' As in deserialization, constructor errors for the type reach the caller, while
        ' serialization errors give String.Empty.
        Dim XmlDeser As XmlSerializer = New XmlSerializer(type)
        Dim sw As StringWriter = New StringWriter

        Try
            XmlDeser.Serialize(New XmlTextWriter(sw), input)
            result = sw.ToString()
        Catch ex As System.Exception
        Finally
            ' Closed in Finally so the writer is released even when Serialize throws.
            sw.Close()
        End Try
        Return result
    End Function
End Class

''' <summary>
''' Public fields are what XmlSerializer reads and writes, so every field here becomes part of the
''' XML that Serialization produces.
''' </summary>
<Serializable()> _
Public Class RecalcInfoAirport
    Public NM As Integer
    Public FL As Short
    Public Ident As String
    Public LAT As Double
    Public LON As Double
    Public VAR As Short
    Public ELEV As Short
    Public RWYLength As Short

#Region "GetValue"
    ''' <summary>
    ''' Returns Ident so that anything displaying the object through ToString, such as list
    ''' controls, shows the identifier.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Ident
    End Function
#End Region
End Class
<Serializable()> _
Public Class RoutePoint
    Public ID As Short
    Public Ident As String
    Public FL As Short
    Public Wind As Short
    Public Vol As Short
    Public ISA As Short
    Public LegTime As Integer
    Public FuelUsed As Double
    Public LegCourse As Double
    Public LegDistance As Short
    Public LegCAT As Short
    Public LegNAME As String
    Public LAT As Double                            ' decimal
    Public LON As Double                            ' decimal
    Public VARIATION As Short
    Public ACCDIST As Short
    Public ACCTIME As Short
    Public MagCOURSE As Short
    Public TrueAirSpeed As Short
    Public GroundSpeed As Short
    Public FuelFlow As Integer
    Public MinReqFuel As Double
    Public FuelFlowPerEng As Long
    Public Temperature As Short
    Public RemainingFuel As Double
    Public DistRemaining As Short
    Public TimeRemaining As Short
    ''' <summary>
    ''' MORA, Frequency and FrequencyDec start at 0 explicitly. The other fields take type defaults,
    ''' with Nothing for the strings.
    ''' </summary>
    Public MORA As Integer = 0
    Public Frequency As Integer = 0
    Public FrequencyDec As Double = 0
End Class
