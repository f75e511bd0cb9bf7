/*
 * Exposes the commands that a flight planning view binds to: chart viewing, draft calculation,
 * forced recalculation and route analysis. Every command reads its state from one shared
 * CFlightDataController. When the controller reports a changed flight specification or flight log,
 * each command is told to re-query whether it can run. The four chart commands build a briefing
 * document request, get PDFs from MBriefingDocumentManager, write them to the user's temp charts
 * folder and open them. Call Clean when the owner is discarded so the controller's events release
 * this object.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.BriefingDocument;
using SelnoTix.Domain.BriefingDocument.Entity;
using SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification;
using SelnoTix.Utility.ASErrorHandling;
using ASConfiguration;
using CErrorController;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using SelnoTix.Controller.FlightDataController;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Threading;

namespace SelnoTix.FlightPlanningViewBaseClasses
{
    public class FlightPlanningCommonCommands : INotifyPropertyChanged
    {
        /// <summary>
        /// The single source of flight state for every command. It is set once in the constructor
        /// and never replaced, so Clean unsubscribes from the same instance the constructor
        /// subscribed to.
        /// </summary>
        private CFlightDataController flightDataController;
        private RelayCommand _ViewDefaultRSChartPackageCommand;
        private RelayCommand _ViewDefaultWindTemperatureChartCommand;
        private RelayCommand _ViewSignificantWXChartCommand;
        private RelayCommand _ViewCrossSectionChartCommand;
        private RelayCommand m_OpenRouteAnalysisCommand;
        private RelayCommand _calculateDraftFlightCommand;
        private RelayCommand _recalculateFlightCommand;
        /// <summary>
        /// True while a forced recalculation is being awaited. Both
        /// RecalculateFlightCommand_CanExecute and RecalculateFlightCommand_Execute check it, so
        /// only one forced recalculation runs at a time from this object.
        /// </summary>
        private bool _recalculeStarted = false;
        private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(FlightPlanningCommonCommands));

        #region Constructor/Destructor

        /// <summary>
        /// Subscribing gives the controller a reference to this object through its two events. That
        /// reference lasts until Clean removes both handlers.
        /// </summary>
        public FlightPlanningCommonCommands(CFlightDataController controller)
        {
            flightDataController = controller;
            controller.FlightSpecificationChanged += controller_FlightSpecificationChanged;
            controller.FlightLogChanged += controller_FlightLogChanged;
        }

        /// <summary>
        /// Removes exactly the two handlers added in the constructor. Removing a handler that is no
        /// longer attached does nothing, so a second call has no effect.
        /// </summary>
        public void Clean()
        {
            flightDataController.FlightSpecificationChanged -= controller_FlightSpecificationChanged;
            flightDataController.FlightLogChanged -= controller_FlightLogChanged;
        }

        private void controller_FlightLogChanged(object sender, EventArgs e)
        {
            RaiseCanExecuteChanged();
        }

        private void controller_FlightSpecificationChanged(object sender, EventArgs e)
        {
            RaiseCanExecuteChanged();
        }

        /// <summary>
        /// The controller events may arrive on any thread, so the re-query is queued on the UI
        /// dispatcher with BeginInvoke. It therefore runs later, not before this method returns.
        /// Reading each command property creates the command on first access, so all seven exist
        /// after the first run.
        /// </summary>
        private void RaiseCanExecuteChanged()
        {
            DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
            {
                OpenRouteAnalysisCommand.RaiseCanExecuteChanged();
                ViewDefaultRSChartPackageCommand.RaiseCanExecuteChanged();
                ViewDefaultWindTemperatureChartCommand.RaiseCanExecuteChanged();
                ViewSignificantWXChartCommand.RaiseCanExecuteChanged();
                ViewCrossSectionChartCommand.RaiseCanExecuteChanged();
                CalculateDraftFlightCommand.RaiseCanExecuteChanged();
                RecalculateFlightCommand.RaiseCanExecuteChanged();
            }));
        }

        #endregion
        #region Commands

        /// <summary>
        /// The command is created lazily and cached, so every binding and every
        /// RaiseCanExecuteChanged call use the same instance. The three chart command properties
        /// below follow the same pattern.
        /// </summary>
        public RelayCommand ViewDefaultRSChartPackageCommand
        {
            get
            {
                if (_ViewDefaultRSChartPackageCommand == null)
                {
                    _ViewDefaultRSChartPackageCommand = new RelayCommand(
                        () => ViewDefaultRSChartsPackage(),
                        () => ViewDefaultRSChartsPackageCanExecute);
                }
                return _ViewDefaultRSChartPackageCommand;
            }
        }

        public RelayCommand ViewDefaultWindTemperatureChartCommand
        {
            get
            {
                if (_ViewDefaultWindTemperatureChartCommand == null)
                {
                    _ViewDefaultWindTemperatureChartCommand = new RelayCommand(
                        () => ViewDefaultWindTemperatureChart(),
                        () => ViewDefaultWindTemperatureChartCanExecute);
                }
                return _ViewDefaultWindTemperatureChartCommand;
            }
        }

        public RelayCommand ViewSignificantWXChartCommand
        {
            get
            {
                if (_ViewSignificantWXChartCommand == null)
                {
                    _ViewSignificantWXChartCommand = new RelayCommand(
                        () => ViewSignificantWXChart(),
                        () => ViewSignificantWXChartCanExecute);
                }
                return _ViewSignificantWXChartCommand;
            }
        }

        public RelayCommand ViewCrossSectionChartCommand
        {
            get
            {
                if (_ViewCrossSectionChartCommand == null)
                {
                    _ViewCrossSectionChartCommand = new RelayCommand(
                        () => ViewCrossSectionChart(),
                        () => ViewCrossSectionChartCanExecute);
                }
                return _ViewCrossSectionChartCommand;
            }
        }

        public RelayCommand CalculateDraftFlightCommand
        {
            get
            {
                if (_calculateDraftFlightCommand == null)
                {
                    _calculateDraftFlightCommand = new RelayCommand(
                        CalculateDraftFlightCommand_Execute,
                        CalculateDraftFlightCommand_CanExecute);
                }
                return _calculateDraftFlightCommand;
            }
        }

        /// <summary>
        /// Draft calculation only needs a valid flight. Unlike the chart commands, it does not also
        /// require the controller to be in its idle state.
        /// </summary>
        private bool CalculateDraftFlightCommand_CanExecute()
        {
            return flightDataController.IsFlightValid();
        }

        private void CalculateDraftFlightCommand_Execute()
        {
            flightDataController.PerformCalculation();
        }

        public RelayCommand RecalculateFlightCommand
        {
            get
            {
                if (_recalculateFlightCommand == null)
                {
                    _recalculateFlightCommand = new RelayCommand(
                        RecalculateFlightCommand_Execute,
                        RecalculateFlightCommand_CanExecute);
                }
                return _recalculateFlightCommand;
            }
        }

        /// <summary>
        /// Disabled while a recalculation is running, when the flight is invalid, or when the
        /// controller sets DisableMainCalulation. For example, a valid flight with
        /// DisableMainCalulation true gives false.
        /// </summary>
        private bool RecalculateFlightCommand_CanExecute()
        {
            if(_recalculeStarted)
            {
                return false;
            }
            return flightDataController.IsFlightValid() && !flightDataController.DisableMainCalulation;
        }

        /// <summary>
        /// Declared async void to match RelayCommand's Action signature. The try/catch keeps any
        /// exception from the awaited calculation out of the dispatcher. If a second Execute
        /// arrives while the first is still awaiting, it sees the flag set and returns without
        /// doing anything.
        /// </summary>
        private async void RecalculateFlightCommand_Execute()
        {
            if(!_recalculeStarted)
            {
                // Set before the await, so a re-entrant call made while the calculation is pending
                // is already blocked.
                _recalculeStarted = true;
                try
                {
                    await flightDataController.PerformForceCalculationAsync();
                }
                catch (Exception ex)
                {
                    string msg = "Could not recalculate this flight";
                    m_log.Debug(msg, ex);
                    // Reports a grave error tagged with the flight specification's UniqueId. The
                    // null-conditional chain passes null when there is no controller or no
                    // specification.
                    CInfoErrorController.Instance.SendMessage(
                                    CInfoErrorController.ErrorLevel.Grave,
                                    msg,
                                    this.flightDataController?.FlightSpec?.UniqueId);
                }
                finally
                {
                    // Cleared in finally, so the flag returns to false on both success and
                    // failure.
                    _recalculeStarted = false;
                }
            }
        }

        public RelayCommand OpenRouteAnalysisCommand
        {
            get
            {
                if (m_OpenRouteAnalysisCommand == null)
                {
                    m_OpenRouteAnalysisCommand = new RelayCommand(
                        () =>
                        {
                            // The value returned by UpdateRouteAnalysisPDF is handed to
                            // Process.Start, which opens it with the shell. When it is null,
                            // nothing is opened.
                            var tempRouteAnalysis = flightDataController.UpdateRouteAnalysisPDF();

                            if (tempRouteAnalysis != null)
                            {
                                Process.Start(tempRouteAnalysis);
                            }

                        }, OpenRouteAnalysisCommand_CanExecute);
                }

                return m_OpenRouteAnalysisCommand;
            }
        }

        /// <summary>
        /// Enabled only when three conditions hold: a flight log exists, the flight specification
        /// has a route, and the flight is not a reclearance flight.
        /// </summary>
        private bool OpenRouteAnalysisCommand_CanExecute()
        {
            if (flightDataController?.FlightLog == null)
            {
                return false;
            }

            if (flightDataController.FlightSpec?.FlightRoute == null)
            {
                return false;
            }

            return !flightDataController.FlightSpec.IsReclearenceFlight;
        }

        #endregion
        #region View Briefing Package

        /// <summary>
        /// Returns silently when there is no flight log or no main log content, because the
        /// briefing request is built from that log. Unlike the single-chart methods, this one asks
        /// for one combined package covering the wind, significant weather and cross section
        /// charts.
        /// </summary>
        public void ViewDefaultRSChartsPackage()
        {
            if (flightDataController.FlightLog == null)
            {
                return;
            }
            if (flightDataController.FlightLog.MainLogContent == null)
            {
                return;
            }

            EBriefingDocumentRequest request = new EBriefingDocumentRequest();
            List<IEBriefingDocumentSpecification> docSpecs = new List<IEBriefingDocumentSpecification>();
            var windSpec = new EWindChartDocumentSpecification();
            // Requests the wind chart at the flight's actual flight level; the Wind/Temperature
            // command sets the same option.
            windSpec.GenerateForActualFlightLevel = true;
            docSpecs.Add(windSpec);
            docSpecs.Add(new ESignificantWeatherDocumentSpecification());
            docSpecs.Add(new EVerticalCrossSectionDocumentSpecification());

            request.DocumentSpecifications = docSpecs;

            IEBriefingDocument rsPackage = null;

            try
            {
                // GetBriefingPackage returns a single document, which is wrapped in a one-element
                // list so ViewDocuments can handle it. Any exception thrown here or while the file
                // is written and opened is caught below, logged and reported.
                rsPackage = MBriefingDocumentManager.Instance(this.flightDataController.User).GetBriefingPackage(null, flightDataController.FlightLog, request);

                var tempDocuments = new List<IEBriefingDocument> { rsPackage };
                this.ViewDocuments(tempDocuments);
            }
            catch (Exception ex)
            {
                string msg = "Could not generate Route Specific Charts for this flight";
                m_log.Debug(msg, ex);
                CInfoErrorController.Instance.SendMessage(
                                CInfoErrorController.ErrorLevel.Grave,
                                msg,
                                this.flightDataController?.FlightSpec?.UniqueId);
            }
        }
        /// <summary>
        /// True only when the flight is valid and the controller is in
        /// FlightDataControllerIdleState. A valid flight in any other state gives false. The other
        /// three chart CanExecute properties use the same rule.
        /// </summary>
        public bool ViewDefaultRSChartsPackageCanExecute
        {
            get
            {
                bool ret = flightDataController.IsFlightValid();

                if (!(flightDataController.State is FlightDataControllerIdleState))
                {
                    ret = false;
                }
                return ret;
            }
        }

        /// <summary>
        /// Same guards and error handling as the package method, but with only the wind
        /// specification. GetBriefingDocuments returns a collection, which is passed straight to
        /// ViewDocuments.
        /// </summary>
        public void ViewDefaultWindTemperatureChart()
        {
            if (flightDataController.FlightLog == null)
            {
                return;
            }
            if (flightDataController.FlightLog.MainLogContent == null)
            {
                return;
            }

            EBriefingDocumentRequest request = new EBriefingDocumentRequest();
            List<IEBriefingDocumentSpecification> docSpecs = new List<IEBriefingDocumentSpecification>();
            var windSpec = new EWindChartDocumentSpecification();
            windSpec.GenerateForActualFlightLevel = true;
            docSpecs.Add(windSpec);

            request.DocumentSpecifications = docSpecs;

            try
            {
                var docs = MBriefingDocumentManager.Instance(this.flightDataController.User).GetBriefingDocuments(null, flightDataController.FlightLog, request);

                this.ViewDocuments(docs);
            }
            catch (Exception ex)
            {
                string msg = "Could not generate Wind/Temperature Chart for this flight";
                m_log.Debug(msg, ex);
                CInfoErrorController.Instance.SendMessage(
                                CInfoErrorController.ErrorLevel.Grave,
                                msg,
                                this.flightDataController?.FlightSpec?.UniqueId);
            }
        }
        public bool ViewDefaultWindTemperatureChartCanExecute
        {
            get
            {
                bool ret = flightDataController.IsFlightValid();

                if (!(flightDataController.State is FlightDataControllerIdleState))
                {
                    ret = false;
                }
                return ret;
            }
        }

        /// <summary>
        /// Requests only the significant weather chart, with the same guards and error reporting as
        /// the other chart methods.
        /// </summary>
        public void ViewSignificantWXChart()
        {
            if (flightDataController.FlightLog == null)
            {
                return;
            }
            if (flightDataController.FlightLog.MainLogContent == null)
            {
                return;
            }

            EBriefingDocumentRequest request = new EBriefingDocumentRequest();
            List<IEBriefingDocumentSpecification> docSpecs = new List<IEBriefingDocumentSpecification>();
            docSpecs.Add(new ESignificantWeatherDocumentSpecification());

            request.DocumentSpecifications = docSpecs;

            try
            {
                var docs = MBriefingDocumentManager.Instance(this.flightDataController.User).GetBriefingDocuments(null, flightDataController.FlightLog, request);

                this.ViewDocuments(docs);
            }
            catch (Exception ex)
            {
                string msg = "Could not generate Significant Weather Chart for this flight";
                m_log.Debug(msg, ex);
                CInfoErrorController.Instance.SendMessage(
                                CInfoErrorController.ErrorLevel.Grave,
                                msg,
                                this.flightDataController?.FlightSpec?.UniqueId);
            }
        }
        public bool ViewSignificantWXChartCanExecute
        {
            get
            {
                bool ret = flightDataController.IsFlightValid();

                if (!(flightDataController.State is FlightDataControllerIdleState))
                {
                    ret = false;
                }
                return ret;
            }
        }

        /// <summary>
        /// Requests only the vertical cross section chart, with the same guards and error reporting
        /// as the other chart methods.
        /// </summary>
        public void ViewCrossSectionChart()
        {
            if (flightDataController.FlightLog == null)
            {
                return;
            }
            if (flightDataController.FlightLog.MainLogContent == null)
            {
                return;
            }

            EBriefingDocumentRequest request = new EBriefingDocumentRequest();
            List<IEBriefingDocumentSpecification> docSpecs = new List<IEBriefingDocumentSpecification>();
            docSpecs.Add(new EVerticalCrossSectionDocumentSpecification());

            request.DocumentSpecifications = docSpecs;

            try
            {
                var docs = MBriefingDocumentManager.Instance(this.flightDataController.User).GetBriefingDocuments(null, flightDataController.FlightLog, request);

                this.ViewDocuments(docs);
            }
            catch (Exception ex)
            {
                string msg = "Could not generate Cross Section Chart for this flight";
                m_log.Debug(msg, ex);
                CInfoErrorController.Instance.SendMessage(
                                CInfoErrorController.ErrorLevel.Grave,
                                msg,
                                this.flightDataController?.FlightSpec?.UniqueId);
            }
        }
        public bool ViewCrossSectionChartCanExecute
        {
            get
            {
                bool ret = flightDataController.IsFlightValid();

                if (!(flightDataController.State is FlightDataControllerIdleState))
                {
                    ret = false;
                }
                return ret;
            }
        }

        /// <summary>
        /// Writes each document with non-empty data to its own GUID-named .pdf file in the user's
        /// temp charts folder, then opens them. The cast requires doc.Data to be a byte array. An
        /// exception from the cast or from file access propagates to the caller's catch. A document
        /// with zero bytes is skipped, so two documents with one empty produce one file.
        /// </summary>
        private void ViewDocuments(ICollection<IEBriefingDocument> documents)
        {
            List<string> filePaths = new List<string>();

            foreach (var doc in documents)
            {
                byte[] data = (byte[])doc.Data;
                if (data.Length != 0)
                {
                    // A fresh GUID per file keeps names from colliding with earlier files left in
                    // the folder. FileMode.Create would otherwise overwrite a file with the same
                    // name.
                    string fileToWirte = Path.Combine(
                        ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempChartsDir().Path,
                        $"{Guid.NewGuid().ToString()}.pdf");

                    using (FileStream stream = new FileStream(fileToWirte, FileMode.Create))
                    {
                        stream.Write(data, 0, data.Length);
                        // Add it to a list...
                        filePaths.Add(fileToWirte);
                    }
                }
            }

            // Files are opened only after all of them are written, each with the shell's default
            // handler for .pdf. Nothing here deletes them afterwards.
            foreach (var path in filePaths)
            {
                System.Diagnostics.Process.Start(path);
            }
        }

        #endregion

        /// <summary>
        /// Declared to satisfy INotifyPropertyChanged.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
