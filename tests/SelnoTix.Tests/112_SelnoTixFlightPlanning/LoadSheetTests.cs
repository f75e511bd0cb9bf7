/*
 * These tests build a kilogram-based B737 in code, attach its state to a flight data controller
 * whose account has just been given a fuel.csv and a two-line crew.csv, and then drive either the
 * crew view model or the load sheet export. Controller prepares each test, and LoadedAircraft is
 * called again wherever a test needs a second, independent aircraft state. The crew tests check
 * which account members each seat offers and how a pick reaches the controller's PIC. The load
 * sheet test calculates a flight log for a custom route and checks that the export writes a PDF
 * file.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanning.LoadManifest;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// The crew page and the load sheet of a flight EDDF-EDDM whose aircraft OY-KAA has a flight deck for
    /// the commander, a cabin crew seat, a cabin, a hold and two tanks (kg); the account's crew.csv lists two
    /// members.
    /// </summary>
    [Collection(Installation.Collection)]
    public class LoadSheetTests
    {
        /// <summary>
        /// Every mass of the aircraft goes through this helper, so it matches the type's
        /// WeightUnit, which is set to kilograms below.
        /// </summary>
        private static ASMass Kg(double value) => ASMass.Create<Kilogram>(value);

        /// <summary>
        /// Builds a new aircraft on each call, so a test can change one copy (for example its data
        /// set folder) without touching the aircraft of another state object.
        /// </summary>
        internal static EAircraft LoadedAircraft()
        {
            var aircraft = new EAircraft { Name = "B737", TailNumber = "OY-KAA" };
            // aircraft.Type is cast to EAircraftType, whose unit, masses and profile lists are set
            // in the lines below.
            var type = (EAircraftType)aircraft.Type;
            type.WeightUnit = new Kilogram();
            type.MaxZeroFuelMass = Kg(55000);
            type.MaxTakeOffMass = Kg(79000);
            // The weight limits are keyed by the points of this ISA set, which holds one flight
            // level (410), so CreateISAPointList yields exactly the one point that Single needs,
            // and it gets 79000 kg, the same as MaxTakeOffMass.
            var levels = new ISAPointSet();
            levels.AddFlightLevel(new SelnoTix.Utility.ASUnits.Pressure.ASFeetFlightLevel(410));
            var limits = new EWeightLimitationList { ISAPointSet = levels };
            limits.AddWeightLimit(levels.CreateISAPointList().Single(), Kg(79000));
            type.CruiseProfileList.Add(new EAircraftNonIndexedCruiseProfile { Id = 1, Name = "LRC", IsDefault = true, WeightLimits = limits });
            type.ClimbProfileList.Add(new EAircraftClimbProfile { Name = "CLB250", IsDefault = true });
            type.DescendProfileList.Add(new EAircraftDescendProfile { Name = "DES280", IsDefault = true });
            var spec = new EStructureSpecification();
            spec.PaxCompartmentSpecifications.Add(new EPaxCompartmentSpecification(ASGenericMeasurement.CreateWithNoUnit(20)) { Id = 1, Identifier = "OA", NumberOfSeats = 150 });
            spec.CargoCompartmentSpecifications.Add(new ECargoCompartmentSpecification(ASGenericMeasurement.CreateWithNoUnit(8)) { Id = 3, Identifier = "H1", MaxCargoWeight = Kg(2000) });
            // The two crew compartments each carry one role: a PIC (85 kg) on the flight deck and
            // a cabin attendant (75 kg) in the cabin. They give the crew page its two seats, in
            // the groups "Pilots" and "Cabin attendants".
            var deck = new ECrewCompartmentSpecification { Id = 5, Identifier = "FD" };
            deck.CrewRoles.Add(new SelnoTix.Domain.Crew.ECrewRole { Name = "Commander", Type = CrewType.PIC, Weight = Kg(85) });
            var cabin = new ECrewCompartmentSpecification { Id = 6, Identifier = "CA" };
            cabin.CrewRoles.Add(new SelnoTix.Domain.Crew.ECrewRole { Name = "Purser", Type = CrewType.CabinAttendant, Weight = Kg(75) });
            spec.CrewCompartmentSpecifications = new System.Collections.Generic.List<ECrewCompartmentSpecification> { deck, cabin };
            spec.FuelTankSpecifications = new System.Collections.Generic.List<EFuelTankSpecification> {
                new EFuelTankSpecification(ASGenericMeasurement.CreateWithNoUnit(15)) { Id = 7, Identifier = "WL", MaxCapacity = Kg(4000) },
                new EFuelTankSpecification(ASGenericMeasurement.CreateWithNoUnit(15)) { Id = 8, Identifier = "WR", MaxCapacity = Kg(4000) } };
            // The default configuration sets a basic mass of 41000 kg and a dry arm of 16.0, and
            // it ties the structure above to standard passenger weights with zero standard
            // luggage.
            type.ConfigurationList.Add(new EAircraftStructureProfile {
                IsDefault = true, BasicMass = Kg(41000), DryArm = ASGenericMeasurement.Create(16.0), StructureSpecification = spec,
                WeightParameters = new EStructureWeightParameters { Adult = Kg(84), Male = Kg(88), Female = Kg(70), Child = Kg(35), Infant = Kg(10), StandardLuggage = Kg(0) },
                NameParameters = new EStructureNameParameters { MalePaxTypeName = "Male", FemalePaxTypeName = "Female", ChildrenPaxTypeName = "Child", InfantPaxTypeName = "" } });
            return aircraft;
        }

        /// <summary>
        /// Registers the crew briefing user service and writes the account's fuel.csv and
        /// Assets/crew.csv (a header and two members, with roles CMD and FO) before the controller
        /// is built. The flight it is given then carries a freshly loaded aircraft.
        /// </summary>
        private static CFlightDataController Controller(InstalledFlight installed)
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(StandIn.Url("CrewBriefingUserService"));
            installed.WriteAccountFile("fuel.csv");
            installed.WriteAccountFile(Path.Combine("Assets", "crew.csv"), "Crew ID;Name;ID Number;GSM Number;Role", "AB1;Anna Berg;ID-7;+45 1111;CMD", "JL2;Jonas Lind;ID-8;+45 2222;FO");
            var controller = new CFlightDataController(installed.Installation.User, "8.0", false) { DisableMainCalulation = true };
            var flight = installed.Flight();
            // Replaces whatever aircraft installed.Flight() carries with the state of the aircraft
            // built above, so the seats come from its two crew roles.
            flight.AircraftState = LoadedAircraft().CreateStateObject();
            controller.FlightSpec = flight;
            return controller;
        }

        // One line per crew seat, grouped as pilots and cabin attendants, offering the account's crew; a member
        // picked for a second seat leaves the first, and an unknown ID is a custom crew member.
        [Fact]
        public void CrewSeatsOfferTheAccountsCrewOnce()
        {
            using (var installed = new InstalledFlight())
            {
                var controller = Controller(installed);
                var model = new CrewViewModel(controller);

                Assert.Equal(new[] { "Pilots", "Cabin attendants" }, model.Items.Select(i => i.Group));
                Assert.Equal(new[] { "AB1", "JL2" }, model.Items[0].AvailableCrew.Select(c => c.CrewMemberID));
                // Picking a known ID on the pilot seat makes that crew member the controller's
                // PIC.
                model.Items[0].CrewMemberId = "AB1";
                Assert.Equal("Anna Berg", controller.PIC.FullName);
                // Picking the same ID on the cabin seat takes the member off the pilot seat and
                // clears the PIC, so a member holds at most one seat.
                model.Items[1].CrewMemberId = "AB1";
                Assert.Null(model.Items[0].SelectedCrewMember);
                Assert.Null(controller.PIC);
                // "XY9" is not in crew.csv, so the seat keeps it as a custom crew member.
                model.Items[0].CrewMemberId = "XY9";
                Assert.True(model.Items[0].IsCustomCrew);
            }
        }

        // A crew load that failed for one aircraft (its data set folder holds no crew) does not empty the seats of
        // the next: once the flight changes to an aircraft of the account, its seats offer the account's crew.
        [Fact]
        public void CrewSeatsOfferTheCrewAgainAfterAFailedLoad()
        {
            using (var installed = new InstalledFlight())
            {
                var controller = Controller(installed);
                var custom = LoadedAircraft();
                // Points the aircraft at a "NoCrew" folder under the account path, which this test
                // never fills with crew data, so the crew load for it finds no one.
                custom.CustomDataSetFolder = Path.Combine(installed.Installation.AccountPath, "NoCrew");
                controller.FlightSpec.AircraftState = custom.CreateStateObject();
                var model = new CrewViewModel(controller);
                Assert.Empty(model.Items[0].AvailableCrew);

                // The model is told about the aircraft change only through Update with
                // FlightSpecificationChangedEvent. After that it reloads the crew for the
                // account's aircraft.
                controller.FlightSpec.AircraftState = LoadedAircraft().CreateStateObject();
                model.Update(controller, CFlightDataController.FlightSpecificationChangedEvent);
                Assert.Equal(new[] { "AB1", "JL2" }, model.Items[0].AvailableCrew.Select(c => c.CrewMemberID));
            }
        }

        // The load sheet of a calculated flight is a PDF in the user's output folder, which the controller
        // then offers for upload.
        [Fact]
        public void TheLoadSheetOfACalculatedFlightIsAPDF()
        {
            using (var installed = new InstalledFlight())
            {
                var controller = Controller(installed);
                var flight = controller.FlightSpec;
                flight.FLTNumber = "SK123";
                flight.ATCTypeOfFlight = new EATCTypeOfFlight("S");
                // A custom route from FFM along UL975 to TABUM, calculated into the flight log
                // that the load sheet is built from. rmk18.csv is written before the calculation.
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                installed.WriteAccountFile(Path.Combine("Assets", "rmk18.csv"));
                controller.FlightLog = CalculatedFlight.Calculate(flight, route);

                // the envelope chart's image, as the envelope view hands it on
                var chart = new MemoryStream();
                // A 40 x 46 pixel PNG is written into the memory stream as the envelope chart's
                // image.
                using (var image = new System.Drawing.Bitmap(40, 46)) image.Save(chart, System.Drawing.Imaging.ImageFormat.Png);
                // Save leaves the stream at its end, so it is rewound for the creator to read the
                // image from its first byte.
                chart.Position = 0;
                new LoadSheetCreator(controller, controller.FlightLog, chart).ExportToPdf();

                Assert.True(controller.LoadSheetCreated);
                // A PDF file starts with the bytes "%PDF", which is enough to tell the export
                // produced a PDF and not some other file.
                Assert.StartsWith("%PDF", File.ReadAllText(controller.LoadSheetFilePath));
                // The load sheet lies in the user's output folder, so the test deletes it itself.
                File.Delete(controller.LoadSheetFilePath);
            }
        }
    }
}
