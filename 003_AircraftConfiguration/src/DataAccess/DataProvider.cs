/*
 * Builds the aircraft rows from the user's aircraft repository and turns any failure into a
 * message instead of an exception.
 */
using System;
using System.Collections.Generic;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace AircraftConfiguration.DataAccess
{
  internal class DataProvider : IDataProvider
  {
    #region Private members

    readonly IUser _user;

    #endregion

    public DataProvider(IUser user)
    {
      _user = user;
    }

    /// <summary>
    /// The reload flag is passed to the repository lookup. feedback is empty on success. On any
    /// exception it holds the exception message and the result is an empty list, so rows built
    /// before the failure are dropped.
    /// </summary>
    public List<IAircraftInfoData> GetAircraftInfoData(out string feedback, bool reload)            
    {
      feedback = string.Empty;
      var data = new List<IAircraftInfoData>();

      try
      {
        foreach (IEAircraft aircraft in EApplication.UserInstance(_user).AircraftManager.GetAircraftRepository(reload).GetAllAircrafts())
        {
          // Each aircraft is cast to EAC6Aircraft. An aircraft of another type throws here, and
          // the catch below turns that into an empty list plus feedback.
          EAC6Aircraft acftInfo = (EAC6Aircraft)aircraft;

          var aircraftInfoData = new AircraftInfoData
          {
            AircraftName      = acftInfo.Name,
            AircraftDirectory = acftInfo.Directory,
            Ver               = acftInfo.Type.Model,
            Type              = acftInfo.ATCInfo.TypeOfAircraft,
            Tail              = acftInfo.TailNumber,
            User              = _user
          };

          data.Add(aircraftInfoData);
        }
      }
      catch (Exception eException)
      {
        feedback = eException.Message;
        data = new List<IAircraftInfoData>();
      }

      return data;
    }
  }
}
