/*
 * Parses a line-based flight sequence text into a basic flight sequence holding the takeoff,
 * cruise and landing stages. The text is split on LF only, without removing empty entries, and the
 * first line is dropped. The remaining list is then passed by ref through the base takeoff, cruise
 * and landing parsers in that order. Each stage starts from the last event of the stage before it,
 * and any failed stage returns null.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;
using System.Linq;


namespace SelnoTix.Domain.ASFlight
{
  public class MFlightSequenceDestinationParser : MFlightSequenceParser
  {

    #region ============================================================ CONSTRUCTOR
    public MFlightSequenceDestinationParser(EFlightSpecification flightSpec, IFlightLog flightLog) : base(flightSpec, flightLog) { }
    #endregion

    #region ============================================================ doParse

    private static object s_AccessControl = new object();

    protected override EFlightSequence doParse(string flightSequenceString, PPSCalcFlightLogType type)
    {

      ETakeoffEventSequence takeOffEventSequence = null;
      ECruiseStageEventSequence cruiseEventSequence = null;
      ELandingStageEventSequence landingEventSequence = null;

      List<string> flightSequenceElements = flightSequenceString.Split('\n').ToList();

      // At least two lines are needed, since the first one is discarded.
      if (flightSequenceElements.Count() <= 1)
      {
        return null;
      }

      flightSequenceElements.RemoveAt(0);

      if (!parseTakeoffSequence(ref flightSequenceElements, ref takeOffEventSequence))
      {
        return null;
      }

      EFlightEvent lastCommonEvent = (EFlightEvent)takeOffEventSequence.Sequence.Last().Item2;

      if (!parseCruiseSequence(lastCommonEvent, ref flightSequenceElements, ref cruiseEventSequence))
      {
        return null;
      }

      // When the cruise stage has no events, landing continues from the last takeoff event.
      if (cruiseEventSequence.Sequence.Count > 0)
      {
        lastCommonEvent = (EFlightEvent)cruiseEventSequence.Sequence.Last().Item2;
      }

      if (!parseLandingSequence(lastCommonEvent, ref flightSequenceElements, ref landingEventSequence))
      {
        return null;
      }

      return new EBasicFlightSequence(takeOffEventSequence, cruiseEventSequence, landingEventSequence);
    }
    #endregion

  }
}
