namespace SelnoTix.Controller.FlightDataController
{
	/// <summary>
	/// Auto dispatch state of dual ops with one engine inop.
	/// Used to determine whether message "unable to Link CB..." should appear -or not
	/// </summary>
    public enum AutoDispatchSingleEngineOpsState
    {
        NotUsed,
        Ok,
        Error
    }
}
