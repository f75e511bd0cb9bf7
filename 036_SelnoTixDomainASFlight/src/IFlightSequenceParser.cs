/*
 * Try-style parser that returns success and outputs an EFlightSequence for a given log type.
 */
using SelnoTix.Domain.ASFlight.FlightCalculation;

namespace SelnoTix.Domain.ASFlight
{
    public interface IFlightSequenceParser
    {
        bool DoParse(string flightSequenceString, out EFlightSequence retVal, PPSCalcFlightLogType type);
    }
}
