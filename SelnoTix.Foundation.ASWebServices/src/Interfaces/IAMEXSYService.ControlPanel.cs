/*
 * Declares the control-panel part of the AMEXSY service: reading a user's settings and notify
 * types, and writing the settings back.
 */
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public partial interface IAMEXSYService
    {
        AMEXSYSettings GetAMEXSYSettings(IUser user);
        List<string> GetAMEXSYNotifyTypes(IUser user);
        string SetAMEXSYSettings(IUser user, AMEXSYSettings settings);
    }
}
