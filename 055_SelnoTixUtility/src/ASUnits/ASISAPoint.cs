/*
 * Pairs a flight level with an integer temperature deviation and gives the pair value equality on
 * the level's Level number and that deviation.
 */
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Utility.ASUnits
{
  public class ASISAPoint
  {
    int m_Temperature = 0;
    ASFlightLevel m_FlightLevel = null;

    public ASISAPoint()
    {
      m_FlightLevel = null;
      m_Temperature = 0;
    }

    public ASISAPoint(ASFlightLevel flightLevel, int tempDeviation)
    {
      m_FlightLevel = flightLevel;
      m_Temperature = tempDeviation;
    }

    public int TemperatureDeriviation
    {
      get { return m_Temperature; }
      set { m_Temperature = value; }
    }

    public ASFlightLevel FlightLevel
    {
      get { return m_FlightLevel; }
      set { m_FlightLevel = value; }
    }

    public override bool Equals(object obj)
    {
      if (obj == null || !(obj is ASISAPoint))
        return false;
      ASISAPoint other = (ASISAPoint)obj;
      // If either level is null, the two points are equal only when both levels are null, and the
      // temperatures are then ignored.
      if (other.FlightLevel == null || FlightLevel == null)
        return ReferenceEquals(FlightLevel, other.FlightLevel);
      if (other.FlightLevel.Level == FlightLevel.Level)
        if (other.TemperatureDeriviation == TemperatureDeriviation)
          return true;
      return false;
    }

    public override int GetHashCode()
    {
      if (FlightLevel == null)
        return 0;

      // A null level hashes to 0, which agrees with Equals treating every point with a null level
      // as equal to every other.
      return m_Temperature.GetHashCode() ^ FlightLevel.Level.GetHashCode();
    }

    public override string ToString()
    {
      // Needs a non-null FlightLevel; for example, level 350 with deviation 10 gives "FL350, ISA:
      // 10".
      return "FL" + FlightLevel.Level + ", ISA: " + TemperatureDeriviation;
    }
  }
}
