/*
 * Filler marked with the Pre function type that keeps the aircraft state's current cruise profile
 * in step with the flight's ECON cost index for the filler's user. It does nothing without an
 * EFlightSpecification or an aircraft.
 */
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using ASConfiguration;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  public class ChangeAircraftSettingsFiller : FlightDataFillerBase
  {
    private IUser m_User;
    public ChangeAircraftSettingsFiller(IUser user)
    {
      this.m_User = user;
      this.FunctionType = FillerFunctionTypes.Pre;
    }
    public override void FillData(IEFlightSpecification iflightSpec, IFlightLog flightLog)
    {
      EFlightSpecification flightSpec = iflightSpec as EFlightSpecification;
      if (flightSpec == null)
      {
        return;
      }
      if (flightSpec.Aircraft == null)
      {
        return;
      }
      // The profile is adjusted only while the flight is not marked as uploaded or has no route
      // yet, so an uploaded flight that has a route keeps its profile.
      if (!flightSpec.WasUploadedToCrewbriefing || flightSpec.FlightRoute == null)
      {
        var aircraftState = flightSpec.AircraftState as Aircraft.EAircraftState;

        var econIndex= flightSpec.ECONCostIndex(m_User);
        // A null index leaves the profile alone. A different index replaces the profile with one
        // interpolated at that cost index from the type's cruise profile list.
        if (econIndex != null && aircraftState.CurrentCruiseProfile.Index != econIndex)
        {
          var aircraftType = aircraftState.Aircraft.Type as Aircraft.EAircraftType;
          aircraftState.CurrentCruiseProfile = aircraftType.CruiseProfileList.CreateInterpolatedProfile(econIndex.Value, Aircraft.IndexedCruiseProfileType.CostIndex);
        }
      }
    }
  }
}
