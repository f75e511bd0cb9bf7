// The rest of the PerfSVC proxy (see PerfSVC.cs): the completion events of its asynchronous calls.
namespace SelnoTix.Domain.ASRWAnalysis.APGServiceProxy
{
    /// <summary>
    /// Handler for a call whose completion carries no result: it receives plain
    /// AsyncCompletedEventArgs, so only Error, Cancelled and UserState are there to read.
    /// </summary>
    public delegate void ThrowTestExceptionCompletedEventHandler(object sender, System.ComponentModel.AsyncCompletedEventArgs e);

    /// <summary>
    /// Handlers subscribed with this delegate receive the completion arguments declared just below,
    /// whose Result is a string.
    /// </summary>
    public delegate void Wait60CompletedEventHandler(object sender, Wait60CompletedEventArgs e);

    public partial class Wait60CompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        /// <summary>
        /// Holds the call's return values as delivered; readonly fixes the array reference after
        /// construction but not its elements.
        /// </summary>
        private readonly object[] results;

        /// <summary>
        /// The exception, cancel flag and user state go to the base class, which exposes them as
        /// Error, Cancelled and UserState; the results array is kept as given, not copied.
        /// </summary>
        internal Wait60CompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public string Result
        {
            get
            {
                // Throws before the cast when the call failed or was cancelled: a
                // TargetInvocationException wrapping Error if Error is set, otherwise
                // InvalidOperationException if Cancelled is true.
                this.RaiseExceptionIfNecessary();
                // Only the first element is read; a null element yields a null string, and an
                // element of another type throws InvalidCastException.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Same pattern as the Wait60 pair, with a string Result.
    /// </summary>
    public delegate void CheckMobilePerform2CompletedEventHandler(object sender, CheckMobilePerform2CompletedEventArgs e);

    public partial class CheckMobilePerform2CompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal CheckMobilePerform2CompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        /// <summary>
        /// Each read of Result repeats the failure check, so reading it after a failed call throws
        /// every time rather than once.
        /// </summary>
        public string Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // A null results array would throw NullReferenceException here, after the check
                // has passed.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Result of this completion is an array of CustTail.
    /// </summary>
    public delegate void GetCustTailsCompletedEventHandler(object sender, GetCustTailsCompletedEventArgs e);

    public partial class GetCustTailsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetCustTailsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        /// <summary>
        /// The array returned is the same instance stored in results, so changes a handler makes to
        /// its elements show up in later reads.
        /// </summary>
        public CustTail[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((CustTail[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Shape and Result type match GetCustTails, but C# delegate types are not interchangeable, so
    /// a handler delegate of one type cannot be attached where the other is expected.
    /// </summary>
    public delegate void GetCustTailsIntCompletedEventHandler(object sender, GetCustTailsIntCompletedEventArgs e);

    public partial class GetCustTailsIntCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        /// <summary>
        /// Internal, so code in other assemblies normally cannot create these arguments and only
        /// receives them through the event.
        /// </summary>
        internal GetCustTailsIntCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public CustTail[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Same CustTail[] cast as GetCustTails, with the same aliasing of the stored
                // array.
                return ((CustTail[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion of a call returning a single PerfTail.
    /// </summary>
    public delegate void GetTailCompletedEventHandler(object sender, GetTailCompletedEventArgs e);

    public partial class GetTailCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetTailCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public PerfTail Result
        {
            get
            {
                // Error takes precedence over cancellation in this check: when both are set, the
                // TargetInvocationException is what the handler sees.
                this.RaiseExceptionIfNecessary();
                // The PerfTail is returned by reference; results[0] keeps holding the same object
                // for as long as these arguments live.
                return ((PerfTail)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// String-returning completion; Result carries the text as delivered, null included.
    /// </summary>
    public delegate void GetRunwayDPTextCompletedEventHandler(object sender, GetRunwayDPTextCompletedEventArgs e);

    public partial class GetRunwayDPTextCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetRunwayDPTextCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public string Result
        {
            get
            {
                // A handler that wants to avoid exceptions can test Error and Cancelled itself
                // before touching Result.
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// String-returning completion, like Wait60.
    /// </summary>
    public delegate void StartNewJobCompletedEventHandler(object sender, StartNewJobCompletedEventArgs e);

    public partial class StartNewJobCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal StartNewJobCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            // Stored by reference; the caller's array and this field are the same object.
            this.results = results;
        }

        public string Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // results[0] is read after the check, so for a successful call the string is
                // returned with no conversion beyond the cast.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an array of AircraftEnginePair.
    /// </summary>
    public delegate void GetAllPerfAircraftEnginePairCompletedEventHandler(object sender, GetAllPerfAircraftEnginePairCompletedEventArgs e);

    public partial class GetAllPerfAircraftEnginePairCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetAllPerfAircraftEnginePairCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public AircraftEnginePair[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // An empty array and a null one are both possible returns; the cast does not turn
                // null into an empty array.
                return ((AircraftEnginePair[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion carrying a string array.
    /// </summary>
    public delegate void GetAllPerfAircraftTypeCompletedEventHandler(object sender, GetAllPerfAircraftTypeCompletedEventArgs e);

    public partial class GetAllPerfAircraftTypeCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetAllPerfAircraftTypeCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public string[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // The string[] is the same array object held in results[0]; a caller that sorts or
                // edits it changes what later reads return.
                return ((string[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Same string-array shape as GetAllPerfAircraftType.
    /// </summary>
    public delegate void GetAllPerfEngineTypesByAircraftTypeCompletedEventHandler(object sender, GetAllPerfEngineTypesByAircraftTypeCompletedEventArgs e);

    public partial class GetAllPerfEngineTypesByAircraftTypeCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetAllPerfEngineTypesByAircraftTypeCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            // The base constructor runs first, so Error, Cancelled and UserState are set before
            // results is assigned.
            this.results = results;
        }

        public string[] Result
        {
            get
            {
                // Because string is sealed, only a string[] or null passes this cast; a list of
                // strings would throw InvalidCastException.
                this.RaiseExceptionIfNecessary();
                return ((string[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a Conditions object.
    /// </summary>
    public delegate void GetAirfieldWxCompletedEventHandler(object sender, GetAirfieldWxCompletedEventArgs e);

    public partial class GetAirfieldWxCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetAirfieldWxCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Conditions Result
        {
            get
            {
                // With userState passed through unchanged, a handler can tell several pending
                // calls apart by UserState even when one of them failed.
                this.RaiseExceptionIfNecessary();
                return ((Conditions)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an Airfield; GetAirfield, GetAirfieldWithDPNew, GetAirfieldWithDP
    /// and AddTempShortenedRunwayToAirfield share that Result type but have their own delegate and
    /// argument types.
    /// </summary>
    public delegate void GetAirfieldNewCompletedEventHandler(object sender, GetAirfieldNewCompletedEventArgs e);

    public partial class GetAirfieldNewCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetAirfieldNewCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Airfield Result
        {
            get
            {
                // Reading Result of a cancelled call throws InvalidOperationException even if the
                // results array holds an Airfield.
                this.RaiseExceptionIfNecessary();
                return ((Airfield)(this.results[0]));
            }
        }
    }

    public delegate void GetAirfieldCompletedEventHandler(object sender, GetAirfieldCompletedEventArgs e);

    public partial class GetAirfieldCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetAirfieldCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Airfield Result
        {
            get
            {
                // An element that is not an Airfield, such as a Runway, throws
                // InvalidCastException here.
                this.RaiseExceptionIfNecessary();
                return ((Airfield)(this.results[0]));
            }
        }
    }

    public delegate void GetAirfieldWithDPNewCompletedEventHandler(object sender, GetAirfieldWithDPNewCompletedEventArgs e);

    public partial class GetAirfieldWithDPNewCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        /// <summary>
        /// Assigned once in an internal constructor; the results reference does not change after
        /// the arguments reach a handler.
        /// </summary>
        internal GetAirfieldWithDPNewCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Airfield Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Returns the Airfield object stored in results[0], so two reads give the same
                // instance.
                return ((Airfield)(this.results[0]));
            }
        }
    }

    public delegate void GetAirfieldWithDPCompletedEventHandler(object sender, GetAirfieldWithDPCompletedEventArgs e);

    public partial class GetAirfieldWithDPCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetAirfieldWithDPCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Airfield Result
        {
            get
            {
                // Check and cast follow the same order as in every Result getter here: failure
                // first, then results[0].
                this.RaiseExceptionIfNecessary();
                return ((Airfield)(this.results[0]));
            }
        }
    }

    public delegate void GetNOTAMSCompletedEventHandler(object sender, GetNOTAMSCompletedEventArgs e);

    public partial class GetNOTAMSCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetNOTAMSCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public string Result
        {
            get
            {
                // A TargetInvocationException from this check carries the call's own exception as
                // InnerException, which is where a handler finds the cause.
                this.RaiseExceptionIfNecessary();
                // A null from a successful call reaches the handler as null.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a Job.
    /// </summary>
    public delegate void GetJobCompletedEventHandler(object sender, GetJobCompletedEventArgs e);

    public partial class GetJobCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetJobCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Job Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Casting to Job accepts a Job or a subclass of it; anything else throws
                // InvalidCastException.
                return ((Job)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion returning an Airfield, as the GetAirfield family does.
    /// </summary>
    public delegate void AddTempShortenedRunwayToAirfieldCompletedEventHandler(object sender, AddTempShortenedRunwayToAirfieldCompletedEventArgs e);

    public partial class AddTempShortenedRunwayToAirfieldCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal AddTempShortenedRunwayToAirfieldCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            // The results array is kept for the life of the arguments object, so the Airfield it
            // holds stays reachable as long as a handler keeps the arguments.
            this.results = results;
        }

        public Airfield Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((Airfield)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a Runway.
    /// </summary>
    public delegate void CreateTempShortenedRunwayCompletedEventHandler(object sender, CreateTempShortenedRunwayCompletedEventArgs e);

    public partial class CreateTempShortenedRunwayCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal CreateTempShortenedRunwayCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Runway Result
        {
            get
            {
                // The check uses Error and Cancelled as set in the constructor, so it gives the
                // same outcome on every read.
                this.RaiseExceptionIfNecessary();
                return ((Runway)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an array of Analysis; ConvertAnalysis, further down, returns a
    /// single Analysis instead.
    /// </summary>
    public delegate void RunAnalysisCompletedEventHandler(object sender, RunAnalysisCompletedEventArgs e);

    public partial class RunAnalysisCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Analysis[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // An array of a type derived from Analysis also passes this cast, since arrays of
                // reference types are covariant in .NET.
                return ((Analysis[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is raw bytes; TOLD3, TOLD2 and TOLDER share this byte-array Result.
    /// </summary>
    public delegate void RunAnalysisAllRunwaysTOLDCompletedEventHandler(object sender, RunAnalysisAllRunwaysTOLDCompletedEventArgs e);

    public partial class RunAnalysisAllRunwaysTOLDCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisAllRunwaysTOLDCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public byte[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // The bytes are handed back as they sit in results[0]; nothing here decodes or
                // copies them.
                return ((byte[])(this.results[0]));
            }
        }
    }

    public delegate void RunAnalysisAllRunwaysTOLD3CompletedEventHandler(object sender, RunAnalysisAllRunwaysTOLD3CompletedEventArgs e);

    public partial class RunAnalysisAllRunwaysTOLD3CompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisAllRunwaysTOLD3CompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            // As with the other byte-array completions, the field aliases the caller's array
            // rather than owning a copy.
            this.results = results;
        }

        public byte[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Returns the byte array from results[0] once the check passes; a null element
                // gives a null array, not an empty one.
                return ((byte[])(this.results[0]));
            }
        }
    }

    public delegate void RunAnalysisAllRunwaysTOLD2CompletedEventHandler(object sender, RunAnalysisAllRunwaysTOLD2CompletedEventArgs e);

    public partial class RunAnalysisAllRunwaysTOLD2CompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisAllRunwaysTOLD2CompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            // The same three base values and array reference are stored as in every other
            // constructor in this file.
            this.results = results;
        }

        public byte[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((byte[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a ReportData, as for TOLDLanding, ER and TOLDAlternate.
    /// </summary>
    public delegate void RunAnalysisAllRunwaysTOLDTakeoffCompletedEventHandler(object sender, RunAnalysisAllRunwaysTOLDTakeoffCompletedEventArgs e);

    public partial class RunAnalysisAllRunwaysTOLDTakeoffCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisAllRunwaysTOLDTakeoffCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public ReportData Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // A null ReportData passes the cast and reaches the handler as null.
                return ((ReportData)(this.results[0]));
            }
        }
    }

    public delegate void RunAnalysisAllRunwaysTOLDLandingCompletedEventHandler(object sender, RunAnalysisAllRunwaysTOLDLandingCompletedEventArgs e);

    public partial class RunAnalysisAllRunwaysTOLDLandingCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisAllRunwaysTOLDLandingCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public ReportData Result
        {
            get
            {
                // Handlers for the several ReportData completions each get their own argument
                // class, so a shared method body has to take its data from Result.
                this.RaiseExceptionIfNecessary();
                return ((ReportData)(this.results[0]));
            }
        }
    }

    public delegate void RunAnalysisAllRunwaysERCompletedEventHandler(object sender, RunAnalysisAllRunwaysERCompletedEventArgs e);

    public partial class RunAnalysisAllRunwaysERCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisAllRunwaysERCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public ReportData Result
        {
            get
            {
                // If Error is set, this throws TargetInvocationException and the ReportData is
                // never read.
                this.RaiseExceptionIfNecessary();
                return ((ReportData)(this.results[0]));
            }
        }
    }

    public delegate void RunAnalysisAllRunwaysTOLDAlternateCompletedEventHandler(object sender, RunAnalysisAllRunwaysTOLDAlternateCompletedEventArgs e);

    public partial class RunAnalysisAllRunwaysTOLDAlternateCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisAllRunwaysTOLDAlternateCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public ReportData Result
        {
            get
            {
                // The ReportData cast is the last step; no result is read when the check throws.
                this.RaiseExceptionIfNecessary();
                return ((ReportData)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an array of PerfAircraft.
    /// </summary>
    public delegate void GetPerfAircraftCompletedEventHandler(object sender, GetPerfAircraftCompletedEventArgs e);

    public partial class GetPerfAircraftCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetPerfAircraftCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public PerfAircraft[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // A zero-length array passes the cast unchanged, so an empty Result means the call
                // succeeded with no items, not that it failed.
                return ((PerfAircraft[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a bool.
    /// </summary>
    public delegate void CheckAirfieldCompletedEventHandler(object sender, CheckAirfieldCompletedEventArgs e);

    public partial class CheckAirfieldCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal CheckAirfieldCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public bool Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // This is an unboxing cast: a null element throws NullReferenceException and a
                // boxed value of another type, even an int, throws InvalidCastException, so false
                // is never produced from a missing value.
                return ((bool)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a VSpeeds1; RunVSpeedsParams3, RunVSpeeds, RunVSpeeds3 and
    /// RunVSpeeds2 use the same Result type with their own delegate and argument classes.
    /// </summary>
    public delegate void RunVSpeedsParamsCompletedEventHandler(object sender, RunVSpeedsParamsCompletedEventArgs e);

    public partial class RunVSpeedsParamsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunVSpeedsParamsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public VSpeeds1 Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // results[0] must hold a VSpeeds1 or a subclass of it; a result of any other type
                // throws InvalidCastException rather than giving null as an as-cast would.
                return ((VSpeeds1)(this.results[0]));
            }
        }
    }

    public delegate void RunVSpeedsParams3CompletedEventHandler(object sender, RunVSpeedsParams3CompletedEventArgs e);

    public partial class RunVSpeedsParams3CompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunVSpeedsParams3CompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            // The constructor accepts a null array, which fails only when Result indexes it after
            // the check passes.
            this.results = results;
        }

        public VSpeeds1 Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Identical read to RunVSpeedsParams; only the argument class differs.
                return ((VSpeeds1)(this.results[0]));
            }
        }
    }

    public delegate void RunVSpeedsCompletedEventHandler(object sender, RunVSpeedsCompletedEventArgs e);

    public partial class RunVSpeedsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunVSpeedsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public VSpeeds1 Result
        {
            get
            {
                // The check throws before the cast, so a handler never gets a VSpeeds1 from a call
                // that reported an error.
                this.RaiseExceptionIfNecessary();
                return ((VSpeeds1)(this.results[0]));
            }
        }
    }

    public delegate void RunVSpeeds3CompletedEventHandler(object sender, RunVSpeeds3CompletedEventArgs e);

    public partial class RunVSpeeds3CompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunVSpeeds3CompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public VSpeeds1 Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // RaiseExceptionIfNecessary is protected in the base class, so only derived code
                // such as these getters can call it; handlers see its effect through Result.
                return ((VSpeeds1)(this.results[0]));
            }
        }
    }

    public delegate void RunVSpeeds2CompletedEventHandler(object sender, RunVSpeeds2CompletedEventArgs e);

    public partial class RunVSpeeds2CompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunVSpeeds2CompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public VSpeeds1 Result
        {
            get
            {
                // Returns the same VSpeeds1 object on every read, not a fresh one, since nothing
                // here clones results[0].
                this.RaiseExceptionIfNecessary();
                return ((VSpeeds1)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an EmergencyReturnResult.
    /// </summary>
    public delegate void RunEmergencyReturnCompletedEventHandler(object sender, RunEmergencyReturnCompletedEventArgs e);

    public partial class RunEmergencyReturnCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunEmergencyReturnCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public EmergencyReturnResult Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // A reference cast: null passes through, so a handler must allow for a null
                // EmergencyReturnResult after a successful call.
                return ((EmergencyReturnResult)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an RDT.
    /// </summary>
    public delegate void RunRDTCompletedEventHandler(object sender, RunRDTCompletedEventArgs e);

    public partial class RunRDTCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunRDTCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public RDT Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // A successful call whose first result is null gives a null RDT here with no
                // exception.
                return ((RDT)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an LDDistance.
    /// </summary>
    public delegate void RunCalcLDDistanceCompletedEventHandler(object sender, RunCalcLDDistanceCompletedEventArgs e);

    public partial class RunCalcLDDistanceCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunCalcLDDistanceCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public LDDistance Result
        {
            get
            {
                // After the check passes, a missing results array throws NullReferenceException,
                // and an array whose first element is an LDDistance returns it with any further
                // elements ignored.
                this.RaiseExceptionIfNecessary();
                return ((LDDistance)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a CustomerProfile; LoginInt returns the same type through its own
    /// classes.
    /// </summary>
    public delegate void LoginCompletedEventHandler(object sender, LoginCompletedEventArgs e);

    public partial class LoginCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal LoginCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            // userState can be any object the caller supplied, including null; it is not inspected
            // here.
            this.results = results;
        }

        public CustomerProfile Result
        {
            get
            {
                // A failed call throws here, so a handler that reads Result without first checking
                // Error needs a try block around it.
                this.RaiseExceptionIfNecessary();
                return ((CustomerProfile)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a bool.
    /// </summary>
    public delegate void IsWebServiceAvailableCompletedEventHandler(object sender, IsWebServiceAvailableCompletedEventArgs e);

    public partial class IsWebServiceAvailableCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal IsWebServiceAvailableCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public bool Result
        {
            get
            {
                // When the call itself failed, reading Result throws instead of returning false,
                // so Error, not Result, shows that the call did not complete.
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }

    public delegate void LoginIntCompletedEventHandler(object sender, LoginIntCompletedEventArgs e);

    public partial class LoginIntCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal LoginIntCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public CustomerProfile Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Same read as Login: a cast of results[0] to CustomerProfile after the error and
                // cancel check.
                return ((CustomerProfile)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an array of PerfVersionTail.
    /// </summary>
    public delegate void GetTailsWithPerformanceOptionsCompletedEventHandler(object sender, GetTailsWithPerformanceOptionsCompletedEventArgs e);

    public partial class GetTailsWithPerformanceOptionsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetTailsWithPerformanceOptionsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public PerfVersionTail[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // A PerfVersionTail[] held in results[0] is returned as is; an array of an
                // unrelated element type throws InvalidCastException.
                return ((PerfVersionTail[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a long.
    /// </summary>
    public delegate void ConvertWeightCompletedEventHandler(object sender, ConvertWeightCompletedEventArgs e);

    public partial class ConvertWeightCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal ConvertWeightCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public long Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Unboxing to long needs a boxed long: a boxed int such as 5 throws
                // InvalidCastException rather than widening to 5L, and a null element throws
                // NullReferenceException.
                return ((long)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion returning one PerfTail, like GetTail.
    /// </summary>
    public delegate void ConvertTailCompletedEventHandler(object sender, ConvertTailCompletedEventArgs e);

    public partial class ConvertTailCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal ConvertTailCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public PerfTail Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Reads the same way as GetTail's Result, but the two argument classes are
                // separate types, so a handler for one cannot receive the other.
                return ((PerfTail)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion returning one Analysis, unlike the array from RunAnalysis.
    /// </summary>
    public delegate void ConvertAnalysisCompletedEventHandler(object sender, ConvertAnalysisCompletedEventArgs e);

    public partial class ConvertAnalysisCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal ConvertAnalysisCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public Analysis Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Casts to a single Analysis; if results[0] held an Analysis[] instead, this would
                // throw InvalidCastException.
                return ((Analysis)(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an array of PerfTail.
    /// </summary>
    public delegate void GetTailsForOfflineCompletedEventHandler(object sender, GetTailsForOfflineCompletedEventArgs e);

    public partial class GetTailsForOfflineCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetTailsForOfflineCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public PerfTail[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // The returned PerfTail[] is the stored array itself, not a copy.
                return ((PerfTail[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an array of OfflineAircraft.
    /// </summary>
    public delegate void GetIntegratorOfflineAircraftCompletedEventHandler(object sender, GetIntegratorOfflineAircraftCompletedEventArgs e);

    public partial class GetIntegratorOfflineAircraftCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetIntegratorOfflineAircraftCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public OfflineAircraft[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // The OfflineAircraft[] comes back as the stored instance; a handler that edits it
                // edits what later reads of Result return.
                return ((OfflineAircraft[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is an array of AnalysisResult.
    /// </summary>
    public delegate void RunAnalysisMultTempsCompletedEventHandler(object sender, RunAnalysisMultTempsCompletedEventArgs e);

    public partial class RunAnalysisMultTempsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisMultTempsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public AnalysisResult[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // AnalysisResult[] is cast, not converted, so a null array reaches the handler as
                // null when the call succeeded.
                return ((AnalysisResult[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Byte-array completion, like RunAnalysisAllRunwaysTOLD.
    /// </summary>
    public delegate void RunAnalysisAllRunwaysTOLDERCompletedEventHandler(object sender, RunAnalysisAllRunwaysTOLDERCompletedEventArgs e);

    public partial class RunAnalysisAllRunwaysTOLDERCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunAnalysisAllRunwaysTOLDERCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public byte[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // Like the other byte-array getters, this returns the stored bytes without copying
                // or decoding them.
                return ((byte[])(this.results[0]));
            }
        }
    }

    /// <summary>
    /// Completion whose Result is a bool.
    /// </summary>
    public delegate void RunMultiAirfieldAnalysisCompletedEventHandler(object sender, RunMultiAirfieldAnalysisCompletedEventArgs e);

    public partial class RunMultiAirfieldAnalysisCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal RunMultiAirfieldAnalysisCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            // A cancelled flag of true makes every later Result read throw
            // InvalidOperationException, unless Error is also set, in which case
            // TargetInvocationException comes first.
            this.results = results;
        }

        public bool Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                // As with CheckAirfield, this is an unboxing read, so a missing element throws
                // rather than reading as false.
                return ((bool)(this.results[0]));
            }
        }
    }
}
