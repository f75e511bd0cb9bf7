using System;
using System.IO;
using System.Linq;
using RouteImportExportUtility;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.RouteEditor;
using SelnoTix.RouteEditor.View;
using SelnoTix.RouteEditor.ViewModel.ATCRouteParser;
using SelnoTix.RouteEditor.ViewModel;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.ASUnits.Pressure;
using Xunit;
using static SelnoTix.Tests.DomainASRoute.RouteManagerTests;

namespace SelnoTix.Tests.RouteEditor
{
    [Collection(Installation.Collection)]
    public class RouteEditorTests
    {
        // Each route validated through 047's CompanyRoutesEditorManager (135's validator over the NAV2 data set);
        // the outcome and the cycle go back onto the grid row.
        [Fact]
        public void ValidatingRoutesMarksThemWithTheCycle()
        {
            using (var installation = Nav2.Install())
            {
                var navDataSet = NAVDataHelper.GetLatestValidNAV2DataSet(Nav2.ValidTime, true);
                var good = new RouteListViewItem { Name = "FRAMUC", DepartureAirport = "EDDF", DestinationAirport = "EDDM", ATCRoute = "ANEKI UL975 TABUM", InitialFlightlevel = new ASFeetFlightLevel(350) };
                var bad = new RouteListViewItem { Name = "FRAMUC2", DepartureAirport = "EDDF", DestinationAirport = "EDDM", ATCRoute = "ANEKI XQZ99 TABUM", InitialFlightlevel = new ASFeetFlightLevel(350) };

                new RouteValidator().ValidateRoutes(installation.User, new[] { good, bad }, navDataSet);

                Assert.True(good.IsValid);
                Assert.Null(good.LastValidatedErrorString);
                Assert.Equal(navDataSet.Name, good.LastValidatedWithNavCycle);
                Assert.False(bad.IsValid);
                Assert.Contains("XQZ99", bad.LastValidatedErrorString);
            }
        }

        // The edited route's ATC text resolved through 135 for the route's fields and its map line.
        [Fact]
        public void TheRouteTextResolvesIntoPointsOrItsError()
        {
            using (var installation = Nav2.Install())
            {
                var route = new RouteListViewItem { DepartureAirport = "EDDF", DestinationAirport = "EDDM", ATCRoute = "ANEKI UL975 TABUM", InitialFlightlevel = new ASFeetFlightLevel(350) };
                var result = RouteEditorATCRouteParser.ParseRoute(installation.User, route);
                Assert.True(result.IsSuccess, result.Error);
                Assert.Equal(new[] { "EDDF", "ANEKI", "TABUM", "EDDM" }, result.ResolvedAtcRoute.Route.Select(p => p.Identifier));

                route.ATCRoute = "ANEKI XQZ99 TABUM";
                result = RouteEditorATCRouteParser.ParseRoute(installation.User, route);
                Assert.False(result.IsSuccess);
                Assert.Contains("XQZ99", result.Error);
            }
        }

        // A company's first route is added to its empty route list, valid from the NAV cycle's start.
        [Fact]
        public void TheFirstRouteIsAddedToAnEmptyRouteList()
        {
            using (Nav2.Install())
            {
                var navDataSet = NAVDataHelper.GetLatestValidNAV2DataSet(Nav2.ValidTime, true);
                var route = new RouteListViewItem { Name = "FRAMUC", DepartureAirport = "EDDF", DestinationAirport = "EDDM", ATCRoute = "ANEKI UL975 TABUM" };
                var added = CSVFileRouteDataSaver.AddCurrentRouteToList(new RouteListViewItem[0], route, navDataSet).Single();
                Assert.Same(route, added);
                Assert.Equal(navDataSet.ValidFrom, added.ValidFromDate);
            }
        }

        // The route filters of the grid: valid routes are those validated with the chosen NAV cycle,
        // routes to validate are the invalid ones and those validated with another cycle.
        [Fact]
        public void RouteFiltersSplitRoutesByTheChosenNavCycle()
        {
            var validNow = new RouteListViewItem { DepartureAirport = "EKCH", IsValid = true, LastValidatedWithNavCycle = "AIRAC 2612" };
            var validBefore = new RouteListViewItem { DepartureAirport = "EKCH", IsValid = true, LastValidatedWithNavCycle = "AIRAC 2611" };
            var invalid = new RouteListViewItem { DepartureAirport = "ESSA", IsValid = false, LastValidatedWithNavCycle = "AIRAC 2612" };
            var routes = new[] { validNow, validBefore, invalid };

            var factory = new RouteFilterDescriptorFactory();
            var keys = factory.CreateRouteFilterDescriptorKeys();
            Assert.Equal(new[] { "Valid routes", "Routes to validate", "All routes" }, keys);

            var valid = factory.GetFilterDescriptor(keys[0], "airac 2612");
            var toValidate = factory.GetFilterDescriptor(keys[1], "airac 2612");
            var all = factory.GetFilterDescriptor(keys[2], "airac 2612");

            Assert.Equal(new[] { validNow }, routes.Where(valid.SatisfiesFilter));
            Assert.Equal(new[] { validBefore, invalid }, routes.Where(toValidate.SatisfiesFilter));
            Assert.Equal(routes, routes.Where(all.SatisfiesFilter));
        }

        // An export specification's delimited fields moved up and down in the specification editor.
        [Fact]
        public void ExportFieldsMoveUpAndDown()
        {
            var specification = new ExportSpecification { FileFormat = FileFormats.Delimited };
            foreach (var name in new[] { "Adep", "Dest", "Route" })
            {
                specification.Fields.Add(new ImportExportSpecificationField { Id = specification.Fields.Count, FieldName = name, DestinationFieldName = name });
            }
            var viewModel = new ImportExportSpecificationViewModel(specification, null, new ImportExportSpecificationSettings());
            Assert.True(viewModel.CanChangeFieldOrder);

            viewModel.SelectedField = viewModel.Fields.Single(f => f.FieldName == "Route");
            viewModel.MoveFieldUpCommand.Execute(null);
            Assert.Equal(new[] { "Adep", "Route", "Dest" }, viewModel.Fields.Select(f => f.FieldName));
            Assert.True(viewModel.MoveFieldDownCommand.CanExecute(null));

            viewModel.SelectedField = viewModel.Fields.First();
            Assert.False(viewModel.MoveFieldUpCommand.CanExecute(null));
        }

        // Marked routes written with an export specification and read back with an import specification
        // made from that file.
        [Fact]
        public void ExportedRoutesImportWithASpecificationFromTheFile()
        {
            var file = Path.Combine(Path.GetTempPath(), "routes-" + Guid.NewGuid() + ".csv");
            try
            {
                var export = new ExportSpecification { FileFormat = FileFormats.Delimited, FieldDelimiter = FieldDelimiters.Semicolon, DateOrder = DateOrders.DayMonthYear, DateDelimiter = "." };
                foreach (var name in new[] { "Adep", "Dest", "Route", "Dist", "DOLF" })
                {
                    export.Fields.Add(new ImportExportSpecificationField { Id = export.Fields.Count, FieldName = name, DestinationFieldName = name });
                }
                Assert.Equal(string.Empty, ImportExportFieldHelper.ValidateFields(export.Fields, ImportExportType.Export, export.FileFormat));
                var route = new ClsRouteListItem { Adep = "EDDF", Dest = "EDDM", Route = "ANEKI UL975; TABUM", Dist = 163.5, DOLF = new DateTime(2026, 3, 1) };
                new RouteExportHandler().Export(file, export, new[] { route });
                Assert.Equal("\"EDDF\";\"EDDM\";\"ANEKI UL975; TABUM\";\"163.5\";\"01.03.2026\"", File.ReadAllLines(file)[1]);

                var import = new ImportSpecification();
                import.InitializeSpecificationFromDataFile(file);
                import.DateOrder = DateOrders.DayMonthYear;
                import.DateDelimiter = ".";
                var read = new RouteImportHandler().Import(file, import).Single();

                Assert.Equal(FieldDelimiters.Semicolon, import.FieldDelimiter);
                Assert.Equal("ANEKI UL975; TABUM", read.Route);
                Assert.Equal(163.5, read.Dist);
                Assert.Equal(route.DOLF, read.DOLF);
            }
            finally
            {
                File.Delete(file);
            }
        }

        // Edit in FastRouting: the editor writes the route's ini file into the FastRouting folder of the temp
        // communications folder and hands it to FastRouting in this process, its path written as FastRouting takes it
        // (with backslashes, as 137 hands it). FastRouting opens an ini file only from a folder named as a drive (the
        // README's temp folder in "C:"), and the test host's temp folder is none, so here FastRouting refuses the file,
        // naming the path that it was handed.
        [Fact]
        public void EditInFastRoutingHandsFastRoutingTheIniPathAsItTakesIt()
        {
            using (var flight = new SelnoTix.Tests.DomainASFlight.InstalledFlight())
            {
                var manager = new SelnoTix.RouteEditor.ViewModel.Fastrouting.FastroutingManager(NAVDataHelper.GetLatestValidNAV2DataSet(Nav2.ValidTime, true), flight.Installation.User);
                var route = new RouteListViewItem { DepartureAirport = "EDDF", DestinationAirport = "EDDM", ATCRoute = "FFM UL975 TABUM DCT MIQ", InitialFlightlevel = new ASFeetFlightLevel(350) };
                manager.EditRouteInFastRouting(route, flight.Aircraft());
                string ini = Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder.Path, "FastRouting", "Fastrouting.ini");
                Assert.Contains("ATCROUTE;FFM UL975 TABUM DCT MIQ", File.ReadAllLines(ini));
                Assert.Equal("Not a FastRouting ini file: " + ini.Replace('/', '\\'), manager.ErrorMessage);
            }
        }

        /// <summary>
        /// The route editor's own start (App.Application_Startup up to its window), in a domain with the editor's
        /// App.config, its back-end endpoints pointed at this run's stand-in.
        /// </summary>
        public class RouteEditorProgram : MarshalByRefObject
        {
            public RouteEditorProgram()
            {
                Assert.NotNull(typeof(SelnoTix.Domain.Configurations.EDomainSettings).Assembly);
                ASConfiguration.EApplication.StartApplication(RouteEditorManagerFactory.Instance);
                SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
                FlightRouteHelperLocator.Helper = new FlightRouteHelper();
                ConfigurationUtilities.ConfigurationHelper.ConfigInitialize();
                WebServiceFactoryFacade.RegisterTokenService();
                WebServiceFactoryFacade.RegisterWebConfigurationsService();
            }

            public string SaveAndLoad(string name)
            {
                var user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser;
                var route = new RouteListViewItem { Name = name, DepartureAirport = "EDDF", DestinationAirport = "EDDM", ATCRoute = "ANEKI UL975 TABUM", InitialFlightlevel = new ASFeetFlightLevel(350) };
                var result = new CSVFileRouteDataSaver(user).SaveRoutes(new[] { route });
                if (!result.IsSuccess)
                    return result.Error;
                var stored = new CSVFileRouteDataLoader(user).LoadRoutes().Single();
                return string.Join(";", stored.Name, stored.Adep, stored.Dest, stored.Route);
            }
        }

        // From the editor's start, the grid's routes saved to the account's company route file through 047 and read
        // back by the loader.
        [Fact]
        public void SavedRoutesLoadBackFromTheCompanyRouteFile()
        {
            using (var installation = Nav2.Install())
            {
                WithCompanyRouteFolder(installation, () =>
                {
                    var editor = (RouteEditorProgram)StandIn.ProgramDomain("138_SelnoTixRouteEditor", "SelnoTixRouteEditor.exe")
                        .CreateInstanceAndUnwrap(typeof(RouteEditorProgram).Assembly.FullName, typeof(RouteEditorProgram).FullName);
                    Assert.Equal("FRAMUC;EDDF;EDDM;ANEKI UL975 TABUM", editor.SaveAndLoad("FRAMUC"));
                });
            }
        }
    }
}
