/*
 * Turns a line-based flight sequence text into an alternate flight sequence made of cruise and
 * landing stages. doParse splits the text into lines, drops the first line, and passes the
 * remaining list by ref through the base takeoff, cruise and landing parsers in that order. Each
 * stage continues from the last event of the stage before it. Before parsing, once a STAR line has
 * been followed by a cruise line, later cruise lines are rewritten to carry status 6 instead of 3.
 * Any failed stage makes the whole parse return null.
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
  public class MFlightSequenceAlternateParser : MFlightSequenceParser
  {

    #region ============================================================ CONSTRUCTOR
    public MFlightSequenceAlternateParser(EFlightSpecification flightSpec, IFlightLog flightLog) : base(flightSpec, flightLog) { }
    #endregion

    #region ============================================================ doParse
    protected override EFlightSequence doParse(string flightSequenceString, PPSCalcFlightLogType flightLogType)
    {

      ETakeoffEventSequence takeOffEventSequence = null;
      ECruiseStageEventSequence cruiseEventSequence = null;
      ELandingStageEventSequence landingEventSequence = null;

      List<string> flightSequenceElements = GetFlightSequenceElementsFromString(flightSequenceString);

      // Fewer than two lines leaves nothing once the first line is dropped, so there is nothing to
      // parse.
      if (flightSequenceElements.Count() <= 1)
      {
        return null;
      }

      flightSequenceElements.RemoveAt(0);
      EFlightEvent lastCommonEvent = null;

      // For PDP logs no takeoff stage is parsed, so the cruise stage starts with a null previous
      // event.
      if (flightLogType != PPSCalcFlightLogType.PDP)
      {

        if (!parseTakeoffSequence(ref flightSequenceElements, ref takeOffEventSequence))
        {
          return null;
        }

        // Item2 of the last takeoff entry links the cruise stage to the point where takeoff ended.
        lastCommonEvent = (EFlightEvent)takeOffEventSequence.Sequence.Last().Item2;
      }


      if (!parseCruiseSequence(lastCommonEvent, ref flightSequenceElements, ref cruiseEventSequence))
      {
        return null;
      }

      // An empty cruise stage keeps the takeoff event, or null for PDP, as the link for the
      // landing stage.
      if (cruiseEventSequence.Sequence.Count > 0)
      {
        lastCommonEvent = (EFlightEvent)cruiseEventSequence.Sequence.Last().Item2;
      }

      if (!parseLandingSequence(lastCommonEvent, ref flightSequenceElements, ref landingEventSequence))
      {
        return null;
      }

      // The takeoff sequence is parsed only to consume its lines and supply the link event; it is
      // not part of the result.
      return new EAlternateFlightSequence(cruiseEventSequence, landingEventSequence);
    }

    private List<string> GetFlightSequenceElementsFromString(string flightSequenceString)
    {

      List<string> flightSequenceElements = new List<string>();

      if (string.IsNullOrEmpty(flightSequenceString))
      {
        return flightSequenceElements;
      }

      // Splits on each character of the platform newline, so on Windows both CR and LF act as
      // separators, and empty pieces are dropped.
      List<string> flightSequenceElementstmp = flightSequenceString.Split(System.Environment.NewLine.ToCharArray(), System.StringSplitOptions.RemoveEmptyEntries).ToList();

      if (!flightSequenceElementstmp.Any())
      {
        return flightSequenceElements;
      }

      if (!ShouldStarProfileBeCorrected(flightSequenceElementstmp))
      {
        return flightSequenceElementstmp;
      }

      bool isStarFlight = false;
      foreach (var flightSequenceElement in flightSequenceElementstmp)
      {

        string flightSequenceElementCorrected = flightSequenceElement;

        string[] flightSequenceValues = flightSequenceElement.Split(";".ToCharArray());

        // Lines with 16 or fewer fields pass through unchanged. A status 6 line switches the
        // correction on without checking field 15 for STAR. Once on, it stays on for all later
        // lines.
        if (flightSequenceValues.Length > 15)
        {
          if (flightSequenceValues[1] == "6")
          {
            isStarFlight = true;
          }

          if (isStarFlight)
          {
            // Because field 1 is 3, the first ";3;" begins right after field 0. For example,
            // "A;3;x" gives index 1 and becomes "A;6;x".
            int firstOccurranceOfACruiseStatus = flightSequenceElement.IndexOf(";3;", System.StringComparison.Ordinal);

            if (firstOccurranceOfACruiseStatus > 0 && flightSequenceValues[1] == "3")
            {

              string firstPart = flightSequenceElement.Substring(0, firstOccurranceOfACruiseStatus);

              string secondPart = flightSequenceElement.Substring(firstOccurranceOfACruiseStatus);
              secondPart = ";6;" + secondPart.Substring(3);

              flightSequenceElementCorrected = firstPart + secondPart;
            }

          }

        }
        flightSequenceElements.Add(flightSequenceElementCorrected);
      }

       return flightSequenceElements;
    }

    /// <summary>
    /// Returns true only when a STAR line appears and a cruise line comes after it; cruise lines
    /// before the first STAR line do not count.
    /// </summary>
    private bool ShouldStarProfileBeCorrected(List<string> flightSequenceElements)
    {
      bool isStarFlight = false;
      foreach (var flightSequenceElement in flightSequenceElements)
      {
        string[] flightSequenceValues = flightSequenceElement.Split(";".ToCharArray());

        if (!isStarFlight)
        {
          isStarFlight = IsStarFlightSequence(flightSequenceValues);
        }

        if (isStarFlight && IsCruiseFlightSequence(flightSequenceValues))
        {
          return true;
        }
      }
      return false;
    }


    private bool IsStarFlightSequence(string[] flightSequenceValues)
    {
      if (flightSequenceValues == null || !flightSequenceValues.Any())
      {
        return false;
      }
      // Needs at least 16 fields, status 6 in field 1 and the text STAR in field 15.
      if (flightSequenceValues.Count() > 15 && flightSequenceValues[1] == "6" && flightSequenceValues[15] == "STAR")
      {
        return true;
      }
      
      return false;
    }

    private bool IsCruiseFlightSequence(string[] flightSequenceValues)
    {
      if (flightSequenceValues == null || !flightSequenceValues.Any())
      {
        return false;
      }

      if (flightSequenceValues.Count() > 1 && flightSequenceValues[1] == "3")
      {
        return true;
      }

      return false;
    }
    #endregion

  }
}
