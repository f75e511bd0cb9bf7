/*
 * Lists flow information items, lets the user select them, and opens or uploads a PDF built from
 * the chosen items. BuildUpViewModel loads the list through the data access manager. The commands
 * then filter DataItems by Selected, or use SelectedItem alone, and pass that list to PDF
 * generation. Feedback from every data call is shown as error banners through the shared banner
 * messenger.
 */
using FlowInformationAndTracks.DataAccess;
using MvvmFoundation;
using MvvmFoundation.ModuleIntegration;
using System.Collections.Generic;
using SelnoTix.FlightPlanningViewBaseClasses;
using System.Linq;
using FlowInformationAndTracks.BannerHandling;
using System.Diagnostics;

namespace FlowInformationAndTracks.ViewModels
{
  internal class FlowInformationAndTracksViewModel : NotifyPropertyChanged, IViewModel, IViewModelWithModuleMode
  {
    private readonly IDataAccessManager _dataAccessManager;

    /// <summary>
    /// Read through BannerLocator on each access, so the messenger must be installed before the
    /// view binds this.
    /// </summary>
    public BannerViewModel BannerViewModel => BannerLocator.BannerMessenger.Banner;
    public EModuleMode ModuleMode { get; internal set; }

    public IFlowInfoData SelectedItem { get; set; }

    private List<IFlowInfoData> _dataItems;
    public List<IFlowInfoData> DataItems {
      get => _dataItems;
      set => Set(() => DataItems, ref _dataItems, value);
    }

    public FlowInformationAndTracksViewModel(IDataAccessManager dataAccessManager)
    {
      _dataAccessManager = dataAccessManager;
    }

    public void BuildUpViewModel()
    {
      GetFlowInfoData();
    }

    public void TearDownViewModel()
    {
    }

    #region Core functions

    internal void GetFlowInfoData()
    {
      List<string> feedbackList = new List<string>();
      // Both messages and items are applied, so partial results are still listed alongside the
      // errors.
      List<IFlowInfoData> dataItems = _dataAccessManager.GetFlowInfoData(out feedbackList);

      HandleFeedback(feedbackList);

      DataItems = dataItems;
    }

    #endregion Core functions

    #region Commands

    /// <summary>
    /// Each read of this property creates a new command object.
    /// </summary>
    public SyncCommand CommandUploadSelectedFiles => new SyncCommand(CommandUploadSelectedFilesExecute, CommandUploadSelectedFilesCanExecute);

    private bool CommandUploadSelectedFilesCanExecute()
    {
      // Assumes DataItems has been loaded, since Any needs a non-null list.
      return DataItems.Any(x => x.Selected);
    }

    internal void CommandUploadSelectedFilesExecute()
    {
      // Rechecked because this internal method can be called directly, bypassing the command's
      // can-execute test.
      if (!CommandUploadSelectedFilesCanExecute())
        return;

      var fileList = DataItems.Where(x => x.Selected).ToList();
      GenerateAndUploadPDF(fileList);
    }

    public SyncCommand CommandToggleFileSelection => new SyncCommand(CommandToggleFileSelectionExecute, CommandToggleFileSelectionCanExecute);

    private bool CommandToggleFileSelectionCanExecute()
    {
      return true;
    }

    private void CommandToggleFileSelectionExecute()
    {
      if (SelectedItem == null)
        return;

      // Flips the flag on the item itself. A null SelectedItem makes the command do nothing.
      SelectedItem.Selected = !SelectedItem.Selected;
    }

    public SyncCommand CommandViewSingleFile => new SyncCommand(CommandViewSingleFileExecute, CommandViewSingleFileCanExecute);

    private bool CommandViewSingleFileCanExecute()
    {
      return true;
    }

    private void CommandViewSingleFileExecute()
    {
      if (!CommandViewSingleFileCanExecute())
        return;

      var fileList = new List<IFlowInfoData>() { SelectedItem };
      GenerateAndViewPDF(fileList);
    }

    public SyncCommand CommandViewSelectedFiles => new SyncCommand(CommandViewSelectedFilesExecute, CommandViewSelectedFilesCanExecute);

    private bool CommandViewSelectedFilesCanExecute()
    {
      return DataItems.Any(x => x.Selected);
    }

    internal void CommandViewSelectedFilesExecute()
    {
      if (!CommandViewSelectedFilesCanExecute())
        return;

      var fileList = DataItems.Where(x => x.Selected).ToList();
      GenerateAndViewPDF(fileList);
    }

    internal void GenerateAndViewPDF(List<IFlowInfoData> fileList)
    {
      List<string> feedbackList;
      string filePath = _dataAccessManager.GeneratePDF(fileList, out feedbackList);
      HandleFeedback(feedbackList);

      // Process.Start with a file path opens it in the associated application. A null or blank
      // path, as returned on failure, opens nothing.
      if (!string.IsNullOrWhiteSpace(filePath))
        Process.Start(filePath);
    }

    internal void GenerateAndUploadPDF(List<IFlowInfoData> fileList)
    {
      List<string> feedbackList;
      // Only the feedback is used here, so messages from whichever step ended the call appear as
      // banners.
      bool result = _dataAccessManager.GenerateAndUploadPDF(fileList, out feedbackList);
      HandleFeedback(feedbackList);
    }

    #endregion Commands

    #region Private functions

    private void HandleFeedback(List<string> feedback)
    {
      // A null list is ignored. Otherwise each message becomes its own error banner.
      if (feedback == null)
        return;

      foreach (var item in feedback)
      {
        BannerLocator.BannerMessenger.NotifyErrorFeedback(item);
      }
    }

    #endregion Private functions
  }
}
