/*
 * Contract for fetching the aircraft rows, with error text returned through feedback.
 */
using System.Collections.Generic;

namespace AircraftConfiguration.DataAccess
{
  interface IDataAccessManager
  {
    List<IAircraftInfoData> GetAircraftInfoData(out string feedback, bool reload);
  }
}
