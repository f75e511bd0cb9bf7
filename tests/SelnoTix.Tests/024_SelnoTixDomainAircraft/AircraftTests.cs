using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using ASConfiguration;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.Aircraft.Exceptions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Time;
using Xunit;

namespace SelnoTix.Tests.DomainAircraft
{
    [Collection(Installation.Collection)]
    public class AircraftTests
    {
        /// <summary>
        /// An AC6 file of two 1000-byte records: name and tail number in the first, ATC ident and
        /// aircraft type in the second.
        /// </summary>
        private static void WriteAC6(string folder, string fileName, string name, string tail, string type)
        {
            var first = new byte[1000];
            var second = new byte[1000];
            Encoding.ASCII.GetBytes(name).CopyTo(first, 99);
            Encoding.ASCII.GetBytes(tail).CopyTo(first, 212);
            Encoding.ASCII.GetBytes(tail.Replace("-", "")).CopyTo(second, 0);
            Encoding.ASCII.GetBytes(type).CopyTo(second, 9);
            File.WriteAllBytes(Path.Combine(folder, fileName + ".ac6"), first.Concat(second).ToArray());
        }

        // The user's aircraft manager reads the AC6 files of the account's Assets folder.
        [Fact]
        public void AircraftManagerReadsTheAccountsAC6Files()
        {
            using (var installation = new Installation())
            {
                string assets = Path.Combine(installation.AccountPath, "Assets");
                Directory.CreateDirectory(assets);
                WriteAC6(assets, "B737", "Boeing 737-800", "OY-KAA", "B738");
                WriteAC6(assets, "A320", "Airbus A320", "OY-KAB", "A320");
                File.WriteAllText(Path.Combine(assets, "notes.txt"), "not an aircraft");

                IMAircraftRepository repository = EApplication.DefaultUserInstance.AircraftManager.GetAircraftRepository(true);
                Assert.Equal(new[] { "A320", "B737" }, repository.GetAllAircrafts().Select(a => a.Name).OrderBy(n => n));
                var boeing = Assert.IsType<EAC6Aircraft>(repository.GetAircraft("B737"));
                Assert.Equal("OY-KAA", boeing.TailNumber);
                Assert.Equal("B738", boeing.ATCInfo.TypeOfAircraft);
                Assert.Equal("OYKAA", boeing.ATCInfo.Ident);
                Assert.Equal("Boeing 737-800", boeing.Type.Model);
                Assert.Equal(assets, boeing.Directory);
                Assert.Equal(2000, boeing.AC6Data.Length);
                Assert.Equal("A320", repository.GetAircraftByTailNumber("oy-kab").Name);
                Assert.Single(repository.SearchForAircraft("7"));

                Directory.Delete(assets, true);
                Assert.Throws<ASAircraftAC6FolderNotFound>(() => EApplication.DefaultUserInstance.AircraftManager.GetAircraftRepository(true).GetAllAircrafts());
            }
        }

        // An aircraft is identified by its name; taxi fuel is the burn rate times the time.
        [Fact]
        public void AircraftIdentityAndTaxiFuel()
        {
            var aircraft = new EAircraft() { Name = "B737" };
            Assert.Equal("B737", aircraft.GetIdentifier());
            Assert.Equal(new EAircraft() { Name = "B737" }, aircraft);
            var type = (EAircraftType)aircraft.Type;
            type.TaxiBurnRatePerMin = ASMass.Create<Kilogram>(12);
            Assert.Equal(120, type.CalculateTaxiFuel(ASTime.Create<Minute>(10)).In<Kilogram>(), 6);
            Assert.Empty(aircraft.GetEtopsCertificates());
        }

        // The capacities of a structure are the sums over its tanks and compartments.
        [Fact]
        public void StructureCapacities()
        {
            var specification = new EStructureSpecification();
            specification.AddFuelTankSpecification(new EFuelTankSpecification() { MaxCapacity = ASMass.Create<Kilogram>(4000) });
            specification.AddFuelTankSpecification(new EFuelTankSpecification() { MaxCapacity = ASMass.Create<Kilogram>(2500) });
            specification.AddPaxSpecification(new EPaxCompartmentSpecification() { NumberOfSeats = 12 });
            specification.AddPaxSpecification(new EPaxCompartmentSpecification() { NumberOfSeats = 150 });
            specification.AddCargoSpecification(new ECargoCompartmentSpecification() { MaxCargoWeight = ASMass.Create<Kilogram>(900) });
            Assert.Equal(6500, specification.MaximumFuelCapacity().In<Kilogram>(), 6);
            Assert.Equal(162, specification.MaximumPaxCapacity());
            Assert.Equal(900, specification.MaximumCargoCapacity().In<Kilogram>(), 6);
        }

        // A state of the aircraft takes fuel and passengers through its load
        // strategies; its weight is the sum of what it holds.
        [Fact]
        public void StateTakesFuelAndPassengers()
        {
            IEAircraftState state = new EFBOAircraft().CreateStateObject();
            state.Structure.FuelTankList.SetFuel(ASMass.Create<Kilogram>(5000));
            Assert.Equal(5000, state.CalculateTotalWeight().In<Kilogram>(), 0);
            Assert.True(state.Structure.PaxCompartmentList.AddPax(3, PaxTypes.Male));
            Assert.Equal(3, state.Structure.PaxCompartmentList.TotalNumberOfPax());
            state.Structure.FuelTankList.SetFuel(ASMass.Create<Kilogram>(1000));
            Assert.Equal(1000, state.CalculateTotalWeight().In<Kilogram>(), 0);
        }

        /// <summary>
        /// A state of an aircraft with two 5000 kg tanks filled in turn (ballast tanks if asked) and two pax compartments
        /// of three seats, loaded by the given pax strategy inside an envelope from 0 to 5000 kg.
        /// </summary>
        private static IEAircraftState TwoTankState(PaxLoadStrategyType paxStrategy, bool ballast = false)
        {
            var aircraft = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft();
            var type = (EAircraftType)aircraft.Type;
            var profile = type.ConfigurationList.First();
            profile.PaxLoadStrategy = paxStrategy;
            profile.StructureSpecification.FuelTankSpecifications = new List<EFuelTankSpecification>
            {
                new EFuelTankSpecification { MaxCapacity = ASMass.Create<Kilogram>(5000), Priority = 1, BallastTank = ballast },
                new EFuelTankSpecification { MaxCapacity = ASMass.Create<Kilogram>(5000), Priority = 2, BallastTank = ballast }
            };
            profile.StructureSpecification.PaxCompartmentSpecifications = new List<EPaxCompartmentSpecification>
            {
                new EPaxCompartmentSpecification { NumberOfSeats = 3, Priority = 1 },
                new EPaxCompartmentSpecification { NumberOfSeats = 3, Priority = 2 }
            };
            var outline = new ASPolyline();
            foreach (var corner in new[] { new ASPoint(10, 0), new ASPoint(30, 0), new ASPoint(30, 5000), new ASPoint(10, 5000) })
                outline.AddPoint(corner);
            type.Envelope = new EAircraftEnvelope(new ASPolygon(outline), new List<ASPoint>(), new List<ASPoint>(), new Kilogram());
            return aircraft.CreateStateObject();
        }

        // Fuel added goes on top of what the tanks hold, in tank order; more than their room is refused.
        [Fact]
        public void AddedFuelGoesOnTopOfTheTanksFuel()
        {
            var tanks = TwoTankState(PaxLoadStrategyType.Sequential).Structure.FuelTankList;
            tanks.SetFuel(ASMass.Create<Kilogram>(2000));
            Assert.True(tanks.AddFuel(ASMass.Create<Kilogram>(4000)));
            Assert.Equal(new[] { 5000.0, 1000.0 }, ((EFuelTankList)tanks).Select(t => Math.Round(t.CurrentFuelAmount.In<Kilogram>())));
            Assert.False(tanks.AddFuel(ASMass.Create<Kilogram>(4500)));
            Assert.Equal(10000, tanks.TotalFuelWeight().In<Kilogram>(), 0);
        }

        // Ballast set again replaces the tanks' ballast; a tank that holds fuel is filled up to its capacity, and
        // only what does not fit is left over.
        [Fact]
        public void BallastSetAgainAndTankFillingReplaceWhatTheTanksHold()
        {
            var ballastTanks = TwoTankState(PaxLoadStrategyType.Sequential, ballast: true).Structure.FuelTankList;
            ballastTanks.SetBallastFuel(ASMass.Create<Kilogram>(7000));
            ballastTanks.SetBallastFuel(ASMass.Create<Kilogram>(7000));
            Assert.Equal(7000, ballastTanks.TotalBallastWeight().In<Kilogram>(), 0);

            var tanks = (EFuelTankList)TwoTankState(PaxLoadStrategyType.Sequential).Structure.FuelTankList;
            tanks.SetFuel(ASMass.Create<Kilogram>(3000));
            var first = tanks.First();
            Assert.Equal(5000, first.Fill(ASMass.Create<Kilogram>(10000), first).In<Kilogram>(), 0);
            Assert.Equal(5000, first.CurrentFuelAmount.In<Kilogram>(), 0);
        }

        // A crew compartment takes a member for each of its roles, and all crew can be removed again.
        [Fact]
        public void CrewCompartmentTakesAMemberForEachRoleAndIsEmptiedAgain()
        {
            var aircraft = new EFBOAircraft();
            var deck = new ECrewCompartmentSpecification();
            deck.CrewRoles.Add(new SelnoTix.Domain.Crew.ECrewRole { Name = "Commander", Type = CrewType.Pilot, Weight = ASMass.Create<Kilogram>(85) });
            deck.CrewRoles.Add(new SelnoTix.Domain.Crew.ECrewRole { Name = "First officer", Type = CrewType.FirstOfficer, Weight = ASMass.Create<Kilogram>(80) });
            ((EAircraftType)aircraft.Type).ConfigurationList.First().StructureSpecification.CrewCompartmentSpecifications = new List<ECrewCompartmentSpecification> { deck };
            var crew = aircraft.CreateStateObject().Structure.CrewCompartmentList;

            crew.AddCrewByType(new SelnoTix.Domain.Crew.ECrewMember { CrewMemberID = "AB1" }, CrewType.Pilot);
            crew.AddCrewByType(new SelnoTix.Domain.Crew.ECrewMember { CrewMemberID = "JL2" }, CrewType.FirstOfficer);
            Assert.Equal(165, crew.TotalWeight.In<Kilogram>(), 0);
            crew.RemoveAllCrew();
            Assert.Equal(0, crew.NumberOfCrew());
        }

        // The best-CG strategy seats passengers of the default type in the adult loads the compartments
        // start with, as the sequential one does; more than the free seats is refused.
        [Fact]
        public void BestCGStrategySeatsDefaultPassengers()
        {
            var pax = TwoTankState(PaxLoadStrategyType.BestCG).Structure.PaxCompartmentList;
            // (bounded: a strategy that takes none of them never returns)
            var added = System.Threading.Tasks.Task.Run(() => pax.AddPax(4, PaxTypes.Default));
            Assert.True(added.Wait(10000) && added.Result);
            Assert.Equal(4, pax.TotalNumberOfPax());
            Assert.False(pax.AddPax(3, PaxTypes.Default));
            Assert.Equal(6, pax.TotalNumberOfPax());
        }

        // The CG envelope in a weight unit; at a weight, its middle is the best CG and its
        // width the room around it; a weight outside gives NaN.
        [Fact]
        public void EnvelopeGivesBestCGAndWidth()
        {
            var outline = new ASPolyline();
            foreach (var corner in new[] { new ASPoint(10, 1000), new ASPoint(30, 1000), new ASPoint(30, 5000), new ASPoint(10, 5000) })
                outline.AddPoint(corner);
            var envelope = new EAircraftEnvelope(new ASPolygon(outline), new List<ASPoint>(), new List<ASPoint>(), new Kilogram());

            Assert.Equal(20, envelope.GetBestCG(ASMass.Create<Kilogram>(3000)), 6);
            Assert.Equal(20, envelope.GetEnvelopeWidth(ASMass.Create<Kilogram>(3000)), 6);
            Assert.True(double.IsNaN(envelope.GetBestCG(ASMass.Create<Kilogram>(9000))));
            Assert.Equal(1000 / 0.45359237, envelope.GetEnvelopeShape(new Pound()).ComputeBoundingBox.LowLeft.Pos2D.Y, 3);

            envelope.MassAndBalanceReferencePosition = 20;
            envelope.MassAndBalanceIndex = 50;
            Assert.Equal(10, envelope.ConvertToIndexedValue(25), 6);
            Assert.ThrowsAny<ASAircraftException>(() => new EAircraftEnvelope().GetEnvelopeShape(new Kilogram()));
        }

        // Performance between two stored flight levels is interpolated; climb data also between
        // weights; a weight that is not stored is refused for other profiles.
        [Fact]
        public void PerformanceIsInterpolated()
        {
            ASMass weight = ASMass.Create<Kilogram>(60000);
            var descent = new EAircraftDescendProfile(new Dictionary<ASMass, Dictionary<ASISAPoint, EDescendPerformance>>
            {
                { weight, new Dictionary<ASISAPoint, EDescendPerformance>
                    {
                        { new ASISAPoint(new ASFeetFlightLevel(100), 0), Descent(100, 10, 30) },
                        { new ASISAPoint(new ASFeetFlightLevel(300), 0), Descent(300, 20, 90) }
                    } }
            });
            var at200 = (EDescendPerformance)descent.GetPerformanceData(weight, new ASISAPoint(new ASFeetFlightLevel(200), 0));
            Assert.Equal(200, at200.DescendFuel.In<Kilogram>(), 3);
            Assert.Equal(15, at200.DescendTime.In<Minute>(), 3);
            Assert.Equal(60, at200.DistanceCovered.In<NauticalMile>(), 3);
            Assert.Throws<ASAircraftConstraintException>(() => descent.GetPerformanceData(ASMass.Create<Kilogram>(1), new ASISAPoint(new ASFeetFlightLevel(200), 0)));
            Assert.Throws<ASAircraftConstraintException>(() => descent.GetPerformanceData(weight, new ASISAPoint(new ASFeetFlightLevel(400), 0)));
        }

        // A point set written by the aircraft serializer and read back keeps its levels and deviations.
        [Fact]
        public void ISAPointSetKeepsItsPointsWhenSerialized()
        {
            var points = new ISAPointSet();
            points.AddFlightLevel(new ASFeetFlightLevel(350));
            points.AddISADeriviation(10);
            var serializer = new YAXLib.YAXSerializer(typeof(ISAPointSet));
            var read = (ISAPointSet)serializer.Deserialize(serializer.Serialize(points));
            Assert.True(read.containsValue(new ASISAPoint(new ASFeetFlightLevel(350), 10)));
            Assert.Equal(2, read.Count());
        }

        private static EDescendPerformance Descent(double fuel, double minutes, double miles)
        {
            return new EDescendPerformance() { DescendFuel = ASMass.Create<Kilogram>(fuel), DescendTime = ASTime.Create<Minute>(minutes), DistanceCovered = ASLength.Create<NauticalMile>(miles) };
        }

        // Aircraft errors carry their severity.
        [Fact]
        public void AircraftErrors()
        {
            var error = new ASAircraftDataLoadException("Error loading aircraft data", new IOException());
            Assert.Equal(SelnoTix.Utility.ASErrorHandling.SeverityLevel.WARNING, error.SeverityLevel);
            Assert.IsType<IOException>(error.InnerException);
        }
    }
}
