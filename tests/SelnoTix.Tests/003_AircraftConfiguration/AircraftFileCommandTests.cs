using System.IO;
using System.Linq;
using AircraftConfiguration.DataAccess;
using AircraftConfiguration.ViewModels;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.AircraftConfiguration
{
    [Collection(Installation.Collection)]
    public class AircraftFileCommandTests
    {
        // J3-J6: editing (in the stand-alone editor), copying, renaming and deleting an aircraft file need the editor
        // right (ScpuEditor), which the user rights manager (028) grants to nobody, so the commands stay disabled and
        // the file stays.
        [Fact]
        public void FileCommandsNeedTheEditorRight()
        {
            using (var installation = new Installation())
            {
                string assets = Path.Combine(installation.AccountPath, "Assets");
                Directory.CreateDirectory(assets);
                File.WriteAllBytes(Path.Combine(assets, "B737.ac6"), new byte[2000]);
                var viewModel = new AircraftConfigurationViewModel(new DataAccessManager(new DataProvider(installation.User)));
                viewModel.BuildUpViewModel();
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
