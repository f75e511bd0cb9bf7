' Holds the completed-event argument classes, handler delegates and enums for the asynchronous
' PPS2CBService calls. Each args class gets the raw results array, error, cancelled flag and user
' state through a Friend constructor. It passes the last three to AsyncCompletedEventArgs and
' keeps the array. Its Result property calls RaiseExceptionIfNecessary before converting element 0
' to the call's return type, so reading Result after a failed or cancelled call throws. Each
' delegate takes a sender plus a completed-event args object; DeleteEtopsData's handler uses plain
' AsyncCompletedEventArgs, so it carries no result. Option Strict Off permits implicit narrowing
' and late binding throughout.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PPS2CBService
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SendEmailWithMachineAndAppNameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw return values of the completed SendEmailWithMachineAndAppName call; only element 0
        ''' is ever read, by Result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly creates these args; the results array is not
        ''' checked here.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class stores exception, cancelled and userState as Error, Cancelled and
            ' UserState, which stay readable even when Result would throw.
            MyBase.New(exception, cancelled, userState)
            ' Keeps the array reference, not a copy, so a later change to that array shows through
            ' Result.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws TargetInvocationException wrapping Error when the call failed, or
                ' InvalidOperationException when it was cancelled, before any element is touched.
                Me.RaiseExceptionIfNecessary
                ' CType from Object to Boolean follows the VB conversion rules: a boxed True gives
                ' True, a boxed Integer 1 also gives True, and a Nothing element gives False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetSimilarFlightsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of GetSimilarFlights in call order; the String answer is at index 0.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The argument order exception, cancelled, userState mirrors the AsyncCompletedEventArgs
        ''' constructor called below.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' A Nothing or empty array is accepted here; it fails only later, with
            ' NullReferenceException or IndexOutOfRangeException, when Result reads index 0.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Runs on every read of Result, so each read after a failure throws again.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element comes back as Nothing, not an empty string; a non-String
                ' element is converted by the VB rules, e.g. a boxed Integer 5 becomes "5".
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class TestAddFlightCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of TestAddFlight; index 0 holds the FlightInfo answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the outcome of one completed TestAddFlight call; nothing writes the results
        ''' field afterwards, so the returned value is fixed from construction.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As FlightInfo
            Get
                ' On failure only Result throws; handlers can still read Error and Cancelled to
                ' tell a failure from a cancel.
                Me.RaiseExceptionIfNecessary
                ' Casts element 0 to FlightInfo; an element of another type raises
                ' InvalidCastException.
                Return CType(Me.results(0),FlightInfo)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetFlightStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of GetFlightStatus; element 0 holds the FlightStatus answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' userState is the token the caller supplied when starting the call, so a handler can
        ''' match this completion to its request.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As FlightStatus
            Get
                ' The guard comes before the cast, so a cancelled call reports
                ' InvalidOperationException rather than a cast failure on a missing value.
                Me.RaiseExceptionIfNecessary
                ' Converts element 0 to FlightStatus; the conversion runs anew on each read of
                ' Result.
                Return CType(Me.results(0),FlightStatus)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class AddFlihgtCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of AddFlihgt; index 0 holds the FlightInfo answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Built for the AddFlihgt call; its shape and FlightInfo result match
        ''' TestAddFlightCompletedEventArgs, and AddFlihgtCompletedEventHandler receives it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As FlightInfo
            Get
                ' Failure or cancel is raised here when Result is read, not in the constructor.
                Me.RaiseExceptionIfNecessary
                ' Casts element 0 to FlightInfo without further checks, so any check of the
                ' returned flight is left to the handler.
                Return CType(Me.results(0),FlightInfo)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ValidatePasswordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of ValidatePassword; index 0 holds the String answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the completed ValidatePassword outcome; the results array is stored as given.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' A failed call never yields a String here; it throws from this line instead.
                Me.RaiseExceptionIfNecessary
                ' The String is passed through unchanged; this class does not interpret it.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ValidatePPSNameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of ValidatePPSName; index 0 holds the Boolean answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the completed ValidatePPSName outcome.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Example: results = {True} gives True; results = {Nothing} gives False, so a
                ' missing value reads the same as a negative answer.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class IsMissionUserCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of IsMissionUser; index 0 holds the Boolean answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the completed IsMissionUser outcome along with any error and cancel state.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' A handler that must not throw has to check Error or Cancelled first, because
                ' this line raises on either.
                Me.RaiseExceptionIfNecessary
                ' A boxed string such as "False" also converts under the VB rules, while text that
                ' is neither a Boolean nor a number throws InvalidCastException.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetAPGUsernameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of GetAPGUsername; index 0 holds the String answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the completed GetAPGUsername outcome.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' A failed call throws TargetInvocationException here; its InnerException is the
                ' original error.
                Me.RaiseExceptionIfNecessary
                ' Returns element 0 as a String; Nothing stays Nothing, so an absent user name is
                ' not turned into an empty string.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class PPSTrayVersionTooOldCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of PPSTrayVersionTooOld; index 0 holds the Boolean answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the completed PPSTrayVersionTooOld outcome.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' A cancelled check throws InvalidOperationException here instead of returning
                ' False.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element becomes False, so a missing value can't be told apart from an
                ' explicit False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class TrayVersionWarningDaysCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of TrayVersionWarningDays; index 0 holds the Integer answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the completed TrayVersionWarningDays outcome; Result is its only typed
        ''' accessor.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' The guard runs before the conversion, so Error or Cancelled always takes
                ' precedence over the stored value.
                Me.RaiseExceptionIfNecessary
                ' Conversion follows the VB rules: a boxed Integer 7, a boxed Long 7 or the string
                ' "7" all give 7, Nothing gives 0, and a value outside Integer range throws
                ' OverflowException.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ExistsTooOldTrayVersionsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of ExistsTooOldTrayVersions; index 0 holds the Boolean answer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the completed call outcome; the array is not checked here.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' A numeric element converts by the VB rules: 0 gives False and any other number,
                ' e.g. -1 or 2, gives True.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetOldTrayVersionsIdListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of GetOldTrayVersionsIdList; index 0 holds a DataSet.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Receives the completed call outcome and keeps the array for Result.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DataSet
            Get
                ' Throws on failure or cancel, so a handler gets no DataSet from a failed or
                ' cancelled call.
                Me.RaiseExceptionIfNecessary
                ' A reference cast to System.Data.DataSet: Nothing stays Nothing and any other
                ' type throws InvalidCastException. Each read returns the same instance, so edits
                ' made through one read are seen by the next.
                Return CType(Me.results(0),DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub APGRequestACFTXMLCompletedEventHandler(ByVal sender As Object, ByVal e As APGRequestACFTXMLCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub AddFlihgtCompletedEventHandler(ByVal sender As Object, ByVal e As AddFlihgtCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://tempuri.org/")>  _
    Public Enum CBUploadResult
        
        '''<remarks/>
        Undetermined
        
        '''<remarks/>
        Success
        
        '''<remarks/>
        Failure
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://tempuri.org/")>  _
    Public Enum CBUploadType
        
        '''<remarks/>
        Add
        
        '''<remarks/>
        Commit
        
        '''<remarks/>
        CommitUnique
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub CommitFlihgtAndReplaceStarCodeCompletedEventHandler(ByVal sender As Object, ByVal e As CommitFlihgtAndReplaceStarCodeCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub DeleteEtopsDataCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub DeleteMissionCompletedEventHandler(ByVal sender As Object, ByVal e As DeleteMissionCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ExistsTooOldTrayVersionsCompletedEventHandler(ByVal sender As Object, ByVal e As ExistsTooOldTrayVersionsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetAPGCompletedEventHandler(ByVal sender As Object, ByVal e As GetAPGCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetAPGReportCompletedEventHandler(ByVal sender As Object, ByVal e As GetAPGReportCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetAPGUsernameCompletedEventHandler(ByVal sender As Object, ByVal e As GetAPGUsernameCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetAllLtasCompletedEventHandler(ByVal sender As Object, ByVal e As GetAllLtasCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetAllMetarsCompletedEventHandler(ByVal sender As Object, ByVal e As GetAllMetarsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetAllMetarsExcludeInvalidCharsCompletedEventHandler(ByVal sender As Object, ByVal e As GetAllMetarsExcludeInvalidCharsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetAllTafsCompletedEventHandler(ByVal sender As Object, ByVal e As GetAllTafsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetFlightStatusCompletedEventHandler(ByVal sender As Object, ByVal e As GetFlightStatusCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetHubIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetHubIDCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetHubsCompletedEventHandler(ByVal sender As Object, ByVal e As GetHubsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetLtaCompletedEventHandler(ByVal sender As Object, ByVal e As GetLtaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetMetarCompletedEventHandler(ByVal sender As Object, ByVal e As GetMetarCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetMissionsCompletedEventHandler(ByVal sender As Object, ByVal e As GetMissionsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetOldTrayVersionsIdListCompletedEventHandler(ByVal sender As Object, ByVal e As GetOldTrayVersionsIdListCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetSimilarFlightsCompletedEventHandler(ByVal sender As Object, ByVal e As GetSimilarFlightsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetTafCompletedEventHandler(ByVal sender As Object, ByVal e As GetTafCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetUniqueFspUploadNumberCounterCompletedEventHandler(ByVal sender As Object, ByVal e As GetUniqueFspUploadNumberCounterCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetUniqueIDFromFlightLogCompletedEventHandler(ByVal sender As Object, ByVal e As GetUniqueIDFromFlightLogCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub IsGuidBlockedCompletedEventHandler(ByVal sender As Object, ByVal e As IsGuidBlockedCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub IsMissionUserCompletedEventHandler(ByVal sender As Object, ByVal e As IsMissionUserCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub LegacyCommitFlightCompletedEventHandler(ByVal sender As Object, ByVal e As LegacyCommitFlightCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub LegacyCommitUniqueFlightCompletedEventHandler(ByVal sender As Object, ByVal e As LegacyCommitUniqueFlightCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub LookUpUniqueStringCompletedEventHandler(ByVal sender As Object, ByVal e As LookUpUniqueStringCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub MMGetMissionStatusCompletedEventHandler(ByVal sender As Object, ByVal e As MMGetMissionStatusCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub MMGetMissionsCompletedEventHandler(ByVal sender As Object, ByVal e As MMGetMissionsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub PPS8CommitFlightCompletedEventHandler(ByVal sender As Object, ByVal e As PPS8CommitFlightCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub PPS8CommitUniqueFlightCompletedEventHandler(ByVal sender As Object, ByVal e As PPS8CommitUniqueFlightCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub PPS8UploadFMSCompletedEventHandler(ByVal sender As Object, ByVal e As PPS8UploadFMSCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub PPSTrayVersionTooOldCompletedEventHandler(ByVal sender As Object, ByVal e As PPSTrayVersionTooOldCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub SaveMissionCompletedEventHandler(ByVal sender As Object, ByVal e As SaveMissionCompletedEventArgs)
    
End Namespace
