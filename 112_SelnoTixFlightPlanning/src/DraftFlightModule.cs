/*
 * Opens a saved draft flight. Constructing the module shows a file dialog at once, so creation
 * waits on the user's choice. The chosen file is loaded through MLoadFlightplanCommand and shown
 * in a flight view with its view model, metadata and ribbon. On cancel, or when the load yields no
 * EFlightSpecification, nothing is assigned. Load failures are shown in a message box and logged,
 * not thrown.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.DraftFlight;
using SelnoTix.Domain.DraftFlight.Entity;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using Infrastructure.BaseClasses;
using Microsoft.Win32;
using System;
using System.Windows;
using System.Windows.Input;

namespace SelnoTix.FlightPlanning
{
    public class DraftFlightModule : BaseUserDependentModule
    {
        private ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(DraftFlightModule));

        public DraftFlightModule(IModuleSpecification specification, IUser user) : base(specification, user)
        {
            AssociatedUser = user;
            OpenDraftFlightModule();
        }

        public void OpenDraftFlightModule()
        {
            var dialog = new OpenFileDialog();
            dialog.DefaultExt = ".fplx";
            dialog.Filter = "PPS Draft Flights|*.fplx";
            dialog.Title = Strings.DraftFlightModule_OpenDialogTitle;
            // ShowDialog returns a nullable bool, and only an explicit true means a file was
            // chosen.
            bool? result = dialog.ShowDialog();
            if (result == true)
            {
                // The finally block clears the wait cursor however the load ends.
                Mouse.OverrideCursor = Cursors.Wait;
                try
                {
                    EDraftFlightMetaData metaData;
                    var flight = new MLoadFlightplanCommand(AssociatedUser, dialog.FileName).Execute(out metaData) as EFlightSpecification;
                    if (flight != null)
                    {
                        flight.ApplicationVersion = ModuleSpecification.PPS8ProgramVersion;
                        Content = new FlightView();
                        var viewModel = new FlightViewModel(this, flight);
                        viewModel.SetDraftFlightMetaData(metaData);
                        Content.DataContext = viewModel;
                        RibbonContent = viewModel.RibbonItems;
                        RibbonContextTitle = "Flight Planning";
                    }
                }
                catch (Exception ex)
                {
                    // The cursor is also cleared here so the message box does not appear under the
                    // wait cursor.
                    Mouse.OverrideCursor = null;
                    Microsoft.Windows.Controls.MessageBox.Show(ErrorStrings.WARN_OPEN_DRAFTFLIGHT_FAILURE, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                    s_Log.Warning(ErrorStrings.WARN_OPEN_DRAFTFLIGHT_FAILURE, ex);
                }
                finally
                {
                    Mouse.OverrideCursor = null;
                }
            }
        }
    }
}
