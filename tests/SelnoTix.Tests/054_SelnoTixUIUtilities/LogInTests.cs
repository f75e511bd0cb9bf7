/*
 * Runs the log-in view model against the user of an installed flight, which InstalledFlight sets
 * up and removes on dispose. The collection attribute keeps this test from running in parallel
 * with other installation tests.
 */
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.UIUtilities.LogIn;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    [Collection(Installation.Collection)]
    public class LogInTests
    {
        // An installed user with the right password is logged in; a wrong password or a name too short to hold an account prefix is refused.
        [Fact]
        public void TheInstalledUserLogsInWithItsPassword()
        {
            using (var installed = new InstalledFlight())
            {
                bool loggedIn = false;
                var logIn = new LogInViewModel { AfterSuccessfullLogIn = () => loggedIn = true };
                string name = installed.Installation.User.UserName.UserName;
                Assert.Contains(name, logIn.AvailableUserNames);

                logIn.UserName = name.ToUpperInvariant();
                // A wrong password gives the general message and does not run the success
                // callback.
                logIn.Password = "wrong";
                logIn.CloseCommand.Execute(null);
                Assert.Equal("Invalid username or password. Please try again.", logIn.LogInError);
                Assert.False(loggedIn);

                logIn.UserName = "ab";
                // A two-letter name disables the command, yet a direct Execute still checks the
                // name and reports the name error.
                Assert.False(logIn.CloseCommand.CanExecute(null));
                logIn.Password = "wrong";
                logIn.CloseCommand.Execute(null);
                Assert.Equal("Invalid username. Please try again.", logIn.LogInError);

                // ShowLogIn is set so the test can see a successful log-in hide it again.
                logIn.ShowLogIn = true;
                logIn.UserName = name;
                logIn.Password = "secret1";
                logIn.CloseCommand.Execute(null);
                Assert.Null(logIn.LogInError);
                Assert.True(loggedIn);
                Assert.False(logIn.ShowLogIn);
                Assert.Equal(name, logIn.AssociatedUser.UserName.UserName);
            }
        }
    }
}
