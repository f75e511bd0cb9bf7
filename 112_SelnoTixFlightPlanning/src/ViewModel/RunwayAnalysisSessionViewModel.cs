/*
 * Abstract WPF view model for one runway-analysis session: departure, destination, first or second
 * alternate, or take-off alternate. It exposes take-off and landing weights, met conditions, the
 * runway choice, contamination options and flap settings to the view. Most values live in a
 * CRunwayAnalysisDataController that each instance creates for itself, or in the parent's flight
 * specification; the session type picks which runway and met-condition slot is used there.
 * Selecting a runway while mass limits are shown, or running CalculateCommand, starts a
 * BackgroundWorker. The worker builds a request from the flight data, sends it to the runway
 * analysis manager, writes the returned limits, weather and runway name back and raises
 * RWACalculationCompleted. RequestRunwayAnalyses separately fetches the first PDF report from the
 * controller's results, and derived classes supply airport loading, open and close behaviour and
 * the visibility and clickable flags.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Media;
using SelnoTix.UIInfrastructure.ViewModels;
using GalaSoft.MvvmLight.Command;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.FlightPlanning.ViewModel.Runway_Analysis;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRWAnalysis.Entity;
using ASInterfaces.UserInterfaces;
using SelnoTix.Controller.FlightDataController;

using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis;

namespace SelnoTix.FlightPlanning.ViewModel
{
  public abstract class RunwayAnalysisSessionViewModel
      : ASViewModelBase
      , IDisposable
  {
    #region init
    /// <summary>
    /// Created in the constructor for this session's flight phase and title, and disposed in
    /// Dispose; it holds most of the state that the properties below read and write.
    /// </summary>
    private readonly CRunwayAnalysisDataController r_DataController;
    /// <summary>
    /// Resolved once in the constructor from the user's manager repository; the as-cast leaves it
    /// null when the resolved manager is not an IMRWAnalysisManager. doCalculateMassLimits takes
    /// the provider type and the calculation from it.
    /// </summary>
    private readonly IMRWAnalysisManager r_rwAnalysisManager;
    /// <summary>
    /// Decides which flap settings RefreshItems keeps and which contamination lists
    /// contaminationOptions reads; TakeoffLanding covers both take-off and landing.
    /// </summary>
    protected readonly RunwayAnalysisFlightPhase r_FlightPhase;
    protected readonly Utility.ASErrorHandling.ASLog r_Log;
    #endregion

    #region protected member
    /// <summary>
    /// Status strings assigned to Text as a calculation moves from calculating to calculated, or to
    /// error.
    /// </summary>
    protected static readonly string sr_None = "(None)";
    protected static readonly string sr_Calculating = "(calculating)";
    protected static readonly string sr_Calculated = "(calculated)";
    protected static readonly string sr_ReportCount = "{0} reports";
    protected static readonly string sr_Error = "(error)";
    protected static readonly string sr_Unavailable = "(unavail.)";
    /// <summary>
    /// Fallback for AircraftMassUnit when the aircraft, its type or its weight unit is missing, so
    /// every weight conversion still has a unit.
    /// </summary>
    private static readonly IMassUnit sr_DefaultUnit = new Pound();
    #endregion

    #region public abstract and virtual method

    /// <summary>
    /// Derived session types decide these flags; this base class raises change notifications for
    /// them when support, visibility, selections or calculation state change.
    /// </summary>
    public abstract bool CanSelectAnalysis { get; }
    public abstract bool ShouldShowAnalysis { get; }
    public abstract bool ShouldShowMetSettings { get; }
    public abstract bool CloseIsClickable { get; }
    public abstract bool CancelIsClickable { get; }
    public abstract bool IsCalculating { get; set; }

    /// <summary>
    /// Called from the Airport setter after the controller's airport has been replaced; it receives
    /// the new value, which may be null.
    /// </summary>
    protected abstract void preloadAirportData(IAirport airport);
    protected abstract void loadRunways(IAirport airport);
    protected abstract void loadConditions(IAirport airport);
    public abstract void OnOpen();
    public abstract void OnClose();
    public abstract void FetchReport();
    public abstract void SetSessionStatusText();
    public abstract string SelectedRunwayText { get; }

    #endregion

    #region protected member

    /// <summary>
    /// Short accessor for the data controller; it is null only while the constructor is still
    /// creating the controller.
    /// </summary>
    protected CRunwayAnalysisDataController controller
    {
      get { return r_DataController; }
    }

    /// <summary>
    /// Same default unit as sr_DefaultUnit; only getACMassUnit reads it.
    /// </summary>
    private static readonly IMassUnit s_DefaultMassUnit = new Pound();
    #endregion

    #region private fields

    private Visibility m_TabVisibility = Visibility.Collapsed;
    private Visibility m_Visible = Visibility.Collapsed;
    /// <summary>
    /// Rebuilt by RefreshItems from the parent's flap settings. It starts empty, so FlapsItems and
    /// FlapSettingsExpanderText work before the first refresh.
    /// </summary>
    private List<FlapsViewItems> m_Items = new List<FlapsViewItems>();
    private bool m_ConditionsExpanderIsVisible = true;
    private bool m_FlapSettingsExpanderIsVisible = true;
    private bool m_RunwaysIsVisible = true;
    private bool m_ShouldShowMassSettings = true;
    #endregion

    #region ctor
    public RunwayAnalysisSessionViewModel(
        RunwayAnalysisViewModel parent
        , RunwayAnalysisFlightPhase phase
        , RunwayAnalysisSessionType sessionType
    )
    {
      // Created first so that Error and doCalculateMassLimits can clear and fill the list without
      // a null check.
      ErrorsAndWarnings = new List<RunwayAnalysisErrorWarning>();
      // GetSessionTitle runs before r_DataController is assigned, so controller is still null
      // inside it and the title gets no airport suffix; an Alt1 session is titled "Alternate 1".
      r_DataController = new CRunwayAnalysisDataController(parent.FlightDataController, phase, GetSessionTitle(sessionType));
      m_SessionType = sessionType;
      r_FlightPhase = phase;
      r_Log = Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(RunwayAnalysisSessionViewModel));
      RunwayAnalysisSelections = new ObservableCollection<KeyValuePair<IERunway, IEAircraftFlapsConfiguration>>();

      // The repository is the user-specific application instance for the parent's flight data
      // user.
      r_rwAnalysisManager = ((IManagersRepository)ASConfiguration.EApplication.UserInstance(parent.FlightDataController.User))
          .ResolveManager(typeof(IMRWAnalysisManager)) as IMRWAnalysisManager;

      // A change in aircraft or airport support can flip whether analysis may be selected or
      // shown, so each event re-announces both flags.
      controller.AircraftSupportedChanged += (o, e) =>
      {
        RaisePropertyChanged(() => CanSelectAnalysis);
      };
      controller.AirportSupportedChanged += (o, e) =>
      {
        RaisePropertyChanged(() => CanSelectAnalysis);
      };
      controller.AircraftSupportedChanged += (o, e) =>
      {
        RaisePropertyChanged(() => ShouldShowAnalysis);
      };
      controller.AirportSupportedChanged += (o, e) =>
      {
        RaisePropertyChanged(() => ShouldShowAnalysis);
      };
      // Posted to the UI dispatcher with BeginInvoke, so bindings see the IsCalculating change on
      // the UI thread whatever thread raised the controller event, and the raiser does not wait.
      controller.IsCalculatingChanged += (o, e) =>
      {
        GalaSoft.MvvmLight.Threading.DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
        {
          RaisePropertyChanged(() => IsCalculating);
        }));
      };
      // m_WindowVisible already starts as Collapsed, so this setter returns early and raises
      // nothing.
      WindowVisible = System.Windows.Visibility.Collapsed;
      Parent = parent;
      // A flight specification or flight log change can move every weight and limit, so one
      // handler re-announces them all. These two handlers and the two parent handlers below are
      // detached in Dispose.
      parent.FlightDataController.FlightSpecificationChanged += RaisePropertyChangedEvents;
      parent.FlightDataController.FlightLogChanged += RaisePropertyChangedEvents;
      parent.CalculatedTakeoffLimitChanged += Parent_CalculatedTakeoffLimitChanged;
      parent.CalculatedLandingLimitChanged += Parent_CalculatedLandingLimitChanged;

    }

    /// <summary>
    /// Forwards the parent's limit-change events as property notifications on this session, so
    /// views bound here refresh.
    /// </summary>
    private void Parent_CalculatedTakeoffLimitChanged(object sender, EventArgs eventArgs)
    {
      RaisePropertyChanged(() => CalculatedTakeoffLimit);
    }
    private void Parent_CalculatedLandingLimitChanged(object sender, EventArgs eventArgs)
    {
      RaisePropertyChanged(() => CalculatedLandingLimit);
    }
    #endregion

    #region properties, event

    public event EventHandler CalculatedTakeoffLimitChanged;
    public event EventHandler CalculatedLandingLimitChanged;

    /// <summary>
    /// Called by the CalculatedTakeoffLimit setter, with null arguments, after the limit has been
    /// written to the flight specification.
    /// </summary>
    protected virtual void OnCalculatedTakeoffLimitChanged(EventArgs e)
    {
      EventHandler handler = CalculatedTakeoffLimitChanged;
      if (handler != null) { handler(this, e); }
    }

    protected virtual void OnCalculatedLandingLimitChanged(EventArgs e)
    {
      EventHandler handler = CalculatedLandingLimitChanged;
      if (handler != null) { handler(this, e); }
    }

    /// <summary>
    /// Maps the session type to a title; any type not listed, including Departure, falls to the
    /// "Departure" text. The airport identifier is added in parentheses only when both the
    /// controller and its airport exist.
    /// </summary>
    private string GetSessionTitle(RunwayAnalysisSessionType type)
    {
      string airfield = string.Empty;
      if (controller != null && Airport != null)
      {
        airfield = string.Format(" ({0})", Airport.Identifier);
      }
      switch (type)
      {
        case RunwayAnalysisSessionType.Destination:
          return string.Format("Destination{0}", airfield);
        case RunwayAnalysisSessionType.Alt1:
          return string.Format("Alternate 1{0}", airfield);
        case RunwayAnalysisSessionType.Alt2:
          return string.Format("Alternate 2{0}", airfield);
        case RunwayAnalysisSessionType.DAlt:
          return string.Format("T/O Alternate{0}", airfield);
        default:
          return string.Format("Departure{0}", airfield);
      }
    }
    /// <summary>
    /// Re-announces every weight, bound and analysis flag. When take-off adjustments are disabled,
    /// it then pins TakeoffWeight to the current maximum, so a maximum of 62000 in the aircraft
    /// unit becomes a mass of 62000 in that unit.
    /// </summary>
    private void RaisePropertyChangedEvents(object sender, EventArgs e)
    {
      RaisePropertyChanged(() => TakeoffWeight);
      RaisePropertyChanged(() => TakeoffWeightString);
      RaisePropertyChanged(() => TakeoffWeightValue);

      RaisePropertyChanged(() => LandingWeight);
      RaisePropertyChanged(() => LandingWeightString);
      RaisePropertyChanged(() => LandingWeightValue);

      RaisePropertyChanged(() => MinimumLandingWeight);
      RaisePropertyChanged(() => MinimumTakeoffWeight);
      RaisePropertyChanged(() => CanSelectAnalysis);
      RaisePropertyChanged(() => ShouldShowAnalysis);


      RaisePropertyChanged(() => MaximumLandingWeight);
      RaisePropertyChanged(() => MaximumTakeoffWeight);
      if (!m_EnableTakeOffAdjustments)
      {
        TakeoffWeight = ASMass.Create(MaximumTakeoffWeight, AircraftMassUnit);
      }
    }



    public IEAircraft Aircraft
    {
      get { return (Parent == null) ? null : Parent.Aircraft; }
    }

    /// <summary>
    /// Every integer weight property converts through this unit, so sliders and texts use the
    /// aircraft type's unit when it is known and pounds otherwise.
    /// </summary>
    public IMassUnit AircraftMassUnit
    {
      get
      {
        return (Aircraft != null && Aircraft.Type != null && Aircraft.Type.WeightUnit != null)
            ? Aircraft.Type.WeightUnit
            : sr_DefaultUnit;
      }
    }

    public string AircraftMassUnitString
    {
      get
      {
        return AircraftMassUnit.Abrevation;
      }
    }

    /// <summary>
    /// Whole aircraft units, never above the maximum: a minimum of 40000.4 and a maximum of 35000
    /// round to 40000 and 35000, giving 35000. Without a maximum the value is floored at 0; without
    /// a minimum the result is 0.
    /// </summary>
    public int MinimumTakeoffWeight
    {
      get
      {
        ASMass weight = controller.MinimumTakeoffWeight;
        if (weight != null)
        {
          int weightValue = (int)Math.Round(weight.In(AircraftMassUnit), 0);
          ASMass maxWeight = controller.MaximumTakeoffWeight;
          if (maxWeight != null)
          {
            int maxWeightValue = (int)Math.Round(maxWeight.In(AircraftMassUnit), 0);
            return Math.Min(weightValue, maxWeightValue);
          }
          return Math.Max(0, weightValue);
        }
        return 0;
      }
    }
    /// <summary>
    /// Mirror of MinimumTakeoffWeight: never below the minimum and floored at 0 when there is no
    /// minimum. It returns int.MaxValue when the controller has no maximum, so the upper clamp in
    /// TakeoffWeightValue then never applies.
    /// </summary>
    public int MaximumTakeoffWeight
    {
      get
      {
        ASMass weight = controller.MaximumTakeoffWeight;
        if (weight != null)
        {
          int weightValue = (int)Math.Round(weight.In(AircraftMassUnit), 0);

          ASMass minWeight = controller.MinimumTakeoffWeight;
          if (minWeight != null)
          {
            int minWeightValue = (int)Math.Round(minWeight.In(AircraftMassUnit), 0);
            return Math.Max(minWeightValue, weightValue);
          }
          return Math.Max(0, weightValue);
        }
        return int.MaxValue;
      }
    }

    /// <summary>
    /// A different mass is written to the controller and the dependent texts are re-announced.
    /// LandingWeight is then pulled down to the new take-off weight if it exceeds it: take-off
    /// 50000 with landing 52000 sets landing to 50000.
    /// </summary>
    public ASMass TakeoffWeight
    {
      get { return controller.TakeoffWeight; }
      set
      {
        if (TakeoffWeight != value)
        {
          controller.TakeoffWeight = value;
          RaisePropertyChanged(() => TakeoffWeight);
          RaisePropertyChanged(() => TakeoffWeightString);
          RaisePropertyChanged(() => AnalysisButtonString);

          RaisePropertyChanged(() => TakeoffWeightValue);
          RaisePropertyChanged(() => MaximumLandingWeight);

          if (LandingWeight > TakeoffWeight)
          {
            LandingWeight = TakeoffWeight;
          }
        }
      }
    }

    /// <summary>
    /// The setter rounds the current weight for comparison, then clamps the new value into the
    /// range from MinimumTakeoffWeight to MaximumTakeoffWeight and stores it as a new mass. With a
    /// minimum of 30000 and a maximum of 60000, 25000 becomes 30000, 70000 becomes 60000 and 45000
    /// stays.
    /// </summary>
    public int TakeoffWeightValue
    {
      get { return (TakeoffWeight == null) ? 0 : (int)TakeoffWeight.In(AircraftMassUnit, 0); }
      set
      {
        // When no takeoff weight is set, the value is always treated as a change and clamped.
        int? currentWeight = (TakeoffWeight == null) ? (int?)null : (int)Math.Round(TakeoffWeight.In(AircraftMassUnit), 0);
        if (value != currentWeight)
        {
          int minWeight = MinimumTakeoffWeight;
          int maxWeight = MaximumTakeoffWeight;
          if (value < minWeight)
          {
            TakeoffWeight = ASMass.Create(minWeight, AircraftMassUnit);
          }
          else if (value > maxWeight)
          {
            TakeoffWeight = ASMass.Create(maxWeight, AircraftMassUnit);
          }
          else
          {
            TakeoffWeight = ASMass.Create(value, AircraftMassUnit);
          }
          // The bounds and ticks are re-announced together with the value because the view's
          // slider reads all of them.
          RaisePropertyChanged(() => MaximumTakeoffWeight);
          RaisePropertyChanged(() => MinimumTakeoffWeight);
          RaisePropertyChanged(() => TakeoffWeightValue);
          RaisePropertyChanged(() => TakeoffTicks);
        }
      }
    }

    /// <summary>
    /// Right-aligns the integer value in six characters before the unit abbreviation, so 45000 with
    /// a unit abbreviated kg gives " 45000kg". The text "lbs" is used only when the unit has no
    /// abbreviation.
    /// </summary>
    public string TakeoffWeightString
    {
      get
      {
        string unit = "lbs";
        if (AircraftMassUnit != null && !string.IsNullOrEmpty(AircraftMassUnit.Abrevation))
        {
          unit = AircraftMassUnit.Abrevation;
        }

        return String.Format("{0,6}{1}", TakeoffWeightValue, unit);
      }
    }

    /// <summary>
    /// Setting it also re-announces AnalysisButtonString, which compares the analysed weights with
    /// the current ones.
    /// </summary>
    public ASMass AnalysedTakeoffWeight
    {
      get { return controller.AnalysedTakeoffWeight; }
      set
      {
        if (controller.AnalysedTakeoffWeight == value) return;
        controller.AnalysedTakeoffWeight = value;
        RaisePropertyChanged(() => AnalysedTakeoffWeight);
        RaisePropertyChanged(() => AnalysisButtonString);
      }
    }

    /// <summary>
    /// Slider ticks, in order: minimum, the planned take-off mass only when strictly between
    /// minimum and maximum, the midpoint, and the maximum. With minimum 30000, maximum 60001 and
    /// planned 45500.7 the ticks are 30000, 45500, 45000 and 60001.
    /// </summary>
    public DoubleCollection TakeoffTicks
    {
      get
      {
        DoubleCollection col = new DoubleCollection();
        col.Add(MinimumTakeoffWeight);
        if (Parent.FlightDataController.AircraftTakeOffMass != null)
        {
          if (Parent.FlightDataController.AircraftTakeOffMass.In(AircraftMassUnit) > MinimumTakeoffWeight &&
              Parent.FlightDataController.AircraftTakeOffMass.In(AircraftMassUnit) < MaximumTakeoffWeight)
          {
            col.Add((int)Parent.FlightDataController.AircraftTakeOffMass.In(AircraftMassUnit));
          }
        }
        // Integer division truncates the midpoint: (60001 + 30000) / 2 gives 45000.
        col.Add((MaximumTakeoffWeight + MinimumTakeoffWeight) / 2);
        col.Add(MaximumTakeoffWeight);
        return col;
      }
    }
    /// <summary>
    /// Unlike TakeoffWeight, this setter touches no other weight; clamping happens only through
    /// LandingWeightValue.
    /// </summary>
    public ASMass LandingWeight
    {
      get { return controller.LandingWeight; }
      set
      {
        if (LandingWeight != value)
        {
          controller.LandingWeight = value;
          RaisePropertyChanged(() => LandingWeight);
          RaisePropertyChanged(() => LandingWeightString);
          RaisePropertyChanged(() => AnalysisButtonString);
          RaisePropertyChanged(() => LandingWeightValue);
        }
      }
    }

    public ASMass AnalysedLandingWeight
    {
      get { return controller.AnalysedLandingWeight; }
      set
      {
        if (controller.AnalysedLandingWeight == value) return;
        controller.AnalysedLandingWeight = value;
        RaisePropertyChanged(() => AnalysedLandingWeight);
        RaisePropertyChanged(() => AnalysisButtonString);
      }
    }

    /// <summary>
    /// Whole aircraft units, capped by the controller's maximum when one exists. Without one the
    /// cap is MaximumLandingWeight's fallback of int.MaxValue, so the rounded minimum is returned
    /// unchanged and, unlike take-off, not floored at 0. The result is 0 when there is no minimum.
    /// </summary>
    public int MinimumLandingWeight
    {
      get
      {
        ASMass weight = controller.MinimumLandingWeight;
        if (weight != null)
        {
          int weightValue = (int)Math.Round(weight.In(AircraftMassUnit), 0);
          ASMass maxWeight = controller.MaximumLandingWeight;
          if (maxWeight != null)
          {
            int maxWeightValue = (int)Math.Round(maxWeight.In(AircraftMassUnit), 0);
            return Math.Min(weightValue, maxWeightValue);
          }
          return Math.Min(MaximumLandingWeight, weightValue);
        }
        return 0;
      }
    }

    /// <summary>
    /// Same rules as MaximumTakeoffWeight, applied to the landing limits.
    /// </summary>
    public int MaximumLandingWeight
    {
      get
      {
        ASMass weight = controller.MaximumLandingWeight;
        if (weight != null)
        {
          int weightValue = (int)Math.Round(weight.In(AircraftMassUnit), 0);

          ASMass minWeight = controller.MinimumLandingWeight;
          if (minWeight != null)
          {
            int minWeightValue = (int)Math.Round(minWeight.In(AircraftMassUnit), 0);
            return Math.Max(minWeightValue, weightValue);
          }
          return Math.Max(0, weightValue);
        }
        return int.MaxValue;
      }
    }

    /// <summary>
    /// When no landing weight exists, the value is stored as given, and the comparison below then
    /// finds no difference, so that first value is not clamped. Otherwise the value is clamped like
    /// TakeoffWeightValue, into the range from MinimumLandingWeight to MaximumLandingWeight.
    /// </summary>
    public int LandingWeightValue
    {
      get { return (LandingWeight == null) ? 0 : (int)LandingWeight.In(AircraftMassUnit, 0); }
      set
      {
        if (LandingWeight == null)
        {
          LandingWeight = ASMass.Create(value, AircraftMassUnit);
        }

        int currentWeight = (int)Math.Round(LandingWeight.In(AircraftMassUnit), 0);
        if (value != currentWeight)
        {
          int minWeight = MinimumLandingWeight;
          int maxWeight = MaximumLandingWeight;

          if (value < minWeight)
          {
            LandingWeight = ASMass.Create(minWeight, AircraftMassUnit);
          }
          else if (value > maxWeight)
          {
            LandingWeight = ASMass.Create(maxWeight, AircraftMassUnit);
          }
          else
          {
            LandingWeight = ASMass.Create(value, AircraftMassUnit);
          }
          RaisePropertyChanged(() => MaximumLandingWeight);
          RaisePropertyChanged(() => MinimumLandingWeight);
          RaisePropertyChanged(() => LandingWeightValue);

          RaisePropertyChanged(() => LandingTicks);
        }
      }
    }

    /// <summary>
    /// Same six-character, right-aligned format as TakeoffWeightString.
    /// </summary>
    public string LandingWeightString
    {
      get
      {
        string unit = "lbs";
        if (AircraftMassUnit != null && !string.IsNullOrEmpty(AircraftMassUnit.Abrevation))
        {
          unit = AircraftMassUnit.Abrevation;
        }

        return String.Format("{0,6}{1}", LandingWeightValue, unit);
      }
    }
    /// <summary>
    /// Ticks in order: minimum, the planned landing mass truncated to an integer, the midpoint and
    /// the maximum. A minimum of 30000, a planned 41000.9 and a maximum of 50000 give 30000, 41000,
    /// 40000 and 50000.
    /// </summary>
    public DoubleCollection LandingTicks
    {
      get
      {
        DoubleCollection col = new DoubleCollection();
        col.Add(MinimumLandingWeight);
        // Unlike TakeoffTicks, the planned landing mass is not range-checked. It is added only when
        // AircraftLandingMass is set.
        if (Parent.FlightDataController.AircraftLandingMass != null)
        {
          col.Add((int)Parent.FlightDataController.AircraftLandingMass.In(AircraftMassUnit));
        }
        col.Add((MaximumLandingWeight + MinimumLandingWeight) / 2);
        col.Add(MaximumLandingWeight);
        return col;
      }
    }

    public ObservableCollection<ACOptionViewItems> TakeoffACOptionItems
    {
      get { return m_TakeoffAircraftContaminationOptionItems; }
    }

    public ObservableCollection<ACOptionViewItems> LandingACOptionItems
    {
      get { return m_LandingAircraftContaminationOptionItems; }
    }

    public IEnumerable<FlapsViewItems> FlapsItems
    {
      get
      {
        return m_Items;
      }
    }
    /// <summary>
    /// Setting the same airport does nothing. Otherwise the controller's airport is replaced,
    /// aircraft contamination options are reloaded (and re-announced only if the controller preload
    /// succeeded), the derived class preloads airport data, and every airport-dependent text and
    /// flag is re-announced.
    /// </summary>
    public IAirport Airport
    {
      get { return controller.Airport; }
      set
      {
        if (controller.Airport == value) return;

        controller.Airport = value;

        if (preloadAircraftData())
        {
          RaisePropertyChanged(() => TakeoffACOptionItems);
          RaisePropertyChanged(() => LandingACOptionItems);
        }

        preloadAirportData(value);
        RaisePropertyChanged("Airport");
        RaisePropertyChanged(() => RunwayItems);
        RaisePropertyChanged(() => CaptionText);
        RaisePropertyChanged(() => RunwaysExpanderText);
        RaisePropertyChanged(() => ChildWindowLabel);
        RaisePropertyChanged(() => CanSelectAnalysis);
        RaisePropertyChanged(() => ShouldShowAnalysis);
      }
    }
    /// <summary>
    /// This setter writes and notifies even when the value is unchanged.
    /// </summary>
    public bool AirportIsSupported
    {
      get { return controller.AirportIsSupported; }
      set
      {
        controller.AirportIsSupported = value;
        RaisePropertyChanged(() => CanSelectAnalysis);
        RaisePropertyChanged(() => ShouldShowAnalysis);
      }
    }
    public IList<IEAnalysisEnabledRunway> Runways
    {
      get { return controller.Runways; }
      set
      {
        if (controller.Runways == value) return;
        controller.Runways = value;
        RaisePropertyChanged(() => RunwaysExpanderText);
        RaisePropertyChanged(() => Runways);
      }
    }

    /// <summary>
    /// Maps the session type to one of five runway slots on the flight specification. The getter
    /// returns null when the parent, its controller or the specification is missing, and throws for
    /// a type outside the five.
    /// </summary>
    public IEAnalysisEnabledRunway SelectedRunway
    {
      get
      {
        if (Parent == null || Parent.FlightDataController == null || Parent.FlightDataController.FlightSpec == null)
          return null;

        if (m_SessionType == RunwayAnalysisSessionType.Departure)
          return Parent.FlightDataController.FlightSpec.RunwayAnalysisDepartureRunway;
        else if (m_SessionType == RunwayAnalysisSessionType.Destination)
          return Parent.FlightDataController.FlightSpec.RunwayAnalysisDestinationRunway;
        else if (m_SessionType == RunwayAnalysisSessionType.Alt1)
          return Parent.FlightDataController.FlightSpec.RunwayAnalysisALT1Runway;
        else if (m_SessionType == RunwayAnalysisSessionType.Alt2)
          return Parent.FlightDataController.FlightSpec.RunwayAnalysisALT2Runway;
        else if (m_SessionType == RunwayAnalysisSessionType.DAlt)
          return Parent.FlightDataController.FlightSpec.RunwayAnalysisDALTRunway;
        else
          throw new ArgumentOutOfRangeException("m_SessionType", string.Format("The RunwayAnalysisSessionType {0} is not known", m_SessionType));
      }
      set
      {
        if (Parent == null || Parent.FlightDataController == null || Parent.FlightDataController.FlightSpec == null)
          return;

        // Each branch is tested on its own; only the slot that matches m_SessionType is written,
        // and any other type writes nothing.
        if (m_SessionType == RunwayAnalysisSessionType.Departure)
          Parent.FlightDataController.FlightSpec.RunwayAnalysisDepartureRunway = value;
        if (m_SessionType == RunwayAnalysisSessionType.Destination)
          Parent.FlightDataController.FlightSpec.RunwayAnalysisDestinationRunway = value;
        if (m_SessionType == RunwayAnalysisSessionType.Alt1)
          Parent.FlightDataController.FlightSpec.RunwayAnalysisALT1Runway = value;
        if (m_SessionType == RunwayAnalysisSessionType.Alt2)
          Parent.FlightDataController.FlightSpec.RunwayAnalysisALT2Runway = value;
        if (m_SessionType == RunwayAnalysisSessionType.DAlt)
          Parent.FlightDataController.FlightSpec.RunwayAnalysisDALTRunway = value;
        // A non-null runway starts a background mass-limit calculation when mass limits are shown.
        // The notifications below are raised at once, before that calculation finishes.
        if (ShouldShowMassLimits && value != null)
        {
          CalculateMassLimits();
        }

        RaisePropertyChanged(() => SelectedRunway);
        RaisePropertyChanged(() => SelectedRunwayText);
        RaisePropertyChanged(() => RunwaysExpanderText);
      }
    }

    /// <summary>
    /// Re-evaluates CalculateCommand, sets the calculating status and starts a new BackgroundWorker
    /// on each call. bg_DoWork runs off the calling thread, and bg_RunWorkerCompleted receives its
    /// result or the exception it threw.
    /// </summary>
    private void CalculateMassLimits()
    {
      CalculateCommand.RaiseCanExecuteChanged();
      Text = sr_Calculating;
      System.ComponentModel.BackgroundWorker worker = new System.ComponentModel.BackgroundWorker();
      worker.DoWork += bg_DoWork;
      worker.RunWorkerCompleted += bg_RunWorkerCompleted;
      worker.RunWorkerAsync();
    }

    /// <summary>
    /// On a successful result this writes the take-off limit, weather and runway name from the
    /// take-off part. For the landing entry whose airport ID matches this session's airport, it
    /// writes the landing limit, weather and runway name.
    /// </summary>
    private void bg_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
    {
      IsCalculating = false;

      // A worker exception is logged and shown as an error. No limits are changed, and the
      // notifications and the completed event below still run.
      if (e.Error != null)
      {
        r_Log.CriticalError(e.Error.ToString());
        Text = sr_Error;
        CalculationCompletedSuccessfully = false;
        Error = e.Error;
        RaisePropertyChanged(() => ErrorText);
      }
      else
      {
        // A null result, or one of another type, leaves the status and limits untouched; only the
        // notifications at the end run.
        IERWAResult refRWAResult = e.Result as IERWAResult;
        if (refRWAResult != null)
        {
          if (refRWAResult.Success)
          {
            Text = sr_Calculated;
            CalculationCompletedSuccessfully = true;
            if (refRWAResult.Takeoff != null)
            {
              CalculatedTakeoffLimit = refRWAResult.Takeoff.MaxRunwayTakeOffWeight;

              if (refRWAResult.Takeoff.Weather != null)
              {
                Pressure = refRWAResult.Takeoff.Weather.Pressure;
                Temperature = refRWAResult.Takeoff.Weather.TemperatureC;
                WindString = refRWAResult.Takeoff.Weather.WindString;
              }
              if (refRWAResult.Takeoff.SelectedRunway != null)
              {
                // The first entry in Runways takes the runway name returned by the calculation, so
                // Runways must hold at least one entry here; First throws on an empty list.
                Runways.First().Name = refRWAResult.Takeoff.SelectedRunway;
                RunwaysIsVisible = true;
                RaisePropertyChanged(() => SelectedRunwayText);
              }
            }
            if (refRWAResult.Landing != null)
            {
              // Entries for other airports are skipped. When the session has no airport, each
              // entry sets the status to error instead.
              foreach (IERWALandingAirportResult refLandingAirportResult in refRWAResult.Landing.LandingAirportResultList)
              {
                if (Airport != null)
                {
                  if (refLandingAirportResult.AirportICAOId == Airport.Identifier)
                  {
                    CalculatedLandingLimit = refLandingAirportResult.MaxRunwayLandingWeight;
                    if (refLandingAirportResult.Weather != null)
                    {
                      Pressure = refLandingAirportResult.Weather.Pressure;
                      Temperature = refLandingAirportResult.Weather.TemperatureC;
                      WindString = refLandingAirportResult.Weather.WindString;
                    }
                    if (refLandingAirportResult.SelectedRunway != null)
                    {
                      Runways.First().Name = refLandingAirportResult.SelectedRunway;
                      RunwaysIsVisible = true;
                      RaisePropertyChanged(() => SelectedRunwayText);
                    }
                  }
                }
                else
                {
                  Text = sr_Error;
                }
              }
            }
          }
          else
          {
            Text = sr_Error;
            // Only the take-off limit is cleared on an unsuccessful result; the landing limit
            // keeps its earlier value.
            CalculatedTakeoffLimit = null;
            CalculationCompletedSuccessfully = false;
          }
        }
      }

      // These flags depend on the calculation state and outcome, so they are re-announced after
      // every branch, including the error branch.
      RaisePropertyChanged(() => CloseIsClickable);
      RaisePropertyChanged(() => CancelIsClickable);
      RaisePropertyChanged(() => ShouldShowMetSettings);
      RaisePropertyChanged(() => WeightUnit);

      RaiseRWACalculationCompleted();
    }

    /// <summary>
    /// Listeners are notified first, then CalculateCommand is re-evaluated; its CanExecute reads
    /// IsCalculating, which was reset at the start of bg_RunWorkerCompleted.
    /// </summary>
    private void RaiseRWACalculationCompleted()
    {
      if (RWACalculationCompleted != null)
      {
        RWACalculationCompleted(this, EventArgs.Empty);
      }
      CalculateCommand.RaiseCanExecuteChanged();
    }

    public event EventHandler RWACalculationCompleted;

    /// <summary>
    /// Reads and writes the landing mass limit on the parent's flight specification. The getter
    /// returns null when the controller or the specification is missing, and the setter then
    /// ignores the write.
    /// </summary>
    public ASMass CalculatedLandingLimit
    {
      get
      {
        return (Parent.FlightDataController == null) || (Parent.FlightDataController.FlightSpec == null) ||
            (Parent.FlightDataController.FlightSpec != null && Parent.FlightDataController.FlightSpec.LandingMassLimitRunwayAnalysis == null)
            ? null
            : Parent.FlightDataController.FlightSpec.LandingMassLimitRunwayAnalysis;
      }
      set
      {
        if (Parent.FlightDataController == null) return;
        if (Parent.FlightDataController.FlightSpec == null) return;

        // After storing, this session's CalculatedLandingLimitChanged is raised with null
        // arguments, then the property change.
        Parent.FlightDataController.FlightSpec.LandingMassLimitRunwayAnalysis = value;
        OnCalculatedLandingLimitChanged(null);
        RaisePropertyChanged(() => CalculatedLandingLimit);
      }
    }
    /// <summary>
    /// Same pattern as CalculatedLandingLimit, applied to the take-off mass limit on the flight
    /// specification.
    /// </summary>
    public ASMass CalculatedTakeoffLimit
    {
      get
      {
        return (Parent.FlightDataController == null) || (Parent.FlightDataController.FlightSpec == null) ||
            (Parent.FlightDataController.FlightSpec != null && Parent.FlightDataController.FlightSpec.TakeOffMassLimitRunwayAnalysis == null)
            ? null
            : Parent.FlightDataController.FlightSpec.TakeOffMassLimitRunwayAnalysis;
      }
      set
      {
        if (Parent.FlightDataController == null) return;
        if (Parent.FlightDataController.FlightSpec == null) return;

        Parent.FlightDataController.FlightSpec.TakeOffMassLimitRunwayAnalysis = value;
        OnCalculatedTakeoffLimitChanged(null);
        RaisePropertyChanged(() => CalculatedTakeoffLimit);
      }
    }
    /// <summary>
    /// Runs on the worker thread: it marks the session as calculating, clears the success flag and
    /// passes the result to RunWorkerCompleted through e.Result. An exception thrown here arrives
    /// there as e.Error.
    /// </summary>
    private void bg_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
    {
      IsCalculating = true;
      CalculationCompletedSuccessfully = false;

      IERWAResult res = doCalculateMassLimits();

      e.Result = res;
    }

    public bool CalculationCompletedSuccessfully { get; set; }

    /// <summary>
    /// Clears the message list and builds met conditions in which at most the slot for this session
    /// type is filled. It then builds and sends the request and records a non-empty result message
    /// as a warning and non-empty error text as an error.
    /// </summary>
    private IERWAResult doCalculateMassLimits()
    {
      // Invoke runs synchronously on the UI dispatcher, so the list that bound properties read is
      // changed on the UI thread and the clear finishes before any new entry is added.
      GalaSoft.MvvmLight.Threading.DispatcherHelper.UIDispatcher.Invoke(new Action(() => ErrorsAndWarnings.Clear()));
      RaisePropertyChanged(() => DoesErrorsWarningsExist);

      MetConditions metConditions = new MetConditions
      {
        TakeOffMetCondition = GetTakeOffMetCondition(),
        LandingMetCondition = GetLandingMetCondition(),
        ALT1MetCondition = GetALT1MetCondition(),
        ALT2MetCondition = GetALT2MetCondition(),
        DALTMetCondition = GetDALTMetCondition()
      };
      // The request combines the parent's flight data, the met conditions, this session's flight
      // phase and the manager's provider type.
      IERWARequest request = RWARequestFactory.GetRWARequest(this.Parent.FlightDataController,
                                                             metConditions,
                                                             r_FlightPhase,
                                                             r_rwAnalysisManager.GetProviderType);
      IERWAResult result = r_rwAnalysisManager.CalculateRunwayAnalysis(request);

      if (!string.IsNullOrEmpty(result.Message))
      {
        // A non-empty message is logged at info level and shown as a warning; it does not make the
        // calculation fail.
        r_Log.Info("Calculation message from GarneRix: " + result.Message);
        GalaSoft.MvvmLight.Threading.DispatcherHelper.UIDispatcher.Invoke(new Action(() =>
          ErrorsAndWarnings.Add(new RunwayAnalysisWarning() { Header = "Info Message From GarneRix Server", Message = result.Message })));
        RaisePropertyChanged(() => ErrorText);
        RaisePropertyChanged(() => DoesErrorsWarningsExist);
        RaisePropertyChanged(() => DoesWarningsExist);
      }

      if (!string.IsNullOrEmpty(result.ErrorText))
      {
        r_Log.Warning("Error message: " + result.ErrorText);
        GalaSoft.MvvmLight.Threading.DispatcherHelper.UIDispatcher.Invoke(new Action(() =>
          ErrorsAndWarnings.Add(new RunwayAnalysisError() { Header = "Runway Analysis Error", Message = result.ErrorText })));
        RaisePropertyChanged(() => ErrorText);
        RaisePropertyChanged(() => DoesErrorsWarningsExist);
        RaisePropertyChanged(() => DoesErrorsExist);
      }
      // The success flag is set and announced here, on the worker thread, before
      // bg_RunWorkerCompleted sets it again from the result.
      if (result.Success)
      {
        CalculationCompletedSuccessfully = true;
        RaisePropertyChanged(() => CalculationCompletedSuccessfully);
      }
      return result;
    }


    /// <summary>
    /// Link text for the error area: "None" when the list is empty, otherwise a prompt to view the
    /// entries.
    /// </summary>
    public string ErrorText
    {
      get
      {
        if (!DoesErrorsWarningsExist)
        {
          return "None";
        }
        else
        {
          return "Click here to view errors/warnings";
        }
      }
    }

    public bool DoesErrorsWarningsExist
    {
      get
      {
        return ErrorsAndWarnings != null && ErrorsAndWarnings.Any();
      }
    }

    /// <summary>
    /// Errors and warnings share one list and are told apart only by their runtime type.
    /// </summary>
    public bool DoesErrorsExist
    {
      get
      {
        return ErrorsAndWarnings != null && ErrorsAndWarnings.Any(e => e is RunwayAnalysisError);
      }
    }

    public bool DoesWarningsExist
    {
      get
      {
        return ErrorsAndWarnings != null && ErrorsAndWarnings.Any(e => e is RunwayAnalysisWarning);
      }
    }

    public List<RunwayAnalysisErrorWarning> ErrorsAndWarnings { get; private set; }

    /// <summary>
    /// Wraps the session's pressure, temperature and wind as a met condition only when an airport
    /// with a non-empty identifier is set; otherwise it returns null.
    /// </summary>
    internal IEAirportMetCondition GetSessionMetCondition()
    {
      EAirportMetCondition retValue = null;
      if (Airport != null && !(string.IsNullOrEmpty(Airport.Identifier)))
      {
        retValue = new EAirportMetCondition
        {
          Pressure = Pressure,
          TemperatureC = Temperature,
          WindString = WindString
        };
      }
      return retValue;
    }

    /// <summary>
    /// This getter and the four after it return the same session pressure, temperature and wind,
    /// each only for its own session type and null for any other. A request therefore carries at
    /// most one filled met-condition slot.
    /// </summary>
    private IEAirportMetCondition GetTakeOffMetCondition()
    {
      EAirportMetCondition retValue = null;
      if (m_SessionType == RunwayAnalysisSessionType.Departure)
      {
        retValue = new EAirportMetCondition
        {
          Pressure = Pressure,
          TemperatureC = Temperature,
          WindString = WindString
        };
      }
      return retValue;
    }
    private IEAirportMetCondition GetLandingMetCondition()
    {
      EAirportMetCondition retValue = null;
      if (m_SessionType == RunwayAnalysisSessionType.Destination)
      {
        retValue = new EAirportMetCondition
        {
          Pressure = Pressure,
          TemperatureC = Temperature,
          WindString = WindString
        };
      }
      return retValue;
    }

    private IEAirportMetCondition GetALT1MetCondition()
    {
      EAirportMetCondition retValue = null;
      if (m_SessionType == RunwayAnalysisSessionType.Alt1)
      {
        retValue = new EAirportMetCondition
        {
          Pressure = Pressure,
          TemperatureC = Temperature,
          WindString = WindString
        };
      }
      return retValue;
    }
    private IEAirportMetCondition GetALT2MetCondition()
    {
      EAirportMetCondition retValue = null;

      if (m_SessionType == RunwayAnalysisSessionType.Alt2)
      {
        retValue = new EAirportMetCondition
        {
          Pressure = Pressure,
          TemperatureC = Temperature,
          WindString = WindString
        };
      }
      return retValue;
    }
    private IEAirportMetCondition GetDALTMetCondition()
    {
      EAirportMetCondition retValue = null;

      if (m_SessionType == RunwayAnalysisSessionType.DAlt)
      {
        retValue = new EAirportMetCondition
        {
          Pressure = Pressure,
          TemperatureC = Temperature,
          WindString = WindString
        };
      }
      return retValue;
    }

    /// <summary>
    /// Null when no airport is set or the airport has no runway list.
    /// </summary>
    public IEnumerable<IRunway> RunwayItems
    {
      get { return Airport != null && Airport.Runways != null ? Airport.Runways : null; }
    }

    public double Temperature
    {
      get { return controller.Temperature; }
      set
      {
        if (controller.Temperature != value)
        {
          controller.Temperature = value;
          RaisePropertyChanged(() => Temperature);
        }
      }
    }

    /// <summary>
    /// A different pressure is stored in the controller, and the unit and numeric value are
    /// re-announced with it.
    /// </summary>
    public Utility.ASUnits.Pressure.ASPressure Pressure
    {
      get { return controller.Pressure; }
      set
      {
        if (controller.Pressure != value)
        {
          controller.Pressure = value;
          RaisePropertyChanged("Pressure");
          RaisePropertyChanged(() => PressureUnit);
          RaisePropertyChanged(() => PressureValue);
        }
      }
    }

    /// <summary>
    /// The getter returns Pressure.BaseValue, or the standard pressure in hectopascals when no
    /// pressure is set.
    /// </summary>
    public double PressureValue
    {
      get
      {
        return (Pressure != null)
            ? Pressure.BaseValue
            : Utility.ASUnits.Pressure.ASPressure.StandardPressure.In<Utility.ASUnits.Pressure.HectoPascal>();
      }
      set
      {
        if (Pressure == null || Pressure.BaseValue != value)
        {
          //If we are given a high value for the pressure assume that the user intends to use hPa as their unit.
          //If we are given a low value assume we should switch to inHg.
          Utility.ASUnits.Pressure.IPressureUnit unit = (Pressure != null)
              ? Pressure.Unit as Utility.ASUnits.Pressure.IPressureUnit
              : new Utility.ASUnits.Pressure.HectoPascal();
          // Entering 1013 while the unit is inHg stores 1013 hPa, and entering 29.92 while the
          // unit is hPa stores 29.92 inHg. A value that already fits its unit, or any other unit,
          // is kept unchanged.
          if (value > 100 && unit is Utility.ASUnits.Pressure.InchMercury)
          {
            unit = new Utility.ASUnits.Pressure.HectoPascal();
          }
          else if (value <= 100 && unit is SelnoTix.Utility.ASUnits.Pressure.HectoPascal)
          {
            unit = new Utility.ASUnits.Pressure.InchMercury();
          }

          Pressure = Utility.ASUnits.Pressure.ASPressure.Create(unit, value);
          RaisePropertyChanged(() => PressureUnit);
          RaisePropertyChanged(() => PressureValue);
        }
      }
    }

    /// <summary>
    /// Abbreviation of the controller's current pressure unit, or the hectopascal abbreviation when
    /// no pressure is set.
    /// </summary>
    public string PressureUnit
    {
      get
      {
        return (controller.Pressure != null)
            ? controller.Pressure.Unit.Abrevation
            : new Utility.ASUnits.Pressure.HectoPascal().Abrevation;
      }
    }

    public string WindString
    {
      get { return controller.WindString; }
      set
      {
        if (controller.WindString != value)
        {
          controller.WindString = value;
          RaisePropertyChanged(() => WindString);
        }
      }
    }

    /// <summary>
    /// Returns " ! " only when both analysed weights exist and neither equals its current weight,
    /// so both weights have moved since the analysis; otherwise it returns two spaces.
    /// </summary>
    public string AnalysisButtonString
    {
      get
      {
        return (AnalysedTakeoffWeight == null || AnalysedLandingWeight == null || AnalysedTakeoffWeight == TakeoffWeight || AnalysedLandingWeight == LandingWeight) ? "  " : " ! ";
      }
    }

    public RunwayAnalysisViewModel Parent { get; set; }

    #endregion  // properties, event

    #region expander visibility
    public IAccount CurrentAccount
    {
      get
      {
        return Parent.CurrentAccount;
      }
    }

    /// <summary>
    /// This and the expander and visibility flags after it are plain view state; each setter stores
    /// and notifies only when the value changes.
    /// </summary>
    public bool ConditionsExpanderIsExpanded
    {
      get
      {
        return m_ConditionsExpanderIsExpanded;
      }
      set
      {
        if (m_ConditionsExpanderIsExpanded != value)
        {
          m_ConditionsExpanderIsExpanded = value;
          RaisePropertyChanged(() => ConditionsExpanderIsExpanded);
        }
      }
    }

    public bool ConditionsExpanderIsVisible
    {
      get
      {
        return m_ConditionsExpanderIsVisible;
      }
      set
      {
        if (m_ConditionsExpanderIsVisible != value)
        {
          m_ConditionsExpanderIsVisible = value;
          RaisePropertyChanged(() => ConditionsExpanderIsVisible);
        }
      }
    }

    public bool RunwaysExpanderIsExpanded
    {
      get
      {
        return m_RunwaysExpanderIsExpanded;
      }
      set
      {
        if (m_RunwaysExpanderIsExpanded != value)
        {
          m_RunwaysExpanderIsExpanded = value;
          RaisePropertyChanged(() => RunwaysExpanderIsExpanded);
        }
      }
    }

    public bool FlapSettingsExpanderIsExpanded
    {
      get
      {
        return m_FlapSettingsExpanderIsExpanded;
      }
      set
      {
        if (m_FlapSettingsExpanderIsExpanded != value)
        {
          m_FlapSettingsExpanderIsExpanded = value;
          RaisePropertyChanged(() => FlapSettingsExpanderIsExpanded);
        }
      }
    }

    public bool FlapSettingsExpanderIsVisible
    {
      get
      {
        return m_FlapSettingsExpanderIsVisible;
      }
      set
      {
        if (m_FlapSettingsExpanderIsVisible != value)
        {
          m_FlapSettingsExpanderIsVisible = value;
          RaisePropertyChanged(() => FlapSettingsExpanderIsVisible);
        }
      }
    }

    public bool RunwaysIsVisible
    {
      get
      {
        return m_RunwaysIsVisible;
      }
      set
      {
        if (m_RunwaysIsVisible != value)
        {
          m_RunwaysIsVisible = value;
          RaisePropertyChanged(() => RunwaysIsVisible);
        }
      }
    }

    public bool ShouldShowMassSettings
    {
      get { return m_ShouldShowMassSettings; }
      set
      {
        if (m_ShouldShowMassSettings != value)
        {
          m_ShouldShowMassSettings = value;
          RaisePropertyChanged(() => ShouldShowMassSettings);
        }
      }
    }

    public bool ShouldShowMassLimits
    {
      get { return m_ShouldShowMassLimits; }
      set
      {
        if (m_ShouldShowMassLimits != value)
        {
          m_ShouldShowMassLimits = value;
          RaisePropertyChanged(() => ShouldShowMassLimits);
        }
      }

    }

    private bool m_AreMetConditionsValid;
    /// <summary>
    /// Unlike the flags above, this setter notifies on every write, even when the value is
    /// unchanged.
    /// </summary>
    public bool AreMetConditionsValid
    {
      get { return m_AreMetConditionsValid; }
      set { m_AreMetConditionsValid = value; RaisePropertyChanged(() => AreMetConditionsValid); }
    }

    /// <summary>
    /// Joins the controller's flight airfield code, the airport identifier in parentheses when an
    /// airport is set, and "Runways" or "Runways / FlapSettings", depending on whether the flap
    /// settings expander is visible. It is empty when there is no controller.
    /// </summary>
    public string ChildWindowLabel
    {
      get
      {
        if (controller == null)
        {
          return string.Empty;
        }

        string airportID = string.Empty;
        if (Airport != null)
        {
          airportID = string.Format(" ({0})", Airport.Identifier);
        }
        if (FlapSettingsExpanderIsVisible)
        {
          return string.Format("{0}{1} Runways / FlapSettings", controller.FlightAirfieldCode, airportID);
        }
        return string.Format("{0}{1} Runways", controller.FlightAirfieldCode, airportID);
      }
    }
    /// <summary>
    /// Null runways give "Runways" and one runway gives "Runway". Three runways with 09L selected
    /// give "3 Runways (Selected: 09L)", and three with none selected give "3 Runways"; an empty
    /// list gives "0 Runways".
    /// </summary>
    public string RunwaysExpanderText
    {
      get
      {
        if (Runways == null)
        {
          return string.Format("Runways");
        }
        else if (Runways.Count == 1)
        {
          return string.Format("Runway");
        }
        else
        {
          return (SelectedRunway != null)
              ? string.Format("{0} Runways (Selected: {1})", Runways.Count(), SelectedRunway.Name)
              : string.Format("{0} Runways", Runways.Count());
        }
      }
    }


    /// <summary>
    /// Counts the selected options across both the take-off and landing lists, so two take-off and
    /// one landing selection read "3 runway conditions selected".
    /// </summary>
    public string ConditionsExpanderText
    {
      get
      {
        int conditionsTakeoffCount = (TakeoffACOptionItems != null)
            ? TakeoffACOptionItems.Where(i => i.IsSelected).Count()
            : 0;
        int conditionsLandingCount = (LandingACOptionItems != null)
            ? LandingACOptionItems.Where(i => i.IsSelected).Count()
            : 0;
        int conditionsCount = conditionsTakeoffCount + conditionsLandingCount;
        return string.Format("{0} runway conditions selected", conditionsCount);
      }
    }

    public string FlapSettingsExpanderText
    {
      get
      {
        int flapSettingsCount = 0;
        if (m_Items != null)
        {
          flapSettingsCount = m_Items.Where(i => i.IsSelected).Count();
        }
        return string.Format("{0} flapsettings selected", flapSettingsCount);
      }
    }
    #endregion

    #region property
    private string m_Text;
    public string Text
    {
      get
      {
        return m_Text;
      }
      set
      {
        if (m_Text != value)
        {
          m_Text = value;
          RaisePropertyChanged(() => Text);
        }
      }
    }


    private ObservableCollection<KeyValuePair<IERunway, IEAircraftFlapsConfiguration>> m_RunwayAnalysisSelections;
    /// <summary>
    /// The collection of runway and flap configuration pairs chosen for analysis; the constructor
    /// starts it empty.
    /// </summary>
    public ObservableCollection<KeyValuePair<IERunway, IEAircraftFlapsConfiguration>> RunwayAnalysisSelections
    {
      get
      {
        return m_RunwayAnalysisSelections;
      }
      set
      {
        // These two notifications are raised on every assignment, even when the same instance is
        // assigned again.
        RaisePropertyChanged(() => CloseIsClickable);
        RaisePropertyChanged(() => ConditionsExpanderText);
        if (m_RunwayAnalysisSelections == value) return;

        m_RunwayAnalysisSelections = value;
        RaisePropertyChanged(() => RunwayAnalysisSelections);
        RaisePropertyChanged(() => FlapSettingsExpanderText);

        // Null or empty selections clear the PDF and hide the results tab; a non-empty set leaves
        // both as they are.
        if (m_RunwayAnalysisSelections == null || !m_RunwayAnalysisSelections.Any())
        {
          PdfOutput = null;
          TabVisibility = System.Windows.Visibility.Collapsed;
        }
      }
    }
    public List<IERunwayAnalysisResult> RunwayAnalysisResult
    {
      get
      {
        return controller.RunwayAnalysisResult;
      }
      set
      {
        if (controller.RunwayAnalysisResult == value) return;

        controller.RunwayAnalysisResult = value;
        RaisePropertyChanged(() => RunwayAnalysisResult);
      }
    }

    /// <summary>
    /// Bytes of the first analysis report. RequestRunwayAnalyses fills them, and they are cleared
    /// when the selections become empty or a fetch fails.
    /// </summary>
    public byte[] PdfOutput
    {
      get { return controller.PdfOutput; }
      set
      {
        if (controller.PdfOutput == value) return;
        controller.PdfOutput = value;
        RaisePropertyChanged(() => PdfOutput);
      }
    }

    /// <summary>
    /// Becoming visible re-announces the two weights, so bindings read the controller's current
    /// values.
    /// </summary>
    public Visibility Visible
    {
      get { return m_Visible; }
      set
      {
        if (m_Visible == value) return;

        m_Visible = value;
        if (m_Visible == Visibility.Visible)
        {
          //Hack to get the values to re-evaluate themselves.
          RaisePropertyChanged(() => TakeoffWeight);
          RaisePropertyChanged(() => LandingWeight);
        }

        RaisePropertyChanged(() => Visible);
        RaisePropertyChanged(() => CloseIsClickable);
        RaisePropertyChanged(() => FlapSettingsExpanderText);
        RaisePropertyChanged(() => CanSelectAnalysis);
        RaisePropertyChanged(() => ShouldShowAnalysis);
      }
    }

    /// <summary>
    /// The first three notifications run on any change. Becoming visible also re-announces every
    /// weight, bound, tick and string, so the sliders show current controller values.
    /// </summary>
    public Visibility WindowVisible
    {
      get { return m_WindowVisible; }
      set
      {
        if (m_WindowVisible == value) return;
        m_WindowVisible = value;
        RaisePropertyChanged(() => WindowVisible);
        RaisePropertyChanged(() => CloseIsClickable);
        RaisePropertyChanged(() => FlapSettingsExpanderText);
        if (m_WindowVisible == Visibility.Visible)
        {
          //Hack to get the weights to re-evaluate themselves.
          RaisePropertyChanged(() => TakeoffWeight);
          RaisePropertyChanged(() => LandingWeight);
          RaisePropertyChanged(() => MinimumTakeoffWeight);
          RaisePropertyChanged(() => MinimumLandingWeight);
          RaisePropertyChanged(() => MaximumTakeoffWeight);
          RaisePropertyChanged(() => MaximumLandingWeight);
          RaisePropertyChanged(() => TakeoffWeightValue);
          RaisePropertyChanged(() => LandingWeightValue);
          RaisePropertyChanged(() => TakeoffTicks);
          RaisePropertyChanged(() => LandingTicks);
          RaisePropertyChanged(() => TakeoffWeightString);
          RaisePropertyChanged(() => LandingWeightString);
        }
      }
    }

    #endregion

    #region commands

    /// <summary>
    /// Replaced by preloadAircraftData and null until the first successful preload.
    /// </summary>
    private ObservableCollection<ACOptionViewItems> m_TakeoffAircraftContaminationOptionItems;
    private ObservableCollection<ACOptionViewItems> m_LandingAircraftContaminationOptionItems;
    private Visibility m_WindowVisible = Visibility.Collapsed;
    private bool m_ConditionsExpanderIsExpanded;
    private bool m_FlapSettingsExpanderIsExpanded;
    private bool m_ShouldShowMassLimits;
    private bool m_RunwaysExpanderIsExpanded;
    /// <summary>
    /// The session type chooses the title, the runway slot on the flight specification and the
    /// filled met-condition slot.
    /// </summary>
    internal RunwayAnalysisSessionType m_SessionType;


    /// <summary>
    /// Each read returns a new command; executing it shows the window first and then calls the
    /// derived OnOpen.
    /// </summary>
    public RelayCommand OpenCommand
    {
      get
      {
        return new RelayCommand(() =>
        {
          WindowVisible = Visibility.Visible;
          OnOpen();
        });
      }
    }

    /// <summary>
    /// The clicked option arrives as the command parameter. Conflicting selections in the take-off
    /// list are cleared before the texts and flags are re-announced.
    /// </summary>
    public RelayCommand<object> TakeoffConditionsClickedCommand
    {
      get
      {
        return new CondictionClickedCommand(p =>
        {
          OnConditionsClicked(p as ACOptionViewItems, TakeoffACOptionItems);
          RaisePropertyChanged(() => TakeoffACOptionItems);
          RaisePropertyChanged(() => ConditionsExpanderText);

          RaisePropertyChanged(() => CloseIsClickable);
        });
      }
    }

    /// <summary>
    /// Same as the take-off command, applied to the landing option list.
    /// </summary>
    public RelayCommand<object> LandingConditionsClickedCommand
    {
      get
      {
        return new CondictionClickedCommand(p =>
        {
          OnConditionsClicked(p as ACOptionViewItems, LandingACOptionItems);
          RaisePropertyChanged(() => LandingACOptionItems);
          RaisePropertyChanged(() => ConditionsExpanderText);

          RaisePropertyChanged(() => CloseIsClickable);
        });
      }
    }

    /// <summary>
    /// The clicked item is not used here; the command only re-announces the flap list, the close
    /// flag and the count text.
    /// </summary>
    public RelayCommand<object> FlapSettingsClickedCommand
    {
      get
      {
        return new FlapSettingsClickedCommand(p =>
        {
          RaisePropertyChanged(() => FlapsItems);

          RaisePropertyChanged(() => CloseIsClickable);
          RaisePropertyChanged(() => FlapSettingsExpanderText);
        });
      }
    }

    /// <summary>
    /// Close hides the window and calls the derived OnClose; CancelCommand below only hides it.
    /// </summary>
    public RelayCommand CloseCommand
    {
      get
      {
        return new RelayCommand(() =>
        {
          WindowVisible = Visibility.Collapsed;
          OnClose();
        });
      }
    }

    /// <summary>
    /// Setting null clears the controller's take-off weight. TakeoffWeightValue then reads 0, and
    /// the next value set through it always counts as a change and is clamped.
    /// </summary>
    public RelayCommand SetTakeoffWeightToPlannedCommand
    {
      get
      {
        return new RelayCommand(() =>
        {
          TakeoffWeight = null;
        });
      }
    }

    public RelayCommand SetLandingWeightToPlannedCommand
    {
      get
      {
        return new RelayCommand(() =>
        {
          LandingWeight = null;
        });
      }
    }

    public RelayCommand CancelCommand
    {
      get
      {
        return new RelayCommand(() =>
        {
          WindowVisible = Visibility.Collapsed;
        });
      }
    }

    private RelayCommand m_CalculateCommand;
    /// <summary>
    /// Cached so that the instance the view binds to is the one that CalculateMassLimits and
    /// RaiseRWACalculationCompleted re-evaluate. It can execute only when no calculation runs and a
    /// runway is selected.
    /// </summary>
    public RelayCommand CalculateCommand
    {
      get
      {
        if (m_CalculateCommand == null)
        {
          m_CalculateCommand = new RelayCommand(CalculateMassLimits, () => !IsCalculating && SelectedRunway != null);
        }
        return m_CalculateCommand;
      }
    }

    private RelayCommand m_ShowErrorTextCommand;
    public RelayCommand ShowErrorTextCommand
    {
      get
      {
        if (m_ShowErrorTextCommand == null)
        {
          m_ShowErrorTextCommand = new RelayCommand(ShowErrorText, ShowErrorText_CanExecute);
        }
        return m_ShowErrorTextCommand;
      }
    }

    private bool ShowErrorText_CanExecute()
    {
      return DoesErrorsWarningsExist;
    }

    private void ShowErrorText()
    {
      MessageBox.Show(GetErrorMessage(), "Errors/Warnings");
    }
    /// <summary>
    /// Puts each entry's header and message on separate lines, with a newline between entries, so
    /// two entries read as Header1, Message1, Header2 and Message2 on four lines.
    /// </summary>
    private string GetErrorMessage()
    {
      if (!DoesErrorsWarningsExist)
      {
        return "None";
      }
      StringBuilder builder = new StringBuilder();
      foreach (var errorWarning in ErrorsAndWarnings)
      {
        if (builder.Length == 0)
        {
          builder.AppendFormat("{0}{1}{2}", errorWarning.Header, Environment.NewLine, errorWarning.Message);
        }
        else
        {
          builder.AppendFormat("{1}{0}{1}{2}", errorWarning.Header, Environment.NewLine, errorWarning.Message);
        }
      }
      return builder.ToString();
    }
    #endregion

    private Exception m_Error;
    /// <summary>
    /// A new exception replaces the whole list with a single error built from its message, dropping
    /// the last calculation's warnings and errors; null only clears the list.
    /// </summary>
    public Exception Error
    {
      get
      {
        return m_Error;
      }
      set
      {
        if (m_Error == value)
          return;

        m_Error = value;
        ErrorsAndWarnings.Clear();
        if (m_Error != null)
        {
          ErrorsAndWarnings.Add(new RunwayAnalysisError() { Header = "Runway Analysis Error", Message = m_Error.Message });
        }
        RaisePropertyChanged(() => Error);
        RaisePropertyChanged(() => DoesErrorsWarningsExist);
        RaisePropertyChanged(() => DoesErrorsExist);
      }

    }

    public Visibility TabVisibility
    {
      get { return m_TabVisibility; }
      set
      {
        if (m_TabVisibility == value)
          return;

        m_TabVisibility = value;
        RaisePropertyChanged(() => TabVisibility);
      }
    }

    /// <summary>
    /// Unlike AircraftMassUnit, this has no pounds fallback and returns null when there is no
    /// aircraft.
    /// </summary>
    public SelnoTix.Utility.ASUnits.ASMass.IMassUnit WeightUnit
    {
      get
      {
        return Aircraft != null ? Aircraft.Type.WeightUnit : null;
      }
    }

    /// <summary>
    /// Empty in this class; a derived session type can override it.
    /// </summary>
    public virtual void RefreshStatus()
    {
    }

    /// <summary>
    /// Column header texts that each session type can override.
    /// </summary>
    public virtual string HeaderType
    {
      get { return "Type"; }
    }

    public virtual string HeaderTORA
    {
      get { return "TORA"; }
    }

    public virtual string HeaderTODA
    {
      get { return "TODA"; }
    }

    public virtual string HeaderLDA
    {
      get { return "LDA"; }
    }

    public bool WasCalculatedBeforeCBUpload { get; set; }

    public string CaptionText
    {
      get
      {
        return Airport != null
            ? "Runway Analysis for " + Airport.Identifier
            : "Runway Analysis for: (airport not selected)";
      }
    }

    public virtual bool MetIsReadOnly
    {
      get { return false; }
    }
    #region MethodsForUI

    /// <summary>
    /// Rebuilds the contamination options and flap items only when the controller preload succeeds;
    /// otherwise the old lists stay and only the texts and flags are re-announced.
    /// </summary>
    public void RefreshItems()
    {
      if (preloadAircraftData())
      {
        RaisePropertyChanged(() => TakeoffACOptionItems);
        RaisePropertyChanged(() => LandingACOptionItems);

        if (Parent.FlapSettings == null)
        {
          m_Items = new List<FlapsViewItems>();
        }
        else
        {
          List<FlapsViewItems> viewItems = Parent.FlapSettings.Select(fs => new FlapsViewItems(this)
          {
            FlapSetting = fs.SettingName,
            OriginalItem = fs
          }).ToList();

          // Unless the phase is TakeoffLanding, only flap settings for this session's phase are
          // kept, so a Landing session drops the Takeoff settings.
          if (r_FlightPhase != RunwayAnalysisFlightPhase.TakeoffLanding)
          {
            viewItems = viewItems.Where(i => i.OriginalItem.FlightPhase == r_FlightPhase).ToList();
          }

          m_Items = viewItems;
        }
      }

      RaisePropertyChanged(() => ConditionsExpanderText);
      RaisePropertyChanged(() => FlapSettingsExpanderText);

      RaisePropertyChanged(() => CloseIsClickable);
      RaisePropertyChanged(() => FlapsItems);
    }


    #endregion


    /// <summary>
    /// IsCalculating is reset by the callback once the asynchronous PDF fetch completes. The outer
    /// finally resets it only when the fetch could not be queued.
    /// </summary>
    public void RequestRunwayAnalyses(IEAircraft aircraft)
    {
      TabVisibility = System.Windows.Visibility.Visible;

      IsCalculating = true;
      Text = sr_Calculating;

      // Returns the PDF report of the first analysis result, or null when there are no results.
      Func<byte[]> method = () =>
      {
        return controller.RunwayAnalysisResult != null && controller.RunwayAnalysisResult.Any()
            ? controller.RunwayAnalysisResult.Select(temp => temp.RWAnalysisPDFReport).FirstOrDefault()
            : null;
      };
      bool queued = false;
      try
      {
        // The delegate's BeginInvoke runs the function on a thread-pool thread, and the callback
        // runs there too. It stores the bytes or, on an exception, logs and reports the error with
        // the flight specification's unique ID.
        method.BeginInvoke((r) =>
        {
          try
          {
            PdfOutput = method.EndInvoke(r);
          }
          catch (System.Exception e)
          {
            r_Log.CriticalError("An exception occurred while generating PDF " + e.Message);
            // Clearing the selections through the property also clears PdfOutput and hides the
            // results tab.
            RunwayAnalysisSelections = null;
            string errorMessage = "An error occurred while performing Runway Analysis. See logfile for further details!";
            CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.ERROR, errorMessage, Parent?.FlightDataController?.FlightSpec?.UniqueId);

            Error = e;
            PdfOutput = null;
          }
          finally
          {
            IsCalculating = false;
          }
        }, null);
        queued = true;
      }
      catch (System.Exception e)
      {
        // Failing to queue the delegate is handled like the callback's error path, but with a
        // different log and user message.
        r_Log.CriticalError("An exception occurred while invoking runway analysis worker thread " + e.Message);
        RunwayAnalysisSelections = null;
        string errorMessage = "An unknown error occurred while performing Runway Analysis. See logfile for further details!";
        CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.ERROR, errorMessage, Parent?.FlightDataController?.FlightSpec?.UniqueId);

        Error = e;
        PdfOutput = null;
      }
      finally
      {
        if (!queued)
        {
          IsCalculating = false;
        }
      }
    }

    /// <summary>
    /// Returns true only when the controller preload succeeds. In that case both option lists are
    /// rebuilt, all unselected, from the Values of Item2 of the controller's take-off and landing
    /// option sets.
    /// </summary>
    private bool preloadAircraftData()
    {
      if (controller.PreloadAircraftData())
      {
        m_TakeoffAircraftContaminationOptionItems = new ObservableCollection<ACOptionViewItems>(
            controller.TakeoffAircraftContaminationOptions.Item2.Values.Select(v => new ACOptionViewItems(this, v, false)));

        m_LandingAircraftContaminationOptionItems = new ObservableCollection<ACOptionViewItems>(
            controller.LandingAircraftContaminationOptions.Item2.Values.Select(v => new ACOptionViewItems(this, v, false)));

        return true;
      }
      return false;
    }

    /// <summary>
    /// Collects the IDs of selected options from the lists that match the flight phase; the HashSet
    /// drops duplicates. With take-off IDs 2 and 5, landing IDs 5 and 7 and phase TakeoffLanding,
    /// the result holds 2, 5 and 7.
    /// </summary>
    private int[] contaminationOptions()
    {
      HashSet<int> options = new HashSet<int>();
      if (r_FlightPhase == RunwayAnalysisFlightPhase.Takeoff || r_FlightPhase == RunwayAnalysisFlightPhase.TakeoffLanding)
      {
        options.UnionWith(m_TakeoffAircraftContaminationOptionItems.Where(item => item.IsSelected).Select(item => item.ID));
      }
      if (r_FlightPhase == RunwayAnalysisFlightPhase.Landing || r_FlightPhase == RunwayAnalysisFlightPhase.TakeoffLanding)
      {
        options.UnionWith(m_LandingAircraftContaminationOptionItems.Where(item => item.IsSelected).Select(item => item.ID));
      }
      return options.ToArray();
    }

    /// <summary>
    /// Works within one list only. If the newly selected option lists 3 and 4 as conflicting and
    /// option 3 is selected in the same list, option 3 is cleared and option 4 is left as it is.
    /// </summary>
    private void OnConditionsClicked(ACOptionViewItems option, ObservableCollection<ACOptionViewItems> optionItems)
    {
      //Do not deselect other options when option is de-chosen.

      if (option == null) return;

      if (option.IsSelected)
      {
        //If the option being selected has conflicting options turn those off.
        if (option.OriginalItem.ConflictingOptions != null)
        {
          //find selected options exist in the conflicting property list
          foreach (int conflictedID in option.OriginalItem.ConflictingOptions)
          {
            IEnumerable<ACOptionViewItems> existingItems = optionItems.Where(
                toItem => toItem.ID == conflictedID &&
                    toItem.IsSelected);

            if (existingItems != null && existingItems.Count() > 0)
            {
              foreach (var item in existingItems)
              {
                item.IsSelected = false;
              }
            }
          }
        }
      }
    }
    /// <summary>
    /// Passes straight through to the controller and raises no change notification.
    /// </summary>
    public bool UseMaxLandingWeight
    {
      get
      {
        return controller.UseMaxLandingWeight;
      }
      set
      {
        controller.UseMaxLandingWeight = value;
      }
    }

    private bool m_EnableTakeOffAdjustments = true;
    /// <summary>
    /// Stores and notifies on every write. Turning it off pins TakeoffWeight to
    /// MaximumTakeoffWeight, and RaisePropertyChangedEvents keeps it pinned on later flight
    /// changes.
    /// </summary>
    public bool EnableTakeOffAdjustments
    {
      get
      {
        return m_EnableTakeOffAdjustments;
      }
      set
      {
        m_EnableTakeOffAdjustments = value;
        if (!m_EnableTakeOffAdjustments)
        {
          TakeoffWeight = ASMass.Create(MaximumTakeoffWeight, AircraftMassUnit);
        }
        RaisePropertyChanged(() => EnableTakeOffAdjustments);
      }
    }

    /// <summary>
    /// Returns the same unit as AircraftMassUnit, falling back to the equal default held in
    /// s_DefaultMassUnit.
    /// </summary>
    protected IMassUnit getACMassUnit()
    {
      if (Aircraft != null && Aircraft.Type != null && Aircraft.Type.WeightUnit != null)
      {
        return Aircraft.Type.WeightUnit;
      }
      return s_DefaultMassUnit;
    }


    /// <summary>
    /// The data controller is released and the handlers attached to Parent events in the
    /// constructor are detached.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
      if (disposing)
      {
        // free managed resources
        r_DataController?.Dispose();
        // Handlers are removed from the same parent and flight data controller they were attached
        // to, so those events no longer call into this session or its disposed controller.
        if (Parent != null)
        {
          Parent.CalculatedTakeoffLimitChanged -= Parent_CalculatedTakeoffLimitChanged;
          Parent.CalculatedLandingLimitChanged -= Parent_CalculatedLandingLimitChanged;
          if (Parent.FlightDataController != null)
          {
            Parent.FlightDataController.FlightSpecificationChanged -= RaisePropertyChangedEvents;
            Parent.FlightDataController.FlightLogChanged -= RaisePropertyChangedEvents;
          }
        }
      }
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

  }
}
