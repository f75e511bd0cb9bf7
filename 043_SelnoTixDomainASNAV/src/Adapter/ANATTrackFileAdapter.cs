using System;
using System.IO;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASNAV.Adapter
{
    /// <summary>
    /// Where the NAT track messages lie: the downloaded weather data folder's NAT folder holds the
    /// latest message of each direction, eastbound.txt and westbound.txt.
    /// </summary>
    public static class ANATTrackFileAdapter
    {
        public static string ReadMessage(string fileName)
        {
            ASDirectory natDirectory = new ASDirectory(global::ASConfiguration.EApplication.GenericInstance.ApplicationSettings.WXDataPath, "NAT");
            return File.ReadAllText(Path.Combine(natDirectory.Path, fileName));
        }
    }
}
