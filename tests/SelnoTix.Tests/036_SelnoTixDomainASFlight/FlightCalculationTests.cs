/*
 * Tests of how a flight gets calculated. The factory's calculator and the PPS calculator adapter
 * look for the PPS program beside the running program, and the test host has none, so those paths
 * are checked up to the ApplicationException they throw. CalculatedFlight produces real logs by
 * starting the program from the test project's own copy. The FLT input is built by
 * PPSEXECalculationDataHelper and compared after sanitizing. LoadOffloadHandler is driven on
 * calculated logs. The calculation manager and its prioritized queue are run with a delegate that
 * counts calculations or with a callback that collects aborted requests. Each test works on its
 * own InstalledFlight, which is disposed at the end of its using block.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.PPSEXECalculation;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASUnits.ASMass;
using Xunit;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// 036's calculation of a flight: the calculator of the factory, the queued calculations, the FLT input.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightCalculationTests
    {
        [Fact]
        public void TheFactorysCalculatorStartsThePPSProgramFromTheInstallationsPPSConsoleFolder()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var programDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(PPSPrograms.PPSConsole);
                // The program folder from the application settings ends in a folder named "PPS
                // Console".
                Assert.Equal("PPS Console", new System.IO.DirectoryInfo(programDir.Name).Name);

                var calculator = MFlightCalculatorFactory.Instance.CreateCalculator(FlightCalculatorType.DefaultFlightCalculator, flight);
                Assert.IsType<EPPSFlightCalculator>(calculator);
                // The test host's folder (the running program's) holds no "PPS Console": the calculation stops at the start
                var refused = Assert.Throws<ApplicationException>(() => calculator.CalculateFlightLog(flight, null, EFlightCalculationType.Main));
                // Contains is used rather than Equal because the message carries the resource text
                // plus more.
                Assert.Contains(SelnoTix.Domain.ASFlight.Ressources.Strings.ERR_PPS_WIN_PROGRAM_NOT_FOUND, refused.Message);
            }
        }

        [Fact]
        public void TheFLTInputCarriesTheFlightAndTheSettingCodesAndIsSanitizedOfItsIds()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var helper = PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper;
                // The GUID is the calculation's id; a new one is passed for each input.
                var flt = helper.GetFLTFileData(flight, null, EFlightCalculationType.Main, Guid.NewGuid());
                // These four fields come from CalculatedFlight.Flight: the airports, FLTNumber
                // "SK123" and the ATC type of flight "S".
                Assert.Equal(new[] { "EDDF", "EDDM", "SK123", "S" }, new[] { flt.ADEP, flt.DEST, flt.Ident, flt.ATCTypeOfFlight });
                string text = new VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation.FLTFileSaver().GetFLTText(flt);
                // the account's printer layout (corporate settings) is among the PPS settings
                Assert.Contains("PortraitPrinterPageWidthCharacters;80", text);

                // Two inputs of one flight differ only by their ids, which sanitizing drops (the performer's reuse)
                var again = helper.GetFLTFileData(flight, null, EFlightCalculationType.ForceCalculation, Guid.NewGuid());
                // The two inputs differ both in their GUID and in their calculation type (Main
                // versus ForceCalculation), yet their sanitized texts are equal.
                Assert.Equal(helper.SanitizeFLTDataAsText(flt), helper.SanitizeFLTDataAsText(again));

                // Taxi fuel is written in pounds, in and out alike, also for a type that weighs in kilograms: the account's
                // B737 with the FBO's configuration and climb and descent profiles
                var type = (SelnoTix.Domain.Aircraft.EAircraftType)installed.Aircraft().Type;
                // The account's type takes the single configuration of a fresh FBO aircraft type,
                // along with the profiles below.
                type.ConfigurationList.Add(((SelnoTix.Domain.Aircraft.EAircraftType)new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft().Type).ConfigurationList.Single());
                type.ClimbProfileList.Add(new SelnoTix.Domain.Aircraft.EAircraftClimbProfile { Name = "CLB250", IsDefault = true });
                type.DescendProfileList.Add(new SelnoTix.Domain.Aircraft.EAircraftDescendProfile { Name = "DES280", IsDefault = true });
                type.WeightUnit = new Kilogram();
                // The state object is created only after the type has been edited, so the
                // calculation input sees the kilogram type.
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                flight.TaxiSpecification = new SelnoTix.Domain.ASFlight.Entity.FlightTaxi.ETaxiSpecification { FuelIn = ASMass.Create<Pound>(220), FuelOut = ASMass.Create<Pound>(300) };
                var taxi = helper.GetFLTFileData(flight, null, EFlightCalculationType.Main, Guid.NewGuid());
                // The values stay 220 and 300 even though the type weighs in kilograms, where 220
                // lb would be about 99.8 kg: taxi fuel goes into the FLT as pounds.
                Assert.Equal(new[] { "220", "300" }, new[] { taxi.TaxiInFuel, taxi.TaxiOutFuel });
            }
        }

        [Fact]
        public void InputWithoutAircraftIsRefusedBeforeTheMainChecks()
        {
            using (var installed = new InstalledFlight())
            {
                // installed.Flight() has no aircraft state; with a zero-pound mass passed in, the
                // validator stops at MissingAircraft.
                var result = new PPSExeCalculationInputDataValidator().ValidatePPSExeCalculationInput(installed.Flight(), null, EFlightCalculationType.Main, ASMass.Create<Pound>(0));
                Assert.False(result.IsValid);
                Assert.Equal(PPSExeCalculationInputDataValidationErrorCode.MissingAircraft, result.ValidationErrorCode);
            }
        }

        // With offloading off, the calculated flight keeps its log, and its fuel is recorded for the next offload
        // check; the payload path recalculates first, through the calculator adapter, which starts the PPS program from
        // the running program's folder: the test host's holds none, so it stops at the program start.
        [Fact]
        public void WithoutOffloadingTheCalculatedLogIsKept_AndThePayloadPathRecalculates()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                // The route is built from the ATC string "FFM UL975 TABUM" and set on the flight
                // before the calculation, which receives the same route.
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                // Runs the PPS program from the test project's copy and parses its main log with
                // this route.
                var log = CalculatedFlight.Calculate(flight, route);
                flight.AllowCargoOffLoad = false;
                var handler = new SelnoTix.Domain.ASFlight.Entity.LoadOffload.LoadOffloadHandler(
                    EFlightCalculatorAdaptorFactory.GetAdapter(FlightCalculatorAdapterType.PPSFlightCalculatorAdapter, EFlightCalculationType.Main));

                // With offloading off, the cargo path returns the very log it was given.
                Assert.Same(log, handler.TryToOffload_CARGO(flight, route, log, EFlightCalculationType.Main));
                // The recorded fuel is the log's actual fuel, converted into the aircraft type's
                // weight unit.
                Assert.Equal(log.TripPackage.FuelPackage.ActualFuel.In(flight.Aircraft.Type.WeightUnit), flight.LastActualFuel);
                var refused = Assert.Throws<ApplicationException>(() => handler.TryToOffload_Payload(flight, route, log, EFlightCalculationType.Main));
                // ToString is checked instead of Message because it also includes the text of any
                // inner exception, where the resource string may sit.
                Assert.Contains(SelnoTix.Domain.ASFlight.Ressources.Strings.ERR_PPS_WIN_PROGRAM_NOT_FOUND, refused.ToString());
            }
        }

        // A maximum-load request refills the payload to the type's maximum zero-fuel mass when the fuel changed since the
        // last check (none recorded yet): the flight is then recalculated before the ramp, take-off and landing checks,
        // through the calculator adapter, which stops at the program start in the test host.
        [Fact]
        public void AMaximumLoadRefillRecalculatesTheFlightBeforeItsMassChecks()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                flight.SelectedLoadType = new SelnoTix.Domain.ASFlight.Entity.FlightLoad.EPayloadType();
                var log = CalculatedFlight.Calculate(flight, route);
                var type = (SelnoTix.Domain.Aircraft.EAircraftType)flight.Aircraft.Type;
                // The maximum zero-fuel mass is 20000 lb, and the ramp, take-off and landing
                // limits are set far above it at 100000 lb.
                type.MaxZeroFuelMass = ASMass.Create<Pound>(20000);
                type.MaxRampMass = ASMass.Create<Pound>(100000);
                flight.TakeOffMassLimitStructural = ASMass.Create<Pound>(100000);
                flight.LandingMassLimitStructural = ASMass.Create<Pound>(100000);
                // Maximum-capacity fuel policy, offloading allowed and maximum cargo requested
                // together make the handler refill the payload.
                flight.FuelPolicy = new SelnoTix.Domain.ASFlight.Entity.EValueFuelPolicy(SelnoTix.Domain.ASInterfaces.EntityInterfaces.FuelLoadPolicyType.MaximumCapacityPolicy, ASMass.Create<Pound>(0));
                flight.AllowCargoOffLoad = true;
                flight.ShouldCarryMaxCargo = true;
                var handler = new SelnoTix.Domain.ASFlight.Entity.LoadOffload.LoadOffloadHandler(
                    EFlightCalculatorAdaptorFactory.GetAdapter(FlightCalculatorAdapterType.PPSFlightCalculatorAdapter, EFlightCalculationType.Main));

                var refused = Assert.Throws<ApplicationException>(() => handler.TryToOffload_Payload(flight, route, log, EFlightCalculationType.Main));
                Assert.Contains(SelnoTix.Domain.ASFlight.Ressources.Strings.ERR_PPS_WIN_PROGRAM_NOT_FOUND, refused.ToString());
                // The payload is already 20000 lb (to three decimals) after the throw, so the
                // refill happens before the recalculation that fails.
                Assert.Equal(20000, flight.PayLoad.In<Pound>(), 3);
            }
        }


        // A handler that kept the luggage of a flight with passengers and standard luggage, called again once standard
        // luggage is off, offloads cargo and luggage together: the zero-fuel mass cut leaves standard luggage off.
        [Fact]
        public void AReusedCargoHandlerOffloadsLuggageOnceStandardLuggageIsOff()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var type = (SelnoTix.Domain.Aircraft.EAircraftType)flight.Aircraft.Type;
                type.ConfigurationList.Single().StructureSpecification.AddCargoSpecification(
                    new SelnoTix.Domain.Aircraft.ECargoCompartmentSpecification { MaxCargoWeight = ASMass.Create<Pound>(10000) });
                flight.AircraftState = flight.Aircraft.CreateStateObject();
                var paxList = flight.AircraftState.Structure.PaxCompartmentList;
                paxList.SetPax(2, SelnoTix.Domain.ASInterfaces.EntityInterfaces.PaxTypes.Adult);
                paxList.StandardLuggageEnabled = true;
                // The flight carries two adults with standard luggage and 500 lb of cargo before
                // it is calculated.
                flight.AircraftState.Structure.CargoCompartmentList.SetWeight(ASMass.Create<Pound>(500), SelnoTix.Domain.ASInterfaces.EntityInterfaces.CargoType.Cargo);
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                var log = CalculatedFlight.Calculate(flight, route);
                // The chained assignment gives all four limits one value of 100000 lb, leaving
                // room for the first cargo check.
                type.MaxZeroFuelMass = type.MaxRampMass = flight.TakeOffMassLimitStructural = flight.LandingMassLimitStructural = ASMass.Create<Pound>(100000);
                flight.FuelPolicy = new SelnoTix.Domain.ASFlight.Entity.EValueFuelPolicy(SelnoTix.Domain.ASInterfaces.EntityInterfaces.FuelLoadPolicyType.MaximumCapacityPolicy, ASMass.Create<Pound>(0));
                flight.AllowCargoOffLoad = true;
                var handler = new SelnoTix.Domain.ASFlight.Entity.LoadOffload.LoadOffloadHandler(
                    EFlightCalculatorAdaptorFactory.GetAdapter(FlightCalculatorAdapterType.PPSFlightCalculatorAdapter, EFlightCalculationType.Main));
                // With that much room, the handler keeps the log it was given.
                Assert.Same(log, handler.TryToOffload_CARGO(flight, route, log, EFlightCalculationType.Main));

                paxList.StandardLuggageEnabled = false;
                // The maximum zero-fuel mass drops to 100 lb, so the same handler has to cut the
                // load on its next call.
                type.MaxZeroFuelMass = ASMass.Create<Pound>(100);
                // The call still throws, because the recalculation cannot start the program in the
                // test host, but the load has already been cut by then.
                Assert.Throws<ApplicationException>(() => handler.TryToOffload_CARGO(flight, route, log, EFlightCalculationType.Main));
                Assert.False(paxList.StandardLuggageEnabled);
                // The cargo plus luggage total ends at 100 lb, the new maximum zero-fuel mass,
                // with standard luggage still off.
                Assert.Equal(100, flight.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight().In<Pound>(), 3);
            }
        }

        [Fact]
        public void AQueuedMainCalculationOfAnUnchangedFlightReusesThePreviousResult()
        {
            using (var installed = new InstalledFlight())
            {
                // as the shell builds and starts it (113 Bootstrapper.InitializeDomainServiceLocators)
                var manager = new PPSEXECalculationManager(new PPSEXECalculationPrioritizedQueue(), new PPSEXECalculationConsumer(),
                    new PPSEXECalculationPerformer(new PPSExeCalculationInputDataValidator()));
                // Start is called before any request, so the consumer can take calculations off
                // the queue.
                manager.Start();
                // Completions arrive through done.Add; TryTake waits at most 30000 ms, so a stuck
                // calculation fails the test instead of blocking it.
                var done = new BlockingCollection<IPPSEXECalculation>();
                var flight = CalculatedFlight.Flight(installed);
                int calculations = 0;
                Func<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEFlightSpecification, SelnoTix.Domain.ASRoute.EFlightRoute, EFlightCalculationType, SelnoTix.Domain.ASInterfaces.EntityInterfaces.IFlightLog> calculate =
                    (spec, route, type) => { calculations++; return new PPSDraftFlightCalculatorAdapter().CalculateDraftFlightLog((SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification)spec, route, type); };

                Assert.True(manager.RequestMainCalculation(flight, calculate, done.Add));
                Assert.True(done.TryTake(out var first, 30000));
                // The second request carries the same, unchanged flight object.
                Assert.True(manager.RequestMainCalculation(flight, calculate, done.Add));
                Assert.True(done.TryTake(out var second, 30000));

                Assert.Null(first.Exception);
                Assert.Equal(EPPSEXECalculationDecision.Invoked, first.CalculationDecision);
                Assert.Equal(EPPSEXECalculationDecision.ReusedResult, second.CalculationDecision);
                Assert.Same(first.Output.FlightLog, second.Output.FlightLog);
                // Exactly one invocation: the second result is the first one's log object, reused
                // rather than recalculated.
                Assert.Equal(1, calculations);
            }
        }

        [Fact]
        public void AForcedCalculationGoesFirstAndAbortsTheModulesQueuedMainCalculations()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var helper = PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper;
                var aborted = new ConcurrentBag<IPPSEXECalculation>();
                // Each request gets aborted.Add as its callback, so only the calculations that
                // were aborted end up in the bag.
                IPPSEXECalculation Request(EFlightCalculationType type) => helper.CreatePPSEXECalculationObject(flight, null, type, null, aborted.Add);
                var queue = new PPSEXECalculationPrioritizedQueue();
                var main = Request(EFlightCalculationType.Main);
                var compare = Request(EFlightCalculationType.RouteCompareSimple);
                var force = Request(EFlightCalculationType.ForceCalculation);
                // The push order is main, route compare, then forced.
                foreach (var request in new[] { main, compare, force })
                    queue.PushCalculation(request);

                // Although it was pushed last, the forced calculation comes out first.
                Assert.Same(force, queue.PopCalculation());
                // Pushing the forced calculation aborted only the queued Main request; the
                // route-compare request was left alone.
                Assert.Equal(new[] { main }, aborted.ToArray());
                Assert.Equal(EPPSEXECalculationDecision.Aborted, main.CalculationDecision);
                // The next pop returns the route-compare request, not the aborted main one.
                Assert.Same(compare, queue.PopCalculation());
            }
        }
    }
}
