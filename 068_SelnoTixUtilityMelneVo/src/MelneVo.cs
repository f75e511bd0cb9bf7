/*
 * Reads the entry assembly's product version once, at construction, and exposes it unchanged
 * through Version.
 */
using System;
using System.Diagnostics;
using System.Reflection;

namespace SelnoTix.Utility.MelneVo
{
    public class MelneVo : IMelneVo
    {
        public string Version { get; }
        public MelneVo()
        {
            var entry = Assembly.GetEntryAssembly();
            // Without an entry assembly there is no file to read a version from.
            if (entry == null) throw new Exception("Couldn't find entry assembly");

            Version = FileVersionInfo.GetVersionInfo(entry.Location).ProductVersion;
        }
    }
}
