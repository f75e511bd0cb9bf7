/*
 * Picks the fuel rule that applies to a flight specification and writes its reserve and
 * holding-fuel values into that specification. Rules are read through a CSV adapter whose
 * directory is resolved once, from the user's current account, when the manager is built. For each
 * query, a matcher is built over the adapter's rules and asked which ones fit the flight.
 * Recalculate chooses a rule and then hands it to SetFuelRule, which applies final reserve mass,
 * final reserve time, additional reserve and holding fuel in that order. Values the user has
 * overridden are kept unless they fall below what the rule requires.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightFuelRules;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelRules;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Loads its rules through its own adapter instead of the base class's generic repository path,
    /// so the repository hooks at the end of the class throw NotSupportedException.
    /// </summary>
    public class MFuelRulesManager : MBaseUserManager<string, EFuelRule>, IMFuelRulesManager
    {
        readonly IMFuelRulesAdapter adapter;
        /// <summary>
        /// Reassigned by every lookup, so it only ever holds the matcher from the most recent call.
        /// </summary>
        EFuelRuleMatcher stdMatcher;

        /// <summary>
        /// The adapter is created here, so the rule directory is tied to the account that is
        /// current when the manager is built.
        /// </summary>
        public MFuelRulesManager(IUser user) : base(user)
        {
            adapter = GetAdapter();
        }

        public static MFuelRulesManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MFuelRulesManager(owner.User);
        }

        /// <summary>
        /// Returns the applicable rules keyed by RuleName, or an empty dictionary for a null
        /// specification. The matcher's output is reversed and the first rule seen for each name is
        /// kept, so the last match in matcher order wins. For example, matcher output [A1, B, A2]
        /// reverses to [A2, B, A1] and yields A → A2 and B → B. Rules without a name are skipped.
        /// </summary>
        public Dictionary<string, IEFuelRule> GetFuelRules(IEFlightSpecification flightSpec)
        {
            if (flightSpec == null) return new Dictionary<string, IEFuelRule>();

            stdMatcher = new EFuelRuleMatcher(adapter.GetFuelRules());

            IEnumerable<IEFuelRule> rules = stdMatcher.GetFuelRules(flightSpec as EFlightSpecification).Reverse();
            Dictionary<string, IEFuelRule> result = new Dictionary<string, IEFuelRule>();

            foreach (IEFuelRule rule in rules)
            {
                if (string.IsNullOrEmpty(rule.RuleName)) continue;

                if (!result.ContainsKey(rule.RuleName))
                {
                    result.Add(rule.RuleName, rule);
                }
            }
            return result;
        }

        /// <summary>
        /// Returns the last rule in matcher order, the same one GetFuelRules would keep as the most
        /// specific, or null when nothing matches.
        /// </summary>
        public IEFuelRule GetFuelRule(IEFlightSpecification flightSpec)
        {
            stdMatcher = new EFuelRuleMatcher(adapter.GetFuelRules());

            IEnumerable<IEFuelRule> rules = stdMatcher.GetFuelRules(flightSpec as EFlightSpecification).Reverse();
            if (rules.Any()) return rules.FirstOrDefault();

            return null;
        }

        IMFuelRulesAdapter GetAdapter()
        {
            MLocator xmlLocator = new MFuelRulesLocator();
            // The locator maps the account's default fuel-rules location to a directory address,
            // and the cast requires that address type.
            MDirectoryAddress directoryAddress = (MDirectoryAddress) xmlLocator.ResolveLocation(MFuelRulesDefaultLocation.Create(User.CurrentAccount));
            return new MFuelRulesCsvAdapter(directoryAddress.Path, User);
        }

        protected override MGenericCompositeRepository<string, EFuelRule> GetCompositeRepoType()
        {
            throw new NotSupportedException();
        }

        protected override MGenericRepository<string, EFuelRule> instantiateRepository(IMGenericAdapter<string, EFuelRule> genericAdapter)
        {
            throw new NotSupportedException();
        }

        protected override IMAdapterFactory<string, EFuelRule> getAdapterFacotry()
        {
            throw new NotSupportedException();
        }

        protected override IMLocator GetLocator()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns false without touching the specification if it is not an EFlightSpecification,
        /// or if it lacks an aircraft, aircraft state, departure or destination.
        /// </summary>
        public bool Recalculate(IEFlightSpecification flightSpec,
            IEFuelRule currentFuelRule
            , bool hasUserOverriddenFuelRule = false
            , bool hasUserOverriddenReserveFuel = false
            , bool hasUserOverriddenHoldingFuel = false
            , bool hasUserOverriddenHoldingFuelMinuttes = false
            )
        {
            EFlightSpecification eFlightSpecification = flightSpec as EFlightSpecification;
            if (eFlightSpecification?.Aircraft == null
                || eFlightSpecification.AircraftState == null
                || eFlightSpecification.DepartureAirport == null
                || eFlightSpecification.DestinationAirport == null)
                return false;

            IEFuelRule fuelRule = null;

            // A rule chosen by the user is kept only while a rule with the same name still applies
            // to this flight. Otherwise the automatic choice from GetFuelRule replaces it.
            if (hasUserOverriddenFuelRule && currentFuelRule != null)
            {
                Dictionary<string, IEFuelRule> allFuelRules = GetFuelRules(flightSpec);
                if( allFuelRules.ContainsKey(currentFuelRule.RuleName) )
                {
                    fuelRule = currentFuelRule;
                }
            }

            if(fuelRule == null)
            {
                fuelRule = GetFuelRule(eFlightSpecification);
            }
            if (fuelRule == null)
            {
                // Clears any rule applied earlier, so a flight that no longer matches any rule
                // does not keep stale reserve settings tied to a rule.
                eFlightSpecification.FuelRule = null;
                return false;
            }

            return SetFuelRule(fuelRule
                , flightSpec
                , hasUserOverriddenReserveFuel
                , hasUserOverriddenHoldingFuel
                , hasUserOverriddenHoldingFuelMinuttes
            );
        }

        private bool SetFuelRule(IEFuelRule fuelRule
            , IEFlightSpecification flightSpecification
            , bool hasUserOverriddenReserveFuel = false
            , bool hasUserOverriddenHoldingFuel = false
            , bool hasUserOverriddenHoldingFuelMinuttes = false
            )
        {
            // Repeats the same checks as Recalculate, so it also refuses partial specifications.
            if (fuelRule == null) return false;

            EFlightSpecification eFlightSpecification = flightSpecification as EFlightSpecification;
            if (eFlightSpecification?.Aircraft == null
                || eFlightSpecification.AircraftState == null
                || eFlightSpecification.DepartureAirport == null
                || eFlightSpecification.DestinationAirport == null)
                return false;

            // The mass unit comes from the specification's Aircraft type, while the holding rule
            // checked in SetFinalReserveMass comes from the aircraft in AircraftState.
            IMassUnit weightType = flightSpecification.Aircraft.Type.WeightUnit;
            IEAircraft Aircraft = flightSpecification.AircraftState.Aircraft;

            flightSpecification.FuelRule = fuelRule;

            SetFinalReserveMass(hasUserOverriddenReserveFuel, eFlightSpecification, fuelRule, weightType, Aircraft);
            SetFinalReserveTime(eFlightSpecification, fuelRule);

            SetAdditionalReserve(hasUserOverriddenReserveFuel, eFlightSpecification, fuelRule, weightType);
            SetHoldingFuel(hasUserOverriddenHoldingFuel, hasUserOverriddenHoldingFuelMinuttes, eFlightSpecification, fuelRule, weightType);

            return true;
        }

        /// <summary>
        /// Raises the manual holding fuel to the rule's value unless the user overrode it with a
        /// value at least that large, and marks the fuel as manual. It then replaces that with a
        /// holding specification taken from the rule's minutes text, unless the user overrode the
        /// minutes or the text is empty.
        /// </summary>
        private static void SetHoldingFuel(bool hasUserOverriddenHoldingFuel, bool hasUserOverriddenHoldingFuelMinuttes, EFlightSpecification eFlightSpecification, IEFuelRule fuelRule, IMassUnit weightType)
        {
            if (!hasUserOverriddenHoldingFuel || eFlightSpecification.HoldingFuelSpecification.HoldingFuelManuel.In(weightType) < fuelRule.HoldingFuel)
            {
                eFlightSpecification.HoldingFuelSpecification.HoldingFuelManuel = ASMass.Create(fuelRule.HoldingFuel, weightType);
                eFlightSpecification.HoldingFuelSpecification.IsFuelManuel = true;
            }

            if (hasUserOverriddenHoldingFuelMinuttes)
                return;

            if (string.IsNullOrEmpty(fuelRule.HoldingFuelMinutes))
                return;

            // Text containing "%" is stored trimmed as the specification.
            if (fuelRule.HoldingFuelMinutes.Contains("%"))
            {
                eFlightSpecification.HoldingFuelSpecification.HoldingSpecification = fuelRule.HoldingFuelMinutes.Trim();
                eFlightSpecification.HoldingFuelSpecification.IsFuelManuel = false;
            }
            else
            {
                // Otherwise the text must be a whole number of minutes. If it is not, the method
                // returns and the manual fuel set above stays in force.
                if (!int.TryParse(fuelRule.HoldingFuelMinutes, out int multiplierTime))
                    return;

                // Minutes are written as hours and minutes. For example, 90 becomes "0130".
                eFlightSpecification.HoldingFuelSpecification.HoldingSpecification = new TimeSpan(0, multiplierTime, 0).ToString("hhmm");
                eFlightSpecification.HoldingFuelSpecification.IsFuelManuel = false;
            }
        }

        /// <summary>
        /// With no first alternate, the additional reserve mass is raised to the rule's
        /// no-alternate value, with the usual user-override floor. The time is always set to the
        /// rule's no-alternate minutes.
        /// </summary>
        private static void SetAdditionalReserve(bool hasUserOverriddenReserveFuel, EFlightSpecification eFlightSpecification, IEFuelRule fuelRule, IMassUnit weightType)
        {
            if (eFlightSpecification.ALT1 == null)
            {
                if (!hasUserOverriddenReserveFuel || eFlightSpecification.ReserveFuelSpecification.AdditionalReserveMass.In(weightType) < fuelRule.AdditionalFuelIfNoAlternates)
                {
                    eFlightSpecification.ReserveFuelSpecification.AdditionalReserveMass = ASMass.Create(fuelRule.AdditionalFuelIfNoAlternates, weightType);
                }
                eFlightSpecification.ReserveFuelSpecification.AdditionalReserveTime = ASTime.Create<Minute>(fuelRule.AdditionalTimeIfNoAlternates);
            }
            else if (!hasUserOverriddenReserveFuel && eFlightSpecification.ALT1 != null && (int)eFlightSpecification.ReserveFuelSpecification.AdditionalReserveTime.In<Minute>() == fuelRule.AdditionalTimeIfNoAlternates)
            {
                eFlightSpecification.ReserveFuelSpecification.AdditionalReserveMass = ASMass.Zero;
                eFlightSpecification.ReserveFuelSpecification.AdditionalReserveTime = ASTime.Zero;
            }
        }

        /// <summary>
        /// Empty text, text starting with "%" and non-numeric text all give a final reserve time of
        /// 0 minutes. For example, "30" gives 30 minutes and "%5" gives 0.
        /// </summary>
        private static void SetFinalReserveTime(EFlightSpecification eFlightSpecification, IEFuelRule fuelRule)
        {
            int time = 0;
            if (!string.IsNullOrEmpty(fuelRule.FinalReserveMinutes)
                && !fuelRule.FinalReserveMinutes.StartsWith("%")
                && int.TryParse(fuelRule.FinalReserveMinutes, out int t))
            {
                time = t;
            }
            eFlightSpecification.ReserveFuelSpecification.FinalReserveTime = ASTime.Create<Minute>(time);
        }

        /// <summary>
        /// Always writes the rule's final reserve mass, except when the user overrode it, the
        /// aircraft type has a specified holding rule, and the current mass is already at least the
        /// rule's value. When the holding rule is NotSpecified, the value is set even over a user
        /// override.
        /// </summary>
        private static void SetFinalReserveMass(bool hasUserOverriddenReserveFuel, EFlightSpecification eFlightSpecification, IEFuelRule fuelRule, IMassUnit weightType, IEAircraft aircraft)
        {
            if (!hasUserOverriddenReserveFuel && aircraft.Type.HoldingRule != ASInterfaces.EntityInterfaces.Aircraft.AircraftHoldingRules.NotSpecified ||
                                        hasUserOverriddenReserveFuel && aircraft.Type.HoldingRule != ASInterfaces.EntityInterfaces.Aircraft.AircraftHoldingRules.NotSpecified && eFlightSpecification.ReserveFuelSpecification.FinalReserveMass.In(weightType) < fuelRule.FinalReserveFuel)
            {
                eFlightSpecification.ReserveFuelSpecification.FinalReserveMass = ASMass.Create(fuelRule.FinalReserveFuel, weightType);
            }
            else if (aircraft.Type.HoldingRule == ASInterfaces.EntityInterfaces.Aircraft.AircraftHoldingRules.NotSpecified)
            {
                eFlightSpecification.ReserveFuelSpecification.FinalReserveMass = ASMass.Create(fuelRule.FinalReserveFuel, weightType);
            }
        }
    }
}
