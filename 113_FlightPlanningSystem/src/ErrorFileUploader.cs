/*
 * Uploads a local error file to a remote error-feedback service in Base64-encoded chunks.
 * UploadErrorFile first validates the request and refuses to run in offline mode. It then asks the
 * service for an error id, sends the file in pieces of a configured size under that id, and
 * finally asks the service to save the assembled file. Every exception is logged as critical and
 * rethrown, but a non-positive error id ends the call quietly after a debug log.
 * ErrorFileUploadRequest carries the user, file and product data that these service calls read.
 */
using System;
using System.Configuration;
using System.IO;

using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

using ASInterfaces.UserInterfaces;

namespace FlightPlanningSystem
{
    public class ErrorFileUploader
    {
        /// <summary>
        /// Created lazily by Instance and then returned on every later call.
        /// </summary>
        private static ErrorFileUploader s_Instance;
        private readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(ErrorFileUploader));

        /// <summary>
        /// Protected, so instances come only from Instance() or from a subclass.
        /// </summary>
        protected ErrorFileUploader()
        {
        }

        public static ErrorFileUploader Instance()
        {
            return s_Instance ?? (s_Instance = new ErrorFileUploader());
        }

        public void UploadErrorFile(ErrorFileUploadRequest request)
        {
            try
            {
                // Validation runs before the offline check, so an invalid request is reported as
                // ArgumentException even in offline mode; both throws reach the catch below and
                // are logged before being rethrown.
                if (!ValidateErrorFileUploadRequest(request))
                {
                    throw new ArgumentException("Invalid ErrorFileUploadRequest", "request");
                }

                if (Settings.OfflineModeEnabled)
                {
                    throw new Exception("Offline mode enabled!");
                }

                using (var errorFeedbackService =
                    WebServiceFactoryFacade.GetErrorFeedbackService())
                {
                    // create a new file upload record in the server database
                    long errorId = errorFeedbackService.GetErrorId(request.User.UserName.UserName, request.User.CurrentAccount.Name, request.MachineName, request.ErrorSubject,
                        request.ErrorText, string.Format("{0} v. {1}", request.ProductName, request.ProductVersion));
                    // A non-positive id means no server record exists to attach chunks to; the
                    // method returns without throwing, so the caller sees no failure.
                    if (errorId <= 0)
                    {
                        s_Log.Debug("Error uploading ErrorFile (The errorId returned from the service was less than 1)");
                        return;
                    }

                    int fileUploadChunkSize = GetFileUploadChunkSize();

                    var fileInfo = new FileInfo(request.FileName);
                    // Example: a 130000-byte file with the default 60000-byte chunk gives 2 full
                    // chunks and a residue of 10000, so SendErrorFile is called three times.
                    int iMaxNoOfChunks = (int)fileInfo.Length / fileUploadChunkSize;
                    int iResidue = (int)(fileInfo.Length % fileUploadChunkSize);

                    // Running total of bytes sent, compared with the file length once the stream
                    // is closed.
                    int iBytesRead = 0;
                    using (Stream sourceStream = File.Open(request.FileName, FileMode.Open, FileAccess.Read, FileShare.Read))
                    {
                        // One buffer is reused for every full chunk, each sent as a separate
                        // Base64 string.
                        var buffer = new byte[fileUploadChunkSize];
                        for (int i = 0; i < iMaxNoOfChunks; i++)
                        {
                            sourceStream.Read(buffer, 0, buffer.Length);
                            iBytesRead += buffer.Length;

                            errorFeedbackService.SendErrorFile(errorId, Convert.ToBase64String(buffer));
                        }
                        if (iResidue > 0)
                        {
                            // The final partial chunk gets an array of exactly the residue size,
                            // so its Base64 text carries only those bytes.
                            var buffer2 = new byte[iResidue];
                            Array.Copy(buffer, buffer2, buffer2.Length);
                            buffer = buffer2;
                            sourceStream.Read(buffer, 0, buffer.Length);
                            iBytesRead += iResidue;

                            errorFeedbackService.SendErrorFile(errorId, Convert.ToBase64String(buffer));
                        }
                    }
                    // A mismatch throws, so the save step below is skipped.
                    if (iBytesRead != fileInfo.Length)
                    {
                        throw new Exception("Error uploading ErrorFile (bytesWritten doesn't match sourceFile length)");
                    }

                    // The save is requested only after every chunk is sent, passing the file name
                    // without its directory.
                    if (!errorFeedbackService.SaveErrorFileToDatabase(errorId, fileInfo.Name))
                    {
                        throw new Exception(
                            "The errorfile was uploaded, but was not saved to the database due to error");
                    }
                }
            }
            catch (Exception ex)
            {
                // Logs the full exception text, then rethrows with the original stack trace
                // intact.
                s_Log.CriticalError(string.Format("Error uploading ErrorFile to Server: {0}", ex));
                throw;
            }
        }

        /// <summary>
        /// Reads ErrorFileUploadChunkSize from appSettings; a missing, empty or non-integer value
        /// gives 60000, and any value that parses is returned as is.
        /// </summary>
        private int GetFileUploadChunkSize()
        {
            const int defaultChunkSize = 60000;
            string fileUploadChunkSize = ConfigurationManager.AppSettings["ErrorFileUploadChunkSize"];
            var chunkSize = 0;
            if (string.IsNullOrEmpty(fileUploadChunkSize) ||
                !int.TryParse(fileUploadChunkSize, out chunkSize))
            {
                return defaultChunkSize;
            }

            return chunkSize;
        }

        /// <summary>
        /// Checks the required fields in a fixed order and returns false at the first failure,
        /// logging which check failed; true means all seven checks passed.
        /// </summary>
        private bool ValidateErrorFileUploadRequest(ErrorFileUploadRequest request)
        {
            if (string.IsNullOrEmpty(request.ErrorSubject))
            {
                s_Log.Debug("ValidateErrorFileUploadRequest failed - ErrorSubject is missing");
                return false;
            }

            if (string.IsNullOrEmpty(request.ErrorText))
            {
                s_Log.Debug("ValidateErrorFileUploadRequest failed - ErrorText is missing");
                return false;
            }

            if (string.IsNullOrEmpty(request.FileName))
            {
                s_Log.Debug("ValidateErrorFileUploadRequest failed - FileName is missing");
                return false;
            }

            // The file must exist at validation time, because UploadErrorFile then reads its
            // length and opens it.
            if (!File.Exists(request.FileName))
            {
                s_Log.Debug(string.Format("ValidateErrorFileUploadRequest failed - The file: {0} doesn't exist",
                    request.FileName));
                return false;
            }

            if (string.IsNullOrEmpty(request.MachineName))
            {
                s_Log.Debug("ValidateErrorFileUploadRequest failed - MachineName is missing");
                return false;
            }

            if (string.IsNullOrEmpty(request.ProductName))
            {
                s_Log.Debug("ValidateErrorFileUploadRequest failed - ProductName is missing");
                return false;
            }

            if (string.IsNullOrEmpty(request.ProductVersion))
            {
                s_Log.Debug("ValidateErrorFileUploadRequest failed - ProductVersion is missing");
                return false;
            }

            return true;
        }
    }

    /// <summary>
    /// Plain data holder passed to UploadErrorFile; apart from User, every property is checked by
    /// ValidateErrorFileUploadRequest.
    /// </summary>
    public class ErrorFileUploadRequest
    {
        public IUser User { get; set; }
        public string FileName { get; set; }
        public string ProductName { get; set; }
        public string ProductVersion { get; set; }
        public string MachineName { get; set; }
        public string ErrorSubject { get; set; }
        public string ErrorText { get; set; }
    }
}
