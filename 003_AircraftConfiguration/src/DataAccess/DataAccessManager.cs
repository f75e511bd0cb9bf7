/*
 * Passes aircraft list requests straight to the injected data provider, including the reload flag
 * and the out feedback text. It adds no logic of its own.
 */
using System.Collections.Generic;

namespace AircraftConfiguration.DataAccess
{
  internal class DataAccessManager : IDataAccessManager
  {
    #region Private members

    private IDataProvider _dataProvider;

    #endregion

    public DataAccessManager(IDataProvider dataProvider)
    {
      _dataProvider = dataProvider;
    }

    public List<IAircraftInfoData> GetAircraftInfoData(out string feedback, bool reload)
    {
      return _dataProvider.GetAircraftInfoData(out feedback, reload);
    }
  }
}
