using System;
using System.IO;
using System.Threading.Tasks;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Services.CrewBriefingUploadedDocumentsService;
using SelnoTix.Utility.ASErrorHandling;
using UploadDocuments.ViewModel.Validator;

namespace UploadDocuments.ViewModel.DocumentUploader
{
    /// <summary>
    /// This class is responsible for the upload of the document, once selected by the user.
    /// It breaks that into equal parts, and calls the webservie for each piece until it uploads the whole thing.
    /// It does that via the Result class, which is just a simple helper class holding the result of each upload.
    /// </summary>
    public class DocumentUploader
    {
        public const string ERROR_UPLOADING_DOCUMENT = "Error uploading document: ";
        private const string ERROR_UPLOADING_STANDARD_DOCUMENT = "Error uploading standard document: ";

        public event EventHandler<DocumentUploadProgressChangedEventArgs> ProgressChanged;

        /// <summary>
        /// Uploads the document in chunks
        /// </summary>
        public async Task<UploadDocumentResult> UploadDocument(DocumentUploadInfo documentUploadInfo, string documentPath)
        {
            UploadDocumentResult retval = new UploadDocumentResult();
            Stream sourceStream = null;

            try
            {
                if (UploadValidator.IsAutoDocument(documentPath))
                {
                    return UploadStandardDocument(documentUploadInfo);
                }

                // Example: a 15000-byte file gives 2 full chunks of 6000 bytes and a remainder of
                // 3000.
                var chunkSize = 6000;
                //Get the physical file info (will be used to determine actual file size, and name)
                var sourceInfo = new FileInfo(documentPath);
                //How many full "parts" of chunkSize will we need to send to the server
                var chunks = (int)Math.Floor(Convert.ToDouble(sourceInfo.Length) / chunkSize);
                //When we send the last chunk to the server, this is how many of bytes will remain to be sent
                var remainder = (int)Math.Round(Convert.ToDouble(sourceInfo.Length) % chunkSize, 0, MidpointRounding.AwayFromZero);
                //Open the physical file that is to be uploaded (i.e. selected) - Fix for Mantis 4898 
                try
                {
                    // FileShare.Read lets other readers keep the file open while it is uploaded.
                    sourceStream = File.Open(documentPath, FileMode.Open, FileAccess.Read, FileShare.Read);
                }
                catch (Exception ex)
                {
                    retval.ErrorMessage = "Error uploading document: Error opening the file: " + documentPath + ": " + ex.Message;
                    GetLogger().Debug($"{retval.ErrorMessage}{Environment.NewLine}{ex}");
                    retval.IsSuccess = false;
                    return retval;
                }

                //Set-up buffer - this is the chunk we are gong to read from the source, and upload
                var buffer = new byte[chunkSize];

                //Let's go through each chunk and upload it out.
                for (var i = 1; i <= chunks; i++)
                {
                    //Read the next chunk of the file
                    sourceStream.Read(buffer, 0, buffer.Length);

                    //Calculate the percent progress.  This in the header, so right above the progress bar, you get:
                    //Uploading Document  50 % progress bar will be 50
                    var progress = ((double)i * chunkSize / sourceInfo.Length) * 100;

                    // Progress is raised before each chunk is sent, so the last full chunk can
                    // report up to 100 before the server confirms it.
                    OnProgressChanged(new DocumentUploadProgressChangedEventArgs(progress));

                    // Chunks are sent one at a time in file order under the same Guid; the server
                    // relies on this order to assemble the file.
                    var uploadProgressResult = await UploadDocumentPart(documentUploadInfo.Guid, Convert.ToBase64String(buffer)).ConfigureAwait(false);

                    if (!uploadProgressResult.IsSuccess)
                    {
                        retval.IsSuccess = false;
                        retval.ErrorMessage = uploadProgressResult.ErrorMessage;
                        return retval;
                    }
                }

                if (remainder > 0)
                {
                    //Let's get the remainder - so the part of the file we did not upload in one piece
                    Array.Resize(ref buffer, remainder);
                    // Resizing first keeps the final chunk from carrying stale bytes from the
                    // previous full chunk.
                    sourceStream.Read(buffer, 0, buffer.Length);

                    //The "Convert.ToBase64String(Buffer);" - is the chunk (as encoded string)
                    var uploadResult = await UploadDocumentPart(documentUploadInfo.Guid, Convert.ToBase64String(buffer)).ConfigureAwait(false);
                    if (!uploadResult.IsSuccess)
                    {
                        retval.IsSuccess = false;
                        retval.ErrorMessage = uploadResult.ErrorMessage;
                        return retval;
                    }
                }
                sourceStream.Close();
                sourceStream = null;

                //the below is the last call that "assembles" the documents as it is stored on all the servers...

                retval = AssembleUploadedDocument(documentUploadInfo);
                if (!retval.IsSuccess)
                {
                    var message = retval.ErrorMessage;
                    retval.ErrorMessage = "The document was uploaded, but did not assemble on the server due to error. " + Environment.NewLine + message;
                    GetLogger().Debug(retval.ErrorMessage);
                    return retval;
                }

                //for UI Progress Bar at 100%
                OnProgressChanged(new DocumentUploadProgressChangedEventArgs(100));
            }
            catch (Exception ex)
            {
                retval.IsSuccess = false;
                retval.ErrorMessage = ERROR_UPLOADING_DOCUMENT + ex.Message;
                GetLogger().Debug($"{retval.ErrorMessage}{Environment.NewLine}{ex}");
                return retval;
            }
            finally
            {
                sourceStream?.Close();
            }

            retval.IsSuccess = true;
            return retval;
        }

        private async Task<UploadDocumentResult> UploadDocumentPart(string documentId, string chunk)
        {
            UploadDocumentResult retval = new UploadDocumentResult();

            if (Settings.OfflineModeEnabled)
            {
                retval.IsSuccess = false;
                // Offline mode fails each chunk without calling the service.
                retval.ErrorMessage = "Error uploading document: Offline mode is enabled";
                return retval;
            }

            try
            {
                bool serviceUploadResult = false;

                //wait for the result, and release the UI thread
                var webService = WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService();

                serviceUploadResult = await webService.UploadDocumentPartAsync(documentId, chunk).ConfigureAwait(false);

                retval.IsSuccess = serviceUploadResult;

                if (!serviceUploadResult)
                {
                    retval.ErrorMessage = "Error uploading document: Upload service returned unsuccessful upload result";
                }
                return retval;
            }
            catch (Exception ex)
            {
                retval.IsSuccess = false;
                retval.ErrorMessage = ERROR_UPLOADING_DOCUMENT + ex.Message;
                GetLogger().Debug($"{retval.ErrorMessage}{Environment.NewLine}{ex}");
                return retval;
            }
        }

        private UploadDocumentResult AssembleUploadedDocument(DocumentUploadInfo documentUploadInfo)
        {
            bool assembleResult;
            UploadDocumentResult retval = new UploadDocumentResult();

            if (Settings.OfflineModeEnabled)
            {
                retval.IsSuccess = false;
                retval.ErrorMessage = "Error uploading document: Offline mode is enabled";
                return retval;
            }

            try
            {
                assembleResult = false;
                // Blocks the caller until assembly finishes; Task.Run keeps the synchronous
                // service call off the calling thread's context.
                Task.Run(() =>
                {
                    var webService = WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService();
                    assembleResult = webService.AssembleUploadedDocument(documentUploadInfo);
                }).Wait();

                retval.IsSuccess = assembleResult;

                if (!assembleResult)
                {
                    retval.ErrorMessage = "Error uploading document: Upload service returned unsuccessful assemble document result";
                }
                return retval;
            }
            catch (Exception ex)
            {
                // IsSuccess keeps its default here, so the failure is carried by the false flag
                // and the error message.
                retval.ErrorMessage = ERROR_UPLOADING_DOCUMENT + ex.Message;
                GetLogger().Debug($"{retval.ErrorMessage}{Environment.NewLine}{ex}");
                return retval;
            }
        }

        private UploadDocumentResult UploadStandardDocument(DocumentUploadInfo documentUploadInfo)
        {
            var retval = new UploadDocumentResult();

            if (documentUploadInfo == null)
            {
                retval.ErrorMessage = "Could not upload standard document - document is missing (null)";
                retval.IsSuccess = false;
                return retval;
            }

            // The work runs on the thread pool and is waited on synchronously; retval is filled in
            // by the task before Wait returns.
            var task = Task.Run(async () =>
            {
                try
                {
                    if (Settings.OfflineModeEnabled)
                    {
                        retval.ErrorMessage = "Could not upload standard document: '" +
                                              documentUploadInfo.Description + "' - offline mode is enabled";
                        retval.IsSuccess = false;
                        return retval;
                    }
                    var result = await
                        WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService()
                            .UploadStandardDocumentAsync(documentUploadInfo);
                    if (!result)
                    {
                        retval.ErrorMessage = ERROR_UPLOADING_STANDARD_DOCUMENT + "'" +
                                              documentUploadInfo.Description +
                                              "': The document was uploaded, but did not assemble on the server due to error";
                        retval.IsSuccess = false;
                        GetLogger().Debug($"{retval.ErrorMessage}");
                        return retval;
                    }
                }
                catch (Exception ex)
                {
                    retval.ErrorMessage = ERROR_UPLOADING_STANDARD_DOCUMENT + "'" + documentUploadInfo.Description + "': " +
                                          ex.Message;
                    retval.IsSuccess = false;
                    GetLogger().Debug($"{retval.ErrorMessage}{Environment.NewLine}{ex}");
                    return retval;
                }
                retval.IsSuccess = true;
                return retval;
            });

            task.Wait();
            return retval;
        }

        private ASLog GetLogger() { return ASLogManager.Instance.GetLogger(typeof(DocumentUploader)); }

        protected virtual void OnProgressChanged(DocumentUploadProgressChangedEventArgs e)
        {
            ProgressChanged?.Invoke(this, e);
        }
    }
}
