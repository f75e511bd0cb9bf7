/*
 * Contract for the source that builds aircraft rows, with failure reported through feedback.
 */
using System.Collections.Generic;

namespace AircraftConfiguration.DataAccess
{
  interface IDataProvider
  {
    List<IAircraftInfoData> GetAircraftInfoData(out string feedback, bool reload);
  }
}
