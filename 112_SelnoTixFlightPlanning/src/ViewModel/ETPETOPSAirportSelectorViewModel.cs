/*
 * Lets the user choose the alternate airports and the ETOPS circle display for one flight, staging
 * each edit in local fields until it is applied to the flight specification held by the flight
 * data controller. Opening the window loads the named airport areas on a background worker. It
 * then fills the usable-airport list, sorted by distance, either from an area matching the city
 * pair or from the flight's stored alternates. Selection changes queue airports in the weather and
 * NOTAM fetchers, whose update events rebuild the combined texts. Many edits call
 * RaiseTemporaryETOPSChangedEvent to push a preview to the controller; the apply command copies
 * the staged values into the spec and runs the flight calculation, and cancel reloads the staged
 * values from the spec.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.UIInfrastructure.ViewModels;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.EtopsAreas.Mediator;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.FlightPlanning.ViewModel.AirportDataFetcher;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.FlightPlanning.ViewModel
{
  /// <summary>
  /// Disposing this view model also disposes the flight data controller passed to the constructor,
  /// together with the area worker and both fetchers, so the controller's lifetime ends with this
  /// object.
  /// </summary>
  public class ETPETOPSAirportSelectorViewModel : ASViewModelBase, IDisposable
  {
    #region NavigationRequest

    /// <summary>
    /// Raised only by the apply command, after the flight's ExOPS flag has been written; the sender
    /// is the string "SetTitleChangedEvent", not this view model.
    /// </summary>
    public event EventHandler TitleChanged;
    public void RaiseTitleChangedEvent()
    {
      TitleChanged?.Invoke("SetTitleChangedEvent", EventArgs.Empty);
    }

    #endregion NavigationRequest


    #region fields and constructor

    /// <summary>
    /// Staged custom-circle radius in whole nautical miles; values copied from the spec are
    /// truncated by the int cast.
    /// </summary>
    private int m_TemporaryNauticalMilesEtopsCircleCustom;
    /// <summary>
    /// Staged custom-circle time in whole minutes, truncated from the spec's TimeSpan; apply turns
    /// it back into a TimeSpan of that many minutes.
    /// </summary>
    private int m_TemporaryTimeEtopsCircleCustom;
    /// <summary>
    /// The staged CB and map flags start true, and each matching getter also reports true while its
    /// circle is undefined, so an undefined circle never reads as hidden.
    /// </summary>
    private bool m_TemporaryShowOnCBETOPSCircle0 = true;
    private bool m_TemporaryShowOnMapETOPSCircle0 = true;
    private bool m_TemporaryShowOnCBETOPSCircle1 = true;
    private bool m_TemporaryShowOnMapETOPSCircle1 = true;
    private bool m_TemporaryShowOnCBETOPSCircle2 = true;
    private bool m_TemporaryShowOnMapETOPSCircle2 = true;
    private bool m_TemporaryShowOnCBETOPSCircleCustom = true;
    private bool m_TemporaryShowOnMapETOPSCircleCustom = true;
    /// <summary>
    /// Backs the custom-circle toggle: set from whether the spec has a custom circle during setup
    /// and cancel, and cleared by the controller's circle event when the spec no longer has one.
    /// </summary>
    private bool m_ShowETOPSCustom;
    private int m_IcingPercentage;

    private bool m_ShowETPETOPSAirportSelectorWindow;
    private ObservableCollection<ETPETOPSAreaDefinition> m_ETPETOPSAreaList;
    private IUser m_User;
    private ETPETOPSAreaDefinition m_SelectedETPETOPSArea;
    private ObservableCollection<UsableETPETOPSAirportDefinition> m_UsableETPETOPSAirportList;
    /// <summary>
    /// Most getters read the controller's FlightSpec live; only the Temporary fields hold staged
    /// copies.
    /// </summary>
    private readonly CFlightDataController m_FlightDataController;
    private string m_AdHocAirport;
    private string m_SelectedAirportsWxText;
    private string m_SelectedAirportsNotamText;
    /// <summary>
    /// Builds the area list off the UI thread; RefreshETOPSAreasList starts it and the completion
    /// handler fills ETPETOPSAreaList.
    /// </summary>
    private BackgroundWorker m_EtopsAreaBackgroundWorker;
    private bool m_IsEtopsAreaListRefreshInProgress;
    /// <summary>
    /// Both fetchers exist from construction on; setup sets their refresh interval and user and
    /// subscribes to their update events.
    /// </summary>
    private readonly AirportWXFetcher m_AirportWXFetcher = new AirportWXFetcher();
    private readonly AirportNOTAMFetcher m_AirportNOTAMFetcher = new AirportNOTAMFetcher();
    /// <summary>
    /// Read only once, when the fetchers are configured during setup; changing them later does not
    /// reach the fetchers.
    /// </summary>
    private int m_WXRefreshIntervalMinutes = 2;
    private int m_NOTAMRefreshIntervalMinutes = 2;
    /// <summary>
    /// Created on first use by AirportManagerInstance and then kept, tied to the flight's departure
    /// time at that moment.
    /// </summary>
    private AirportManager m_AirportManagerInstance;
    /// <summary>
    /// Set true by staged edits and the preview path, reset at several points; together with the
    /// apply command's precondition it decides whether ChangesNotAppliedMessage shows text.
    /// </summary>
    private bool m_IsDirty;
    /// <summary>
    /// Staged ExOPS flag: loaded from the spec when the window opens, written to the spec on apply,
    /// and recomputed as "more than one airport ticked" on each single selection change.
    /// </summary>
    private bool m_IsExOPSFlight;

    /// <summary>
    /// Setup runs before the controller's circle event is subscribed, so the first handler call
    /// sees the lists, fetchers and commands already built.
    /// </summary>
    public ETPETOPSAirportSelectorViewModel(CFlightDataController flightDataController)
    {
      if (flightDataController == null)
        throw new ArgumentNullException();
      m_FlightDataController = flightDataController;

      InitializeETPETOPSAirportSelectorViewModel();

      m_FlightDataController.CustomEtopsCircleChanged += m_FlightDataController_CustomETOPSCircleChanged;
    }

    /// <summary>
    /// Acts only when the sender is the string "SetETOPSCircles". It reloads the staged flags of
    /// the three numbered circles from the spec and can switch the custom toggle off, but never on;
    /// the staged custom-circle values are left untouched.
    /// </summary>
    private void m_FlightDataController_CustomETOPSCircleChanged(object sender, EventArgs e)
    {
      if (sender != null)
      {
        var sendParam = sender as string;
        if (!string.IsNullOrEmpty(sendParam))
        {
          if (sendParam == "SetETOPSCircles")
          {
            CopyETOPSCirclesFromSpec();
            if (!IsDefinedETOPSCircleCustom)
              m_ShowETOPSCustom = false;
            RaisePropertyChangedETOPSCircles();
          }
        }
      }
    }

    
    /// <summary>
    /// Wires fetchers, lists, commands and the area worker, then loads the staged icing and circle
    /// values from the spec. The custom-circle copy follows UpdateETOPSCircleCustumSettings so it
    /// reads the spec as that call leaves it, and one notification pass follows all copies.
    /// </summary>
    private void InitializeETPETOPSAirportSelectorViewModel()
    {
      m_User = m_FlightDataController.User;

      m_AirportWXFetcher.WXRefreshIntervalMinutes = m_WXRefreshIntervalMinutes;
      m_AirportWXFetcher.User = m_User;
      m_AirportWXFetcher.WXUpdated += m_AirportWXFetcher_WXUpdated;

      m_AirportNOTAMFetcher.NOTAMRefreshIntervalMinutes = m_NOTAMRefreshIntervalMinutes;
      m_AirportNOTAMFetcher.User = m_User;
      m_AirportNOTAMFetcher.NOTAMUpdated += m_AirportNOTAMFetcher_NOTAMUpdated;

      // Must exist before any path reaches UpdateWXAndNOTAMsForAirports or
      // RaiseTemporaryETOPSChangedEvent, which query this list without a null check.
      m_UsableETPETOPSAirportList = new ObservableCollection<UsableETPETOPSAirportDefinition>();
      ETPETOPSAreaList = new ObservableCollection<ETPETOPSAreaDefinition>();

      // The add and apply actions re-check their CanExecute methods themselves, so a direct call
      // is guarded as well as a bound one.
      AddAdHocAirportCommand = new GalaSoft.MvvmLight.Command.RelayCommand(AddAdHocAirport, AddAdHocAirportCanExecute);
      ApplyUsableAirportsToFlightCommand = new GalaSoft.MvvmLight.Command.RelayCommand(ApplyUsableAirportsToFlight, ApplyUsableAirportsToFlightCanExecute);
      CancelETPETOPSAirportSelectorCommand = new GalaSoft.MvvmLight.Command.RelayCommand(CancelETPETOPSAirportSelector, CancelETPETOPSAirportSelectorCanExecute);

      m_EtopsAreaBackgroundWorker = new BackgroundWorker();
      m_EtopsAreaBackgroundWorker.DoWork += EtopsAreaBackgroundWorker_DoWork;
      m_EtopsAreaBackgroundWorker.RunWorkerCompleted += EtopsAreaBackgroundWorker_RunWorkerCompleted;

      // Loads the field without going through the setter, so startup does not mark the view model
      // dirty.
      ResetFlightIcingPercentage();

      CopyETOPSCirclesFromSpec();

      m_FlightDataController.UpdateETOPSCircleCustumSettings();
      CopyETOPSCircleCustomFromSpec();
      RaisePropertyChangedETOPSCircles();
    }

    /// <summary>The local copies of the defined circles' CB and map settings, read from the spec.</summary>
    private void CopyETOPSCirclesFromSpec()
    {
      // Only circles whose key exists are copied; a missing circle keeps its previous staged
      // flags, which start as true.
      if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null)
      {
        if (IsDefinedETOPSCircle0)
        {
          m_TemporaryShowOnCBETOPSCircle0 = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].ShowOnCB;
          m_TemporaryShowOnMapETOPSCircle0 = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].ShowOnMap;
        }
        if (IsDefinedETOPSCircle1)
        {
          m_TemporaryShowOnCBETOPSCircle1 = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].ShowOnCB;
          m_TemporaryShowOnMapETOPSCircle1 = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].ShowOnMap;
        }
        if (IsDefinedETOPSCircle2)
        {
          m_TemporaryShowOnCBETOPSCircle2 = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].ShowOnCB;
          m_TemporaryShowOnMapETOPSCircle2 = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].ShowOnMap;
        }
      }
    }

    /// <summary>The local copies of the custom circle's settings, read from the spec; the custom toggle is on when the spec has one.</summary>
    private void CopyETOPSCircleCustomFromSpec()
    {
      if (IsDefinedETOPSCircleCustom)
      {
        m_TemporaryShowOnCBETOPSCircleCustom = m_FlightDataController.FlightSpec.ETOPSCircleCustom.ShowOnCB;
        m_TemporaryShowOnMapETOPSCircleCustom = m_FlightDataController.FlightSpec.ETOPSCircleCustom.ShowOnMap;
        // Truncated by the int cast, e.g. a 180.7 NM radius stages as 180 and a 90.5 minute time
        // as 90.
        m_TemporaryNauticalMilesEtopsCircleCustom = (int)m_FlightDataController.FlightSpec.ETOPSCircleCustom.FlightDistance.In(new NauticalMile());
        m_TemporaryTimeEtopsCircleCustom = (int)m_FlightDataController.FlightSpec.ETOPSCircleCustom.FlightTime.TotalMinutes;
      }
      // Set even when the spec has no custom circle, so setup and cancel turn the toggle off in
      // that case.
      m_ShowETOPSCustom = IsDefinedETOPSCircleCustom;
    }

    /// <summary>
    /// Fetchers raise this when refreshed data arrives; rebuilding from the current selection
    /// replaces the empty text shown while the fetcher was busy.
    /// </summary>
    private void m_AirportWXFetcher_WXUpdated(object sender, EventArgs e)
    {
      GenerateSelectedAirportsWXText();
    }

    private void m_AirportNOTAMFetcher_NOTAMUpdated(object sender, EventArgs e)
    {
      GenerateSelectedAirportsNOTAMText();
    }

    /// <summary>
    /// The view model re-raises this whenever it rebuilds the texts, so the bound value follows the
    /// fetcher's state at those moments.
    /// </summary>
    public bool IsWXFetcherBusy
    {
      get { return m_AirportWXFetcher.IsBusy; }
    }

    public bool IsNOTAMFetcherBusy
    {
      get { return m_AirportNOTAMFetcher.IsBusy; }
    }

    /// <summary>
    /// Fills the area list once the worker finishes; an error, or a result that is not a sequence
    /// of definitions, leaves the list as it was, but the dirty and in-progress flags are reset
    /// either way.
    /// </summary>
    private void EtopsAreaBackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs runWorkerCompletedEventArgs)
    {
      var areaList = runWorkerCompletedEventArgs.Error == null ? runWorkerCompletedEventArgs.Result as IEnumerable<ETPETOPSAreaDefinition> : null;

      if (areaList != null)
      {
        // A deferred query over the live usable list: its ToList below snapshots the airports
        // before the area is selected, but the later filter reads it again after selection has
        // rebuilt the list, so each rebuilt entry matches itself and is ticked.
        var usableAirportsList = UsableETPETOPSAirportList.Select(airport => airport.Airport);
        ETPETOPSAreaList = new ObservableCollection<ETPETOPSAreaDefinition>(areaList);

        // With no staged airports, each area matching the flight's city pair is selected in turn,
        // so the last match in list order wins and each selection rebuilds the usable list.
        if (UsableETPETOPSAirportList == null || UsableETPETOPSAirportList.Count == 0)
        {
          foreach (var areaDefinition in areaList)
          {
            if (DoesAreaDefinitionMatchCitypair(areaDefinition))
            {
              SelectedETPETOPSArea = areaDefinition;
            }
          }
        }
        else if (areaList.Any() && UsableETPETOPSAirportList.Any())
        {
          // With staged airports, as when the window opened with alternates already in the spec
          // while the worker was still running, the current-flight area takes over those airports
          // so that selecting it rebuilds the same set.
          var currentAreaList = areaList.FirstOrDefault(a => a.IsCurrentFlightAreaList);
          if (currentAreaList != null)
          {
            currentAreaList.AirportList = usableAirportsList.ToList();
            SelectedETPETOPSArea = currentAreaList;
            foreach (var airportDefinition in UsableETPETOPSAirportList.Where(airportDefinition => usableAirportsList.Any(a => a.Identifier == airportDefinition.Airport.Identifier)))
            {
              airportDefinition.IsSelected = true;
            }
          }
        }
      }
      // Selecting an area above marks the view model dirty; loading is not a user edit, so the
      // flag is cleared here.
      IsDirty = false;
      IsETOPSAreaListRefreshInProgress = false;
    }

    /// <summary>
    /// Expects area names shaped "DEP-DES" and splits at the first dash; a name with no dash, a
    /// dash first or last, or a part longer than four characters never matches. E.g. "EDDF-KJFK"
    /// splits into "EDDF" and "KJFK", while "EDDF-KJFK-2" gives "KJFK-2", six characters, and
    /// fails.
    /// </summary>
    private bool DoesAreaDefinitionMatchCitypair(ETPETOPSAreaDefinition areaDefinition)
    {
      if (areaDefinition == null || string.IsNullOrEmpty(areaDefinition.AreaName) || m_FlightDataController.FlightSpec == null || m_FlightDataController.FlightSpec.DepartureAirport == null || m_FlightDataController.FlightSpec.DestinationAirport == null)
        return false;

      var dashIndex = areaDefinition.AreaName.IndexOf("-", StringComparison.Ordinal);
      if (dashIndex <= 0)
        return false;

      if (areaDefinition.AreaName.Length <= dashIndex + 1)
        return false;

      var depAirport = areaDefinition.AreaName.Substring(0, dashIndex);
      var desAirport = areaDefinition.AreaName.Substring(dashIndex + 1);
      if (depAirport.Length > 4 || desAirport.Length > 4)
        return false;

      // Only the name parts are upper-cased; the flight's identifiers are compared ordinally as
      // stored, so a lower-case identifier would not match.
      var flightSpec = m_FlightDataController.FlightSpec;
      // Compares only the first N characters of the flight's identifiers, where N is the length of
      // each part of the area name. So an area "EDD-KJF" matches departure EDDF and destination
      // KJFK. The part lengths are capped at 4 above, and an identifier shorter than a part does
      // not match.
      if (flightSpec.DepartureAirport.Identifier.StartsWith(depAirport.ToUpperInvariant(), StringComparison.Ordinal) && flightSpec.DestinationAirport.Identifier.StartsWith(desAirport.ToUpperInvariant(), StringComparison.Ordinal))
        return true;

      return false;
    }

    /// <summary>
    /// Runs on a worker thread and sets no bound property; the list reaches the UI thread through
    /// e.Result. One definition is built per area name, each stamped with the flight's departure
    /// time and the user.
    /// </summary>
    private void EtopsAreaBackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
    {
      var etopsAreaList = new MEtopsAreaManager(m_User).GetAreaNames().Select(areaName => new ETPETOPSAreaDefinition(m_FlightDataController.FlightSpec.DepartureTime, m_User) { AreaName = areaName }).ToList();

      // The first area stands for the flight's own list: "from file" in its name becomes "from
      // flight" (an ordinal, case-sensitive replace that leaves other names as they are) and it is
      // flagged as current.
      if (etopsAreaList.Any())
      {
        var firstAreaDefinition = etopsAreaList.First();
        firstAreaDefinition.AreaName = firstAreaDefinition.AreaName.Replace("from file", "from flight");
        firstAreaDefinition.IsCurrentFlightAreaList = true;
      }

      e.Result = etopsAreaList;
    }

    /// <summary>
    /// Gets or sets whether the ETOPS airport selector window is visible.
    /// </summary>
    public bool ShowETPETOPSAirportSelectorWindow
    {
      get { return m_ShowETPETOPSAirportSelectorWindow; }
      // Opening either starts the area load, when none are loaded yet, or rebuilds the usable list
      // from the area still selected, since a null assignment keeps the selection but reruns the
      // rebuild. Alternates stored in the spec are then merged in as ticked and the staged ExOPS
      // flag is reloaded. Closing only raises notifications.
      set
      {
        m_ShowETPETOPSAirportSelectorWindow = value;
        if (m_ShowETPETOPSAirportSelectorWindow)
        {
          if (ETPETOPSAreaList == null || !ETPETOPSAreaList.Any())
            RefreshETOPSAreasList();
          else
            SelectedETPETOPSArea = null;

          // The area load is asynchronous, so on first opening these alternates are staged before
          // the areas arrive, and the completion handler then takes its staged-airports branch.
          if (m_FlightDataController.FlightSpec.ExOPSAirportList != null && m_FlightDataController.FlightSpec.ExOPSAirportList.Any())
            SetUsableSelectedAirportsFromFlightSpec(m_FlightDataController.FlightSpec);

          // Goes through the setter, so opening the window marks the view model dirty.
          IsExOPSFlight = m_FlightDataController.FlightSpec.IsExOPSFlight;
          RaisePropertyChangedETOPSCircles();
        }
        RaisePropertyChanged(() => NauticalMilesEtopsCircleCustom);
        RaisePropertyChanged(() => ShowETOPSCustom);
        RaisePropertyChanged(() => ShowETPETOPSAirportSelectorWindow);
      }
    }

    /// <summary>
    /// Set before the worker is started and cleared by its completion handler, including when
    /// loading fails.
    /// </summary>
    public bool IsETOPSAreaListRefreshInProgress
    {
      get { return m_IsEtopsAreaListRefreshInProgress; }
      set
      {
        m_IsEtopsAreaListRefreshInProgress = value;
        RaisePropertyChanged(() => IsETOPSAreaListRefreshInProgress);
      }
    }

    /// <summary>
    /// The circle getters read the spec directly, so after the spec changes outside these setters
    /// this pass is what tells the view; it also refreshes the dirty state and its message.
    /// </summary>
    public void RaisePropertyChangedETOPSCircles()
    {
      RaisePropertyChanged(() => IsDefinedETOPSCircle0);
      RaisePropertyChanged(() => TimeEtopsCircle0);
      RaisePropertyChanged(() => NauticalMilesEtopsCircle0);
      RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircle0);
      RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircle0);

      RaisePropertyChanged(() => IsDefinedETOPSCircle1);
      RaisePropertyChanged(() => TimeEtopsCircle1);
      RaisePropertyChanged(() => NauticalMilesEtopsCircle1);
      RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircle1);
      RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircle1);

      RaisePropertyChanged(() => IsDefinedETOPSCircle2);
      RaisePropertyChanged(() => TimeEtopsCircle2);
      RaisePropertyChanged(() => NauticalMilesEtopsCircle2);
      RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircle2);
      RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircle2);

      RaisePropertyChanged(() => IsDefinedETOPSCircleCustom);
      RaisePropertyChanged(() => TemporaryNauticalMilesEtopsCircleCustom);
      RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircleCustom);
      RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircleCustom);
      RaisePropertyChanged(() => ShowETOPSCustom);
      RaisePropertyChanged(() => IsExOPSFlight);

      RaisePropertyChanged(() => IsDirty);
      RaisePropertyChanged(() => ChangesNotAppliedMessage);
    }

    /// <summary>
    /// True only when the spec's circle map has key 0; every circle-0 getter and setter checks this
    /// before indexing. Circles 1 and 2 repeat this pattern with keys 1 and 2.
    /// </summary>
    public bool IsDefinedETOPSCircle0
    {
      get
      {
        bool bRetVal = false;
        if ((m_FlightDataController != null) && (m_FlightDataController.FlightSpec != null) && (m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null))
        {
          if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(0))
          {
            bRetVal = true;
          }
        }
        return bRetVal;
      }
    }

    /// <summary>
    /// Empty when circle 0 is undefined; otherwise the minutes become an invariant-culture string
    /// before formatting, e.g. 180 minutes shows "180 minutes" and 90.5 shows "90.5 minutes".
    /// </summary>
    public string TimeEtopsCircle0
    {
      get
      {
        string sRetVal = "";
        if (IsDefinedETOPSCircle0)
        {
          sRetVal = string.Format("{0:###} minutes", m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].FlightTime.TotalMinutes.ToString(CultureInfo.InvariantCulture));
        }
        return sRetVal;
      }
    }

    /// <summary>
    /// Distance converted to nautical miles and rendered with the invariant culture, e.g. "1200
    /// NM"; empty when the circle is undefined.
    /// </summary>
    public string NauticalMilesEtopsCircle0
    {
      get
      {
        string sRetVal = "";
        if (IsDefinedETOPSCircle0)
        {
          sRetVal = string.Format("{0:####} NM", m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].FlightDistance.In(new NauticalMile()).ToString(CultureInfo.InvariantCulture));
        }
        return sRetVal;
      }
    }

    /// <summary>
    /// Its setter marks the view model dirty but sends no preview, unlike the staged map flag, so
    /// CB changes reach the controller only through apply.
    /// </summary>
    public bool TemporaryShowOnCBETOPSCircle0
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle0)
        {
          bRetVal = m_TemporaryShowOnCBETOPSCircle0;
        }
        return bRetVal;
      }
      set
      {
        m_TemporaryShowOnCBETOPSCircle0 = value;
        RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircle0);
        IsDirty = true;
      }
    }

    /// <summary>
    /// Commits into the spec and is used by apply; on an undefined circle the write is skipped but
    /// the change notice still goes out, and the getter reads false.
    /// </summary>
    public bool ShowOnCBETOPSCircle0
    {
      get
      {
        var bRetVal = false;
        if (IsDefinedETOPSCircle0)
        {
          bRetVal = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].ShowOnCB;
        }
        return bRetVal;
      }
      set
      {
        if (IsDefinedETOPSCircle0)
        {
          m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].ShowOnCB = value;
        }
        RaisePropertyChanged(() => ShowOnCBETOPSCircle0);
      }
    }

    /// <summary>
    /// Each set calls RaiseTemporaryETOPSChangedEvent, which marks dirty and sends the controller a
    /// preview with the ticked airports and map flags.
    /// </summary>
    public bool TemporaryShowOnMapETOPSCircle0
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle0)
        {
          bRetVal = m_TemporaryShowOnMapETOPSCircle0;
        }
        return bRetVal;
      }
      set
      {
        m_TemporaryShowOnMapETOPSCircle0 = value;
        RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircle0);
        RaiseTemporaryETOPSChangedEvent();
      }
    }

    /// <summary>
    /// Reads true for an undefined circle; the setter commits to the spec only when the circle
    /// exists.
    /// </summary>
    public bool ShowOnMapETOPSCircle0
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle0)
        {
          bRetVal = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].ShowOnMap;
        }
        return bRetVal;
      }
      set
      {
        if (IsDefinedETOPSCircle0)
        {
          m_FlightDataController.FlightSpec.ETOPSCirclesStructual[0].ShowOnMap = value;
        }
        RaisePropertyChanged(() => ShowOnMapETOPSCircle0);
      }
    }

    /// <summary>
    /// Same check as circle 0, for key 1.
    /// </summary>
    public bool IsDefinedETOPSCircle1
    {
      get
      {
        bool bRetVal = false;
        if ((m_FlightDataController != null) && (m_FlightDataController.FlightSpec != null) && (m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null))
        {
          if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(1))
          {
            bRetVal = true;
          }
        }
        return bRetVal;
      }
    }

    /// <summary>
    /// Same rendering as circle 0's time, for key 1.
    /// </summary>
    public string TimeEtopsCircle1
    {
      get
      {
        string sRetVal = "";
        if (IsDefinedETOPSCircle1)
        {
          sRetVal = string.Format("{0:###} minutes", m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].FlightTime.TotalMinutes.ToString(CultureInfo.InvariantCulture));
        }
        return sRetVal;
      }
    }

    /// <summary>
    /// Same rendering as circle 0's distance, for key 1.
    /// </summary>
    public string NauticalMilesEtopsCircle1
    {
      get
      {
        string sRetVal = "";
        if (IsDefinedETOPSCircle1)
        {
          sRetVal = string.Format("{0:####} NM", m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].FlightDistance.In(new NauticalMile()).ToString(CultureInfo.InvariantCulture));
        }
        return sRetVal;
      }
    }

    /// <summary>
    /// Staged like circle 0's CB flag: marks dirty, sends no preview.
    /// </summary>
    public bool TemporaryShowOnCBETOPSCircle1
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle1)
        {
          bRetVal = m_TemporaryShowOnCBETOPSCircle1;
        }
        return bRetVal;
      }
      set
      {
        m_TemporaryShowOnCBETOPSCircle1 = value;
        RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircle1);
        IsDirty = true;
      }
    }

    /// <summary>
    /// Commits to key 1 only when that circle exists; reads false otherwise.
    /// </summary>
    public bool ShowOnCBETOPSCircle1
    {
      get
      {
        var bRetVal = false;
        if (IsDefinedETOPSCircle1)
        {
          bRetVal = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].ShowOnCB;
        }
        return bRetVal;
      }
      set
      {
        if (IsDefinedETOPSCircle1)
        {
          m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].ShowOnCB = value;
        }
        RaisePropertyChanged(() => ShowOnCBETOPSCircle1);
      }
    }

    /// <summary>
    /// Staged map flag for circle 1; each change sends a preview.
    /// </summary>
    public bool TemporaryShowOnMapETOPSCircle1
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle1)
        {
          bRetVal = m_TemporaryShowOnMapETOPSCircle1;
        }
        return bRetVal;
      }
      set
      {
        m_TemporaryShowOnMapETOPSCircle1 = value;
        RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircle1);
        RaiseTemporaryETOPSChangedEvent();
      }
    }

    /// <summary>
    /// Commits to key 1 only when that circle exists; reads true otherwise.
    /// </summary>
    public bool ShowOnMapETOPSCircle1
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle1)
        {
          bRetVal = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].ShowOnMap;
        }
        return bRetVal;
      }
      set
      {
        if (IsDefinedETOPSCircle1)
        {
          m_FlightDataController.FlightSpec.ETOPSCirclesStructual[1].ShowOnMap = value;
        }
        RaisePropertyChanged(() => ShowOnMapETOPSCircle1);
      }
    }

    /// <summary>
    /// Same check as circle 0, for key 2.
    /// </summary>
    public bool IsDefinedETOPSCircle2
    {
      get
      {
        bool bRetVal = false;
        if ((m_FlightDataController != null) && (m_FlightDataController.FlightSpec != null) && (m_FlightDataController.FlightSpec.ETOPSCirclesStructual != null))
        {
          if (m_FlightDataController.FlightSpec.ETOPSCirclesStructual.ContainsKey(2))
          {
            bRetVal = true;
          }
        }
        return bRetVal;
      }
    }

    /// <summary>
    /// Same rendering as circle 0's time, for key 2.
    /// </summary>
    public string TimeEtopsCircle2
    {
      get
      {
        string sRetVal = "";
        if (IsDefinedETOPSCircle2)
        {
          sRetVal = string.Format("{0:###} minutes", m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].FlightTime.TotalMinutes.ToString(CultureInfo.InvariantCulture));
        }
        return sRetVal;
      }
    }

    /// <summary>
    /// Same rendering as circle 0's distance, for key 2.
    /// </summary>
    public string NauticalMilesEtopsCircle2
    {
      get
      {
        string sRetVal = "";

        if (IsDefinedETOPSCircle2)
        {
          sRetVal = string.Format("{0:####} NM", m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].FlightDistance.In(new NauticalMile()).ToString(CultureInfo.InvariantCulture));
        }
        return sRetVal;
      }
    }

    /// <summary>
    /// Staged CB flag for circle 2: marks dirty, sends no preview.
    /// </summary>
    public bool TemporaryShowOnCBETOPSCircle2
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle2)
        {
          bRetVal = m_TemporaryShowOnCBETOPSCircle2;
        }
        return bRetVal;
      }
      set
      {
        m_TemporaryShowOnCBETOPSCircle2 = value;
        RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircle2);
        IsDirty = true;
      }
    }

    /// <summary>
    /// Commits to key 2 only when that circle exists; reads false otherwise.
    /// </summary>
    public bool ShowOnCBETOPSCircle2
    {
      get
      {
        var bRetVal = false;
        if (IsDefinedETOPSCircle2)
        {
          bRetVal = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].ShowOnCB;
        }
        return bRetVal;
      }
      set
      {
        if (IsDefinedETOPSCircle2)
        {
          m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].ShowOnCB = value;
        }
        RaisePropertyChanged(() => ShowOnCBETOPSCircle2);
      }
    }

    /// <summary>
    /// Staged map flag for circle 2; each change sends a preview.
    /// </summary>
    public bool TemporaryShowOnMapETOPSCircle2
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle2)
        {
          bRetVal = m_TemporaryShowOnMapETOPSCircle2;
        }
        return bRetVal;
      }
      set
      {
        m_TemporaryShowOnMapETOPSCircle2 = value;
        RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircle2);
        RaiseTemporaryETOPSChangedEvent();
      }
    }

    /// <summary>
    /// Commits to key 2 only when that circle exists; reads true otherwise.
    /// </summary>
    public bool ShowOnMapETOPSCircle2
    {
      get
      {
        var bRetVal = true;
        if (IsDefinedETOPSCircle2)
        {
          bRetVal = m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].ShowOnMap;
        }
        return bRetVal;
      }
      set
      {
        if (IsDefinedETOPSCircle2)
        {
          m_FlightDataController.FlightSpec.ETOPSCirclesStructual[2].ShowOnMap = value;
        }
        RaisePropertyChanged(() => ShowOnMapETOPSCircle2);
      }
    }

    /// <summary>
    /// The custom circle exists exactly when the spec holds a non-null custom circle object; the
    /// toggle and the apply command attach or remove that object.
    /// </summary>
    public bool IsDefinedETOPSCircleCustom
    {
      get
      {
        bool bRetVal = false;
        if ((m_FlightDataController != null) && (m_FlightDataController.FlightSpec != null) && (m_FlightDataController.FlightSpec.ETOPSCircleCustom != null))
        {
          bRetVal = true;
        }
        return bRetVal;
      }
    }

    /// <summary>
    /// Reads 0 whenever the spec has no custom circle, whatever is staged; the preview treats 0 as
    /// the custom circle being off. Each change sends a preview.
    /// </summary>
    public int TemporaryNauticalMilesEtopsCircleCustom
    {
      get
      {
        var iRetValu = 0;
        if (IsDefinedETOPSCircleCustom)
        {
          iRetValu = m_TemporaryNauticalMilesEtopsCircleCustom;
        }
        return iRetValu;
      }
      set
      {
        m_TemporaryNauticalMilesEtopsCircleCustom = value;
        RaisePropertyChanged(() => TemporaryNauticalMilesEtopsCircleCustom);
        RaiseTemporaryETOPSChangedEvent();
      }
    }

    /// <summary>
    /// Commits the radius: a positive value sets the distance on the spec's custom circle or, if
    /// there is none, attaches the controller's custom circle without applying the value; zero or
    /// less removes the custom circle from the spec, as when apply runs with no custom circle and
    /// so stages 0.
    /// </summary>
    public int NauticalMilesEtopsCircleCustom
    {
      get
      {
        var iRetValu = 0;
        if (IsDefinedETOPSCircleCustom)
        {
          iRetValu = (int)m_FlightDataController.FlightSpec.ETOPSCircleCustom.FlightDistance.In(new NauticalMile());
        }
        return iRetValu;
      }
      set
      {
        if (value > 0)
        {
          if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null)
          {
            if (m_FlightDataController.FlightSpec.ETOPSCircleCustom != null)
            {
              m_FlightDataController.FlightSpec.ETOPSCircleCustom.FlightDistance = ASLength.Create<NauticalMile>(value);
            }
            else
            {
              m_FlightDataController.FlightSpec.ETOPSCircleCustom = m_FlightDataController.ETOPSCircleCustom;
            }
          }
        }
        else
        {
          m_FlightDataController.FlightSpec.ETOPSCircleCustom = null;
        }
        RaisePropertyChanged(() => NauticalMilesEtopsCircleCustom);
      }
    }

    /// <summary>
    /// Reads 0 without a custom circle; changes mark dirty but send no preview, since the preview
    /// carries only the radius.
    /// </summary>
    public int TemporaryTimeEtopsCircleCustom
    {
      get
      {
        var iRetValu = 0;
        if (IsDefinedETOPSCircleCustom)
        {
          iRetValu = m_TemporaryTimeEtopsCircleCustom;
        }
        return iRetValu;
      }
      set
      {
        m_TemporaryTimeEtopsCircleCustom = value;
        RaisePropertyChanged(() => TemporaryTimeEtopsCircleCustom);
        IsDirty = true;
      }
    }

    /// <summary>
    /// Commits the time as a TimeSpan of whole minutes, e.g. 180 becomes three hours; a negative
    /// value, a missing spec or a missing custom circle leaves the spec unchanged.
    /// </summary>
    public int TimeEtopsCircleCustom
    {
      get
      {
        var iRetValu = 0;
        if (IsDefinedETOPSCircleCustom)
        {
          iRetValu = (int)m_FlightDataController.FlightSpec.ETOPSCircleCustom.FlightTime.TotalMinutes;
        }
        return iRetValu;
      }
      set
      {
        if (value < 0)
          return;
        if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
          return;
        if (m_FlightDataController.FlightSpec.ETOPSCircleCustom == null)
          return;
        m_FlightDataController.FlightSpec.ETOPSCircleCustom.FlightTime = new TimeSpan(0, 0, value, 0);

        IsDirty = true;

        RaisePropertyChanged(() => TimeEtopsCircleCustom);
      }
    }

    /// <summary>
    /// Staged custom CB flag: marks dirty, sends no preview.
    /// </summary>
    public bool TemporaryShowOnCBETOPSCircleCustom
    {
      get
      {
        var bRetValu = true;
        if (IsDefinedETOPSCircleCustom)
        {
          bRetValu = m_TemporaryShowOnCBETOPSCircleCustom;
        }
        return bRetValu;
      }
      set
      {
        m_TemporaryShowOnCBETOPSCircleCustom = value;
        RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircleCustom);
        IsDirty = true;
      }
    }

    /// <summary>
    /// Commits the custom CB flag only when the custom circle exists; reads false otherwise.
    /// </summary>
    public bool ShowOnCBETOPSCircleCustom
    {
      get
      {
        var bRetVal = false;
        if (IsDefinedETOPSCircleCustom)
        {
          bRetVal = m_FlightDataController.FlightSpec.ETOPSCircleCustom.ShowOnCB;
        }
        return bRetVal;
      }
      set
      {
        if (IsDefinedETOPSCircleCustom)
        {
          m_FlightDataController.FlightSpec.ETOPSCircleCustom.ShowOnCB = value;
        }
        RaisePropertyChanged(() => ShowOnCBETOPSCircleCustom);
      }
    }

    /// <summary>
    /// Staged custom map flag; each change sends a preview, in which it is forced off while the
    /// staged radius is 0.
    /// </summary>
    public bool TemporaryShowOnMapETOPSCircleCustom
    {
      get
      {
        var bRetValu = true;
        if (IsDefinedETOPSCircleCustom)
        {
          bRetValu = m_TemporaryShowOnMapETOPSCircleCustom;
        }
        return bRetValu;
      }
      set
      {
        m_TemporaryShowOnMapETOPSCircleCustom = value;
        RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircleCustom);
        RaiseTemporaryETOPSChangedEvent();
      }
    }

    /// <summary>
    /// Commits the custom map flag only when the custom circle exists; reads true otherwise.
    /// </summary>
    public bool ShowOnMapETOPSCircleCustom
    {
      get
      {
        var bRetValu = true;
        if (IsDefinedETOPSCircleCustom)
        {
          bRetValu = m_FlightDataController.FlightSpec.ETOPSCircleCustom.ShowOnMap;
        }
        return bRetValu;
      }
      set
      {
        if (IsDefinedETOPSCircleCustom)
        {
          m_FlightDataController.FlightSpec.ETOPSCircleCustom.ShowOnMap = value;
        }
        RaisePropertyChanged(() => ShowOnMapETOPSCircleCustom);
      }
    }

    public bool ShowETOPSCustom
    {
      get { return m_ShowETOPSCustom; }
      // Unlike the other custom settings, the toggle changes the spec at once: on attaches the
      // controller's custom circle, off removes it, and cancel then reloads from the spec as it
      // stands. The staged radius and time are not reloaded here and keep what they held.
      set
      {
        m_ShowETOPSCustom = value;
        if (value)
        {
          if (m_FlightDataController != null && m_FlightDataController.FlightSpec != null)
          {
            m_FlightDataController.FlightSpec.ETOPSCircleCustom = m_FlightDataController.ETOPSCircleCustom;
          }
        }
        else
        {
          m_FlightDataController.FlightSpec.ETOPSCircleCustom = null;
        }
        RaisePropertyChanged(() => IsDefinedETOPSCircleCustom);
        RaisePropertyChanged(() => TemporaryShowOnCBETOPSCircleCustom);
        RaisePropertyChanged(() => TemporaryShowOnMapETOPSCircleCustom);
        RaisePropertyChanged(() => ShowETOPSCustom);
        RaisePropertyChanged(() => TemporaryNauticalMilesEtopsCircleCustom);
        RaisePropertyChanged(() => TemporaryTimeEtopsCircleCustom);
        RaiseTemporaryETOPSChangedEvent();
      }
    }

    /// <summary>
    /// The in-progress flag is set before the busy check, so a call during a running load keeps the
    /// flag on and leaves that load's completion to clear it; no second load is queued.
    /// </summary>
    private void RefreshETOPSAreasList()
    {
      IsETOPSAreaListRefreshInProgress = true;
      if (m_EtopsAreaBackgroundWorker.IsBusy)
      {
        return;
      }

      m_EtopsAreaBackgroundWorker.RunWorkerAsync();
    }

    /// <summary>
    /// Stages the spec's stored alternates as ticked, in distance order. If the current list is
    /// empty or lacks any of them, it is replaced wholesale by the new entries; otherwise matching
    /// entries are ticked under the bulk flag, keeping the per-airport handler silent, and others
    /// keep their state. Replacement entries are wired to the selection handler but not queued in
    /// the fetchers here.
    /// </summary>
    private void SetUsableSelectedAirportsFromFlightSpec(EFlightSpecification flightSpec)
    {
      if (flightSpec == null || flightSpec.ExOPSAirportList == null || flightSpec.ExOPSAirportList.Count == 0)
        return;

      var orderedAirports = new ObservableCollection<UsableETPETOPSAirportDefinition>();

      // Computed once for all entries from the aircraft type; without an aircraft the type passed
      // on is null.
      var minRunwayLength = FlightViewModel.GetMinimumRunwayLength(m_FlightDataController.Aircraft?.Type);

      foreach (var airport in GetOrderedAirportList(flightSpec.ExOPSAirportList, flightSpec.DepartureAirport, flightSpec.DestinationAirport))
      {
        var airportDefinition = new UsableETPETOPSAirportDefinition
        {
          Airport = airport,
          IsSelected = true
        };
        airportDefinition.SetSelectabilityStatus(minRunwayLength);
        airportDefinition.IsSelectedChanged += airportItem_IsSelectedChanged;

        orderedAirports.Add(airportDefinition);
      }

      RaisePropertyChanged("UsableETPETOPSAirportList");

      if (UsableETPETOPSAirportList == null || !UsableETPETOPSAirportList.Any() || orderedAirports.Any(a => !UsableETPETOPSAirportList.Any(u => u.Airport.Identifier == a.Airport.Identifier)))
      {
        UsableETPETOPSAirportList = orderedAirports;
      }
      else
      {
        IsBulkSelectionInProgress = true;
        foreach (var airportDefinition in UsableETPETOPSAirportList)
        {
          if (orderedAirports.Any(a => a.Airport.Identifier == airportDefinition.Airport.Identifier))
          {
            airportDefinition.IsSelected = true;
          }
        }
        IsBulkSelectionInProgress = false;

        RaisePropertyChanged(() => AreAllAirportsSelected);
      }

      // If the fetchers are still busy, the texts stay empty until their update events rebuild
      // them.
      UpdateWXAndNOTAMsForAirports();
    }

    /// <summary>
    /// Sorts by twice the distance to departure plus the distance to destination, so alternates
    /// near the departure come first. E.g. A is 100 from departure and 900 from destination, 200 +
    /// 900 = 1100; B is 600 and 300, 1200 + 300 = 1500; A sorts first. Without either endpoint the
    /// input is returned as given.
    /// </summary>
    private IEnumerable<IAirport> GetOrderedAirportList(IEnumerable<IAirport> airportList, IAirport departureAirport, IAirport destinationAirport)
    {
      if (departureAirport == null || destinationAirport == null)
        return airportList;

      return airportList.OrderBy(a => a.Position.CalcDistanceTo(departureAirport.Position, false) * 2 + a.Position.CalcDistanceTo(destinationAirport.Position, false)).ToList();
    }

    /// <summary>
    /// Returns true if all airport definitions are selected, and sets all to selected if set to true.
    /// </summary>
    public bool AreAllAirportsSelected
    {
      // True on an empty list, since All over no elements is true.
      get { return UsableETPETOPSAirportList.All(a => a.IsSelected); }
      // Ticks or unticks every entry under the bulk flag, then queues the ticked airports and
      // starts one update per fetcher. The staged ExOPS flag simply follows the value, whatever
      // the number of airports, and a single preview is sent at the end.
      set
      {
        IsBulkSelectionInProgress = true;

        foreach (var airportDefinition in UsableETPETOPSAirportList)
        {
          airportDefinition.IsSelected = value;
        }
        AddAllAirportsToRefreshQueues();

        IsBulkSelectionInProgress = false;
        UpdateWXAndNOTAMsForAirports();

        IsExOPSFlight = value;
        RaiseTemporaryETOPSChangedEvent();
      }
    }


    /// <summary>
    /// Replacing the collection notifies the view; clearing and adding elsewhere reuse the same
    /// instance.
    /// </summary>
    public ObservableCollection<UsableETPETOPSAirportDefinition> UsableETPETOPSAirportList
    {
      get { return m_UsableETPETOPSAirportList; }
      set
      {
        m_UsableETPETOPSAirportList = value;
        RaisePropertyChanged(() => UsableETPETOPSAirportList);
      }
    }

    public ObservableCollection<ETPETOPSAreaDefinition> ETPETOPSAreaList
    {
      get { return m_ETPETOPSAreaList; }
      set
      {
        m_ETPETOPSAreaList = value;
        RaisePropertyChanged(() => ETPETOPSAreaList);
      }
    }

    public ETPETOPSAreaDefinition SelectedETPETOPSArea
    {
      get { return m_SelectedETPETOPSArea; }
      // A non-null value selects the area and marks dirty; null keeps the current area but still
      // rebuilds the usable list from it, which the window uses to reset the airport entries on
      // reopening.
      set
      {
        if (value != null)
        {
          m_SelectedETPETOPSArea = value;
          IsDirty = true;
        }
        UpdateUsableAirportListFromArea(m_SelectedETPETOPSArea);

        RaisePropertyChanged(() => AreAllAirportsSelected);
        RaisePropertyChanged(() => SelectedETPETOPSArea);
      }
    }

    /// <summary>
    /// Each change re-evaluates the add command, whose check performs an airport lookup.
    /// </summary>
    public string AdHocAirport
    {
      get { return m_AdHocAirport; }
      set
      {
        m_AdHocAirport = value;
        RaisePropertyChanged(() => AdHocAirport);
        AddAdHocAirportCommand.RaiseCanExecuteChanged();
      }
    }

    /// <summary>
    /// Rebuilds the usable list from the area's airports, sorted by the controller's departure and
    /// destination airports; the texts are later built using the spec's airports instead. New
    /// entries get no tick here; each is wired to the selection handler and queued in both
    /// fetchers. A null area leaves the list empty.
    /// </summary>
    private void UpdateUsableAirportListFromArea(ETPETOPSAreaDefinition selectedETPETOPSArea)
    {
      ClearUsableETPETOPSAirportList();

      IAirport departureAirport = null;
      IAirport destinationAirport = null;

      if (m_FlightDataController != null)
      {
        departureAirport = m_FlightDataController.DepartureAirport;
        destinationAirport = m_FlightDataController.DestinationAirport;
      }

      if (selectedETPETOPSArea != null)
      {
        foreach (var airport in GetOrderedAirportList(selectedETPETOPSArea.AirportList, departureAirport, destinationAirport))
        {
          var airportDefinition = new UsableETPETOPSAirportDefinition
          {
            Airport = airport
          };
          airportDefinition.SetSelectabilityStatus(FlightViewModel.GetMinimumRunwayLength(m_FlightDataController.Aircraft?.Type));
          AddUsableETPETOPSAirport(airportDefinition);
        }
      }
      UpdateWXAndNOTAMsForAirports();
    }

    /// <summary>
    /// Creates the list if needed and empties it in place, so bindings and deferred queries over
    /// this instance see it empty; the texts are then blank because nothing is ticked.
    /// </summary>
    private void ClearUsableETPETOPSAirportList()
    {
      if (UsableETPETOPSAirportList == null)
      {
        UsableETPETOPSAirportList = new ObservableCollection<UsableETPETOPSAirportDefinition>();
      }
      UsableETPETOPSAirportList.Clear();
      UpdateWXAndNOTAMsForAirports();
    }

    /// <summary>
    /// Each added airport is queued for weather and NOTAM data, ticked or not.
    /// </summary>
    private void AddUsableETPETOPSAirport(UsableETPETOPSAirportDefinition airportItem)
    {
      if (UsableETPETOPSAirportList == null)
      {
        UsableETPETOPSAirportList = new ObservableCollection<UsableETPETOPSAirportDefinition>();
      }

      airportItem.IsSelectedChanged += airportItem_IsSelectedChanged;
      UsableETPETOPSAirportList.Add(airportItem);

      m_AirportWXFetcher.AddAirport(airportItem.Airport);
      m_AirportNOTAMFetcher.AddAirport(airportItem.Airport);
    }

    /// <summary>
    /// Both texts are blanked first and rebuilt only when at least one airport is ticked, so
    /// unticking everything leaves them empty.
    /// </summary>
    private void UpdateWXAndNOTAMsForAirports()
    {
      SelectedAirportsWXText = string.Empty;
      SelectedAirportsNOTAMText = string.Empty;

      if (UsableETPETOPSAirportList.Any(a => a.IsSelected))
      {
        GenerateSelectedAirportsWXText();
        GenerateSelectedAirportsNOTAMText();
      }

      RaisePropertyChanged(() => IsWXFetcherBusy);
      RaisePropertyChanged(() => IsNOTAMFetcherBusy);
    }

    /// <summary>
    /// Builds the weather text for the ticked airports in distance order. While the fetcher is busy
    /// the text is left empty, and its update event later calls this again. Without a usable list
    /// it returns and keeps the old text.
    /// </summary>
    private void GenerateSelectedAirportsWXText()
    {
      RaisePropertyChanged(() => IsWXFetcherBusy);
      if (UsableETPETOPSAirportList == null)
      {
        return;
      }

      if (m_FlightDataController.FlightSpec == null)
      {
        SelectedAirportsWXText = string.Empty;
        return;
      }

      if (m_FlightDataController.FlightSpec.DepartureAirport == null || m_FlightDataController.FlightSpec.DestinationAirport == null)
      {
        SelectedAirportsWXText = string.Empty;
        return;
      }

      if (m_AirportWXFetcher.IsBusy)
      {
        SelectedAirportsWXText = string.Empty;
        return;
      }

      var depAirport = m_FlightDataController.FlightSpec.DepartureAirport;
      var desAirport = m_FlightDataController.FlightSpec.DestinationAirport;

      var orderdAirports = GetOrderedAirportList(UsableETPETOPSAirportList.Where(a => a.IsSelected).Select(a => a.Airport), depAirport, desAirport);

      SelectedAirportsWXText = m_AirportWXFetcher.GetWXTextForAirportList(orderdAirports);
    }

    /// <summary>
    /// NOTAM counterpart of the weather text builder, with the same busy and null rules.
    /// </summary>
    private void GenerateSelectedAirportsNOTAMText()
    {
      RaisePropertyChanged(() => IsNOTAMFetcherBusy);
      if (UsableETPETOPSAirportList == null)
      {
        return;
      }

      if (m_FlightDataController.FlightSpec == null)
      {
        SelectedAirportsNOTAMText = string.Empty;
        return;
      }

      if (m_FlightDataController.FlightSpec.DepartureAirport == null || m_FlightDataController.FlightSpec.DestinationAirport == null)
      {
        SelectedAirportsNOTAMText = string.Empty;
        return;
      }

      if (m_AirportNOTAMFetcher.IsBusy)
      {
        SelectedAirportsNOTAMText = string.Empty;
        return;
      }

      var depAirport = m_FlightDataController.FlightSpec.DepartureAirport;
      var desAirport = m_FlightDataController.FlightSpec.DestinationAirport;

      var orderdAirports = GetOrderedAirportList(UsableETPETOPSAirportList.Where(a => a.IsSelected).Select(a => a.Airport), depAirport, desAirport);
      SelectedAirportsNOTAMText = m_AirportNOTAMFetcher.GetNOTAMTextForAirportList(orderdAirports);
    }

    /// <summary>
    /// Ignored under the bulk flag. Ticking an airport queues it and hands both fetchers the full
    /// ticked set before rebuilding the texts; unticking only rebuilds the texts from what remains.
    /// The staged ExOPS flag becomes true only with two or more airports ticked, e.g. two gives
    /// true and one gives false, and a preview follows.
    /// </summary>
    private void airportItem_IsSelectedChanged(object sender, EventArgs e)
    {
      if (IsBulkSelectionInProgress)
      {
        return;
      }

      var definition = sender as UsableETPETOPSAirportDefinition;
      if (definition != null)
      {
        if (definition.IsSelected)
        {
          m_AirportWXFetcher.AddAirport(definition.Airport);
          m_AirportWXFetcher.UpdateAirportsInList(UsableETPETOPSAirportList.Where(a => a.IsSelected).Select(a => a.Airport));
          m_AirportNOTAMFetcher.AddAirport(definition.Airport);
          m_AirportNOTAMFetcher.UpdateAirportsInList(UsableETPETOPSAirportList.Where(a => a.IsSelected).Select(a => a.Airport));
          UpdateWXAndNOTAMsForAirports();
        }
        else
        {
          GenerateSelectedAirportsWXText();
          GenerateSelectedAirportsNOTAMText();
        }
      }

      IsExOPSFlight = UsableETPETOPSAirportList.Where(a => a.IsSelected).Count() > 1;

      RaiseTemporaryETOPSChangedEvent();
    }

    /// <summary>
    /// Queues every ticked airport, then starts a single update per fetcher.
    /// </summary>
    private void AddAllAirportsToRefreshQueues()
    {
      foreach (var definition in UsableETPETOPSAirportList.Where(a => a.IsSelected))
      {
        if (definition != null && definition.IsSelected)
        {
          m_AirportWXFetcher.AddAirport(definition.Airport);
          m_AirportNOTAMFetcher.AddAirport(definition.Airport);
        }
      }

      ////At the end, so only one thread per airportfetcher needs to be invoked. Otherwise, for each selection of the AirportIsSelected changes, a new thread would be invoked (just needs too much)
      m_AirportWXFetcher.UpdateAll();
      m_AirportNOTAMFetcher.UpdateAll();
    }

    /// <summary>
    /// Silences the per-airport selection handler while many entries change; it must be reset to
    /// false afterwards, or single selections stop updating the fetchers and the preview.
    /// </summary>
    public bool IsBulkSelectionInProgress { get; set; }

    public string SelectedAirportsWXText
    {
      get { return m_SelectedAirportsWxText; }
      set
      {
        m_SelectedAirportsWxText = value;
        RaisePropertyChanged(() => SelectedAirportsWXText);
      }
    }

    public string SelectedAirportsNOTAMText
    {
      get { return m_SelectedAirportsNotamText; }
      set
      {
        m_SelectedAirportsNotamText = value;
        RaisePropertyChanged(() => SelectedAirportsNOTAMText);
      }
    }

    /// <summary>
    /// Staged icing value: written to the spec only on apply and reloaded by cancel; no clamp to
    /// the minimum or maximum is applied here.
    /// </summary>
    public int IcingPercentage
    {
      get { return m_IcingPercentage; }
      set
      {
        m_IcingPercentage = value;
        IsDirty = true;
        RaisePropertyChanged(() => IcingPercentage);
      }
    }

    /// <summary>
    /// Returns 0 when there is no controller or spec.
    /// </summary>
    private int GetFlightIcingPercentage()
    {
      if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
      {
        return 0;
      }
      return m_FlightDataController.FlightSpec.IcingPercentage;
    }

    /// <summary>
    /// Skips the write when there is no controller or spec.
    /// </summary>
    private void SetFlightIcingPercentage(int icingPercentage)
    {
      if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
      {
        return;
      }

      m_FlightDataController.FlightSpec.IcingPercentage = icingPercentage;
    }

    /// <summary>
    /// Writes the field rather than the property, so reloading does not mark the view model dirty.
    /// </summary>
    private void ResetFlightIcingPercentage()
    {
      m_IcingPercentage = GetFlightIcingPercentage();
      RaisePropertyChanged(() => IcingPercentage);
    }

    /// <summary>
    /// Bounds come from application settings; this view model does not enforce them on
    /// IcingPercentage.
    /// </summary>
    public int MinIcingPercentage
    {
      get { return EApplication.GenericInstance.ApplicationSettings.MinIcingPercentage; }
    }

    public int MaxIcingPercentage
    {
      get { return EApplication.GenericInstance.ApplicationSettings.MaxIcingPercentage; }
    }


    public GalaSoft.MvvmLight.Command.RelayCommand AddAdHocAirportCommand { get; set; }

    public GalaSoft.MvvmLight.Command.RelayCommand ApplyUsableAirportsToFlightCommand { get; set; }

    public GalaSoft.MvvmLight.Command.RelayCommand CancelETPETOPSAirportSelectorCommand { get; set; }

    /// <summary>
    /// The new entry is appended at the end without re-sorting and is queued in the fetchers; the
    /// airport is looked up once in the check and again here. Clearing the text afterwards disables
    /// the command again.
    /// </summary>
    private void AddAdHocAirport()
    {
      if (!AddAdHocAirportCanExecute())
      {
        return;
      }

      var airport = GetAirportFromStringID(AdHocAirport);
      if (airport != null)
      {
        var airportDefinition = new UsableETPETOPSAirportDefinition
        {
          Airport = airport
        };
        airportDefinition.SetSelectabilityStatus(FlightViewModel.GetMinimumRunwayLength(m_FlightDataController.Aircraft?.Type));
        AddUsableETPETOPSAirport(airportDefinition);

        AdHocAirport = String.Empty;
        UpdateWXAndNOTAMsForAirports();
      }
    }

    /// <summary>
    /// Accepts only 3- or 4-character input that resolves to an airport, e.g. "FRA" through IATA or
    /// "EDDF" through ICAO; "ED" or "EDDFX" is refused without a lookup. Each evaluation performs
    /// the lookup again.
    /// </summary>
    private bool AddAdHocAirportCanExecute()
    {
      if (string.IsNullOrWhiteSpace(AdHocAirport))
      {
        return false;
      }

      if (AdHocAirport.Length != 3 && AdHocAirport.Length != 4)
      {
        return false;
      }

      var airport = GetAirportFromStringID(AdHocAirport);
      if (airport == null)
      {
        return false;
      }

      return true;
    }

    /// <summary>
    /// Length picks the code type: 3 characters for IATA, 4 for ICAO, anything else null. The text
    /// is passed on as typed.
    /// </summary>
    private IAirport GetAirportFromStringID(string airportID)
    {
      if (string.IsNullOrWhiteSpace(airportID))
        return null;

      if (airportID.Length == 3)
        return AirportManagerInstance.GetAirportByIATA(airportID);

      if (airportID.Length == 4)
        return AirportManagerInstance.GetAirportByICAO(airportID);

      return null;
    }

    /// <summary>
    /// Commits the staged state: checks first, then airports, icing and circle settings into the
    /// spec, then the controller's event, the spec's ExOPS flag, the title event, the recalculation
    /// and finally closing the window.
    /// </summary>
    private void ApplyUsableAirportsToFlight()
    {
      if (!ApplyUsableAirportsToFlightCanExecute())
      {
        return;
      }

      // A deferred query, evaluated again at each use below.
      var selectedAirports = UsableETPETOPSAirportList.Where(a => a.IsSelected);
      // Turning the ExOPS flag off for a flight that has it needs confirmation; answering No
      // returns before anything is written.
      if (m_FlightDataController.FlightSpec.IsExOPSFlight && !IsExOPSFlight)
      {
        if (MessageBox.Show(Strings.ETPETOPSSelector_MessageBox_DisableFlightAsETOPS_Warning, Strings.ETPETOPSSelector_MessageBox_Caption, MessageBoxButton.YesNo).Equals(MessageBoxResult.No))
          return;
      }
      // E.g. ExOPS staged with one ticked airport shows an error and writes nothing.
      if (IsExOPSFlight && selectedAirports.Count() < 2)
      {
        MessageBox.Show(Strings.ETPETOPSSelector_MessageBox_Min2Airports_Error, Strings.ETPETOPSSelector_MessageBox_Caption, MessageBoxButton.OK, MessageBoxImage.Hand);
        return;
      }

      var airportList = selectedAirports.Select(
          airportDefinition => airportDefinition.Airport).ToList();
      m_FlightDataController.FlightSpec.ExOPSAirportList = airportList;

      // The current-flight area also receives the committed airports, so selecting it again
      // reproduces them.
      var currentFlightList = ETPETOPSAreaList.FirstOrDefault(a => a.IsCurrentFlightAreaList);
      if (currentFlightList != null)
      {
        currentFlightList.AirportList = selectedAirports.Select(airportDefinition => airportDefinition.Airport).ToList();
      }

      SetFlightIcingPercentage(m_IcingPercentage);

      #region Update ETOPS circle shown settings
      // Staged getters read true for undefined circles, but the committing setters skip undefined
      // circles, so only existing circles change.
      ShowOnCBETOPSCircle0 = TemporaryShowOnCBETOPSCircle0;
      ShowOnCBETOPSCircle1 = TemporaryShowOnCBETOPSCircle1;
      ShowOnCBETOPSCircle2 = TemporaryShowOnCBETOPSCircle2;
      ShowOnCBETOPSCircleCustom = TemporaryShowOnCBETOPSCircleCustom;

      ShowOnMapETOPSCircle0 = TemporaryShowOnMapETOPSCircle0;
      ShowOnMapETOPSCircle1 = TemporaryShowOnMapETOPSCircle1;
      ShowOnMapETOPSCircle2 = TemporaryShowOnMapETOPSCircle2;
      ShowOnMapETOPSCircleCustom = TemporaryShowOnMapETOPSCircleCustom;

      // Radius before time: a positive radius can attach the custom circle to the spec, and the
      // time setter writes only to an existing custom circle; a zero radius removes it and the
      // time write is then skipped.
      NauticalMilesEtopsCircleCustom = TemporaryNauticalMilesEtopsCircleCustom;
      TimeEtopsCircleCustom = TemporaryTimeEtopsCircleCustom;
      #endregion Update ETOPS circles shown settings

      m_FlightDataController.RaiseCustomETOPSChangedEvent("EnableETOPSCircles");
      IsDirty = false;

      // The spec's flag is written before the local staged flag is reset.
      m_FlightDataController.FlightSpec.IsExOPSFlight = IsExOPSFlight;
      RaiseTitleChangedEvent();
      IsExOPSFlight = false;
      // Runs once the spec holds every committed value.
      m_FlightDataController.PerformCalculation();

      ShowETPETOPSAirportSelectorWindow = false;
    }

    /// <summary>
    /// Requires a non-empty usable list and a spec; it does not require any airport to be ticked.
    /// </summary>
    private bool ApplyUsableAirportsToFlightCanExecute()
    {
      if (UsableETPETOPSAirportList == null)
      {
        return false;
      }

      if (!UsableETPETOPSAirportList.Any())
      {
        return false;
      }

      if (m_FlightDataController.FlightSpec == null)
      {
        return false;
      }
      return true;
    }

    private void CancelETPETOPSAirportSelector()
    {
      // The icing value and the temporary circle settings are restored from the spec. The area and
      // airport selections stay as edited until the window reopens.
      ResetFlightIcingPercentage();
      CopyETOPSCirclesFromSpec();
      CopyETOPSCircleCustomFromSpec();
      RaisePropertyChangedETOPSCircles();
      RaisePropertyChanged(() => TemporaryTimeEtopsCircleCustom);
      m_FlightDataController.RaiseCustomETOPSChangedEvent("EnableETOPSCircles");
      ShowETPETOPSAirportSelectorWindow = false;
      IsDirty = false;
      IsExOPSFlight = false;
    }

    private bool CancelETPETOPSAirportSelectorCanExecute()
    {
      return true;
    }

    /// <summary>
    /// Created on first use with the flight's departure time and user; later changes to the
    /// departure time do not recreate it.
    /// </summary>
    private AirportManager AirportManagerInstance
    {
      get
      {
        if (m_AirportManagerInstance == null)
        {
          m_AirportManagerInstance = AirportManager.GetInstance(m_FlightDataController.FlightSpec.DepartureTime, this.m_User);
        }
        return m_AirportManagerInstance;
      }
    }


    /// <summary>
    /// Disposes the controller passed to the constructor, the area worker and both fetchers.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
      if (disposing)
      {
        m_FlightDataController?.Dispose();
        m_EtopsAreaBackgroundWorker?.Dispose();
        m_AirportWXFetcher?.Dispose();
        m_AirportNOTAMFetcher?.Dispose();
      }
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Each change also refreshes ChangesNotAppliedMessage.
    /// </summary>
    public bool IsDirty
    {
      get { return m_IsDirty; }
      set
      {
        m_IsDirty = value;
        RaisePropertyChanged(() => IsDirty);
        RaisePropertyChanged(() => ChangesNotAppliedMessage);
      }
    }

    /// <summary>
    /// Text only when apply is possible and staged edits are pending; otherwise empty.
    /// </summary>
    public string ChangesNotAppliedMessage
    {
      get
      {
        if (ApplyUsableAirportsToFlightCanExecute() && IsDirty)
        {
          return Strings.ETPETOPSSelector_ChangesNotAppliedMessage;
        }
        return string.Empty;
      }
    }

    /// <summary>
    /// Sends the controller a preview of the staged state without touching the spec: the ticked
    /// airports, the map flags of circles 0 to 2 and the custom circle with its staged radius. It
    /// also overwrites the current-flight area's airport list with the ticked airports and marks
    /// the view model dirty.
    /// </summary>
    private void RaiseTemporaryETOPSChangedEvent()
    {
      var usableAirports = UsableETPETOPSAirportList.Where(a => a.IsSelected);

      var circleAirports = usableAirports.Select(airportDefinition => airportDefinition.Airport).ToList();

      var currentFlightList = ETPETOPSAreaList.FirstOrDefault(a => a.IsCurrentFlightAreaList);
      if (currentFlightList != null)
      {
        currentFlightList.AirportList = usableAirports.Select(airportDefinition => airportDefinition.Airport).ToList();
      }

      RaisePropertyChanged(() => AreAllAirportsSelected);
      ApplyUsableAirportsToFlightCommand.RaiseCanExecuteChanged();
      RaisePropertyChanged(() => ChangesNotAppliedMessage);
      IsDirty = true;

      // The custom circle is previewed as off while the staged radius is 0, e.g. map flag on with
      // 0 NM sends off; with no custom circle the staged radius reads 0, so it is then always off.
      bool customEnabledCB = TemporaryShowOnMapETOPSCircleCustom;
      if (TemporaryNauticalMilesEtopsCircleCustom == 0)
      {
        customEnabledCB = false;
      }

      m_FlightDataController.RaiseTemporaryETOPSChangedEvent("SetETOPSCircles", circleAirports, TemporaryShowOnMapETOPSCircle0, TemporaryShowOnMapETOPSCircle1, TemporaryShowOnMapETOPSCircle2, customEnabledCB, ASLength.Create<NauticalMile>(TemporaryNauticalMilesEtopsCircleCustom));
    }

    /// <summary>
    /// Each set, including to false, marks the view model dirty.
    /// </summary>
    public bool IsExOPSFlight
    {
      get { return m_IsExOPSFlight; }
      set
      {
        m_IsExOPSFlight = value;
        IsDirty = true;
        RaisePropertyChanged(() => IsExOPSFlight);
      }
    }

    #endregion fields and constructor
  }
}
