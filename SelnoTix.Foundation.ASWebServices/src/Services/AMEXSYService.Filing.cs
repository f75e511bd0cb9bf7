/*
 * Filing part of AMEXSYService: sends a flight plan under its gufi with the user's name and
 * password and returns the client's result unchanged.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public partial class AMEXSYService
    {
        public UploadFPLResult UploadAndSendFPL(IUser user, Guid gufi, FPL fpl) => Client.UploadAndSendFPL(user.UserName.UserName, user.Password, gufi, fpl);
    }
}
