using System;
using System.IO;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using UploadDocuments.ViewModel.PdfLoader;

namespace UploadDocuments.ViewModel.Validator
{
    /// <summary>
    /// This class is responsible for all kind of validations related to the document upload process
    /// </summary>
    class UploadValidator
    {
        /// <summary>
        /// This is the auto-document tag
        /// </summary>
        public const string AUTO_DOCUMENT_TAG = "[auto]";


        /// <summary>
        /// Validates the data that is necessary to submit an upload request - the actual document, the recipient type
        /// and the description
        /// </summary>
        /// <param name="documentPath">The path to the document</param>
        /// <param name="documentDescription">The document description</param>
        /// <param name="recipientType">The recipient type</param>
        /// <param name="userDefinedRecipient">The userdefined recipient data (flight number, aircraft types, etc.)</param>
        /// <returns>The result of the validation</returns>
        public static UploadValidationResult ValidateUploadData(string documentPath, string documentDescription, RecipientTypes recipientType, string userDefinedRecipient)
        {
            // Checks run in a fixed order and the first failure returns, so only one error message
            // is ever reported at a time.
            UploadValidationResult result = new UploadValidationResult();

            # region Document Path
            // Fails without an error message, so the caller gets IsSuccess false with ErrorMessage
            // still null.
            if (String.IsNullOrEmpty(documentPath))
            {
                //No document selected.  The EnableUpload flag controls the upload button enabling based on documentPath, description, and recipientType
                //Use these specific error messages while maintaining the EnableUpload button functionality
                result.IsSuccess = false;
                return result;
            }
            #endregion

            #region Document Description

            if (String.IsNullOrEmpty(documentDescription))
            {
                //No document description has been entered.
                result.ErrorMessage = "Description is missing!";
                result.IsSuccess = false;
                return result;
            }

            // Example: "ab" has length 2 and fails, "abc" passes; 250 characters is the inclusive
            // upper limit.
            if (documentDescription.Length < 3)
            {
                //The document description must be at least 3 characters.
                result.ErrorMessage = "Description is too short!";
                result.IsSuccess = false;
                return result;
            }

            if (documentDescription.Length > 250)
            {
                result.ErrorMessage = "Description is too long - max 250 characters!";
                result.IsSuccess = false;
                return result;
            }
            #endregion

            #region Recipient 
            // Types with no case below keep an empty set, so any non-empty recipient text for them
            // fails on its first character.
            string validChars = string.Empty;

            switch (recipientType)
            {
                case RecipientTypes.SpecificFlight:
                    validChars = GetSpecificFlightValidChars();
                    break;
                case RecipientTypes.SpecificAircraftTailNumber:
                    validChars = GetSpecificAircraftTailNumberValidChars();
                    break;
                case RecipientTypes.AircraftType:
                    validChars = GetAircraftTypeValidChars();
                    break;
                case RecipientTypes.Airport:
                    validChars = GetAirportValidChars();
                    break;
                case RecipientTypes.FlightNumber:
                    validChars = GetFlightNumberValidChars();
                    break;
                default:
                    validChars = string.Empty;
                    break;
            }

            // A null recipient is treated as empty and passes this character loop trivially.
            var userDefinedAsArray = (userDefinedRecipient ?? string.Empty).ToCharArray();
            for (int i = 0; i < userDefinedAsArray.Length; i++)
            {
                // The check is case-sensitive: only upper-case letters are listed, so "lhr" fails
                // on 'l' while "LHR" passes.
                char charToValidate = userDefinedAsArray[i];
                // returns true if recipient has invalid char, which then fails validation and returns false
                if (validChars.ToCharArray().All(c => c != charToValidate))
                {
                    var errorMessage = charToValidate + " is not a valid character." + Environment.NewLine +
                               "Valid characters for this Recipient Type:" + Environment.NewLine +
                               validChars;
                    result.ErrorMessage = errorMessage;
                    result.IsSuccess = false;
                    return result;
                }
            }

            // The PDF is checked before the recipient type, so a bad file is reported even when no
            // recipient type is chosen.
            result = ValidatePdf(documentPath);

            if (!result.IsSuccess)
            {
                return result;
            }

            if (recipientType == RecipientTypes.NotSelected)
            {
                // No recipient has been selected
                result.IsSuccess = false;
                result.ErrorMessage = Strings.UploadDocument_PleaseSelectRecipientType;
                return result;
            }

            // Only CompanyDocument and AllFlights may go without user-defined recipient text.
            if (recipientType != RecipientTypes.CompanyDocument && recipientType != RecipientTypes.AllFlights && string.IsNullOrEmpty(userDefinedRecipient))
            {
                //Specific Flight, Aircraft Types, Airport, Flight Number does not have a value.
                result.IsSuccess = false;
                result.ErrorMessage = "Please select Recipient";
                return result;
            }
            #endregion

            result.IsSuccess = true;
            return result;
        }

        // this method is called when a document is added - at the moment of submiting the File is copied to the user's local storage
        // at this moment the document path is a URI
        public static bool IsUserDocument(string selectedDocumentPath)
        {
            if (string.IsNullOrEmpty(selectedDocumentPath))
            {
                return false;
            }

            try
            {
                // Returns false for paths FileInfo rejects as well as for files that do not exist;
                // any exception is logged and also gives false.
                return IsValidFileName(selectedDocumentPath) && File.Exists(selectedDocumentPath);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(UploadValidator)).Debug(string.Format("Error determining if the selected document path is a user document: {0}", e));
            }

            return false;
        }

        public static bool IsAutoDocument(string selectedDocumentPath)
        {
            if (string.IsNullOrEmpty(selectedDocumentPath))
            {
                return false;
            }

            // A path counts as an auto document whenever the tag appears anywhere in it.
            return selectedDocumentPath.Contains(AUTO_DOCUMENT_TAG);
        }

        private static bool IsValidFileName(string fileName)
        {
            try
            {
                // validate file name
                var fileInfo = new FileInfo(fileName);
                return true;
            }
            catch (Exception) { }

            return false;
        }

        private static string GetFlightNumberValidChars()
        {
            return "QWERTYUIOPASDFGHJKLZXCVBNM,0123456789-_()";
        }

        private static string GetAirportValidChars()
        {
            return "QWERTYUIOPASDFGHJKLZXCVBNM,0123456789*";
        }

        private static string GetAircraftTypeValidChars()
        {
            return "QWERTYUIOPASDFGHJKLZXCVBNM,0123456789-_";
        }

        private static string GetSpecificAircraftTailNumberValidChars()
        {
            return "QWERTYUIOPASDFGHJKLZXCVBNM,0123456789-_";
        }

        private static string GetSpecificFlightValidChars()
        {
            // Unlike the other sets, this one also allows a space.
            return "QWERTYUIOPASDFGHJKLZXCVBNM,0123456789-_() ";
        }

        private static UploadValidationResult ValidatePdf(string documentPath)
        {
            var result = new UploadValidationResult();
            // it is possible that a standard document does not have to be exist as a physical file
            // in this case there is no content to be validated
            if (!IsUserDocument(documentPath))
            {
                result.IsSuccess = true;
                return result;
            }

            try
            {
                PdfLoader.PdfLoader pdfLoader = new PdfLoader.PdfLoader();
                //This will throw an exception if pdf is not valid.
                pdfLoader.LoadPdfDocument(documentPath);
            }
            catch (Exception ex)
            {
                result.ErrorMessage = "Could not validate PDF document: " + ex.Message;
                result.IsSuccess = false;
                return result;
            }

            result.IsSuccess = true;
            return result;
        }
    }
}
