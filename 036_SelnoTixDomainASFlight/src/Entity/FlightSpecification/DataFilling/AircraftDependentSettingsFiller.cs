/*
 * Filler marked with the Pre function type that derives the contingency fuel specification and
 * related fuel settings from the aircraft and writes them onto a flight specification. FillData
 * first parses the aircraft's route reserve into a contingency specification, then lets each
 * non-empty part of the flight's fuel rule override pieces of it. It swaps in the
 * reduced-contingency specification when the flight asks for one and fills in company fuel from
 * the aircraft type. It ends by seeding contingency and RCF settings from the user's feature
 * configuration, each only once per specification. A parse failure in a fuel rule part reports an
 * AircraftSettings load error and returns early, skipping every later step.
 */
using System;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using ConfigurationUtilities;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  public class AircraftDependentSettingsFiller : FlightDataFillerBase
  {
    public AircraftDependentSettingsFiller()
    {
      this.FunctionType = FillerFunctionTypes.Pre;
    }
    public override void FillData(IEFlightSpecification iflightSpec, IFlightLog flightLog)
    {
      EFlightSpecification flightSpec = iflightSpec as EFlightSpecification;
      EContingencyFuelSpecification contSpec;
      var aircraft = flightSpec.Aircraft as EAircraft;
      // Every mass here is read in the aircraft type's weight unit. If the route reserve cannot be
      // parsed, the error is reported but filling goes on with whatever contingency specification
      // the flight already held.
      if (EContingencyFuelSpecification.TryParse(aircraft.RouteReserve, aircraft.Type.WeightUnit, out contSpec))
      {
        flightSpec.ContigencySpecification = contSpec;

        // Each fuel-rule string is optional; an empty one leaves the matching values parsed from
        // the route reserve in place.
        if (flightSpec.FuelRule != null)
        {
          if (!string.IsNullOrEmpty(flightSpec.FuelRule.ContigencyFuel))
          {
            int contMins;
            bool getAddedToMins;
            // The parsed integer becomes the minimum contingency fuel mass, e.g. 500 gives 500 in
            // the type's weight unit, and the flag sets ContingencyFuelIsFixed. Returning here
            // skips the reduced-contingency, company-fuel and settings initialisation steps.
            if (!EContingencyFuelSpecification.TryParseContFuelPart(flightSpec.FuelRule.ContigencyFuel, out contMins, out getAddedToMins))
            {
              OnDataLoadError(FillerDataTypes.AircraftSettings, "An error occurred while parsing contingency fuel policies. Please contact NORDVIK FLIGHT SYSTEMS.");
              return;
            }

            flightSpec.ContigencySpecification.ContingencyFuelIsFixed = getAddedToMins;
            flightSpec.ContigencySpecification.MinimumContingencyFuel = ASMass.Create(contMins, aircraft.Type.WeightUnit);
          }

          if (!string.IsNullOrEmpty(flightSpec.FuelRule.ContigencyFuelPercentage))
          {
            int contPct;
            bool addedToEndurance;
            bool addedToAlternate;
            // The percentage part yields the percentage plus whether contingency is counted into
            // endurance and into alternate legs.
            if (!EContingencyFuelSpecification.TryParseContPercentagePart(flightSpec.FuelRule.ContigencyFuelPercentage, out contPct, out addedToEndurance, out addedToAlternate))
            {
              OnDataLoadError(FillerDataTypes.AircraftSettings, "An error occurred while parsing contingency fuel policies. Please contact NORDVIK FLIGHT SYSTEMS.");
              return;
            }
            flightSpec.ContigencySpecification.ContigencyPercentage = contPct;
            flightSpec.ContigencySpecification.IncludeContigencencyToAlternates = addedToAlternate;
            flightSpec.ContigencySpecification.IncludeContigencyFuelInEndurance = addedToEndurance;
          }

          if (!string.IsNullOrEmpty(flightSpec.FuelRule.ContigencyFuelMinutes))
          {
            int contMinutes;
            bool isMinutesLesser;
            // The minutes part yields the minutes plus the flag stored as
            // ContingencyMinutesIsLesser.
            if (!EContingencyFuelSpecification.TryParseContMinutesPart(flightSpec.FuelRule.ContigencyFuelMinutes, out contMinutes, out isMinutesLesser))
            {
              OnDataLoadError(FillerDataTypes.AircraftSettings, "An error occurred while parsing contingency fuel policies. Please contact NORDVIK FLIGHT SYSTEMS.");
              return;
            }
            flightSpec.ContigencySpecification.ContingencyMinutesIsLesser = isMinutesLesser;
            flightSpec.ContigencySpecification.ContigencyMinutes = contMinutes;
          }
        }
      }
      else
      {
        OnDataLoadError(FillerDataTypes.AircraftSettings, "An error occurred while parsing contingency fuel policies. Please contact NORDVIK FLIGHT SYSTEMS.");
      }

      // The reduced specification replaces the whole contingency specification, so the fuel-rule
      // overrides applied above are discarded for such flights. On a parse failure the earlier
      // specification stays.
      if (flightSpec.IsReducedContingencyFuel)
      {
        if (EDPPContigencyFuelSpecification.TryParse(aircraft.DPPRouteReserve, aircraft.DPPAltRouteReserve, aircraft.Type.WeightUnit, out contSpec))
        {
          flightSpec.ContigencySpecification = contSpec;
        }
        else
        {
          OnDataLoadError(FillerDataTypes.AircraftSettings, "An error occurred while parsing reduced contingency fuel policies. Please contact NORDVIK FLIGHT SYSTEMS.");
        }
      }

      // Company fuel is applied only while the next-leg fuel policy is NotDefined. With no fuel
      // policy, a company fuel policy is created around the aircraft type's company fuel.
      // Otherwise the type's value is copied in only when the flight has no company fuel or one
      // equal to the default ASMass.Create(), so an explicit flight value is kept.
      if (flightSpec.Aircraft.Type.CompanyFuel != null && flightSpec.NextLegFuelPolicy == Domain.ASInterfaces.Enums.NextLegFuelPolicySettings.NotDefined)
      {
        if (flightSpec.FuelPolicy == null)
        {
          flightSpec.FuelPolicy = EFuelPolicyFactory.CreateFuelPolicy(FuelLoadPolicyType.CompanyFuelPolicy, ASMass.Create(), flightSpec.Aircraft.Type.CompanyFuel, Domain.ASInterfaces.Enums.NextLegFuelPolicySettings.NotDefined, null, 0, "", null);
        }
        else
        {
          if (flightSpec.CompanyFuel == null || flightSpec.CompanyFuel == ASMass.Create())
          {
            flightSpec.FuelPolicy.CompanyFuel = flightSpec.Aircraft.Type.CompanyFuel;
          }
        }
      }

      // Reached only when no fuel-rule part failed to parse.
      InitializeContingencyFuelSettings(flightSpec);
      InitializeRcfFuelSettings(flightSpec);
    }
    /// <summary>
    /// Creates the RCF settings object if absent and copies the four RCF fuel percentages and the
    /// ERA-airport requirement from the spec user's feature configuration. Once
    /// HaveSettingsBeenInitialized is true, later calls return early, so values changed after the
    /// first fill are not overwritten by configuration.
    /// </summary>
    private void InitializeRcfFuelSettings(EFlightSpecification flightSpec)
    {
      if (flightSpec == null)
      {
        return;
      }
      if (flightSpec.RcfSettings == null)
      {
        flightSpec.RcfSettings = new RcfSettings();
      }

      if (flightSpec.RcfSettings.HaveSettingsBeenInitialized)
      {
        return;
      }

      flightSpec.RcfSettings.RCFFuelDPDestPercentage = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.RCFFuelDPDest;
      flightSpec.RcfSettings.RCFFuelDepDest2IfERAEnabledPercentage = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.RCFFuelDepDest2IfERAEnabled;
      flightSpec.RcfSettings.RCFFuelDepRCFDest2Percentage = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.RCFFuelDepRCFDest2;
      flightSpec.RcfSettings.RCFFuelDEST2ALTNPercentage = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.RCFFuelDEST2ALTN;
      flightSpec.RcfSettings.IsERAAirportRequired = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.IsRCFERAAirportRequiredBool;
      flightSpec.RcfSettings.HaveSettingsBeenInitialized = true;
    }
    /// <summary>
    /// Follows the same once-only pattern as the RCF settings. Three contingency percentages and
    /// the ERA-airport requirement come from the spec user's feature configuration.
    /// </summary>
    private void InitializeContingencyFuelSettings(EFlightSpecification flightSpec)
    {
      if (flightSpec == null)
      {
        return;
      }
      if (flightSpec.ContingencyFuelSettings == null)
      {
        flightSpec.ContingencyFuelSettings = new ContingencyFuelSettings();
      }

      if (flightSpec.ContingencyFuelSettings.HaveSettingsBeenInitialized)
      {
        return;
      }

      flightSpec.ContingencyFuelSettings.ContingencyFuelDepDestPercentage = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ContingencyFuelDepDest;
      flightSpec.ContingencyFuelSettings.ContingencyFuelDepDestIfERAEnabledPercentage = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ContingencyFuelDepDestIfERAEnabled;
      flightSpec.ContingencyFuelSettings.ContingencyFuelDestAltPercentage = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ContingencyFuelDESTALTN;
      flightSpec.ContingencyFuelSettings.IsERAAirportRequired = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.IsERAAirportRequiredBool;
      flightSpec.ContingencyFuelSettings.HaveSettingsBeenInitialized = true;
    }
  }
}
