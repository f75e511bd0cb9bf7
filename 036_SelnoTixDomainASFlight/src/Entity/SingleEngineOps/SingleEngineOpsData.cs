/*
 * Holds the result of a single engine calculation: the airports considered, the ordered phases of
 * the flight and a calculation report. GenerateReportText turns the phases into one text line
 * each, and SetFlightSpecData copies selected fields from a flight specification into a holder
 * that is created on the first call.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.SingleEngineOps
{
  public class SingleEngineOpsData : ISingleEngineOpsData
  {
    public IEnumerable<ISingleEngineOpsAirport> SingleEngineOpsAirportList { get; }
    public IEnumerable<ISingleEngineOpsSequence> SingleEngineOpsSequenceList { get; }
    public string CalculationReport { get; }

    public string GenerateReportText()
    {
      var resultString = string.Empty;
      // A null sequence list gives an empty report rather than throwing.
      if (SingleEngineOpsSequenceList == null) return resultString;
      // Each phase adds its duration as ExitTime minus EntryTime in seconds, unrounded and
      // negative if exit comes first; entry 10:00:00 and exit 10:02:30 give "150 seconds". The ETA
      // is EntryTime in the culture's short time format. A sequence type outside these four adds
      // nothing.
      foreach (var sequenceItem in SingleEngineOpsSequenceList)
      {
        // A climb entry is appended, on a new line when text comes before it.
        if (sequenceItem.SequenceType == SingleEngineOpsSequenceType.Climb)
          resultString +=
            $"{(resultString.Length > 0 ? System.Environment.NewLine : string.Empty)}Climb: {sequenceItem.ExitTime.Subtract(sequenceItem.EntryTime).TotalSeconds} seconds - ETA: {sequenceItem.EntryTime.ToShortTimeString()}";
        // The other three phase types always start with a line break, so a report whose first
        // phase is not a climb starts with an empty line.
        if (sequenceItem.SequenceType == SingleEngineOpsSequenceType.InsideGlideRange)
          resultString +=
            $"{System.Environment.NewLine}Cruising: Emergency Airport Available {sequenceItem.ExitTime.Subtract(sequenceItem.EntryTime).TotalSeconds} seconds - ETA: {sequenceItem.EntryTime.ToShortTimeString()}";
        if (sequenceItem.SequenceType == SingleEngineOpsSequenceType.OutsideGlideRange)
          resultString +=
            $"{System.Environment.NewLine}Cruising: NO Emergency Airport Available {sequenceItem.ExitTime.Subtract(sequenceItem.EntryTime).TotalSeconds} seconds - ETA: {sequenceItem.EntryTime.ToShortTimeString()}";
        if (sequenceItem.SequenceType == SingleEngineOpsSequenceType.Descend)
          resultString +=
            $"{System.Environment.NewLine}Descent: {sequenceItem.ExitTime.Subtract(sequenceItem.EntryTime).TotalSeconds} seconds - ETA: {sequenceItem.EntryTime.ToShortTimeString()}";
      }

      return resultString;
    }

    public void SetFlightSpecData(IEFlightSpecification flightSpec)
    {
      // The holder is created before the type check, so after any call the property is non-null
      // even when no fields get copied.
      if (SingleEngineOpsFlightSpecData == null)
        SingleEngineOpsFlightSpecData = new SingleEngineOpsFlightSpecData();
      // Only an EFlightSpecification supplies data; null or any other implementation returns here
      // with the holder's fields left as they were.
      var flightSpecification = flightSpec as EFlightSpecification;
      if (flightSpecification == null)
        return;
      SingleEngineOpsFlightSpecData.Aircraft = flightSpecification.Aircraft;
      SingleEngineOpsFlightSpecData.DepartureAirport = flightSpecification.DepartureAirport;
      SingleEngineOpsFlightSpecData.DestinationAirport = flightSpecification.DestinationAirport;
      SingleEngineOpsFlightSpecData.FlightRoute = flightSpecification.FlightRoute;
      SingleEngineOpsFlightSpecData.Flightlevel = flightSpecification.Flightlevel;
    }

    /// <summary>
    /// Stays null until SetFlightSpecData is first called.
    /// </summary>
    public ISingleEngineOpsFlightSpecData SingleEngineOpsFlightSpecData { get; private set; }

    public SingleEngineOpsData(IEnumerable<ISingleEngineOpsAirport> singleEngineOpsAirportList,
      IEnumerable<ISingleEngineOpsSequence> singleEngineOpsSequenceList, string calculationReport)
    {
      SingleEngineOpsAirportList = singleEngineOpsAirportList;
      SingleEngineOpsSequenceList = singleEngineOpsSequenceList;
      CalculationReport = calculationReport;
    }
  }
}
