' Defines the data shapes and completion-event arguments used when calling an XML web service
' asynchronously. UploadFMSResult, FlightStatus, UploadFlightResult, MissionInfo and FlightInfo
' are plain property bags over private fields, and XmlSerializer maps them to and from elements in
' the namespace named by their XmlTypeAttribute; none of them validates or converts anything. Each
' CompletedEventArgs class carries the outcome of one call: its Friend constructor stores the raw
' results array with the error, cancel flag and user state. Its Result property first throws if
' the call failed or was cancelled, then converts element 0 to that operation's return type.
' UploadFMSResult reaches callers through PPS8UploadFMSCompletedEventArgs, and UploadFlightResult
' through the two PPS8Commit argument classes.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PPS2CBService
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UploadFMSResult
        
        ''' <summary>
        ''' Backs Result and holds whatever CBUploadResult value was deserialized or assigned;
        ''' nothing here checks it against any expected set.
        ''' </summary>
        Private resultField As CBUploadResult
        
        ''' <summary>
        ''' Free-text companion to Result; stays Nothing when the response carries no description
        ''' element, because XmlSerializer leaves an absent member at its default.
        ''' </summary>
        Private resultDescriptionField As String
        
        '''<remarks/>
        Public Property Result() As CBUploadResult
            Get
                Return Me.resultField
            End Get
            Set
                Me.resultField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ResultDescription() As String
            Get
                ' Can return Nothing rather than an empty string, so callers that concatenate or
                ' compare it should allow for that.
                Return Me.resultDescriptionField
            End Get
            Set
                Me.resultDescriptionField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class FlightStatus
        
        ''' <summary>
        ''' Times in this class are kept as raw strings, so their format is only what the other side
        ''' sends; a caller needing a date must parse it and handle failure itself.
        ''' </summary>
        Private uploadedTimeField As String
        
        ''' <summary>
        ''' Unparsed like UploadedTime; an empty or missing value is not distinguished from "never
        ''' downloaded" by anything in this class.
        ''' </summary>
        Private downloadedTimeField As String
        
        ''' <summary>
        ''' Plain string with no normalisation of case or whitespace, so two spellings of the same
        ''' user compare unequal.
        ''' </summary>
        Private downloadedUserField As String
        
        '''<remarks/>
        Public Property UploadedTime() As String
            Get
                Return Me.uploadedTimeField
            End Get
            Set
                Me.uploadedTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DownloadedTime() As String
            Get
                Return Me.downloadedTimeField
            End Get
            Set
                Me.downloadedTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DownloadedUser() As String
            Get
                Return Me.downloadedUserField
            End Get
            Set
                Me.downloadedUserField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UploadFlightResult
        
        ''' <summary>
        ''' Backs TypeOfUpload; the value is taken as deserialized, with no check here that it
        ''' agrees with Result.
        ''' </summary>
        Private typeOfUploadField As CBUploadType
        
        Private resultField As CBUploadResult
        
        ''' <summary>
        ''' Integer, so a response without this element leaves it at 0 instead of Nothing; 0
        ''' therefore cannot be told apart from an explicit zero id.
        ''' </summary>
        Private cBFlightLogIdIntField As Integer
        
        '''<remarks/>
        Public Property TypeOfUpload() As CBUploadType
            Get
                Return Me.typeOfUploadField
            End Get
            Set
                Me.typeOfUploadField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Result() As CBUploadResult
            Get
                Return Me.resultField
            End Get
            Set
                Me.resultField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CBFlightLogIdInt() As Integer
            Get
                ' Reads back exactly what was last set or deserialized; no lookup or conversion
                ' happens on access.
                Return Me.cBFlightLogIdIntField
            End Get
            Set
                Me.cBFlightLogIdIntField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class MissionInfo
        
        ''' <summary>
        ''' Integer id that defaults to 0 when absent, unlike the string members below, which
        ''' default to Nothing.
        ''' </summary>
        Private missionIDIntField As Integer
        
        Private missionNameField As String
        
        ''' <summary>
        ''' Start of the validity window, kept as text; nothing here checks that it is earlier than
        ''' MisValidToTime or even that it parses.
        ''' </summary>
        Private misValidFromTimeField As String
        
        ''' <summary>
        ''' End of the validity window, also unparsed; an inverted or empty window passes through
        ''' untouched.
        ''' </summary>
        Private misValidToTimeField As String
        
        ''' <summary>
        ''' Unparsed time text; only the service side decides its format.
        ''' </summary>
        Private lastUploadTimeField As String
        
        ''' <summary>
        ''' Kept verbatim as received; nothing in this class escapes, strips or checks the markup
        ''' before a caller uses it.
        ''' </summary>
        Private statusHtmlField As String
        
        ''' <summary>
        ''' Same name and type as FlightInfo.PPSName, but the two classes share no code, so each
        ''' must be filled separately.
        ''' </summary>
        Private pPSNameField As String
        
        '''<remarks/>
        Public Property MissionIDInt() As Integer
            Get
                Return Me.missionIDIntField
            End Get
            Set
                Me.missionIDIntField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MissionName() As String
            Get
                Return Me.missionNameField
            End Get
            Set
                Me.missionNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MisValidFromTime() As String
            Get
                Return Me.misValidFromTimeField
            End Get
            Set
                Me.misValidFromTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MisValidToTime() As String
            Get
                Return Me.misValidToTimeField
            End Get
            Set
                Me.misValidToTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LastUploadTime() As String
            Get
                Return Me.lastUploadTimeField
            End Get
            Set
                Me.lastUploadTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property StatusHtml() As String
            Get
                Return Me.statusHtmlField
            End Get
            Set
                Me.statusHtmlField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PPSName() As String
            Get
                Return Me.pPSNameField
            End Get
            Set
                Me.pPSNameField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class FlightInfo
        
        ''' <summary>
        ''' String, not a Guid, so any text is accepted and no format check happens on set or on
        ''' deserialization.
        ''' </summary>
        Private gUIDidField As String
        
        ''' <summary>
        ''' String form of the flight log id; FlightLogIdInt holds an Integer one, and nothing in
        ''' the class keeps the two in step, so a sender must set both itself.
        ''' </summary>
        Private flightLogIDField As String
        
        Private depAptField As String
        
        Private destAptField As String
        
        ''' <summary>
        ''' Stored as text with no time parsing; any format the sender chooses is serialized
        ''' unchanged.
        ''' </summary>
        Private sTDField As String
        
        Private crewField As String
        
        ''' <summary>
        ''' Kept as a string, so no numeric range check applies, and nothing enforces that it is not
        ''' above MaxFL.
        ''' </summary>
        Private minFLField As String
        
        ''' <summary>
        ''' Also a string; a value such as "350" against a MinFL of "90" is never compared
        ''' numerically here.
        ''' </summary>
        Private maxFLField As String
        
        ''' <summary>
        ''' Unparsed text; nothing in this class acts on expiry, it only carries the value.
        ''' </summary>
        Private expirationTimeField As String
        
        ''' <summary>
        ''' Boolean defaulting to False, so a message that omits the element reads as not silent.
        ''' </summary>
        Private silentField As Boolean
        
        ''' <summary>
        ''' Name spelled as it stands; renaming the property would change the XML element name
        ''' XmlSerializer writes and reads, breaking the match with the service.
        ''' </summary>
        Private requestdMissionField As String
        
        Private pPSNameField As String
        
        ''' <summary>
        ''' Integer defaulting to 0 when absent; MissionInfo carries its own MissionIDInt, and no
        ''' code here links the two.
        ''' </summary>
        Private missionIDField As Integer
        
        ''' <summary>
        ''' Defaults to False, like UseHubs below, so a sender must set it explicitly for it to
        ''' travel as True.
        ''' </summary>
        Private useMissionsField As Boolean
        
        Private useHubsField As Boolean
        
        ''' <summary>
        ''' Single status string; MissionStatusList next to it is a separate field, and nothing
        ''' derives one from the other.
        ''' </summary>
        Private missionStatusField As String
        
        Private missionStatusListField As String
        
        ''' <summary>
        ''' Another id held as a string, independent of GUIDid; both are carried as given.
        ''' </summary>
        Private sCHFLTGuidField As String
        
        ''' <summary>
        ''' Free text; no set of allowed values is enforced here.
        ''' </summary>
        Private autoManField As String
        
        ''' <summary>
        ''' Integer twin of FlightLogID; defaults to 0 if the response lacks it.
        ''' </summary>
        Private flightLogIdIntField As Integer
        
        '''<remarks/>
        Public Property GUIDid() As String
            Get
                Return Me.gUIDidField
            End Get
            Set
                Me.gUIDidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FlightLogID() As String
            Get
                Return Me.flightLogIDField
            End Get
            Set
                Me.flightLogIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DepApt() As String
            Get
                Return Me.depAptField
            End Get
            Set
                Me.depAptField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DestApt() As String
            Get
                Return Me.destAptField
            End Get
            Set
                Me.destAptField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property STD() As String
            Get
                Return Me.sTDField
            End Get
            Set
                Me.sTDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Crew() As String
            Get
                Return Me.crewField
            End Get
            Set
                Me.crewField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MinFL() As String
            Get
                Return Me.minFLField
            End Get
            Set
                Me.minFLField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MaxFL() As String
            Get
                Return Me.maxFLField
            End Get
            Set
                Me.maxFLField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ExpirationTime() As String
            Get
                Return Me.expirationTimeField
            End Get
            Set
                Me.expirationTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Silent() As Boolean
            Get
                Return Me.silentField
            End Get
            Set
                Me.silentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RequestdMission() As String
            Get
                Return Me.requestdMissionField
            End Get
            Set
                Me.requestdMissionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PPSName() As String
            Get
                Return Me.pPSNameField
            End Get
            Set
                Me.pPSNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MissionID() As Integer
            Get
                Return Me.missionIDField
            End Get
            Set
                Me.missionIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UseMissions() As Boolean
            Get
                Return Me.useMissionsField
            End Get
            Set
                Me.useMissionsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UseHubs() As Boolean
            Get
                Return Me.useHubsField
            End Get
            Set
                Me.useHubsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MissionStatus() As String
            Get
                Return Me.missionStatusField
            End Get
            Set
                Me.missionStatusField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MissionStatusList() As String
            Get
                Return Me.missionStatusListField
            End Get
            Set
                Me.missionStatusListField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SCHFLTGuid() As String
            Get
                Return Me.sCHFLTGuidField
            End Get
            Set
                Me.sCHFLTGuidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AutoMan() As String
            Get
                Return Me.autoManField
            End Get
            Set
                Me.autoManField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FlightLogIdInt() As Integer
            Get
                Return Me.flightLogIdIntField
            End Get
            Set
                Me.flightLogIdIntField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetUniqueFspUploadNumberCounterCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw return values of the call; only element 0 is ever read, and any further elements are
        ''' ignored.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly can build one; the array reference is stored as
        ''' passed, so later changes to that array show through Result.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps Error, Cancelled and UserState, which RaiseExceptionIfNecessary
            ' inspects before any result is read.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Short
            Get
                ' Throws TargetInvocationException wrapping Error if the call failed, or
                ' InvalidOperationException if it was cancelled, so a failed call never reaches
                ' the conversion below.
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off, CType from Object goes through runtime conversion: a
                ' boxed Short passes through, Nothing becomes 0, and a boxed Integer of 40000
                ' throws OverflowException because Short tops out at 32767.
                Return CType(Me.results(0),Short)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UploadFMSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Same shape as every other args class here: stores the array and hands the status values
        ''' to the base constructor.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Each read of Result repeats this check, so reading it twice on a failed call
                ' throws twice.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing through the String conversion; no empty string is
                ' substituted.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PPS8UploadFMSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the deserialized reply; element 0 is expected to be an UploadFMSResult.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As UploadFMSResult
            Get
                ' A handler that reads Result without first testing e.Error or e.Cancelled gets an
                ' exception instead of a value.
                Me.RaiseExceptionIfNecessary
                ' Conversion to a class type: Nothing passes through as Nothing and any other type
                ' throws InvalidCastException, so callers must null-check before reading
                ' Result.Result.
                Return CType(Me.results(0),UploadFMSResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestConectivityCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the reference only; no validation of its length happens here, so an empty
            ' array would surface as IndexOutOfRangeException on the first Result read.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Nothing converts to False, so a missing value reads the same as a negative
                ' answer.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IsGuidBlockedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Status values go to the base class; this field keeps only the payload.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Cancellation is reported as InvalidOperationException, and failure as
                ' TargetInvocationException whose InnerException is the original error.
                Me.RaiseExceptionIfNecessary
                ' Boolean conversion of element 0; a boxed Boolean passes through unchanged.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UploadTrayLogLineCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is kept as given; Result indexes it directly.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Raises before the cast, so the cast is only attempted on a call that completed
                ' normally.
                Me.RaiseExceptionIfNecessary
                ' Runtime conversion to Boolean; Nothing becomes False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MMGetMissionsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the reference; the DataSet inside is not copied, so changes a handler makes to
            ' it are visible to anyone else holding it.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Reference conversion to DataSet: Nothing comes back as Nothing, and a
                ' non-DataSet element throws InvalidCastException.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MMGetMissionStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the payload array after the base constructor records error and cancel state.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' String result; may be Nothing if the reply carried no value.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMetarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Same storage pattern as the other args classes; the array's first element is the
            ' single return value.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Converts element 0 to String; Nothing is returned unchanged.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAllMetarsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Array kept by reference for the Result getter below.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Read-only: there is no setter, so a handler cannot replace the value.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAllMetarsExcludeInvalidCharsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the payload; error and cancel state live in the base class only.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Unlike the plain GetAllMetars args, this class is a separate type even though
                ' its Result is also a String, so the two cannot be used interchangeably in
                ' handlers.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetTafCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the array as received for later conversion.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the text as given; no trimming or splitting happens here.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAllTafsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Array reference stored without a length check.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' String conversion of element 0; any splitting of a combined result is left to
                ' the caller.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLtaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Same storage as its sibling classes; element 0 is the return value.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Throws above on failure, otherwise returns element 0 as String, Nothing
                ' included.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAllLtasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Payload kept as passed in.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Each read repeats both the status check and the conversion; nothing is cached.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAPGReportCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the array; this class alone returns its element without any conversion.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' The status check still runs even though no conversion follows.
                Me.RaiseExceptionIfNecessary
                ' Returned as plain Object with no cast, so the caller must test the runtime type
                ' itself; a value of any type, or Nothing, passes through.
                Return Me.results(0)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAPGCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Array held for the String Result below.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Differs from GetAPGReport in converting to String, so a non-string element is
                ' converted at runtime rather than handed back raw.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class APGRequestACFTXMLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the reply array by reference.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Text result; no XML parsing is done here, whatever the name suggests.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMissionsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Payload array stored; error state goes to the base class.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Same DataSet conversion as MMGetMissions: Nothing passes through, any other type
                ' throws InvalidCastException.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetHubsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Array kept for the getter; element 0 carries the return.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Returned as a single String; any list structure inside it is for the caller to
                ' parse.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DeleteMissionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Reference to the results array, stored unchanged.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Nothing becomes False here, so an absent value is indistinguishable from a False
                ' reply.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SaveMissionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the payload for conversion to Integer.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' A failed save surfaces as an exception from this line, not as a special return
                ' value.
                Me.RaiseExceptionIfNecessary
                ' Runtime conversion to Integer: Nothing becomes 0, and a boxed Long of 3000000000
                ' throws OverflowException since it exceeds 2147483647.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetHubIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Array kept as passed; only index 0 matters.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Integer conversion; a missing value reads as 0, so 0 cannot signal "not found"
                ' separately from a real 0.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LegacyCommitFlightCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the reply array by reference.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Boolean result of the call; Nothing converts to False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LegacyCommitUniqueFlightCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Payload kept for the getter, same as LegacyCommitFlight's args.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Separate class from LegacyCommitFlightCompletedEventArgs with identical
                ' behaviour; handlers are typed to one or the other.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PPS8CommitFlightCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Holds the reply whose element 0 should be an UploadFlightResult.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As UploadFlightResult
            Get
                Me.RaiseExceptionIfNecessary
                ' Class conversion: Nothing passes through, so check for Nothing before reading
                ' TypeOfUpload, Result or CBFlightLogIdInt.
                Return CType(Me.results(0),UploadFlightResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PPS8CommitUniqueFlightCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Array stored unchanged for later reads.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As UploadFlightResult
            Get
                Me.RaiseExceptionIfNecessary
                ' Same conversion as PPS8CommitFlight's args; a wrong type throws
                ' InvalidCastException.
                Return CType(Me.results(0),UploadFlightResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CommitFlihgtAndReplaceStarCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Class name spelled as it stands; the array is stored like every sibling's.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Boolean conversion of element 0, with Nothing reading as False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UploadRecalcRouteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the reply array by reference.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Throws first on error or cancellation, then converts to Boolean.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetUniqueIDFromFlightLogCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Payload stored for the String Result.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' String id text, returned as is; Nothing if the reply had none.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LookUpUniqueStringCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Array kept without checks; the getter assumes at least one element.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Boolean conversion; a missing value and a False reply look the same to the
                ' caller.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SendEmailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the reply array; error and cancel state are kept by the base class.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' A send that failed on the wire surfaces here as TargetInvocationException, not
                ' as a False result.
                Me.RaiseExceptionIfNecessary
                ' Only a completed call reaches this conversion; Nothing becomes False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
End Namespace
