/*
 * Plain row object for one aircraft in the list. It carries the aircraft's file name and folder,
 * its descriptive fields, and the user whose rights decide whether the row's commands are enabled.
 */
using ASInterfaces.UserInterfaces;
using MvvmFoundation;

namespace AircraftConfiguration.DataAccess
{
  class AircraftInfoData : AbstractObservableObject, IAircraftInfoData
  {
    #region Properties

    public string AircraftName { get; set; }
    public string AircraftDirectory { get; set; }
    public string Ver { get; set; }
    public string Type { get; set; }
    public string Tail { get; set; }
    public IUser User { get; set; }

    #endregion
  }
}
