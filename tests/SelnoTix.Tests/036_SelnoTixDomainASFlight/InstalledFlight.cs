using System;
using System.IO;
using System.Linq;
using SelnoTix.Business.Configuration;
using PPSStamDataFields = SelnoTix.Business.Configuration.Providers.PPSStamDataProvider.PPSStamDataFields;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// An installed user as a program of the suite starts it: the installation (registry, account EDDF) over the NAV2
    /// data set of <see cref="Nav2"/>, the web configuration of the stand-in back-end, the legacy application instance
    /// set as the shell sets it; flights EDDF-EDDM at a time inside the data set. Removed again on Dispose.
    /// </summary>
    internal sealed class InstalledFlight : IDisposable
    {
        public readonly Installation Installation;

        public InstalledFlight()
        {
            Installation = Nav2.Install();
            // the company's files of the account: corporate settings with the printer layouts and the risk assessment
            // login only (the back end knows no user of the test), PPS station data all zero
            string configuration = Directory.CreateDirectory(Path.Combine(Installation.AccountPath, "Configuration")).FullName;
            File.WriteAllText(Path.Combine(configuration, "CorporateSettings.xml"), "<CorporateSettings><SettingsDivision Name=\"Printing\">" +
                string.Concat(new[] { "Portrait", "Landscape", "PriceOffer" }.Select(p => $"<Setting Key=\"{p}:FontSize\" Value=\"10\"/><Setting Key=\"{p}:MarginLeft\" Value=\"4\"/>" +
                    $"<Setting Key=\"{p}:PageLengthLines\" Value=\"66\"/><Setting Key=\"{p}:PageWidthChar\" Value=\"80\"/>")) + "</SettingsDivision>" +
                "<SettingsDivision Name=\"RiskAssessment\"><Setting Key=\"User\" Value=\"ops\"/><Setting Key=\"Password\" Value=\"secret\"/></SettingsDivision></CorporateSettings>");
            Directory.CreateDirectory(Path.Combine(Installation.AccountPath, "FlightPlanDataset"));
            // no additional airport data (008's aptdata.csv and addinfo.csv, header only)
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(Installation.AccountPath, "AirportData")).FullName, "aptdata.csv"),
                "ICAO;SID;STAR;CAT;X;Y;SIDSTARINATC;COMMENT\r\n");
            File.WriteAllText(Path.Combine(Installation.AccountPath, "addinfo.csv"), "ICAO;F1;T1;F2;T2;F3;T3;F4;T4;F5;T5\r\n");
            // no dry operating index rows (index.csv, header only)
            File.WriteAllText(Path.Combine(Installation.AccountPath, "index.csv"), "TYPE;TAIL;UNIT;REF;DIV;ADD\r\n");
            // one aircraft (024's AC6 file): B737, OY-KAA, type B738
            string assets = Directory.CreateDirectory(Path.Combine(Installation.AccountPath, "Assets")).FullName;
            var ac6 = new byte[2000];
            System.Text.Encoding.ASCII.GetBytes("Boeing 737-800").CopyTo(ac6, 99);
            System.Text.Encoding.ASCII.GetBytes("OY-KAA").CopyTo(ac6, 212);
            System.Text.Encoding.ASCII.GetBytes("OYKAA").CopyTo(ac6, 1000);
            System.Text.Encoding.ASCII.GetBytes("B738").CopyTo(ac6, 1009);
            File.WriteAllBytes(Path.Combine(assets, "B737.ac6"), ac6);
            var fields = Enumerable.Repeat("0", (int)PPSStamDataFields.ReferenceAirport + 1).ToArray();
            File.WriteAllText(Path.Combine(configuration, "ppsstam.dat"),
                string.Join("\r\n", fields.Select((f, i) => (f, i)).GroupBy(x => x.i / 10).Select(g => string.Join(",", g.Select(x => x.f)))));
            // as the shell starts (113 App.xaml.cs, Bootstrapper.InitializeDomainServiceLocators)
            SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
            SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteControllerFactoryLocator.ControllerFactory = new SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteControllerFactory();
            SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper.FlightRouteHelperLocator.Helper = new SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper.FlightRouteHelper();
            SelnoTix.Domain.ASFlight.MainLogDataHelper.MainLogDataHelperLocator.MainLogDataHelper = new SelnoTix.Domain.ASFlight.MainLogDataHelper.MainLogDataHelper();
            SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper = new SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.PPSEXECalculationDataHelper();
            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(Installation.SharedPath), StandIn.Url("WebConfigurations"),
                Directory.CreateDirectory(Path.Combine(Installation.SharedPath, "cache"))));
        }

        public string AccountPath => Installation.AccountPath;

        public void WriteAccountFile(string name, params string[] lines)
        {
            File.WriteAllLines(Path.Combine(AccountPath, name), lines);
        }

        public SelnoTix.NavigationDatabase.Interfaces.IAirport Airport(string icao)
        {
            return AirportManager.GetInstance(Nav2.ValidTime, Installation.User).GetAirportByICAO(icao);
        }

        /// <summary>
        /// The account's aircraft B737 (type B738) with the type's performance that the AC6 file of 024 does not carry:
        /// cruise profiles 1 (LRC, the default, weight limit 180000 lb up to FL410) and 2 (M78).
        /// </summary>
        public SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEAircraft Aircraft()
        {
            var aircraft = ASConfiguration.EApplication.DefaultUserInstance.AircraftManager.GetAircraftRepository().GetAircraft("B737");
            var type = (SelnoTix.Domain.Aircraft.EAircraftType)aircraft.Type;
            if (!type.CruiseProfileList.Any())
            {
                var levels = new SelnoTix.Domain.Aircraft.ISAPointSet();
                levels.AddFlightLevel(new SelnoTix.Utility.ASUnits.Pressure.ASFeetFlightLevel(410));
                var limits = new SelnoTix.Domain.Aircraft.EWeightLimitationList { ISAPointSet = levels };
                limits.AddWeightLimit(levels.CreateISAPointList().Single(), SelnoTix.Utility.ASUnits.ASMass.ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(180000));
                type.CruiseProfileList.Add(new SelnoTix.Domain.Aircraft.EAircraftNonIndexedCruiseProfile { Id = 1, Name = "LRC", IsDefault = true, WeightLimits = limits });
                type.CruiseProfileList.Add(new SelnoTix.Domain.Aircraft.EAircraftNonIndexedCruiseProfile { Id = 2, Name = "M78", WeightLimits = limits });
            }
            return aircraft;
        }

        /// <summary>A new flight EDDF-EDDM departing at <see cref="Nav2.ValidTime"/>.</summary>
        public EFlightSpecification Flight()
        {
            var flight = new EFlightSpecification(Installation.User, Guid.Empty);
            flight.DepartureTime = Nav2.ValidTime;
            flight.DepartureAirport = Airport("EDDF");
            flight.DestinationAirport = Airport("EDDM");
            return flight;
        }

        public void Dispose()
        {
            var user = Installation.User;
            Config.ResetUserConfiguration(new User(user.UserNameString, user.Password, new Account("EDDF")));
            Installation.Dispose();
        }
    }
}
