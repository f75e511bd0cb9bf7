/*
 * Chooses a cost index calculator from DYN flags on the user's settings and on the aircraft, and
 * reports whether cost index is supported. Both public methods use one private lookup that yields
 * "A", "B", "C" or null. The creator maps these to the Airbus, Boeing and Honeywell calculators.
 * Support also needs a cruise profile whose name contains "CI".
 */
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.CostIndex
{
    public class CostIndexFactory
    {
        private static string GetCostIndexCalculatorType(IUser user, IEAircraft aircraft)
        {
            string dyncostIndexType = null;

            SelnoTix.Domain.ASInterfaces.SettingsInterfaces.IUserSettings settings = EApplication.UserInstance(user).UserSettings;
            // With no user settings or no aircraft, the type stays null, which means no
            // calculator.
            if (settings != null && aircraft != null)
            {
                // Later assignments win: C over B over A, and any set aircraft flag over every
                // user setting flag. For example, user UseDYNC with aircraft UseDYNA gives "A".
                if (settings.UseDYNA == true) { dyncostIndexType = "A"; }
                if (settings.UseDYNB == true) { dyncostIndexType = "B"; }
                if (settings.UseDYNC == true) { dyncostIndexType = "C"; }

                if (aircraft.UseDYNA) { dyncostIndexType = "A"; }
                if (aircraft.UseDYNB) { dyncostIndexType = "B"; }
                if (aircraft.UseDYNC) { dyncostIndexType = "C"; }
            }

            return dyncostIndexType;            
        }

        public static IECostIndexCalculator CreateCostIndexCalculator(IUser user, IEAircraft aircraft)
        {
            IECostIndexCalculator dynCostIndexCalculator = null;
            string dyncostIndexType = CostIndexFactory.GetCostIndexCalculatorType(user, aircraft);
            // A null type leaves the result null, so callers must handle a missing calculator.
            if (dyncostIndexType != null)
            {
                switch (dyncostIndexType)
                {
                    case "A":
                        dynCostIndexCalculator = new AirbusCostIndexCalculator(aircraft);
                        break;
                    case "B":
                        dynCostIndexCalculator = new BoeingCostIndexCalculator(aircraft);
                        break;
                    case "C":
                        dynCostIndexCalculator = new HoneywellCostIndexCalculator(aircraft);
                        break;
                }
            }

            return dynCostIndexCalculator;            
        }

        public static bool SupportsCostIndex(IUser user, IEAircraft aircraft)
        {
            bool supportsCostIndex = false;
            if (aircraft != null)
            {
                var dynproAircraft = aircraft.Type as Aircraft.EAircraftType;
                if (dynproAircraft != null)
                {
                    // Needs a profile with a nonzero Index whose Name contains "CI"; string
                    // Contains is ordinal, so case matters.
                    if (dynproAircraft.CruiseProfileList.Any(p => p.Index != 0 && p.Name.Contains("CI")))
                    {
                        supportsCostIndex = true;
                    }
                }                
            }

            // Even with such a profile, support is withdrawn when no DYN flag is set. A true
            // result therefore means CreateCostIndexCalculator will return a calculator for the
            // same user and aircraft.
            if (supportsCostIndex == true && CostIndexFactory.GetCostIndexCalculatorType(user, aircraft) == null)
            {
                supportsCostIndex = false;
            }

            return supportsCostIndex;
        }      
    }    
}
