namespace UploadDocuments {
    using System;
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("UploadDocuments.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expired documents will be deleted 14 days after the document expiration date has passed.
        /// </summary>
        public static string UploadDocument_ExpirationView_AutoDeleteDocumentLabel {
            get {
                return ResourceManager.GetString("UploadDocument_ExpirationView_AutoDeleteDocumentLabel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to (optional) The document will automatically be deleted on this date. You can leave the date empty and just delete the doc once it has expired.
        /// </summary>
        public static string UploadDocument_ExpirationView_ExpirationDateLabel {
            get {
                return ResourceManager.GetString("UploadDocument_ExpirationView_ExpirationDateLabel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select a document recipient type.
        /// </summary>
        public static string UploadDocument_PleaseSelectRecipientType {
            get {
                return ResourceManager.GetString("UploadDocument_PleaseSelectRecipientType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Aircraft type.
        /// </summary>
        public static string UploadDocument_RecipientTypeDescription_AircraftType {
            get {
                return ResourceManager.GetString("UploadDocument_RecipientTypeDescription_AircraftType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Airport.
        /// </summary>
        public static string UploadDocument_RecipientTypeDescription_Airport {
            get {
                return ResourceManager.GetString("UploadDocument_RecipientTypeDescription_Airport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to All crew and passengers related to the flight.
        /// </summary>
        public static string UploadDocument_RecipientTypeDescription_AllFlights {
            get {
                return ResourceManager.GetString("UploadDocument_RecipientTypeDescription_AllFlights", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to All crew and passengers that has a document uploaded.
        /// </summary>
        public static string UploadDocument_RecipientTypeDescription_CompanyDocument {
            get {
                return ResourceManager.GetString("UploadDocument_RecipientTypeDescription_CompanyDocument", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Flight log id.
        /// </summary>
        public static string UploadDocument_RecipientTypeDescription_FlightLogId {
            get {
                return ResourceManager.GetString("UploadDocument_RecipientTypeDescription_FlightLogId", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Aircraft tailnumber.
        /// </summary>
        public static string UploadDocument_RecipientTypeDescription_SpecificAircraftTailnumber {
            get {
                return ResourceManager.GetString("UploadDocument_RecipientTypeDescription_SpecificAircraftTailnumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Crew / passenger id.
        /// </summary>
        public static string UploadDocument_RecipientTypeDescription_SpecificFlight {
            get {
                return ResourceManager.GetString("UploadDocument_RecipientTypeDescription_SpecificFlight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select recipient:.
        /// </summary>
        public static string UploadDocument_RecipientView_SelectRecipientLabel {
            get {
                return ResourceManager.GetString("UploadDocument_RecipientView_SelectRecipientLabel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Warning! You are about the exceed your quote and will most likely be charged extra! Consider deleting some of your documents.
        /// </summary>
        public static string UploadDocument_StatusView_SpaceAlmostExceededWarning {
            get {
                return ResourceManager.GetString("UploadDocument_StatusView_SpaceAlmostExceededWarning", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to You have exceeded your quote and you will most likely be charged extra! Consider deleting some of your documents.
        /// </summary>
        public static string UploadDocument_StatusView_SpaceExceededWarning {
            get {
                return ResourceManager.GetString("UploadDocument_StatusView_SpaceExceededWarning", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Space used:.
        /// </summary>
        public static string UploadDocument_StatusView_SpaceUsed {
            get {
                return ResourceManager.GetString("UploadDocument_StatusView_SpaceUsed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Total uploaded documents:.
        /// </summary>
        public static string UploadDocument_StatusView_TotalUploadedFilesLabel {
            get {
                return ResourceManager.GetString("UploadDocument_StatusView_TotalUploadedFilesLabel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Document uploaded with name: \&quot;{0}\&quot;.
        ///
        ///As document:  \&quot;{1}\&quot;.
        /// </summary>
        public static string UploadDocument_SuccessfulUpload {
            get {
                return ResourceManager.GetString("UploadDocument_SuccessfulUpload", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to (optional) Try to make the document description explanatory. If the recipient of the document is altering multiple pieces of documentation, this description would help whoever is uploading the document to interpret the document you upload.
        /// </summary>
        public static string UploadDocument_UploadTypeView_Description {
            get {
                return ResourceManager.GetString("UploadDocument_UploadTypeView_Description", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Document description:.
        /// </summary>
        public static string UploadDocument_UploadTypeView_DocumentDescription_Label {
            get {
                return ResourceManager.GetString("UploadDocument_UploadTypeView_DocumentDescription_Label", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Recipient type:.
        /// </summary>
        public static string UploadDocument_UploadTypeView_DocumentRecipientType_Label {
            get {
                return ResourceManager.GetString("UploadDocument_UploadTypeView_DocumentRecipientType_Label", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select document type:.
        /// </summary>
        public static string UploadDocument_UploadTypeView_SelectDocument_Label {
            get {
                return ResourceManager.GetString("UploadDocument_UploadTypeView_SelectDocument_Label", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select a document...
        /// </summary>
        public static string UploadDocument_UploadTypeView_SelectFileNameTitle {
            get {
                return ResourceManager.GetString("UploadDocument_UploadTypeView_SelectFileNameTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cancel.
        /// </summary>
        public static string UploadDocument_UploadView_CancelButton {
            get {
                return ResourceManager.GetString("UploadDocument_UploadView_CancelButton", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Upload.
        /// </summary>
        public static string UploadDocument_UploadView_UploadButton {
            get {
                return ResourceManager.GetString("UploadDocument_UploadView_UploadButton", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Upload progress:.
        /// </summary>
        public static string UploadDocument_UploadView_UploadProgressLabel {
            get {
                return ResourceManager.GetString("UploadDocument_UploadView_UploadProgressLabel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select recipient.
        /// </summary>
        public static string UploadDocumentsView_PleaseSelectRecipient {
            get {
                return ResourceManager.GetString("UploadDocumentsView_PleaseSelectRecipient", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please type or select recipient.
        /// </summary>
        public static string UploadDocumentsView_PleaseTypeOrSelectRecipient {
            get {
                return ResourceManager.GetString("UploadDocumentsView_PleaseTypeOrSelectRecipient", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Delete file.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_DeleteFileHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_DeleteFileHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Description.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_DescriptionHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_DescriptionHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Document.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_DocumentDataHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_DocumentDataHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Type.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_DocumentTypeHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_DocumentTypeHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expires.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_ExpirationHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_ExpirationHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Size.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_FileSizeHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_FileSizeHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Flight log id.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_FlightLogIdHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_FlightLogIdHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Crew / passenger name.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_PPSNameHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_PPSNameHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Flight date.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_SchTimeDepHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_SchTimeDepHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to View document.
        /// </summary>
        public static string UploadDocumentsView_UploadedDocumentsGrid_ViewFileHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadedDocumentsGrid_ViewFileHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select file to upload and select recipient below.
        /// </summary>
        public static string UploadDocumentsView_UploadNewDocumentTab_Description {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadNewDocumentTab_Description", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expiration:.
        /// </summary>
        public static string UploadDocumentsView_UploadNewDocumentTab_ExpirationGroupHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadNewDocumentTab_ExpirationGroupHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Upload.
        /// </summary>
        public static string UploadDocumentsView_UploadNewDocumentTab_Header {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadNewDocumentTab_Header", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Recipient:.
        /// </summary>
        public static string UploadDocumentsView_UploadNewDocumentTab_RecipientsGroupHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadNewDocumentTab_RecipientsGroupHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Upload new document:.
        /// </summary>
        public static string UploadDocumentsView_UploadNewDocumentTab_UploadGroupHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadNewDocumentTab_UploadGroupHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Document type:.
        /// </summary>
        public static string UploadDocumentsView_UploadNewDocumentTab_UploadTypeGroupHeader {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadNewDocumentTab_UploadTypeGroupHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Update in progress.
        /// </summary>
        public static string UploadDocumentsView_UploadNewDocumentUpdateInProgress {
            get {
                return ResourceManager.GetString("UploadDocumentsView_UploadNewDocumentUpdateInProgress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to View.
        /// </summary>
        public static string UploadDocumentsView_ViewUploadedDocumentsTab_Header {
            get {
                return ResourceManager.GetString("UploadDocumentsView_ViewUploadedDocumentsTab_Header", resourceCulture);
            }
        }
    }
}
