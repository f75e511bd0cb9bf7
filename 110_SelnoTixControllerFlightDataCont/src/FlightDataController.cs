using SelnoTix.Domain.ASFlight.FlightSpecification;


namespace SelnoTix.Controller.FlightDataController
{
	#region Delegates
	public delegate void AutoRecalcProgressEventHandler(object sender, AutoRecalcProgressEventArgs eventArgs);
    public delegate void AutoDispatchProgressEventHandler(object sender, AutoDispatchProgressEventArgs eventArgs);
    public delegate void AutoRecalcUpdateJobStatusEventHandler(object sender, AutoRecalcUpdateJobStatusEventArgs eventArgs);

	#endregion Delegates

	#region Enums

	public enum GeneralWarningDialogButtons
	{
		Ok,
		OkCancel,
		YesNo,
		YesNoCancel,
		NoOkCancel,
		// FlightPlanning's calculation error dialog: one Close button, which cancels
		Close
	}

	/// <summary>
	/// Undetermined is the first member and so the default value, which marks a result that was
	/// never set.
	/// </summary>
	public enum UserInteractionResults
	{
		/// <summary>
		/// Occurs because result was not set
		/// </summary>
		Undetermined,
		Yes,
		No,
		Ok,
		Cancel,
		// FlightPlanning's warning dialog's name.
		NotSet = Undetermined,
		// FlightPlanning's name of the calculation error dialog's Close/Cancel.
		DialogCancel = Cancel
	}
	#endregion Enums

    public enum UpdateJobStatusType
    {
        UpdateRecalculationJobProgress,
        FailRecalculationJob,
        CompleteRecalculationJob,
    }

    #region Interfaces

    //Handling different states of flight calculation

    public interface IFlightCalculationState
    {
        void HandleFlightSpecificationChanged(System.EventArgs args);
        void CurrentOperationCompleted();
    }

    /// <summary>
    /// Supplies the states the controller moves through; GetNextState gives the state that follows
    /// the current one.
    /// </summary>
    public interface IFlightControllerStateFacotry
    {
        FlightDataControllerState GetNextState();
        FlightDataControllerState GetInitialFlightSpecChangedState();
        FlightDataControllerState GetIdleState();
    }

    public interface IFlightDataController
    {
        void RaiseFlightSpecChangedEvent();
        void RaiseFlightLogChangedEvent();
        void PerformCalculation();
        
        /// <summary>
        /// The current calculation state; it is settable so states can replace it as they advance.
        /// </summary>
        FlightDataControllerState State { get; set; }
        EFlightSpecification FlightSpec { get; }
        void ApplyDefaultValues();

        /// <summary>
        /// Simply return new file name for existing signature images
        /// </summary>
        string SignatureFileName { get; }
        /// <summary>
        /// When true, the main calculation is meant to be skipped.
        /// </summary>
        bool DisableMainCalulation { get; set; }
        bool ShowValidateLocalFlightMissingRouteWarning { get; set; }
    }
    #endregion interfaces
}
