/*
 * Settings part of AMEXSYService: it reads and writes the user's AMEXSY settings and lists notify
 * types, each time sending user.UserName.UserName with the password; the notify types come back as
 * an array and are copied into a List.
 */
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public partial class AMEXSYService
    {
        public AMEXSYSettings GetAMEXSYSettings(IUser user) => Client.GetAMEXSYSettings(user.UserName.UserName, user.Password);
        public List<string> GetAMEXSYNotifyTypes(IUser user) => Client.GetAMEXSYNotifyTypes(user.UserName.UserName, user.Password).ToList();
        public string SetAMEXSYSettings(IUser user, AMEXSYSettings settings) => Client.SetAMEXSYSettings(user.UserName.UserName, user.Password, settings);
    }
}
