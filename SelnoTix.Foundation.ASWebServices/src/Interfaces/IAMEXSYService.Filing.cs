/*
 * Declares the AMEXSY call that uploads and sends one flight plan for a user, keyed by its gufi.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public partial interface IAMEXSYService
    {
        UploadFPLResult UploadAndSendFPL(IUser user, Guid gufi, FPL fpl);
    }
}
