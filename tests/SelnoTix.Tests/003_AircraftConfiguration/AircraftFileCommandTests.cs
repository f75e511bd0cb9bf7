using System.IO;
using System.Linq;
using AircraftConfiguration.DataAccess;
using AircraftConfiguration.ViewModels;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.AircraftConfiguration
{
    [Collection(Installation.Collection)]
    public class AircraftFileCommandTests
    {
        private static AircraftConfigurationViewModel ListedAircraft(Installation installation, out string assets)
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(StandIn.Url("CrewBriefingUserService"));
            assets = Path.Combine(installation.AccountPath, "Assets");
            Directory.CreateDirectory(assets);
            File.WriteAllBytes(Path.Combine(assets, "B737.ac6"), new byte[2000]);
            var viewModel = new AircraftConfigurationViewModel(new DataAccessManager(new DataProvider(installation.User)));
            viewModel.BuildUpViewModel();
            return viewModel;
        }

        // An administrator (the user service's admin right gives the editor right, ScpuEditor) may edit, copy,
        // rename and delete; copying opens the copy dialog, whose copy waits for a new name. (The file operations ask
        // with WPF message boxes, which don't run here.)
        [Fact]
        public void AnAdministratorMayChangeAircraftFiles()
        {
            using (var installation = new Installation(userName: "admin1", password: "secret2"))
            {
                var viewModel = ListedAircraft(installation, out _);
                var item = viewModel.DataItems.Single();

                Assert.True(viewModel.EditAircraftCommand.CanExecute(item));
                Assert.True(viewModel.RenameAircraftCommand.CanExecute(item));
                Assert.True(viewModel.DeleteAircraftCommand.CanExecute(item));
                viewModel.CopyAircraftCommand.Execute(item);
                var copy = viewModel.AircraftConfigurationCopyViewModel;
                Assert.True(copy.Show);
                Assert.Equal("B737", copy.OriginalAircraftName);
                Assert.False(copy.CopyCommand.CanExecute(null));
                copy.NewAircraftName = "B738";
                Assert.True(copy.CopyCommand.CanExecute(null));
            }
        }

        // A user without the administrator's right may not edit, copy, rename or delete: the commands stay
        // disabled and the file stays.
        [Fact]
        public void FileCommandsNeedTheEditorRight()
        {
            using (var installation = new Installation())
            {
                var viewModel = ListedAircraft(installation, out string assets);
                var item = viewModel.DataItems.Single();

                Assert.False(viewModel.EditAircraftCommand.CanExecute(item));
                Assert.False(viewModel.CopyAircraftCommand.CanExecute(item));
                Assert.False(viewModel.RenameAircraftCommand.CanExecute(item));
                Assert.False(viewModel.DeleteAircraftCommand.CanExecute(item));
                viewModel.DeleteAircraftCommand.Execute(item);
                Assert.Null(viewModel.AircraftConfigurationDeleteViewModel);
                Assert.True(File.Exists(Path.Combine(assets, "B737.ac6")));
            }
        }
    }
}
