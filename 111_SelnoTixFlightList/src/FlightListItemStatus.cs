namespace SelnoTix.Flight.Models.Flights
{
    /// <summary>
    /// Where a flight of the flight list comes from: the schedule, or an upload to the crew briefing.
    /// </summary>
    public enum FlightListItemStatus
    {
        Scheduled,
        Uploaded
    }
}
