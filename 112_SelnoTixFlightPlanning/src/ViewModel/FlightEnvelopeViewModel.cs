/*
 * Supplies the data for a weight-and-balance chart preview, all in the aircraft type's weight
 * unit. It gives the envelope outline, centre-of-gravity-against-mass points for take-off, zero
 * fuel, landing and each navigation event, and the mass limits. The constructor subscribes to
 * flight-log and flight-specification changes on the controller. Update rebuilds every list
 * through Initialize and signals the preview, or clears it when the specification is missing or
 * its load type id is not 1. The preview item builds the view lazily and calls RefreshPreview,
 * which raises notifications for all chart properties. OnClose unsubscribes and drops the
 * controller, view and preview.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanning.Exceptions;
using static SelnoTix.FlightPlanning.Strings;
using SelnoTix.FlightPlanning.View;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using CErrorController;
using GalaSoft.MvvmLight.CommandWpf;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Data;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class FlightEnvelopeViewModel : ASViewModelBase, IObserver, IPreviewEnabledViewModel
    {
        private readonly object refreshLock = new object(); //refresh lock to prevent simultaneous updating of flightlog data and chart series items.
        private ASPreviewItem mPreviewItem;
        private double mMtom;
        private double mMlm;

        /// <summary>
        /// Created on first read and kept until OnClose. The preview control calls
        /// CreateEnvelopePreviewContent to build the view and RefreshPreview to push new data.
        /// </summary>
        public ASPreviewItem PreviewItem
        {
            get
            {
                if (mPreviewItem == null)
                {
                    mPreviewItem = new ASPreviewItem
                    {
                        Header = FlightEnvelopeView_PreviewItem_Header,
                        GenerateUIElement = CreateEnvelopePreviewContent,
                        RefreshContent = RefreshPreview
                    };
                }
                return mPreviewItem;
            }
        }
        public FlightEnvelopeView FlightEnvelopeView { get; private set; }
        /// <summary>
        /// Each call makes a new view bound to this view model and keeps only the latest in
        /// FlightEnvelopeView, whose bindings OnClose clears.
        /// </summary>
        public FlightEnvelopeView CreateEnvelopePreviewContent()
        {
            FlightEnvelopeView = new FlightEnvelopeView();

            var viewModel = this;
            FlightEnvelopeView.DataContext = viewModel;
            return FlightEnvelopeView;
        }

        #region Aircraft Envelope
        /// <summary>
        /// Always an empty string, so the centre-of-gravity axis gets no unit text from here.
        /// </summary>
        public string CGUnit
        {
            get
            {
                return "";
            }
        }
        /// <summary>
        /// Returns without touching any chart list when the controller, flight log, aircraft,
        /// aircraft type or its weight unit is missing, so the previous data stays. WeightUnit must
        /// be set first because every loader converts masses into it. LastValidFlightLog must be
        /// set before LoadFuelChangeCgList, which builds states from it.
        /// </summary>
        private void Initialize()
        {
            if (FlightDataController == null || FlightDataController.FlightLog == null || FlightDataController.Aircraft == null)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightEnvelopeViewModel)).Debug("Cannot initialize FlightEnvelopeViewModel (Controller, Flightlog or Aircraft is null)");
                return;
            }

            var tempAircraftCodial = FlightDataController.Aircraft;
            if (tempAircraftCodial.Type == null)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightEnvelopeViewModel)).Debug("Cannot initialize FlightEnvelopeViewModel (Aircraft type is null)");
                return;
            }

            var tempAircraftType = tempAircraftCodial.Type;
            if (tempAircraftType.WeightUnit == null)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightEnvelopeViewModel)).Debug("Cannot initialize FlightEnvelopeViewModel (WeightUnit in Aircraft type is null)");
                return;
            }

            WeightUnit = tempAircraftType.WeightUnit;
            LastValidFlightLog = FlightDataController.FlightLog;

            LoadPolygon(tempAircraftCodial);

            LoadTakeOffMassCgList(tempAircraftCodial);

            LoadZeroFuelMassCgList(tempAircraftType);

            LoadLandingMassCgList(tempAircraftCodial);

            LoadFuelChangeCgList();

            // Limits become plain numbers in WeightUnit so they share the chart's mass axis with
            // the points.
            MZFM = tempAircraftCodial.Type.MaxZeroFuelMass.In(WeightUnit);
            MTOM = FlightDataController.TakeOffMassLimit.In(WeightUnit);
            MLM = FlightDataController.LandingMassLimit.In(WeightUnit);
        }

        /// <summary>
        /// Copies the envelope boundary points into Polygon as (x, y) pairs. On an invalid envelope
        /// or a missing type, Polygon keeps its previous value, an info message is sent for the
        /// flight specification and a warning is logged.
        /// </summary>
        private void LoadPolygon(IEAircraft aircraft)
        {

            var aircraftType = aircraft.Type;
            if (aircraftType != null && aircraftType.Envelope.IsEnvelopeValid)
            {
                Polygon = new List<ChartPoint>();
                var tempPoints = aircraftType.Envelope.GetEnvelopeShape(WeightUnit).Boundary.PointSet;
                for (int i = 0; i <= tempPoints.Count - 1; i++)
                {
                    Polygon.Add(new ChartPoint("Envelope", tempPoints[i].Pos2D.X, tempPoints[i].Pos2D.Y));
                }
                // Repeats the first point so the drawn outline ends where it started; four corners
                // give five points.
                Polygon.Add(new ChartPoint("Envelope", tempPoints[0].Pos2D.X, tempPoints[0].Pos2D.Y));
            }
            else
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.INFO, "Error loading aircraft envelope", FlightDataController?.FlightSpec?.UniqueId);
                ASLogManager.Instance.GetLogger(typeof(FlightEnvelopeViewModel)).Warning("Invalid envelope for aircraft: " + aircraft.Name);
            }
        }

        /// <summary>
        /// Produces at most one point: the take-off centre of gravity against take-off mass. It
        /// prefers the flight log's take-off state and mass. Without a log it falls back to the
        /// take-off mass limit and the specification's aircraft state. No point is added if either
        /// the state or the mass is null.
        /// </summary>
        private void LoadTakeOffMassCgList(IEAircraft aircraft)
        {
            var tempList = new List<ChartPoint>();
            EAircraftState tempTOState = null;
            // Starting mass for the case where neither branch assigns one. The state is then also
            // null, so no point is made.
            ASMass tempTOMass = ASMass.Create(0, WeightUnit);
            if (FlightDataController.FlightLog != null)
            {
                tempTOState = FlightDataController.FlightLog.AircraftTakeoffState;
                tempTOMass = FlightDataController.FlightLog.AircraftTakeoffMass;
            }
            else if (aircraft != null)
            {
                tempTOMass = FlightDataController.TakeOffMassLimit;
                tempTOState = FlightDataController.FlightSpec.AircraftState as EAircraftState;
            }
            if (tempTOState != null && tempTOMass != null)
            {
                // BaseValue gives the centre of gravity as a raw number, while the mass goes
                // through In(WeightUnit).
                double tempTOCG = tempTOState.CalculateCenterOfGravity().BaseValue;
                tempList.Add(new ChartPoint(FlightEnvelopeView_TakeOffChartPointLabel, tempTOCG, tempTOMass.In(WeightUnit)));
            }
            TakeOffMassCGList = tempList;
        }

        /// <summary>
        /// Asks the ramp state for a copy with zero fuel and takes that copy's zero-fuel mass. If
        /// the copy is not an EAircraftState, the mass stays zero and no point is added. Without a
        /// log it falls back to the type's maximum zero-fuel mass and the specification's state.
        /// </summary>
        private void LoadZeroFuelMassCgList(IEAircraftType aircraftType)
        {
            var tempList = new List<ChartPoint>();
            EAircraftState tempZeroFuelState = null;
            ASMass tempZeroFuelMass = ASMass.Create(0, WeightUnit);
            if (FlightDataController.FlightLog != null)
            {
                var tempInitialState = FlightDataController.FlightLog.AircraftRampState;
                tempZeroFuelState = tempInitialState.CreateSpecificFuelState(ASMass.Create(0, WeightUnit)) as EAircraftState;
                if (tempZeroFuelState != null)
                {
                    tempZeroFuelMass = tempZeroFuelState.GetZeroFuelMass();
                }
            }
            else if (aircraftType != null)
            {
                tempZeroFuelMass = aircraftType.MaxZeroFuelMass;
                tempZeroFuelState = FlightDataController.FlightSpec.AircraftState as EAircraftState;
            }
            if (tempZeroFuelState != null && tempZeroFuelMass != null)
            {
                double tempZeroFuelCg = tempZeroFuelState.CalculateCenterOfGravity().BaseValue;
                tempList.Add(new ChartPoint(FlightEnvelopeView_ZeroFuelChartPointLabel, tempZeroFuelCg, tempZeroFuelMass.In(WeightUnit)));
            }
            ZeroFuelMassCGList = tempList;
        }

        /// <summary>
        /// Same pattern as the take-off point, using the log's landing state and mass. Without a
        /// log it uses the specification's state and the landing mass limit.
        /// </summary>
        private void LoadLandingMassCgList(IEAircraft aircraft)
        {
            var tempList = new List<ChartPoint>();
            EAircraftState tempLandingState = null;
            ASMass tempLandingMass = ASMass.Create(0, WeightUnit);
            if (FlightDataController.FlightLog != null)
            {
                tempLandingState = FlightDataController.FlightLog.AircraftLandingState;
                tempLandingMass = FlightDataController.FlightLog.AircraftLandingMass;
            }
            else if (aircraft != null)
            {
                tempLandingState = FlightDataController.FlightSpec.AircraftState as EAircraftState;
                tempLandingMass = FlightDataController.LandingMassLimit;
            }
            if (tempLandingState != null && tempLandingMass != null)
            {
                double tempLandignCG = tempLandingState.CalculateCenterOfGravity().BaseValue;
                tempList.Add(new ChartPoint(FlightEnvelopeView_LandingChartPointLabel, tempLandignCG, tempLandingMass.In(WeightUnit)));
            }
            LandingMassCGList = tempList;
        }

        /// <summary>
        /// Builds one point per navigation event of the log's flight sequence, in sequence order.
        /// With no log or no sequence the list is set empty.
        /// </summary>
        private void LoadFuelChangeCgList()
        {
            List<ChartPoint> tempList = new List<ChartPoint>();
            if (FlightDataController.FlightLog == null)
            {
                FuelChangeCGList = tempList;
                return;
            }

            EFlightSequence tempFlightSequence = FlightDataController.FlightLog.GetFlightSequence();
            if (tempFlightSequence == null)
            {
                FuelChangeCGList = tempList;
                return;
            }
            //go through flightEvents and recalculate aircraft state at destination event
            foreach (IEFlightNavEvent tempEventDef in tempFlightSequence.NavEvents)
            {
                // The cast requires each navigation event to be an EFlightEvent.
                EFlightEvent tempEvent = (EFlightEvent)tempEventDef;
                //create a clone of the last valid flightlog's ramp state
                EAircraftState tempPlannedState = LastValidFlightLog.CreateSpecificAircraftState(tempEvent.EntryFuelState.GetInitialFuelMass());

                // The state carries the event's entry fuel, so the points show how weight and
                // centre of gravity change from event to event.
                var tempWeight = tempPlannedState.CalculateTotalWeight();
                var tempCG = tempPlannedState.CalculateCenterOfGravity();
                var tempChartPoint = new ChartPoint(FlightEnvelopeView_FuelChangeChartPointLabel, tempCG.BaseValue, tempWeight.In(WeightUnit));
                tempList.Add(tempChartPoint);

            }
            FuelChangeCGList = tempList;

        }

        #region Getters and Setters

        public List<ChartPoint> Polygon { get; private set; }
        public CFlightDataController FlightDataController { get; private set; }
        public EFlightLog LastValidFlightLog { get; private set; }
        public List<ChartPoint> FuelChangeCGList { get; private set; }
        public List<ChartPoint> LandingMassCGList { get; private set; }
        public List<ChartPoint> ZeroFuelMassCGList { get; private set; }
        public List<ChartPoint> TakeOffMassCGList { get; private set; }
        /// <summary>
        /// Raises a change notification on every set, even when the value is unchanged.
        /// </summary>
        public double MTOM
        {
            get { return mMtom; }
            set
            {
                mMtom = value;
                RaisePropertyChanged(() => MTOM);
            }
        }
        public double MLM
        {
            get { return mMlm; }
            set
            {
                mMlm = value;
                RaisePropertyChanged(() => MLM);
            }
        }
        /// <summary>
        /// Unlike MTOM and MLM, setting this raises no notification; RefreshPreview announces it
        /// instead.
        /// </summary>
        public double MZFM { get; set; }
        public IMassUnit WeightUnit { get; private set; }
        #endregion
        #endregion

        /// <summary>
        /// Abbreviation of WeightUnit for axis labels, empty until Initialize has set a unit.
        /// </summary>
        public string MassUnit
        {
            get
            {
                return WeightUnit != null ? WeightUnit.Abrevation : "";
            }
        }

        /// <summary>
        /// Throws NorveTiaException on a null controller. It loads no data; the first chart data
        /// comes with the first Update.
        /// </summary>
        public FlightEnvelopeViewModel(CFlightDataController controller)
        {

            if (controller == null)
            {
                throw new NorveTiaException();
            }

            FlightDataController = controller;
            FlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent);
            FlightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent);
        }

        /// <summary>
        /// Unsubscribes before the controller reference is dropped, since Update reads
        /// FlightDataController directly. Clearing the view's bindings detaches it from this view
        /// model.
        /// </summary>
        public override void OnClose()
        {
            base.OnClose();

            if (FlightDataController != null)
            {
                FlightDataController.Unsubscribe(this);
            }

            FlightDataController = null;

            if (FlightEnvelopeView != null)
            {
                BindingOperations.ClearAllBindings(FlightEnvelopeView);
                FlightEnvelopeView = null;
            }

            LastValidFlightLog = null;
            mPreviewItem = null;
        }

        /// <summary>
        /// Handles both subscribed events the same way. Does nothing while the log or its aircraft
        /// is missing, and clears the preview when there is no specification or its load type id is
        /// not 1. Otherwise it reloads every chart list and signals new data. Always returns true.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            if (FlightDataController.FlightLog == null || FlightDataController.FlightLog.Aircraft == null)
            {
                return (true);
            }

            if (FlightDataController.FlightSpec == null)
            {
                ResetPreview();
                return (true);
            }

            if (FlightDataController.FlightSpec.SelectedLoadType.TypeId != 1)
            {
                //not valid
                ResetPreview();
                return (true);
            }

            Initialize();
            PreviewItem.SignalNewDataAvailable();

            return (true);
        }

        /// <summary>
        /// Only Polygon is nulled; the mass lists keep their old contents but the preview is marked
        /// as having no data before notifications go out.
        /// </summary>
        private void ResetPreview()
        {
            Polygon = null;
            PreviewItem.IsDataAvailable = false;
            RefreshPreview();
        }

        public void OnCompleted()
        {
        }

        public void OnError(Exception error)
        {
        }

        public void OnNext(Tuple<IEvent, ISubject> value)
        {
        }

        /// <summary>
        /// Also reached through the preview item's RefreshContent. It takes the controller's
        /// current flight log as LastValidFlightLog, then notifies every bound property.
        /// </summary>
        public void RefreshPreview()
        {
            lock (refreshLock)
            {
                LastValidFlightLog = FlightDataController.FlightLog;
                RaisePropertyChanged(() => ZeroFuelMassCGList);
                RaisePropertyChanged(() => TakeOffMassCGList);
                RaisePropertyChanged(() => LandingMassCGList);
                RaisePropertyChanged(() => FuelChangeCGList);
                RaisePropertyChanged(() => Polygon);
                RaisePropertyChanged(() => MassUnit);
                RaisePropertyChanged(() => MLM);
                RaisePropertyChanged(() => MTOM);
                RaisePropertyChanged(() => MZFM);
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }
    }
}
