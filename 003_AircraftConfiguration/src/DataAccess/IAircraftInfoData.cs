/*
 * Row contract for one aircraft: the names and text fields the list shows, plus the user that the
 * row's commands check rights against.
 */
using ASInterfaces.UserInterfaces;

namespace AircraftConfiguration.DataAccess
{
  interface IAircraftInfoData
  {
    #region Properties

    string AircraftName { get; set; }
    string AircraftDirectory { get; set; }
    string Ver { get; set; }
    string Type { get; set; }
    string Tail { get; set; }
    IUser User { get; set; }

    #endregion
  }
}
