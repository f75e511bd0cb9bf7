/*
 * Opens the reclearance status view model on a flight specification for the installed user with an
 * empty Guid and runs its Cancel command. The collection attribute keeps it apart from other
 * installation tests.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.UIUtilities.ASReclearanceStatusDialog;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    [Collection(Installation.Collection)]
    public class ReclearanceStatusDialogTests
    {
        // The reclearance dialog's Cancel empties the typed fuel and flight level and hides the dialog.
        [Fact]
        public void CancelClearsTheTypedValuesAndHidesTheDialog()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = new EFlightSpecification(installed.Installation.User, Guid.Empty);
                var dialog = new ReclearanceStatusDialogViewModel(flight) { Show = true, RemainingFuel = "5400", CurrentFlightlevel = "350" };

                Assert.True(dialog.CancelCommand.CanExecute(null));
                dialog.CancelCommand.Execute(null);

                Assert.False(dialog.Show);
                Assert.Null(dialog.RemainingFuel);
                Assert.Null(dialog.CurrentFlightlevel);
                // Cancel clears only the typed texts, and the flight specification stays the same
                // instance.
                Assert.Same(flight, dialog.FlightSpec);
            }
        }
    }
}
