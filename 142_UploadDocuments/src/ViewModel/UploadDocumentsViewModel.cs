/*
 * Drives a two-tab WPF screen: one tab picks a PDF or a standard document, describes it, chooses a
 * recipient and uploads it, and the other lists uploaded documents to view or delete. Property
 * setters chain into After…Changed helpers that recompute enablement, validation and command
 * can-execute state, so setting SelectedDocumentPath, DocumentDescription or SelectedRecipientType
 * changes much of the other state. The recipient choice is held twice, as the SelectedRecipients
 * collection and as the SelectedRecipientString text, and a flag keeps each side from undoing the
 * other's update. Service calls go through the crew briefing uploaded documents service and are
 * skipped in offline mode, and many of them are blocked on with GetAwaiter().GetResult() from
 * setters and command handlers. An upload builds a DocumentUploadInfo from the current selections,
 * reports progress into UploadProgress and then reloads the quota figures.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Configuration;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Services.CrewBriefingUploadedDocumentsService;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using ceTe.DynamicPDF.Merger;
using GalaSoft.MvvmLight.Command;
using Microsoft.Win32;
using UploadDocuments.ViewModel.Converters;
using UploadDocuments.ViewModel.DocumentRecipients;
using UploadDocuments.ViewModel.DocumentUploader;
using UploadDocuments.ViewModel.Helpers;
using UploadDocuments.ViewModel.PdfLoader;
using UploadDocuments.ViewModel.Validator;

namespace UploadDocuments.ViewModel
{
    /// <summary>
    /// Every public setter raises change notification for its own property, and several also notify
    /// derived properties or run follow-up logic, so the order of assignments inside a method
    /// changes what the view sees.
    /// </summary>
    public class UploadDocumentsViewModel : ASMainViewModelBase
    {
        /// <summary>
        /// Raised only by Cancel, through OnFinished; nothing else in this class signals that the
        /// user is done with the screen.
        /// </summary>
        public event EventHandler Finished;
        
        private string _selectedDocumentPath;
        private string _documentDescription;
        private bool _shouldDocumentDescriptionBeEnabled;
        private bool _shouldRecipientTypeBeEnabled;
        private bool _shouldRecipientBeEnabled;
        private bool _hasRecipientTypeBeenSelected;
        /// <summary>
        /// Holds the descriptions of the standard documents returned by the service, plus any file
        /// paths that SetSelectedDocumentPath inserts at the front, so one list feeds both kinds of
        /// selection.
        /// </summary>
        private ObservableCollection<string> _autoUploadDocumentsList;
        private int _selectedTabIndex;
        private ObservableCollection<UploadedDocumentInfo> _uploadedDocuments;
        private UploadedDocumentInfo _selectedUploadedDocument;
        /// <summary>
        /// A plain flag, not a counter: when one method clears it, it is cleared even if an
        /// enclosing operation still treats itself as busy.
        /// </summary>
        private bool _isBusy;
        private double _uploadProgress;
        private DateTime _expirationDate;
        private ObservableCollection<DocumentRecipient> _availableRecipients;
        /// <summary>
        /// True only while SelectedRecipientsCollectionChanged rewrites SelectedRecipientString, so
        /// the setter does not prune the collection that triggered the change.
        /// </summary>
        private bool hasSelectedRecipientsCollectionChanged;
        private string _selectedRecipientString;
        private bool _isUserDefinedRecipientAllowed;
        /// <summary>
        /// These four quota figures are copied from the customer info fields whose names end in MB,
        /// and they stay 0 until a quota load succeeds.
        /// </summary>
        private int _totalNumberOfUploadedFiles;
        private int _spaceUsed;
        private int _blockUploadSize;
        private int _totalAvailableSpace;
        private bool _allowUpload;
        private RecipientTypes _selectedRecipientType;
        private string _recipientDescription;
        private string _errorMessage;
        private bool _shouldUseDateAsExpirationDate;
        private string _uploadResult;
        private bool _isUploadSuccess;
        private RelayCommand _browseForFileCommand;
        private RelayCommand _uploadDocumentCommand;
        private RelayCommand _cancelCommand;
        private RelayCommand<UploadedDocumentInfo> _viewDocumentCommand;
        private RelayCommand<UploadedDocumentInfo> _deleteDocumentCommand;
        private SelectionMode _selectedRecipientTypeSelectionMode;

        /// <summary>
        /// Subscribes to the recipient collection first and then initializes tab 0, the default
        /// index; this blocks on service calls for the auto documents list (only when StartUpMode
        /// is Normal) and for the quota figures.
        /// </summary>
        public UploadDocumentsViewModel(IModule module) : base(module)
        {
            InitializeSelectedRecipients();
            InitializeSelectedTab();
        }

        /// <summary>
        /// The value is either a local file path or the description of a standard document, and
        /// UploadValidator tells the two apart; the setter can overwrite DocumentDescription
        /// through UpdateDescription.
        /// </summary>
        public string SelectedDocumentPath
        {
            get { return _selectedDocumentPath; }
            set
            {
                _selectedDocumentPath = value;
                RaisePropertyChanged();
                AfterSelectedDocumentPathChanged();
            }
        }

        /// <summary>
        /// Re-validates on every change, so ErrorMessage tracks the description as it is typed and
        /// the upload command's availability updates with it.
        /// </summary>
        public string DocumentDescription
        {
            get { return _documentDescription; }
            set
            {
                _documentDescription = value;
                RaisePropertyChanged();
                AfterDocumentDescriptionChanged();
            }
        }

        public bool ShouldDocumentDescriptionBeEnabled
        {
            get { return _shouldDocumentDescriptionBeEnabled; }
            set
            {
                _shouldDocumentDescriptionBeEnabled = value;
                RaisePropertyChanged();
            }
        }
        
        public bool ShouldRecipientTypeBeEnabled
        {
            get { return _shouldRecipientTypeBeEnabled; }
            set
            {
                _shouldRecipientTypeBeEnabled = value;
                RaisePropertyChanged();
            }
        }

        public bool ShouldRecipientBeEnabled
        {
            get { return _shouldRecipientBeEnabled; }
            set
            {
                _shouldRecipientBeEnabled = value;
                RaisePropertyChanged();
            }
        }

        public bool HasRecipientTypeBeenSelected
        {
            get { return _hasRecipientTypeBeenSelected; }
            set
            {
                _hasRecipientTypeBeenSelected = value;
                RaisePropertyChanged();
            }
        }
        
        public ObservableCollection<string> AutoUploadDocumentsList
        {
            get { return _autoUploadDocumentsList; }
            set
            {
                _autoUploadDocumentsList = value;
                RaisePropertyChanged();
            }
        }
        
        /// <summary>
        /// Every assignment, even of the same index, reruns InitializeSelectedTab, which resets
        /// ExpirationDate and reloads data before the setter returns.
        /// </summary>
        public int SelectedTabIndex
        {
            get { return _selectedTabIndex; }
            set
            {
                _selectedTabIndex = value;
                RaisePropertyChanged();
                InitializeSelectedTab();
            }
        }
        
        public ObservableCollection<UploadedDocumentInfo> UploadedDocuments
        {
            get { return _uploadedDocuments; }
            set
            {
                _uploadedDocuments = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// The view and delete commands take the document as their parameter, so their can-execute
        /// state is re-queried whenever the selection moves.
        /// </summary>
        public UploadedDocumentInfo SelectedUploadedDocument
        {
            get { return _selectedUploadedDocument; }
            set
            {
                _selectedUploadedDocument = value;
                RaisePropertyChanged();
                RaiseCanExecuteCommands();
            }
        }
        
        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                _isBusy = value;
                RaisePropertyChanged();
            }
        }

        public double UploadProgress
        {
            get { return _uploadProgress; }
            set
            {
                _uploadProgress = value;
                RaisePropertyChanged();
            }
        }
        
        /// <summary>
        /// Read only when ShouldUseDateAsExpirationDate is true, and reset to the next UTC midnight
        /// on each tab initialization.
        /// </summary>
        public DateTime ExpirationDate
        {
            get { return _expirationDate; }
            set
            {
                _expirationDate = value;
                RaisePropertyChanged();
            }
        }

        public ObservableCollection<DocumentRecipient> AvailableRecipients
        {
            get { return _availableRecipients; }
            set
            {
                _availableRecipients = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// The flag suppresses only the removal pass in the SelectedRecipientString setter; its add
        /// pass still runs when AvailableRecipients is loaded.
        /// </summary>
        private void SelectedRecipientsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            hasSelectedRecipientsCollectionChanged = true;
            UpdateSelectedRecipientString();
            hasSelectedRecipientsCollectionChanged = false;
        }

        /// <summary>
        /// Replace this only through InitializeSelectedRecipients, which moves the
        /// CollectionChanged handler; a direct assignment leaves the new collection unobserved and
        /// its text out of sync.
        /// </summary>
        public ObservableCollection<DocumentRecipient> SelectedRecipients { get; set; }

        /// <summary>
        /// In single mode, or when the text is empty, the text is rebuilt from the collection;
        /// otherwise the existing text goes to DocumentRecipientHelper together with both
        /// collections, so entries already typed are not simply replaced.
        /// </summary>
        private void UpdateSelectedRecipientString()
        {
            // Any change to the recipients clears the message left by a previous upload.
            ClearUploadResult();
            if (SelectedRecipients == null)
            {
                return;
            }

            if (GetSelectedRecipientTypeSelectionMode() == SelectionMode.Single || string.IsNullOrEmpty(SelectedRecipientString))
            {
                SelectedRecipientString = DocumentRecipientHelper.GetRecipientsAsString(SelectedRecipients);
                return;
            }

            SelectedRecipientString = DocumentRecipientHelper.AppendUserDefinedRecipient(SelectedRecipientString, SelectedRecipients, AvailableRecipients);
        }

        /// <summary>
        /// Requires SelectedRecipients to be non-null, because copying a null collection into a
        /// List throws. The first pass removes the items the helper no longer finds in the text,
        /// and the second adds the available items the text names that are not yet selected. Each
        /// Remove or Add fires CollectionChanged, which re-enters UpdateSelectedRecipientString
        /// with the flag set and rewrites this text again.
        /// </summary>
        public string SelectedRecipientString
        {
            get { return _selectedRecipientString; }
            set
            {
                _selectedRecipientString = value;
                if (!hasSelectedRecipientsCollectionChanged)
                {
                    
                    // The helper works on a snapshot, so the loop below can change
                    // SelectedRecipients without touching the sequence being compared.
                    List<DocumentRecipient> oldSelectedItems = new List<DocumentRecipient>(SelectedRecipients);
                    // ToList materializes the helper's result before the loop starts removing from
                    // SelectedRecipients.
                    List<DocumentRecipient> removedItems = DocumentRecipientHelper.GetRemovedItems(_selectedRecipientString, oldSelectedItems, AvailableRecipients).ToList();            // NO ToArray()!
                    if (removedItems.Any())
                    {
                        foreach (DocumentRecipient item in removedItems)
                        {
                            SelectedRecipients.Remove(item);
                        }
                    }
                }
                
                // AvailableRecipients stays null until a recipient type has been chosen and
                // UpdateAvailableRecipients has run, so typed text cannot be matched to list items
                // before that.
                if (AvailableRecipients != null)
                {
                    // A fresh snapshot is taken because the removal pass above may already have
                    // changed the collection.
                    List<DocumentRecipient> oldSelectedItems = new List<DocumentRecipient>(SelectedRecipients);
                    List<DocumentRecipient> unSelectedItems = DocumentRecipientHelper.GetUnSelectedItems(_selectedRecipientString, oldSelectedItems, AvailableRecipients).ToList();            // NO ToArray()!
                    if (unSelectedItems.Any())
                    {
                        foreach (DocumentRecipient item in unSelectedItems)
                        {
                            SelectedRecipients.Add(item);
                        }
                    }
                }

                RaisePropertyChanged();
            }
        }
        
        /// <summary>
        /// Depends only on IsUserDefinedRecipientAllowed, whose setter raises this property's
        /// notification.
        /// </summary>
        public string RecipientWatermarkText
        {
            get
            {
                if (IsUserDefinedRecipientAllowed == false)
                {
                    return Strings.UploadDocumentsView_PleaseSelectRecipient;
                }

                return Strings.UploadDocumentsView_PleaseTypeOrSelectRecipient;
            }
        }
        
        /// <summary>
        /// True only for the Airport type (see UpdateShouldUserDefinedRecipientBeAllowed), the one
        /// type whose upload data comes from the free text.
        /// </summary>
        public bool IsUserDefinedRecipientAllowed
        {
            get { return _isUserDefinedRecipientAllowed; }
            set
            {
                _isUserDefinedRecipientAllowed = value;
                RaisePropertyChanged();
                RaisePropertyChanged(() => RecipientWatermarkText);
            }
        }
        
        public int TotalNumberOfUploadedFiles
        {
            get { return _totalNumberOfUploadedFiles; }
            set
            {
                _totalNumberOfUploadedFiles = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// The setter also notifies SpaceUsedPercent and SpaceUsedString, because both are computed
        /// from this value.
        /// </summary>
        public int SpaceUsed
        {
            get { return _spaceUsed; }
            set
            {
                _spaceUsed = value;
                RaisePropertyChanged();
                RaisePropertyChanged(() => SpaceUsedPercent);
                RaisePropertyChanged(() => SpaceUsedString);
            }
        }

        /// <summary>
        /// Only SpaceUsedString depends on the block size; SpaceUsedPercent ignores it.
        /// </summary>
        public int BlockUploadSize
        {
            get { return _blockUploadSize; }
            set
            {
                _blockUploadSize = value;
                RaisePropertyChanged();
                RaisePropertyChanged(() => SpaceUsedString);
            }
        }

        /// <summary>
        /// A total of zero or less reports 100 rather than dividing by zero, so the defaults of 0
        /// show a full gauge until real figures arrive; usage above the total gives values over
        /// 100.
        /// </summary>
        public int SpaceUsedPercent
        {
            get
            {
                if (TotalAvailableSpace <= 0)
                {
                    return 100;
                }

                // Example: 45 used of 200 gives 22.5, which MidpointRounding.AwayFromZero turns
                // into 23 rather than the banker's 22.
                return (int)Math.Round(((double)SpaceUsed / (double)TotalAvailableSpace) * 100, 0, MidpointRounding.AwayFromZero);
            }
        }
        
        public int TotalAvailableSpace
        {
            get { return _totalAvailableSpace; }
            set
            {
                _totalAvailableSpace = value;
                RaisePropertyChanged();
                RaisePropertyChanged(() => SpaceUsedPercent);
                RaisePropertyChanged(() => SpaceUsedString);
            }
        }

        /// <summary>
        /// Set only in UpdateUploadedDocumentsInfo, as SpaceUsed &lt; BlockUploadSize, and each
        /// assignment re-queries the upload command.
        /// </summary>
        public bool AllowUpload
        {
            get { return _allowUpload; }
            private set
            {
                _allowUpload = value;
                RaisePropertyChanged();
                UploadDocumentCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// The block size is checked first. With total 100 and block 120: 95 used gives the normal
        /// text, 105 gives the almost-exceeded warning, and 120 gives the exceeded warning. With
        /// all figures at their default 0, the exceeded warning shows.
        /// </summary>
        public string SpaceUsedString
        {
            get
            {
                if (SpaceUsed >= BlockUploadSize)
                {
                    return Strings.UploadDocument_StatusView_SpaceExceededWarning;
                }

                if (SpaceUsed >= TotalAvailableSpace)
                {
                    return string.Format(Strings.UploadDocument_StatusView_SpaceAlmostExceededWarning, SpaceUsed,
                        TotalAvailableSpace);
                }

                return string.Format(Strings.UploadDocument_StatusView_SpaceUsed, SpaceUsed, TotalAvailableSpace);
            }
        }

        /// <summary>
        /// The old recipients are cleared before the mode changes, so leftovers of another type
        /// cannot reach SetRecipient. The setter then sets the mode and the free-text permission,
        /// and finally blocks until the recipients for the new type have loaded.
        /// </summary>
        public RecipientTypes SelectedRecipientType
        {
            get { return _selectedRecipientType; }
            set
            {
                _selectedRecipientType = value;
                RaisePropertyChanged();
                ClearUserDefinedRecipients();
                HasRecipientTypeBeenSelected = SelectedRecipientType != RecipientTypes.NotSelected;
                SelectedRecipientTypeSelectionMode = GetSelectedRecipientTypeSelectionMode();
                UpdateShouldUserDefinedRecipientBeAllowed();
                // Continuations inside use ConfigureAwait(false), so when the service call does
                // not finish synchronously, the property changes after it are raised on a
                // thread-pool thread while this thread waits.
                AfterSelectedRecipientTypeChanged().GetAwaiter().GetResult();
            }
        }

        /// <summary>
        /// Multiple selection applies to flight number, specific flight and tail number; every
        /// other type, Airport included, is single.
        /// </summary>
        private SelectionMode GetSelectedRecipientTypeSelectionMode()
        {
            switch (SelectedRecipientType)
            {
                case RecipientTypes.FlightNumber:
                case RecipientTypes.SpecificFlight:
                case RecipientTypes.SpecificAircraftTailNumber:
                    return SelectionMode.Multiple;
                default:
                    return SelectionMode.Single;
            }
        }
        
        public string RecipientDescription
        {
            get { return _recipientDescription; }
            set
            {
                _recipientDescription = value;
                RaisePropertyChanged();
            }
        }

        public string ErrorMessage
        {
            get { return _errorMessage; }
            set
            {
                _errorMessage = value;
                RaisePropertyChanged();
            }
        }

        public bool ShouldUseDateAsExpirationDate
        {
            get { return _shouldUseDateAsExpirationDate; }
            set
            {
                _shouldUseDateAsExpirationDate = value;
                RaisePropertyChanged();
            }
        }

        public string UploadResult
        {
            get { return _uploadResult; }
            set
            {
                _uploadResult = value;
                RaisePropertyChanged();
            }
        }

        public bool IsUploadSuccess
        {
            get { return _isUploadSuccess; }
            set
            {
                _isUploadSuccess = value;
                RaisePropertyChanged();
            }
        }

        public StartUpMode StartUpMode { get; set; }

        public RelayCommand BrowseForFileCommand
        {
            get { return _browseForFileCommand ?? (_browseForFileCommand = new RelayCommand(BrowseForFile, BrowseForFile_CanExecute)); }
        }

        public RelayCommand UploadDocumentCommand
        {
            // The command awaits the whole upload, including the refresh of the quota figures,
            // without blocking the UI thread.
            get { return _uploadDocumentCommand ?? (_uploadDocumentCommand = new RelayCommand(async () => { await UploadDocument(); }, UploadDocument_CanExecute)); }
        }
        
        public RelayCommand CancelCommand
        {
            get { return _cancelCommand ?? (_cancelCommand = new RelayCommand(Cancel, Cancel_CanExecute)); }
        }

        public RelayCommand<UploadedDocumentInfo> ViewDocumentCommand
        {
            get { return _viewDocumentCommand ?? (_viewDocumentCommand = new RelayCommand<UploadedDocumentInfo>(ViewDocument, ViewDocument_CanExecute)); }
        }

        public RelayCommand<UploadedDocumentInfo> DeleteDocumentCommand
        {
            get { return _deleteDocumentCommand ?? (_deleteDocumentCommand = new RelayCommand<UploadedDocumentInfo>(DeleteDocument, DeleteDocument_CanExecute)); }
        }
  
        public SelectionMode SelectedRecipientTypeSelectionMode
        {
            get { return _selectedRecipientTypeSelectionMode; }
            set
            {
                _selectedRecipientTypeSelectionMode = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// Expects AutoUploadDocumentsList to be non-null; it is null while UpdateAutoDocumentsList
        /// awaits and stays unset if the list was never loaded. Choosing the same file twice
        /// inserts it twice.
        /// </summary>
        public void SetSelectedDocumentPath(string documentPath)
        {
            // Inserting before selecting lets the list-bound selector show the path as an existing
            // item.
            AutoUploadDocumentsList.Insert(0, documentPath);
            SelectedDocumentPath = documentPath;
            SaveLastUsedDocumentUploadDirectory(documentPath);
        }

        /// <summary>
        /// Every can-execute query runs validation, which rewrites ErrorMessage, so the error text
        /// refreshes whenever commands are re-queried.
        /// </summary>
        private bool UploadDocument_CanExecute()
        {
            if (ValidateBeforeUpload() == false)
            {
                return false;
            }
            
            return SelectedRecipientType != RecipientTypes.NotSelected && !string.IsNullOrEmpty(SelectedDocumentPath);
        }

        private bool ValidateBeforeUpload()
        {
            // Cleared first, so a passing validation removes any earlier error.
            ErrorMessage = string.Empty;
            
            UploadValidationResult result = UploadValidator.ValidateUploadData(SelectedDocumentPath, DocumentDescription, SelectedRecipientType, SelectedRecipientString);
            if (result.IsSuccess)
            {
                return true;
            }

            ErrorMessage = result.ErrorMessage;
            return false;
        }

        /// <summary>
        /// A local file is first opened as a PDF, which both checks that it loads and supplies
        /// details for the confirmation dialog; standard documents go straight to the upload. The
        /// quota reload at the end runs whether or not the upload succeeded.
        /// </summary>
        private async Task UploadDocument()
        {
            UploadProgress = 0;
            // The result starts as success with no message; only UploadDocumentAsync or the catch
            // below turn it into a failure, and that decides whether the success text is shown
            // later.
            SetUploadResult(true, string.Empty);
            
            if (UploadValidator.IsUserDocument(SelectedDocumentPath))
            {
                PdfDocument pdfDocument = null;
                try
                {
                    PdfLoader.PdfLoader pdfLoader = new PdfLoader.PdfLoader();
                    pdfDocument = pdfLoader.LoadPdfDocument(SelectedDocumentPath);
                }
                catch (Exception e)
                {
                    SetUploadResult(false, $"Error uploading document: {SelectedDocumentPath}{Environment.NewLine}{e.Message}");
                    GetLogger().Debug($"{UploadResult}{Environment.NewLine}{e}");
                    return;
                }

                // Answering No returns before IsBusy or UploadProgress changes, so a declined
                // upload leaves the screen as it was.
                if (MessageBox.Show($"Are you sure you want to upload document:{Environment.NewLine}{GetPdfDocumentDetails(SelectedDocumentPath, pdfDocument)}", "Please confirm upload.", MessageBoxButton.YesNo) == MessageBoxResult.No)
                {
                    return;
                }
            }
            
            // Set only after confirmation, so the dialog is never shown over a busy screen.
            IsBusy = true;    // Don't let the user do anything until the upload is complete.

            try
            {
                // Exceptions from the uploader, or from building the upload info, land in the
                // catch below; failures that the uploader returns as a result are recorded inside
                // UploadDocumentAsync.
                await UploadDocumentAsync().ConfigureAwait(false);
            }
            catch (Exception e)
            {
                SetUploadResult(false, "Error uploading document: " + e.Message);
                GetLogger().Debug($"{UploadResult}{Environment.NewLine}{e}");
            }

            UploadProgress = 0;
            IsBusy = false;

            // Still true only if no step recorded a failure, so an error message is never
            // overwritten by the success text.
            if (IsUploadSuccess)
            {
                SetUploadResult(true, Strings.UploadDocument_SuccessfulUpload);
            }
            // Reloads the usage figures and AllowUpload so they include the new file.
            await UpdateUploadedDocumentsInfo().ConfigureAwait(false);
            }

        private void SetUploadResult(bool isSuccess, string message)
        {
            IsUploadSuccess = isSuccess;
            UploadResult = message;
        }

        /// <summary>
        /// A new uploader is created for each upload, and its progress events update UploadProgress
        /// directly.
        /// </summary>
        private async Task UploadDocumentAsync()
        {
            DocumentUploadInfo documentUploadInfo = GetDocumentUploadInfo();
            DocumentUploader.DocumentUploader documentUploader = new DocumentUploader.DocumentUploader();
            documentUploader.ProgressChanged += UploaderOnProgressChanged;
            UploadDocumentResult result = await documentUploader.UploadDocument(documentUploadInfo, SelectedDocumentPath).ConfigureAwait(false);
            // The uploader can report failure through its result instead of throwing; that error
            // message becomes the upload result.
            if (!result.IsSuccess)
            {
                SetUploadResult(false, result.ErrorMessage);
            }
        }

        /// <summary>
        /// The percentage is copied as reported, with no scaling, so the progress bar must use the
        /// same range as the uploader.
        /// </summary>
        private void UploaderOnProgressChanged(object sender, DocumentUploadProgressChangedEventArgs e)
        {
            UploadProgress = e.ProgressPercentage;
        }
        
        private ASLog GetLogger()
        {
            return ASLogManager.Instance.GetLogger(typeof(UploadDocumentsViewModel));
        }
        
        /// <summary>
        /// A new GUID is created on every call, so uploading the same file again gives a new
        /// document identity. FileName carries the full local path.
        /// </summary>
        private DocumentUploadInfo GetDocumentUploadInfo()
        {
            DocumentUploadInfo documentUploadInfo = new DocumentUploadInfo {Guid = Guid.NewGuid().ToString()};
            SetRecipient(documentUploadInfo);
            documentUploadInfo.Description = DocumentDescription;
            documentUploadInfo.ExpiresAt = GetExpirationDate();
            documentUploadInfo.FileName = SelectedDocumentPath;
            documentUploadInfo.PPSName = AssociatedUser.CurrentAccount.Name;
            return documentUploadInfo;
        }

        /// <summary>
        /// Returns the chosen date only when the checkbox is set and the date has been assigned
        /// (later than MinValue); otherwise it returns the far-future value held in unlimited.
        /// </summary>
        private DateTime GetExpirationDate()
        {
            DateTime unlimited = new DateTime(2999, 12, 31);
            if (ShouldUseDateAsExpirationDate == false)
            {
                return unlimited;
            }

            if (ExpirationDate > DateTime.MinValue)
            {
                return ExpirationDate;
            }
            
            return unlimited;
        }

        /// <summary>
        /// All type-specific fields are blanked first, so only those for the selected type carry
        /// data. MissionId is not reset, and it keeps the new object's default when the type is
        /// NotSelected or no matching recipient is selected. An enum value not listed throws.
        /// </summary>
        private void SetRecipient(DocumentUploadInfo documentUploadInfo)
        {
            if (documentUploadInfo == null)
            {
                return;
            }
            
            documentUploadInfo.AirportIcaoIdentifier = string.Empty;
            documentUploadInfo.AircraftType = string.Empty;
            documentUploadInfo.FlightLogId = string.Empty;
            documentUploadInfo.TailNumber = string.Empty;
            documentUploadInfo.ScheduledDepartureTime = string.Empty;
            
            switch (SelectedRecipientType)
            {
                case RecipientTypes.Airport:
                    SetAirportRecipient(documentUploadInfo);
                    return;
                case RecipientTypes.AircraftType:
                    SetAircraftTypeRecipient(documentUploadInfo);
                    return;
                case RecipientTypes.FlightNumber:
                    SetFlightNumberRecipient(documentUploadInfo);
                    return;
                case RecipientTypes.SpecificFlight:
                    SetSpecificFlightRecipient(documentUploadInfo);
                    return;
                case RecipientTypes.SpecificAircraftTailNumber:
                    SetSpecificAircraftTailNumberRecipient(documentUploadInfo);
                    return;
                case RecipientTypes.AllFlights:
                    SetAllFlightsRecipient(documentUploadInfo);
                    return;
                case RecipientTypes.CompanyDocument:
                    SetCompanyDocumentRecipient(documentUploadInfo);
                    return;
                case RecipientTypes.NotSelected:
                    return;
                default:
                    throw new Exception($"Cannot set recipient for unknown recipient type: {SelectedRecipientType}");
            }
        }
        
        /// <summary>
        /// MissionId is a fixed -5 for airports. The ICAO identifier comes from the recipient text,
        /// not the collection, so an airport typed by hand is sent even when no list item matches.
        /// </summary>
        private void SetAirportRecipient(DocumentUploadInfo documentUploadInfo)
        {
            documentUploadInfo.MissionId = -5;
            documentUploadInfo.AirportIcaoIdentifier = DocumentRecipientHelper.GetRecipientData(SelectedRecipientString);
        }

        /// <summary>
        /// Needs the first selected recipient to be an aircraft-type recipient; otherwise MissionId
        /// and AircraftType stay as cleared. The type value itself is taken from the text.
        /// </summary>
        private void SetAircraftTypeRecipient(DocumentUploadInfo documentUploadInfo)
        {
            AircraftTypeDocumentRecipient selectedRecipient = SelectedRecipients.FirstOrDefault() as AircraftTypeDocumentRecipient;
            if (selectedRecipient == null)
            {
                return;
            }

            documentUploadInfo.MissionId = selectedRecipient.GetMissionId();
            documentUploadInfo.AircraftType = DocumentRecipientHelper.GetRecipientData(SelectedRecipientString);
        }

        /// <summary>
        /// The selection mode allows several flights, but only the first selected recipient
        /// supplies both the mission id and the flight log id.
        /// </summary>
        private void SetFlightNumberRecipient(DocumentUploadInfo documentUploadInfo)
        {
            FlightNumberDocumentRecipient selectedRecipient = SelectedRecipients.FirstOrDefault() as FlightNumberDocumentRecipient;
            if (selectedRecipient == null)
            {
                return;
            }

            documentUploadInfo.MissionId = selectedRecipient.GetMissionId();
            documentUploadInfo.FlightLogId = selectedRecipient.GetData();
        }
        
        /// <summary>
        /// As with flight numbers, only the first selected recipient is used; it also supplies the
        /// scheduled departure time.
        /// </summary>
        private void SetSpecificFlightRecipient(DocumentUploadInfo documentUploadInfo)
        {
            SpecificFlightDocumentRecipient selectedRecipient = SelectedRecipients.FirstOrDefault() as SpecificFlightDocumentRecipient;
            if (selectedRecipient == null)
            {
                return;
            }

            documentUploadInfo.MissionId = selectedRecipient.GetMissionId();
            documentUploadInfo.FlightLogId = selectedRecipient.GetData();
            documentUploadInfo.ScheduledDepartureTime = selectedRecipient.GetScheduledDepartureTime();
        }
        
        /// <summary>
        /// The mission id comes from the first selected item, while the tail number comes from the
        /// recipient text.
        /// </summary>
        private void SetSpecificAircraftTailNumberRecipient(DocumentUploadInfo documentUploadInfo)
        {
            SpecificAircraftTailNumberDocumentRecipient selectedRecipient = SelectedRecipients.FirstOrDefault() as SpecificAircraftTailNumberDocumentRecipient;
            if (selectedRecipient == null)
            {
                return;
            }

            documentUploadInfo.MissionId = selectedRecipient.GetMissionId();
            documentUploadInfo.TailNumber = DocumentRecipientHelper.GetRecipientData(SelectedRecipientString);
        }

        /// <summary>
        /// The AllFlights recipient is the fixed item that UpdateShouldRecipientBeEnabled adds when
        /// this type is chosen.
        /// </summary>
        private void SetAllFlightsRecipient(DocumentUploadInfo documentUploadInfo)
        {
            AllFlightsDocumentRecipient selectedRecipient = SelectedRecipients.FirstOrDefault() as AllFlightsDocumentRecipient;
            if (selectedRecipient == null)
            {
                return;
            }

            documentUploadInfo.MissionId = selectedRecipient.GetMissionId();
        }

        /// <summary>
        /// Relies on the fixed CompanyDocument item that UpdateShouldRecipientBeEnabled adds for
        /// this type.
        /// </summary>
        private void SetCompanyDocumentRecipient(DocumentUploadInfo documentUploadInfo)
        {
            CompanyDocumentDocumentRecipient selectedRecipient = SelectedRecipients.FirstOrDefault() as CompanyDocumentDocumentRecipient;
            if (selectedRecipient == null)
            {
                return;
            }

            documentUploadInfo.MissionId = selectedRecipient.GetMissionId();
        }

        /// <summary>
        /// Builds the four-line text for the upload confirmation from the loaded PDF's metadata and
        /// page count.
        /// </summary>
        private string GetPdfDocumentDetails(string documentFileName, PdfDocument pdfDocument)
        {
            return $"File Name: {documentFileName}{Environment.NewLine}" + 
                   $"PDF Document Title: {pdfDocument.Title}{Environment.NewLine}" +
                   $"Number of pages: {pdfDocument.Pages.Count}{Environment.NewLine}" +
                   $"Author/Creator: {pdfDocument.Author}/{pdfDocument.Creator}";
        }
        
        private bool Cancel_CanExecute()
        {
            return true;
        }

        private void Cancel()
        {
            OnFinished();
        }

        /// <summary>
        /// The null-conditional invoke means cancelling with no subscriber does nothing.
        /// </summary>
        private void OnFinished()
        {
            Finished?.Invoke(this, EventArgs.Empty);
        }

        private bool ViewDocument_CanExecute(UploadedDocumentInfo uploadedDocumentInfo)
        {
            return uploadedDocumentInfo != null;
        }

        /// <summary>
        /// The configured address goes through ReplaceHttpPathInUrl and then has the GUID appended
        /// with no separator, so the setting must already end where the identifier belongs. A
        /// missing setting throws out of the command handler, and the result is opened with
        /// Process.Start.
        /// </summary>
        private void ViewDocument(UploadedDocumentInfo uploadedDocumentInfo)
        {
            string urlAddress = ConfigurationManager.AppSettings["UploadedDocumentsOnlineViewerAddress"];
            if (string.IsNullOrEmpty(urlAddress))
            {
                throw new Exception("The URL for the Crewbriefing Uploaded Document Online Viewer is missing");
            }

            Process.Start($"{WebServiceFactoryFacade.ReplaceHttpPathInUrl(urlAddress)}{uploadedDocumentInfo.Guid}");
        }

        /// <summary>
        /// The filter allows only .pdf and the file must exist; cancelling the dialog leaves the
        /// current selection unchanged.
        /// </summary>
        private void BrowseForFile()
        {
            OpenFileDialog openFileDialog = new OpenFileDialog
            {
                InitialDirectory = GetInitialFileDirectory(),
                Title = Strings.UploadDocument_UploadTypeView_SelectFileNameTitle,
                CheckFileExists = true,
                Filter = "PDF Document|*.pdf",
            };
            if (openFileDialog.ShowDialog() == true)
            {
                SetSelectedDocumentPath(openFileDialog.FileName);
            }
        }

        /// <summary>
        /// Failures are logged at debug level and swallowed, since remembering the folder is only a
        /// convenience; a directory that does not exist is not saved.
        /// </summary>
        private void SaveLastUsedDocumentUploadDirectory(string fileName)
        {
            try
            {
                string directoryPath = Path.GetDirectoryName(fileName);
                if (Directory.Exists(directoryPath) == false)
                {
                    return;
                }
                
                File.WriteAllText(LastUsedSettingsHelper.GetLastUsedDocumentUploadDirectoryFileName(createIfNotExists:true), directoryPath);
            }
            catch (Exception e)
            {
                GetLogger().Debug($"Error saving last used document upload directory: {e}");
            }
        }

        /// <summary>
        /// Any read error or a stored folder that no longer exists yields null, which makes the
        /// caller fall back to the default folder.
        /// </summary>
        private string GetLastUsedDocumentUploadDirectory()
        {
            try
            {
                string directoryPath = File.ReadAllText(LastUsedSettingsHelper.GetLastUsedDocumentUploadDirectoryFileName(createIfNotExists:true));
                if (Directory.Exists(directoryPath) == false)
                {
                    return null;
                }

                return directoryPath;
            }
            catch (Exception e)
            {
                GetLogger().Debug($"Error getting last used document upload directory: {e}");
            }

            return null;
        }
        
        /// <summary>
        /// Falls back to the user's Personal (Documents) folder when no usable last directory is
        /// stored.
        /// </summary>
        private string GetInitialFileDirectory()
        {
            string lastDirectoryPath = GetLastUsedDocumentUploadDirectory();
            if (string.IsNullOrEmpty(lastDirectoryPath) == false)
            {
                return lastDirectoryPath;
            }
            
            return Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        }

        private bool BrowseForFile_CanExecute()
        {
            return true;
        }

        /// <summary>
        /// UtcNow.Date keeps the Utc kind, so at any time of day ExpirationDate becomes the next
        /// day's midnight UTC. Only indexes 0 and 1 load tab data, but the quota reload runs for
        /// every index and blocks the caller.
        /// </summary>
        private void InitializeSelectedTab()
        {
            DateTime now = DateTime.UtcNow;
            now = now.Date;
            ExpirationDate = now.AddDays(1);
            
            switch (SelectedTabIndex)
            {
                case 0:
                    InitializeUploadNewDocumentTab();
                    break;
                case 1:
                    InitializeViewUploadedDocumentsTab();
                    break;
                default:
                    // nothing...
                    break;
            }
            
            UpdateUploadedDocumentsInfo().GetAwaiter().GetResult();
        }
        
        private void InitializeViewUploadedDocumentsTab()
        {
            // Blocks until the list has been fetched and replaced.
            RefreshList().GetAwaiter().GetResult();
        }
        
        /// <summary>
        /// A null result, as in offline mode, becomes an empty collection, so the view never binds
        /// to null. Replacing the collection raises one property change rather than one per item.
        /// </summary>
        private async Task RefreshList()
        {
            IEnumerable<UploadedDocumentInfo> documents = await GetDocuments().ConfigureAwait(false);
            UploadedDocuments = new ObservableCollection<UploadedDocumentInfo>(documents ?? Enumerable.Empty<UploadedDocumentInfo>());
        }
     
        /// <summary>
        /// Offline mode returns null instead of calling the service; RefreshList turns that into an
        /// empty list.
        /// </summary>
        private async Task<IEnumerable<UploadedDocumentInfo>> GetDocuments()
        {
            if (Settings.OfflineModeEnabled)
            {
                return null;    // in case of offline mode, we don't retrieve any data.
            }
            
            DataSet documents = await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetDocumentsAsync(AssociatedUser).ConfigureAwait(false);
            return DocumentConverter.ConvertToDocuments(documents);
        }
        
        /// <summary>
        /// Errors while loading the list are shown through ErrorMessage instead of propagating.
        /// After this runs StartUpMode is Normal, so any later visit to this tab reloads the list.
        /// </summary>
        private void InitializeUploadNewDocumentTab()
        {
            IsBusy = true;
            try
            {
                // Outside Normal mode the list is left as it is, because InitializeFromOtherModule
                // loads it itself before selecting the file.
                if (StartUpMode == StartUpMode.Normal)
                {
                    UpdateAutoDocumentsList().GetAwaiter().GetResult();
                }
                
                StartUpMode = StartUpMode.Normal;
            }
            catch (Exception e)
            {
                ErrorMessage = "Error updating AutoDocuments List: " + e.Message;
                GetLogger().Debug($"{ErrorMessage}{Environment.NewLine}{e}");
            }
            
            IsBusy = false;
        }

        /// <summary>
        /// The old handler is detached before the collection is replaced, so the handler can never
        /// run twice for one change.
        /// </summary>
        private void InitializeSelectedRecipients()
        {
            if (SelectedRecipients != null)
            {
                SelectedRecipients.CollectionChanged -= SelectedRecipientsCollectionChanged;
            }
            SelectedRecipients = new ObservableCollection<DocumentRecipient>();
            SelectedRecipients.CollectionChanged += SelectedRecipientsCollectionChanged;
        }
        
        /// <summary>
        /// The list is null while the service call is in flight, so anything that inserts into it
        /// during this window, such as SetSelectedDocumentPath, fails.
        /// </summary>
        private async Task UpdateAutoDocumentsList()
        {
            AutoUploadDocumentsList = null;
            IEnumerable<string> documentsToUpload = await GetDocumentsToUpload().ConfigureAwait(false);
            AutoUploadDocumentsList = new ObservableCollection<string>(documentsToUpload);
        }

        /// <summary>
        /// Only the descriptions are kept; they are the strings that later appear as
        /// SelectedDocumentPath for a standard document.
        /// </summary>
        private async Task<IEnumerable<string>> GetDocumentsToUpload()
        {
            IEnumerable<StandardDocument> documents = await GetStandardDocumentList().ConfigureAwait(false);
            return documents.Select(s => s.Description);
        }

        /// <summary>
        /// Offline mode returns an empty list rather than null, because GetDocumentsToUpload
        /// projects the result with Select.
        /// </summary>
        private async Task<IEnumerable<StandardDocument>> GetStandardDocumentList()
        {
            if (Settings.OfflineModeEnabled)
            {
                // No auto documents read in OfflineMode.
                return new List<StandardDocument>();
            }
            
            DataSet standardDocumentList = await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetStandardDocumentListAsync().ConfigureAwait(false);
            return StandardDocumentConverter.ConvertToStandardDocuments(standardDocumentList);
        }
        
        /// <summary>
        /// The figures are zeroed first, so offline mode or a failed call leaves zeros rather than
        /// stale values. Example: 480 used with a block size of 500 gives AllowUpload true, while
        /// 500 used gives false. In offline mode AllowUpload keeps its previous value.
        /// </summary>
        private async Task UpdateUploadedDocumentsInfo()
        {
            IsBusy = true;
            try
            {
                SetUploadedDocumentsInfoToDefault();
                IUploadedDocumentsCustomerInfo customerInfo = await GetUploadedDocumentsCustomerInfoAsync().ConfigureAwait(false); 
                if (customerInfo == null)
                {
                    IsBusy = false;
                    return;
                }

                TotalNumberOfUploadedFiles = customerInfo.UploadedDocumentsCount;
                SpaceUsed = customerInfo.UploadedDocumentsTotalSizeMB;
                TotalAvailableSpace = customerInfo.UploadedDocumentsAllowedSizeMB;
                BlockUploadSize = customerInfo.UploadedDocumentsBlockSizeMB;

                AllowUpload = SpaceUsed < BlockUploadSize;
            }
            catch (Exception e)
            {
                ErrorMessage = "Error updating uploaded documents info: " + e.Message;
                GetLogger().Debug($"{ErrorMessage}{Environment.NewLine}{e}");
            }
            IsBusy = false;
        }

        /// <summary>
        /// Zeros make SpaceUsedPercent report 100 and SpaceUsedString show the exceeded warning
        /// until real figures are set.
        /// </summary>
        private void SetUploadedDocumentsInfoToDefault()
        {
            TotalAvailableSpace = 0;
            SpaceUsed = 0;
            TotalNumberOfUploadedFiles = 0;
            BlockUploadSize = 0;
        }
        
        /// <summary>
        /// Null in offline mode tells UpdateUploadedDocumentsInfo to stop after the reset.
        /// </summary>
        private async Task<IUploadedDocumentsCustomerInfo> GetUploadedDocumentsCustomerInfoAsync()
        {
            if (Settings.OfflineModeEnabled)
            {
                return null;
            }
            
            return await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetUploadedDocumentsCustomerInfoAsync(AssociatedUser).ConfigureAwait(false);
        }
        
        private bool DeleteDocument_CanExecute(UploadedDocumentInfo uploadedDocumentInfo)
        {
            return uploadedDocumentInfo != null;
        }

        /// <summary>
        /// Blocks until the service replies; the boolean result is not read here, so a failed or
        /// offline delete leaves the screen unchanged.
        /// </summary>
        private void DeleteDocument(UploadedDocumentInfo uploadedDocumentInfo)
        {
            if (MessageBox.Show("Are you sure you want to delete the document: ", "Delete document", MessageBoxButton.YesNo,  MessageBoxImage.Warning) == MessageBoxResult.No)
            {
                return;
            }
            
            DeleteDocumentAsync(uploadedDocumentInfo.Guid).GetAwaiter().GetResult();
        }
        
        /// <summary>
        /// Offline mode returns false without calling the service. On success the whole current tab
        /// is reinitialized.
        /// </summary>
        private async Task<bool> DeleteDocumentAsync(string documentGuid)
        {
            if (Settings.OfflineModeEnabled == false)
            {
                bool result = await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().DeleteDocument(AssociatedUser, documentGuid).ConfigureAwait(false);
                if (result)
                {
                    DeleteDocumentCompleted();
                }
                return result;
            }

            return false;
        }
        
        /// <summary>
        /// Rerunning InitializeSelectedTab reloads the list for the current tab and the quota
        /// figures, and it also resets ExpirationDate.
        /// </summary>
        private void DeleteDocumentCompleted()
        {
            // just refresh screen
            InitializeSelectedTab();
        }

        /// <summary>
        /// The description is editable only for a local file that is not also a standard-document
        /// name; for a standard document the name itself is the description.
        /// </summary>
        private void UpdateShouldDocumentDescriptionBeEnabled()
        {
            ShouldDocumentDescriptionBeEnabled = UploadValidator.IsUserDocument(SelectedDocumentPath) && !UploadValidator.IsAutoDocument(SelectedDocumentPath);
        }
        
        /// <summary>
        /// Replaces the collection rather than updating it, so SelectedRecipientString matching
        /// works against the new type's items.
        /// </summary>
        private async Task UpdateAvailableRecipients()
        {
            IEnumerable<DocumentRecipient> recipients = await GetAvailableRecipients().ConfigureAwait(false);
            AvailableRecipients = new ObservableCollection<DocumentRecipient>(recipients);
        }
        
        /// <summary>
        /// Types with no pick list return an empty list. An unknown type throws, and GetResult in
        /// the SelectedRecipientType setter rethrows that exception to whoever set the property.
        /// </summary>
        private async Task<IEnumerable<DocumentRecipient>> GetAvailableRecipients()
        {
            switch (SelectedRecipientType)
            {
                case RecipientTypes.Airport:
                    return await GetAirportRecipients().ConfigureAwait(false);
                case RecipientTypes.AircraftType:
                    return await GetAircraftTypeRecipients().ConfigureAwait(false);
                case RecipientTypes.FlightNumber:
                    return await GetFlightNumberRecipients().ConfigureAwait(false);
                case RecipientTypes.SpecificFlight:
                    return await GetSpecificFlightRecipients().ConfigureAwait(false);
                case RecipientTypes.SpecificAircraftTailNumber:
                    return await GetSpecificAircraftTailNumberRecipients().ConfigureAwait(false);
                case RecipientTypes.CompanyDocument:
                case RecipientTypes.AllFlights:
                case RecipientTypes.NotSelected:
                    return new List<DocumentRecipient>();    // These Recipient types does not have a list of items to select from.
                default:
                    throw new Exception($"Cannot get available recipients for unknown recipient type: {SelectedRecipientType}");
            }
        }

        /// <summary>
        /// Each fetcher below returns an empty list in offline mode and otherwise converts the
        /// service DataSet into recipients of its own type.
        /// </summary>
        private async Task<IEnumerable<DocumentRecipient>> GetSpecificAircraftTailNumberRecipients()
        {
            if (Settings.OfflineModeEnabled)
            {
                return new List<DocumentRecipient>();
            }
            
            DataSet specificAircraftTailNumbers = await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetAircraftTailsAsync(AssociatedUser).ConfigureAwait(false);
            return RecipientConverter.ConvertToSpecificAircraftTailNumberRecipients(specificAircraftTailNumbers);
        }

        /// <summary>
        /// The converted items are SpecificFlightDocumentRecipient instances, which
        /// SetSpecificFlightRecipient reads for the departure time.
        /// </summary>
        private async Task<IEnumerable<DocumentRecipient>> GetSpecificFlightRecipients()
        {
            if (Settings.OfflineModeEnabled)
            {
                return new List<DocumentRecipient>();
            }
            
            DataSet specificFlights = await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetSpecificFlightsAsync(AssociatedUser).ConfigureAwait(false);
            return RecipientConverter.ConvertToSpecificFlightRecipients(specificFlights);
        }

        /// <summary>
        /// The converted items are FlightNumberDocumentRecipient instances, which supply the flight
        /// log id sent on upload.
        /// </summary>
        private async Task<IEnumerable<DocumentRecipient>> GetFlightNumberRecipients()
        {
            if (Settings.OfflineModeEnabled)
            {
                return new List<DocumentRecipient>();
            }
            
            DataSet flights = await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetFlightsAsync(AssociatedUser).ConfigureAwait(false);
            return RecipientConverter.ConvertToFlightNumberRecipients(flights);
        }

        /// <summary>
        /// The converted items must be AircraftTypeDocumentRecipient instances for
        /// SetAircraftTypeRecipient to find a mission id.
        /// </summary>
        private async Task<IEnumerable<DocumentRecipient>> GetAircraftTypeRecipients()
        {
            if (Settings.OfflineModeEnabled)
            {
                return new List<DocumentRecipient>();
            }
            
            DataSet aircraftTypes = await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetAircraftTypesAsync(AssociatedUser).ConfigureAwait(false);
            return RecipientConverter.ConvertToAircraftTypeRecipients(aircraftTypes);
        }

        /// <summary>
        /// Airport recipients can also be typed freely, because IsUserDefinedRecipientAllowed is
        /// true for this type.
        /// </summary>
        private async Task<IEnumerable<DocumentRecipient>> GetAirportRecipients()
        {
            if (Settings.OfflineModeEnabled)
            {
                return new List<DocumentRecipient>();
            }
            
            DataSet airportsDto = await WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetAirportsAsync(AssociatedUser).ConfigureAwait(false);
            return RecipientConverter.ConvertToAirportRecipients(airportsDto);
        }

        /// <summary>
        /// A standard document's name becomes its description, and a local file clears the
        /// description; the early return preserves a description passed in from another module
        /// until StartUpMode returns to Normal.
        /// </summary>
        private void UpdateDescription()
        {
            // We don't want to reset the DocumentDescription, if we came from another module and have a DocumentDescription set already.
            if (StartUpMode == StartUpMode.InterModuleCommunication)
            {
                return;
            }
            
            DocumentDescription = UploadValidator.IsAutoDocument(SelectedDocumentPath) ? SelectedDocumentPath : string.Empty;
        }

        /// <summary>
        /// Unconditionally enables the recipient-type choice whenever the document or its
        /// description changes.
        /// </summary>
        private void UpdateShouldRecipientTypeBeEnabled()
        {
            ShouldRecipientTypeBeEnabled = true;
        }

        /// <summary>
        /// Types with a pick list enable the recipient selector. CompanyDocument and AllFlights
        /// have no list, so one fixed recipient is added for SetRecipient to read its mission id
        /// from. Because the setter clears the collection first, at most one such item exists, and
        /// adding it rebuilds the recipient text through CollectionChanged.
        /// </summary>
        private void UpdateShouldRecipientBeEnabled()
        {
            ShouldRecipientBeEnabled = SelectedRecipientType == RecipientTypes.Airport ||
                                       SelectedRecipientType == RecipientTypes.AircraftType ||
                                       SelectedRecipientType == RecipientTypes.FlightNumber ||
                                       SelectedRecipientType == RecipientTypes.SpecificFlight ||
                                       SelectedRecipientType == RecipientTypes.SpecificAircraftTailNumber;
            
            if (SelectedRecipientType == RecipientTypes.CompanyDocument)
            {
                SelectedRecipients.Add(new CompanyDocumentDocumentRecipient());
            }
            
            if (SelectedRecipientType == RecipientTypes.AllFlights)
            {
                SelectedRecipients.Add(new AllFlightsDocumentRecipient());
            }
        }

        private void UpdateShouldUserDefinedRecipientBeAllowed()
        {
            IsUserDefinedRecipientAllowed = SelectedRecipientType == RecipientTypes.Airport;
        }

        /// <summary>
        /// The text is cleared before the collection; Clear then fires a reset that rebuilds the
        /// text from the now-empty collection.
        /// </summary>
        private void ClearUserDefinedRecipients()
        {
            SelectedRecipientString = string.Empty;
            SelectedRecipients.Clear();
        }

        /// <summary>
        /// UpdateDescription may assign DocumentDescription, which runs its own validation, before
        /// the upload result is cleared and the commands are re-queried.
        /// </summary>
        private void AfterSelectedDocumentPathChanged()
        {
            UpdateShouldDocumentDescriptionBeEnabled();
            UpdateShouldRecipientTypeBeEnabled();
            UpdateDescription();
            ClearUploadResult();
            RaiseCanExecuteCommands();
        }

        private void ClearUploadResult()
        {
            UploadResult = string.Empty;
        }

        /// <summary>
        /// All five commands are re-queried, and the upload command's query runs validation again.
        /// </summary>
        private void RaiseCanExecuteCommands()
        {
            CancelCommand.RaiseCanExecuteChanged();
            UploadDocumentCommand.RaiseCanExecuteChanged();
            BrowseForFileCommand.RaiseCanExecuteChanged();
            ViewDocumentCommand.RaiseCanExecuteChanged();
            DeleteDocumentCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// The recipients are loaded before enabling and validation, so the fixed CompanyDocument
        /// or AllFlights item is added and validation sees the new type's state.
        /// </summary>
        private async Task AfterSelectedRecipientTypeChanged()
        {
            RecipientDescription = GetRecipientDescription(SelectedRecipientType);
            await UpdateAvailableRecipients().ConfigureAwait(false);
            UpdateShouldRecipientBeEnabled();
            ValidateBeforeUpload();
            ClearUploadResult();
            RaiseCanExecuteCommands();
        }

        private void AfterDocumentDescriptionChanged()
        {
            UpdateShouldRecipientTypeBeEnabled();
            ValidateBeforeUpload();
            RaiseCanExecuteCommands();
        }

        /// <summary>
        /// NotSelected maps to an empty description; an unknown type throws.
        /// </summary>
        private string GetRecipientDescription(RecipientTypes recipientType)
        {
            switch (recipientType)
            {
                case RecipientTypes.Airport:
                    return Strings.UploadDocument_RecipientTypeDescription_Airport;
                case RecipientTypes.AircraftType:
                    return Strings.UploadDocument_RecipientTypeDescription_AircraftType;
                case RecipientTypes.AllFlights:
                    return Strings.UploadDocument_RecipientTypeDescription_AllFlights;
                case RecipientTypes.CompanyDocument:
                    return Strings.UploadDocument_RecipientTypeDescription_CompanyDocument;
                case RecipientTypes.FlightNumber:
                    return Strings.UploadDocument_RecipientTypeDescription_FlightLogId;
                case RecipientTypes.SpecificFlight:
                    return Strings.UploadDocument_RecipientTypeDescription_SpecificFlight;
                case RecipientTypes.SpecificAircraftTailNumber:
                    return Strings.UploadDocument_RecipientTypeDescription_SpecificAircraftTailnumber;
                case RecipientTypes.NotSelected:
                    return string.Empty;
                default:
                    throw new Exception($"Description not known for recipient type: {recipientType}");
            }
        }

        /// <summary>
        /// Runs the view command with the current list selection as its parameter, for callers
        /// outside command binding.
        /// </summary>
        public void ViewSelectedDocument()
        {
            ViewDocumentCommand.Execute(SelectedUploadedDocument);
        }

        /// <summary>
        /// A file that no longer exists is ignored silently. The mode is set before the list loads
        /// and the file is selected, so UpdateDescription keeps the description that is assigned
        /// last. This await has no ConfigureAwait(false), so the rest of the method resumes on the
        /// caller's context.
        /// </summary>
        public async void InitializeFromOtherModule(string fileName, string description)
        {
            if (File.Exists(fileName) == false)
            {
                return;
            }
            
            StartUpMode = StartUpMode.InterModuleCommunication;
            await UpdateAutoDocumentsList();
            
            SetSelectedDocumentPath(fileName);
            DocumentDescription = description;
        }
    }
}
