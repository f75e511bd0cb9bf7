/*
 * Drives the aircraft list screen. It loads rows through the data access manager into DataItems
 * and offers edit, copy, delete and rename commands for a row, each enabled only for a non-null
 * row whose user holds the editor right. Copy, delete and rename first build a small dialog view
 * model and show it. That dialog's own command then calls back into this class, which reads the
 * names back from the dialog, changes the .AC6 file on disk, reports the result and reloads the
 * list from the repository. Load failures go to the shared banner messenger.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using AircraftConfiguration.BannerHandling;
using AircraftConfiguration.DataAccess;
using SelnoTix.Domain.Configurations.UserRights;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using GalaSoft.MvvmLight.Command;
using MvvmFoundation;
using MvvmFoundation.ModuleIntegration;

namespace AircraftConfiguration.ViewModels
{
  internal class AircraftConfigurationViewModel : NotifyPropertyChanged, IViewModel, IViewModelWithModuleMode
  {
    /// <summary>
    /// Source of the aircraft rows; GetAircraftInfoData is its only reader.
    /// </summary>
    private readonly IDataAccessManager _dataAccessManager;
    /// <summary>
    /// Backing field for DataItems. It is replaced as a whole on each load and never changed in
    /// place.
    /// </summary>
    private List<IAircraftInfoData>     _dataItems;

    /// <summary>
    /// Each command field is created lazily by its property getter and reused afterwards.
    /// </summary>
    private RelayCommand<AircraftInfoData>     m_EditAircraftCommand;
    private RelayCommand<AircraftInfoData>     m_CopyAircraftCommand;
    private RelayCommand<AircraftInfoData>     m_DeleteAircraftCommand;
    private RelayCommand<AircraftInfoData>     m_RenameAircraftCommand;
    /// <summary>
    /// Each dialog view model stays null until its command first runs, and every later run replaces
    /// it with a new one.
    /// </summary>
    private AircraftConfigurationCopyViewModel m_AircraftConfigurationCopyViewModel = null;
    private AircraftConfigurationDeleteViewModel m_AircraftConfigurationDeleteViewModel = null;
    private AircraftConfigurationRenameViewModel m_AircraftConfigurationRenameViewModel = null;

    /// <summary>
    /// Reads the static messenger on every access, so BannerLocator.BannerMessenger must be
    /// assigned before the view binds to this property.
    /// </summary>
    public BannerViewModel BannerViewModel => BannerLocator.BannerMessenger.Banner;

    public EModuleMode ModuleMode { get; internal set; }

    public IAircraftInfoData SelectedItem { get; set; }

    public List<IAircraftInfoData> DataItems
    {
      get => _dataItems;
      // Set raises the property change so the grid rebinds to the new list.
      set => Set(() => DataItems, ref _dataItems, value);
    }
      

    #region EditAircraftCommand

    public RelayCommand<AircraftInfoData> EditAircraftCommand
    {
      // Created on first read. The lambda passes the bound row to the handler, and the can-execute
      // check receives the same row.
      get { return m_EditAircraftCommand ?? (m_EditAircraftCommand = new RelayCommand<AircraftInfoData>(f => { RaiseEditAircraftEvent(f); }, EditAircraftCommand_CanExecute)); }
    }

    /// <summary>
    /// Enabled only when a row is given and its user, checked by name and password, holds the
    /// ScpuEditor right.
    /// </summary>
    private bool EditAircraftCommand_CanExecute(AircraftInfoData aircraftInfo)
    {
      if (aircraftInfo == null)
        return false;

      return MUserRightsManager.Instance.IsRight(aircraftInfo.User.UserName.UserName, aircraftInfo.User.Password, EUserRightType.ScpuEditor);
    }

    /// <summary>
    /// Starts the stand-alone editor for the row's user and aircraft name. Unlike copy, delete and
    /// rename, no name check or dialog comes first.
    /// </summary>
    private void RaiseEditAircraftEvent(AircraftInfoData item)
    {
      if (item != null)
      {
        // Shows a wait cursor while the editor starts. Disposing it at the end of the using
        // restores the cursor, also when the start throws.
        using (new WindowWaitCursor())
        {
          try
          {
            Programs.StartAircraftStandAloneEditor(item.User, item.AircraftName);
          }
          catch (Exception e)
          {
            throw e;
          }
        }
      }
    }

    #endregion

    /// <summary>
    /// A row counts as ready when its aircraft name is neither null nor empty, since the .AC6 file
    /// name is built from it. Copy, delete and rename check this before opening their dialogs.
    /// </summary>
    private bool AircraftReady(AircraftInfoData item)
    {
      if (!string.IsNullOrEmpty(item.AircraftName))
        return true;

      return false;
    }

    #region CopyAircraftCommand
    public RelayCommand<AircraftInfoData> CopyAircraftCommand
    {
      get { return m_CopyAircraftCommand ?? (m_CopyAircraftCommand = new RelayCommand<AircraftInfoData>(f => { RaiseCopyAircraftEvent(f); }, CopyAircraftCommand_CanExecute)); }
    }

    /// <summary>
    /// Same rule as edit: a row must be given and its user must hold the ScpuEditor right.
    /// </summary>
    private bool CopyAircraftCommand_CanExecute(AircraftInfoData aircraftInfo)
    {
      if (aircraftInfo == null)
        return false;

      return MUserRightsManager.Instance.IsRight(aircraftInfo.User.UserName.UserName, aircraftInfo.User.Password, EUserRightType.ScpuEditor);
    }
    #endregion

    /// <summary>
    /// Raising the change lets the view pick up a newly created copy dialog.
    /// </summary>
    public AircraftConfigurationCopyViewModel AircraftConfigurationCopyViewModel
    {
      get { return m_AircraftConfigurationCopyViewModel; }
      set
      {
        m_AircraftConfigurationCopyViewModel = value;

        this.RaisePropertyChanged(() => AircraftConfigurationCopyViewModel);
      }
    }

    /// <summary>
    /// Runs from the copy dialog's command. It hides the dialog first, then works only on the
    /// folder and names held by that dialog.
    /// </summary>
    private void CopyAircraft()
    {
      AircraftConfigurationCopyViewModel.Show = false;

      try
      {
      bool overwrite = false;

      // Example: folder Fleet, original A320 and new name A321 give Fleet\A320.AC6 and
      // Fleet\A321.AC6.
      string originalAircraftPath = System.IO.Path.Combine(AircraftConfigurationCopyViewModel.AircraftDirectory, AircraftConfigurationCopyViewModel.OriginalAircraftName + ".AC6");
      string newAircraftPath      = System.IO.Path.Combine(AircraftConfigurationCopyViewModel.AircraftDirectory, AircraftConfigurationCopyViewModel.NewAircraftName + ".AC6");

      // Nothing happens when the source file is missing or when both paths match ignoring case,
      // such as new name a320 for A320. No message is shown in either case.
      if (File.Exists(originalAircraftPath) && !originalAircraftPath.ToUpper().Equals(newAircraftPath.ToUpper()))
      {
        // The user is asked only when the target already exists. Answering No leaves both files
        // untouched and skips the reload.
        if (File.Exists(newAircraftPath))
        {
          MessageBoxResult dialogResult = MessageBox.Show("EXIST already - Are you sure you want to overwrite aircraft " + AircraftConfigurationCopyViewModel.NewAircraftName + "?", "Copy Aircraft", MessageBoxButton.YesNo);

          if (dialogResult == MessageBoxResult.Yes)
          {
            // The existing target is replaced by the copy itself, so it stays in place if the
            // copy fails.
            overwrite = true;
          }

          if (dialogResult == MessageBoxResult.No)
          {
            return;
          }
        }

        // overwrite stays false when no target existed, so File.Copy throws instead of replacing a
        // file that appears in the meantime, and the catch below reports it.
        File.Copy(originalAircraftPath, newAircraftPath, overwrite);

        string message = $"Aircraft {AircraftConfigurationCopyViewModel.OriginalAircraftName} data has been copied to {AircraftConfigurationCopyViewModel.NewAircraftName}";
        // Success is sent at Warning level, the same as for delete and rename.
        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, message);

        // Passing true rebuilds the repository so the new file shows up in the list.
        GetAircraftInfoData(true);
      }
      }
      catch (Exception exception)
      {
        // Any failure in the steps above is logged with its exception; the user only sees a
        // pointer to the logfile.
        ASLogManager.Instance.GetLogger(typeof(AircraftConfigurationViewModel)).CriticalError("Error copying an Aircraft", exception);
        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Error copying an Aircraft - see logfile");
      }
    }

    /// <summary>
    /// Enables the copy button once a new name is typed: null or "" gives false, "B" gives true.
    /// Whether the name matches the original is checked later in CopyAircraft.
    /// </summary>
    private bool CopyAircraft_CanExecute()
    {
      if (AircraftConfigurationCopyViewModel.NewAircraftName?.Length > 0)
        return true;

      return false;
    }

    /// <summary>
    /// Opens the copy dialog for a row. It checks that the row has a name, then replaces the dialog
    /// view model with a fresh one whose new name starts as null, so the copy button starts
    /// disabled.
    /// </summary>
    private void RaiseCopyAircraftEvent(AircraftInfoData item)
    {
      if (item != null)
      {
        if (!AircraftReady(item))
        {
          CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Unable to create a copy of an Aircraft: Aircraft was not found!");
          return;
        }

        try
        {
          // Assigning through the property raises the change the view needs to show this dialog.
          AircraftConfigurationCopyViewModel = new AircraftConfigurationCopyViewModel()
          {
            AircraftDirectory     = item.AircraftDirectory,
            OriginalAircraftName  = item.AircraftName, 
            NewAircraftName       = null, 
            CopyCommand           = new RelayCommand(CopyAircraft, CopyAircraft_CanExecute),
            Show                  = true
          };
        }
        catch (Exception exception)
        {
          ASLogManager.Instance.GetLogger(typeof(AircraftConfigurationViewModel)).CriticalError("Error copying an Aircraft", exception);
          CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Error copying an Aircraft - see logfile");
        }
      }
    }

    public RelayCommand<AircraftInfoData> DeleteAircraftCommand
    {
      get { return m_DeleteAircraftCommand ?? (m_DeleteAircraftCommand = new RelayCommand<AircraftInfoData>(f => { RaiseDeleteAircraftEvent(f); }, DeleteAircraftCommand_CanExecute)); }
    }

    /// <summary>
    /// Same right check as edit and copy.
    /// </summary>
    private bool DeleteAircraftCommand_CanExecute(AircraftInfoData aircraftInfo)
    {
      if (aircraftInfo == null)
        return false;

      return MUserRightsManager.Instance.IsRight(aircraftInfo.User.UserName.UserName, aircraftInfo.User.Password, EUserRightType.ScpuEditor);
    }

    public AircraftConfigurationDeleteViewModel AircraftConfigurationDeleteViewModel
    {
      get { return m_AircraftConfigurationDeleteViewModel; }
      set
      {
        m_AircraftConfigurationDeleteViewModel = value;

        this.RaisePropertyChanged(() => AircraftConfigurationDeleteViewModel);
      }
    }

    /// <summary>
    /// Runs from the delete dialog's command. Unlike copy and rename, it asks for confirmation
    /// every time, but only when the file exists; a missing file just closes the dialog with no
    /// message.
    /// </summary>
    private void DeleteAircraft()
    {
      AircraftConfigurationDeleteViewModel.Show = false;

      string originalAircraftPath = System.IO.Path.Combine(AircraftConfigurationDeleteViewModel.AircraftDirectory, AircraftConfigurationDeleteViewModel.OriginalAircraftName + ".AC6");

      if (File.Exists(originalAircraftPath))
      {
        if (MessageBox.Show("Are you sure you want to delete aircraft " + AircraftConfigurationDeleteViewModel.OriginalAircraftName + "?", "Delete Aircraft", MessageBoxButton.YesNo) == MessageBoxResult.Yes)
        {
          try
          {
            // A failed delete is logged and reported, and the return skips both the success
            // message and the reload.
            File.Delete(originalAircraftPath);
          }
          catch (Exception exception)
          {
            ASLogManager.Instance.GetLogger(typeof(AircraftConfigurationViewModel)).CriticalError("Error deleting an Aircraft", exception);
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Error deleting an Aircraft - see logfile");
            return;
          }

          string message = $"Aircraft {AircraftConfigurationDeleteViewModel.OriginalAircraftName} has been deleted";
          CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, message);

          // Reloads from the repository so the deleted aircraft leaves the list.
          GetAircraftInfoData(true);
        }
      }
    }

    /// <summary>
    /// Delete needs no input in the dialog, so its button is always enabled.
    /// </summary>
    private bool DeleteAircraft_CanExecute()
    {
      return true;
    }

    /// <summary>
    /// Same flow as copy: check the name, then show a new delete dialog bound to DeleteAircraft.
    /// </summary>
    private void RaiseDeleteAircraftEvent(AircraftInfoData item)
    {
      if (item != null)
      {
        if (!AircraftReady(item))
        {
          CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Unable to delete an Aircraft: Aircraft was not found!");
          return;
        }

        try
        {
          AircraftConfigurationDeleteViewModel = new AircraftConfigurationDeleteViewModel()
          {
            AircraftDirectory     = item.AircraftDirectory,
            OriginalAircraftName  = item.AircraftName,
            DeleteCommand         = new RelayCommand(DeleteAircraft, DeleteAircraft_CanExecute),
            Show                  = true
          };
        }
        catch (Exception exception)
        {
          ASLogManager.Instance.GetLogger(typeof(AircraftConfigurationViewModel)).CriticalError("Error deleting an Aircraft", exception);
          CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Error deleting an Aircraft - see logfile");
        }
      }
    }

    public RelayCommand<AircraftInfoData> RenameAircraftCommand
    {
      get { return m_RenameAircraftCommand ?? (m_RenameAircraftCommand = new RelayCommand<AircraftInfoData>(f => { RaiseRenameAircraftEvent(f); }, RenameAircraftCommand_CanExecute)); }
    }
    
    /// <summary>
    /// Same right check as the other row commands.
    /// </summary>
    private bool RenameAircraftCommand_CanExecute(AircraftInfoData aircraftInfo)
    {
      if (aircraftInfo == null)
        return false;

      return MUserRightsManager.Instance.IsRight(aircraftInfo.User.UserName.UserName, aircraftInfo.User.Password, EUserRightType.ScpuEditor);
    }

    public AircraftConfigurationRenameViewModel AircraftConfigurationRenameViewModel
    {
      get { return m_AircraftConfigurationRenameViewModel; }
      set
      {
        m_AircraftConfigurationRenameViewModel = value;

        this.RaisePropertyChanged(() => AircraftConfigurationRenameViewModel);
      }
    }

    /// <summary>
    /// Runs from the rename dialog's command. It hides the dialog, then moves Original.AC6 to
    /// New.AC6 in the same folder.
    /// </summary>
    private void RenameAircraft()
    {
      AircraftConfigurationRenameViewModel.Show = false;

      try
      {
      string originalAircraftPath = System.IO.Path.Combine(AircraftConfigurationRenameViewModel.AircraftDirectory, AircraftConfigurationRenameViewModel.OriginalAircraftName + ".AC6");
      string newAircraftPath      = System.IO.Path.Combine(AircraftConfigurationRenameViewModel.AircraftDirectory, AircraftConfigurationRenameViewModel.NewAircraftName + ".AC6");

      if (File.Exists(originalAircraftPath))
      {
        // A name that differs only in case leaves the file alone; RenameAircraft_CanExecute
        // already disables that case.
        if (!originalAircraftPath.ToUpper().Equals(newAircraftPath.ToUpper()))
        {
          // File.Move will not replace an existing file, so after Yes the existing target is
          // deleted before the move. No keeps both files and skips the reload.
          if (File.Exists(newAircraftPath))
          {
            MessageBoxResult dialogResult = MessageBox.Show("EXIST already - Are you sure you want to overwrite aircraft " + AircraftConfigurationRenameViewModel.NewAircraftName.ToUpper() + "?", "Rename Aircraft", MessageBoxButton.YesNo);

            if (dialogResult == MessageBoxResult.Yes)
            {
              File.Delete(newAircraftPath);
            }

            if (dialogResult == MessageBoxResult.No)
            {
              return;
            }
          }

          File.Move(originalAircraftPath, newAircraftPath);

          string message = $"Aircraft {AircraftConfigurationRenameViewModel.OriginalAircraftName} has been renamed to {AircraftConfigurationRenameViewModel.NewAircraftName}";
          CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, message);

          // Reloads from the repository so the list shows the new name.
          GetAircraftInfoData(true);
        }
      }
      }
      catch (Exception exception)
      {
        // Failures from the path building, the delete or the move are logged and reported the same
        // way as in copy.
        ASLogManager.Instance.GetLogger(typeof(AircraftConfigurationViewModel)).CriticalError("Error renaming an Aircraft", exception);
        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Error renaming an Aircraft - see logfile");
      }
    }

    /// <summary>
    /// Needs a non-empty new name that differs from the original ignoring case: A320 to a320 gives
    /// false, A320 to A321 gives true. OriginalAircraftName is non-empty here, since the dialog
    /// only opens for ready rows.
    /// </summary>
    private bool RenameAircraft_CanExecute()
    {
      if (AircraftConfigurationRenameViewModel.NewAircraftName?.Length > 0)
      {
        if (!AircraftConfigurationRenameViewModel.OriginalAircraftName.ToUpper().Equals(AircraftConfigurationRenameViewModel.NewAircraftName.ToUpper()))
          return true;
      }

      return false;
    }

    /// <summary>
    /// Same flow as copy, with a dialog bound to RenameAircraft.
    /// </summary>
    private void RaiseRenameAircraftEvent(AircraftInfoData item)
    {
      if (item != null)
      {
        if (!AircraftReady(item))
        {
          CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Unable to rename an Aircraft: Aircraft was not found!");
          return;
        }

        try
        {
          AircraftConfigurationRenameViewModel = new AircraftConfigurationRenameViewModel()
          {
            AircraftDirectory     = item.AircraftDirectory,
            OriginalAircraftName  = item.AircraftName, 
            NewAircraftName       = null, 
            RenameCommand         = new RelayCommand(RenameAircraft, RenameAircraft_CanExecute),
            Show                  = true
          };
        }
        catch (Exception exception)
        {
          ASLogManager.Instance.GetLogger(typeof(AircraftConfigurationViewModel)).CriticalError("Error renaming an Aircraft", exception);
          CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Error renaming an Aircraft - see logfile");
        }
      }
    }

    /// <summary>
    /// DataItems stays null until BuildUpViewModel or a later reload fills it.
    /// </summary>
    public AircraftConfigurationViewModel(IDataAccessManager dataAccessManager)
    {
      _dataAccessManager = dataAccessManager;
    }

    /// <summary>
    /// Loads rows and publishes them. The default reload of false lets the repository reuse what it
    /// holds, while the file commands pass true after changing the folder. Feedback is handled
    /// first, then DataItems is set even on failure, when it holds an empty list.
    /// </summary>
    internal void GetAircraftInfoData(bool reload = false)
    {
      string feedback = string.Empty;
      var data  = _dataAccessManager.GetAircraftInfoData(out feedback, reload);
      HandleFeedback(feedback);
      DataItems = data;
    }

    /// <summary>
    /// Initial load when the module builds this view model, without forcing a repository reload.
    /// </summary>
    public void BuildUpViewModel()
    {
      GetAircraftInfoData();
    }

    public void TearDownViewModel()
    {
    }

    #region Handling of feedback

    /// <summary>
    /// Only non-empty feedback reaches the banner, where it goes out as an error through the shared
    /// messenger.
    /// </summary>
    private void HandleFeedback(string feedback)
    {
      if (!String.IsNullOrEmpty(feedback))
      {
        BannerLocator.BannerMessenger.NotifyErrorFeedback(feedback); 
      }
    }

    #endregion
  }
}
