/*
 * Sends a local file to the PPS document upload web service in one of three roles: a document for
 * a flight, a load sheet, or a single-engine-ops document. The three public methods share one
 * shape. Each checks its inputs, builds a SingleFlightDocumentRequest from the file and the
 * flight, opens a service client from WebServiceFactoryFacade, and calls the matching operation
 * with the flight's user. A null flight or an empty path skips the service and returns false.
 * Exceptions from reading the file or calling the service pass to the caller.
 */
using System;
using System.IO;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.ASDocumentUpload.Mediator
{

    public class MPPSDocumentUploadManager
    {
        /// <summary>
        /// Returns the service's answer, or false without contacting the service when flightSpec is
        /// null or the path is null or empty.
        /// </summary>
        public static bool UploadDocumentToFlight(IEFlightSpecification flightSpec, string fileToUploadPath)
        {
            bool isSuccesfull = false;
            try
            {
                if (flightSpec != null && !String.IsNullOrEmpty(fileToUploadPath))
                {
                    SingleFlightDocumentRequest request = CreateSingleFlightDocumentRequest(flightSpec, fileToUploadPath);

                    // A new client is made for each call, and the using block disposes it even
                    // when the call throws.
                    using (IPPSDocumentUploadService ppsDocumentUploadService = WebServiceFactoryFacade.GetPPSDocumentUploadService())
                    {
                        isSuccesfull = ppsDocumentUploadService.UploadDocumentToFlight(flightSpec.User, request);                    
                    }                
                }
            }
            catch (Exception)
            {    
                // The exception reaches the caller unchanged, with its stack trace kept.
                throw;
            }         

            return isSuccesfull;
        }

        /// <summary>
        /// Same flow as UploadDocumentToFlight, but the service stores the file as a load sheet.
        /// </summary>
        public static bool UploadLoadSheetDocument(IEFlightSpecification flightSpec, string fileToUploadPath)
        {
            bool isSuccesfull = false;
            try
            {
                if (flightSpec != null && !String.IsNullOrEmpty(fileToUploadPath))
                {
                    SingleFlightDocumentRequest request = CreateSingleFlightDocumentRequest(flightSpec, fileToUploadPath);

                    using (IPPSDocumentUploadService ppsDocumentUploadService = WebServiceFactoryFacade.GetPPSDocumentUploadService())
                    {
                        isSuccesfull = ppsDocumentUploadService.UploadLoadSheetDocument(flightSpec.User, request);
                    }                
                }
            }
            catch (Exception)
            {    
                throw;
            }         

            return isSuccesfull;
        }

        /// <summary>
        /// Same flow again, sent to the single-engine-ops operation.
        /// </summary>
        public static bool UploadSingleEngineOpsDocument(IEFlightSpecification flightSpec, string fileToUploadPath)
        {
            bool isSuccesfull = false;
            try
            {
                if (flightSpec != null && !String.IsNullOrEmpty(fileToUploadPath))
                {
                    SingleFlightDocumentRequest request = CreateSingleFlightDocumentRequest(flightSpec, fileToUploadPath);

                    using (IPPSDocumentUploadService ppsDocumentUploadService = WebServiceFactoryFacade.GetPPSDocumentUploadService())
                    {
                        isSuccesfull = ppsDocumentUploadService.UploadSingleEngineOpsDocument(flightSpec.User, request);
                    }                
                }
            }
            catch (Exception)
            {    
                throw;
            }         

            return isSuccesfull;
        }

        /// <summary>
        /// Reads the whole file into memory and takes the file name from the path. The description
        /// is that name with every ".pdf" removed, case-sensitive, so a path ending in
        /// LoadSheet.pdf gives "LoadSheet" but LoadSheet.PDF keeps its extension. The document is
        /// valid from local now until one day after the flight's departure time. Gufi ties it to
        /// the flight, and Type is left empty.
        /// </summary>
        private static SingleFlightDocumentRequest CreateSingleFlightDocumentRequest(IEFlightSpecification flightSpec, string fileToUploadPath)
        {
            Byte[] data = File.ReadAllBytes(fileToUploadPath);
            String fileName = new FileInfo(fileToUploadPath).Name;
            String description = fileName.Replace(".pdf","");

            SingleFlightDocumentRequest singleFlightDocumentRequest = new SingleFlightDocumentRequest
                                                                          {
                                                                              Data = data,
                                                                              Description = description,
                                                                              FileName = fileName,
                                                                              Type = "",
                                                                              ValidFrom = DateTime.Now,
                                                                              ValidTo = flightSpec.DepartureTime.AddDays(1),
                                                                              Gufi = flightSpec.Gufi,
                                                                          };

            return singleFlightDocumentRequest;

        }

    }
}
