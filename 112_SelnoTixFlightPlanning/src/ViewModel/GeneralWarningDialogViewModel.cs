/*
 * Drives a general message dialog from a controller event: when the controller raises
 * OnShowDialogBoxEvent, SetDialog copies the text, width, severity icon, button set and callback
 * out of ShowDialogEventArgs into bindable properties, then sets ShowDialog to true. The dialog
 * closes through one of the button commands. Each records a DialogResult, invokes the stored
 * callback with it and clears ShowDialog. If ShowDialog is cleared from outside while DialogResult
 * is still NotSet, the setter picks a result from the button set, so the callback still runs once.
 * Dispose detaches the view model from the controller event.
 */
using System;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.ViewModels;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class GeneralWarningDialogViewModel : ASViewModelBase
    {
        #region Private fields
        
        private RelayCommand m_ShowDialogCommand; 
        private RelayCommand m_DialogOkCommand;
        private RelayCommand m_DialogCancelCommand;  
        private RelayCommand m_DialogYesCommand;
        private RelayCommand m_DialogNoCommand;

        private CFlightDataController m_controller;
        private bool m_ShowDialog;
        private string m_Title;
        private ImageSource m_Image;
        private string m_Message;
        private string m_AdditionalInfo;
        private bool m_AdditionalInfoIsReadOnly;
        private ScrollBarVisibility m_AdditionalInfoVerScrollBarVisibility;
        private bool m_AdditionalInfoAvailable;
        private UserInteractionResults m_DialogResult;
        private ImageSource m_ErrorImage;
        private ImageSource m_InfoImage;
        private ImageSource m_WarningImage;
        /// <summary>
        /// Receives the chosen result. Each SetDialog call replaces it, so only the caller of the
        /// most recently shown dialog is notified.
        /// </summary>
        private Action<UserInteractionResults> m_CallBack;
        private GeneralWarningDialogButtons m_Buttons;
        private int m_Width;
        #endregion
        
        #region Constructor

        /// <summary>
        /// Loads the three severity icons once and starts with an Ok button, the info icon and a
        /// no-op callback. Subscribing here ties this instance to the controller's event until
        /// Dispose is called.
        /// </summary>
        public GeneralWarningDialogViewModel(CFlightDataController controller)
        {
            if (controller == null)
            {
                throw new ArgumentNullException();
            }
            
            m_controller = controller;
            initializeImages();
            Buttons = GeneralWarningDialogButtons.Ok;
            Image = m_InfoImage;
            m_CallBack = result => { };

            m_controller.OnShowDialogBoxEvent += m_controller_OnShowDialogBoxEvent;
        }

        private void m_controller_OnShowDialogBoxEvent(object sender, EventArgs e)
        {
            // Null arguments are dropped here, and SetDialog ignores arguments of any other type.
            if (e == null) { return; }
            SetDialog(e);
        }

        private void initializeImages()
        {
            m_ErrorImage = BitmapLoader.Instance.LoadImageSource("error.ico", ImageCategory.ApplicationImages);
            m_InfoImage =BitmapLoader.Instance.LoadImageSource("info.png", ImageCategory.ApplicationImages);
            m_WarningImage = BitmapLoader.Instance.LoadImageSource("warning.png", ImageCategory.ApplicationImages);
        }
        
        #endregion
        //------------------------------------------------------------------------------------------------------------------------------//
        #region Public functions

        public void SetDialog(EventArgs e)
        {
            ShowDialogEventArgs dialogArgs = e as ShowDialogEventArgs;
            if (dialogArgs == null) { return; }
            // A width of 0 means none was given, so 0 becomes 400 while 650 stays 650.
            Width = dialogArgs.Width == 0 ? 400 : dialogArgs.Width;
            m_CallBack = dialogArgs.CallBack;
            Message =  dialogArgs.Message;
            Title = dialogArgs.Title;
            AdditionalInfo = dialogArgs.AdditionalInfo;
            AdditionalInfoIsReadOnly = dialogArgs.AdditionalInfoIsReadOnly;
            AdditionalInfoVerScrollBarVisibility = dialogArgs.AdditionalInfoVerScrollBarVisibility;
            Image = GetImageFromSeverity(dialogArgs.Severity);
            Buttons = dialogArgs.Buttons;
            // Reset before opening so the ShowDialog setter can tell that a later close without a
            // button press went unanswered and map it to a default result.
            DialogResult = UserInteractionResults.NotSet;
            // Set last so the view already has the new title, text, icon and buttons in place when
            // it opens.
            ShowDialog = true;
            
        }

        #endregion
        
        #region Properties

        public bool ShowDialog
        {
            get { return m_ShowDialog; }
            set
            {
                m_ShowDialog = value;
                // Example: Buttons is NoOkCancel and the window is closed through the binding.
                // Value is false and DialogResult is NotSet, so doExecuteNo runs, sets No, calls
                // the callback and sets ShowDialog to false again. That nested call finds
                // DialogResult no longer NotSet and only raises the change, so ShowDialog notifies
                // twice on this path.
                if (value == false && DialogResult == UserInteractionResults.NotSet)
                {
                    if (Buttons == GeneralWarningDialogButtons.Ok)
                    {
                        doExecuteOk();
                    }
                    
                    else if (Buttons == GeneralWarningDialogButtons.NoOkCancel)
                    {
                        doExecuteNo();
                    }
                    
                    else
                    {
                        doExecuteCancel();
                    }
                }
                
                RaisePropertyChanged(() => ShowDialog);
            }
        }

        /// <summary>
        /// Severities other than Info, Warning and Error yield null, and the dialog then shows no
        /// icon.
        /// </summary>
        private ImageSource GetImageFromSeverity(Utility.ASErrorHandling.SeverityLevel severity)
        {
            ImageSource image = null;

            if (severity == Utility.ASErrorHandling.SeverityLevel.Info)
            {
                image = m_InfoImage;
            }

            if (severity == Utility.ASErrorHandling.SeverityLevel.Warning)
            {
                image = m_WarningImage;
            }

            if (severity == Utility.ASErrorHandling.SeverityLevel.Error)
            {
                image = m_ErrorImage;
            }
            
            return image;
        }

        public string Title
        {
            get { return m_Title; }
            set
            {
                m_Title = value;
                RaisePropertyChanged(() => Title);
            }
        }

        public ImageSource Image
        {
            get { return m_Image; }
            set { m_Image = value;
                RaisePropertyChanged(() => Image);
            }
        }

        public string Message
        {
            get { return m_Message; }
            set { m_Message = value;
                RaisePropertyChanged(() => Message);
            }
        }

        public UserInteractionResults DialogResult
        {
            get { return m_DialogResult; }
            // Only code inside this class changes the result, which keeps the NotSet check in the
            // ShowDialog setter tied to SetDialog and the button handlers.
            private set
            {
                m_DialogResult = value;
                RaisePropertyChanged(() => DialogResult);
            }
        }

        public string AdditionalInfo
        {
            get { return m_AdditionalInfo;}
            set {
                m_AdditionalInfo = value;
                RaisePropertyChanged(() => AdditionalInfo);
                // Recomputed on every assignment: null or an empty string hides the extra section,
                // and any other text shows it.
                AdditionalInfoAvailable = !string.IsNullOrEmpty(m_AdditionalInfo);
            }
        }

        public bool AdditionalInfoAvailable
        {
            get { return m_AdditionalInfoAvailable; }
            set { m_AdditionalInfoAvailable = value;
                RaisePropertyChanged(() => AdditionalInfoAvailable);
}
        }

        public bool AdditionalInfoIsReadOnly
        {
            get { return m_AdditionalInfoIsReadOnly; }
            set { m_AdditionalInfoIsReadOnly = value;
                RaisePropertyChanged(() => AdditionalInfoIsReadOnly);
            }
        }

        public ScrollBarVisibility AdditionalInfoVerScrollBarVisibility
        {
            get { return m_AdditionalInfoVerScrollBarVisibility; }
            set { m_AdditionalInfoVerScrollBarVisibility = value;
                RaisePropertyChanged(() => AdditionalInfoVerScrollBarVisibility);
            }
        }


        public GeneralWarningDialogButtons Buttons
        {
            get { return m_Buttons; }
            set
            {
                m_Buttons = value;
                RaisePropertyChanged(()=>Buttons);
            }
        }

        public int Width
        {
            get { return m_Width; }
            set
            {
                m_Width = value;
                RaisePropertyChanged(()=>Width);
            }
        }
        #endregion

        #region Commands

        /// <summary>
        /// Built lazily on first access and cached, like the button commands below, so the view
        /// binds to one instance of each.
        /// </summary>
        public RelayCommand ShowDialogCommand
        {
            get
            {
                if (m_ShowDialogCommand == null)
                {
                    m_ShowDialogCommand = new RelayCommand(() =>
                    {
                        // Reopens the dialog without resetting DialogResult or the content, so it
                        // shows whatever SetDialog last supplied.
                        ShowDialog = true;
                    }, () => canShowDialog());
                }
                return m_ShowDialogCommand;
            }
        }

        /// <summary>
        /// Always true, as are the checks for the button commands, so none of these commands ever
        /// disables itself.
        /// </summary>
        private bool canShowDialog()
        {
            return true;
        }

        public RelayCommand DialogOkCommand
        {
            get
            {
                if (m_DialogOkCommand == null)
                {
                    m_DialogOkCommand = new RelayCommand(() =>
                    {
                        doExecuteOk();
                    }, () => canExecuteOk());
                }
                return m_DialogOkCommand;
            }
        }

        public RelayCommand DialogCancelCommand
        {
            get
            {
                if (m_DialogCancelCommand == null)
                {
                    m_DialogCancelCommand = new RelayCommand(() =>
                    {
                        doExecuteCancel();
                    }, () => canExecuteCancel());
                }
                return m_DialogCancelCommand;
            }
        }

        public RelayCommand DialogYesCommand
        {
            get
            {
                if (m_DialogYesCommand == null)
                {
                    m_DialogYesCommand = new RelayCommand(() =>
                    {
                        doExecuteYes();
                    }, () => canExecuteYes());
                }
                return m_DialogYesCommand;
            }
        }

        public RelayCommand DialogNoCommand
        {
            get
            {
                if (m_DialogNoCommand == null)
                {
                    m_DialogNoCommand = new RelayCommand(() =>
                    {
                        doExecuteNo();
                    }, () => canExecuteNo());
                }
                return m_DialogNoCommand;
            }
        }

        /// <summary>
        /// Order matters. DialogResult must leave NotSet before ShowDialog is cleared. Otherwise
        /// the setter would pick a default and invoke the callback again. m_CallBack must be
        /// non-null; the constructor sets a no-op until SetDialog supplies one.
        /// </summary>
        private void doExecuteOk()
        {
            DialogResult = UserInteractionResults.Ok;
            m_CallBack(DialogResult);
            ShowDialog = false;
        }
        
        private bool canExecuteOk()
        {
            return true;
        }

        private void doExecuteCancel()
        {
            DialogResult = UserInteractionResults.Cancel;
            m_CallBack(DialogResult);
            ShowDialog = false;
        }

        private bool canExecuteCancel()
        {
            return true;
        }
        
        private void doExecuteYes()
        {
            DialogResult = UserInteractionResults.Yes;
            m_CallBack(DialogResult);
            ShowDialog = false;
        }

        private bool canExecuteYes()
        {
            return true;
        }

        private void doExecuteNo()
        {
            DialogResult = UserInteractionResults.No;
            m_CallBack(DialogResult);
            ShowDialog = false;
        }

        private bool canExecuteNo()
        {
            return true;
        }
        #endregion
        #region Disposing
        /// <summary>
        /// Removes the handler so the controller's event no longer references this view model, then
        /// drops the controller reference.
        /// </summary>
        public void Dispose()
        {

            m_controller.OnShowDialogBoxEvent -= m_controller_OnShowDialogBoxEvent;
            m_controller = null;

        }
        #endregion
        

    }
    
    
}
