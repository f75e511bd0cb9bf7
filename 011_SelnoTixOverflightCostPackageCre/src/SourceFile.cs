/*
 * Describes a source file: its key, UTC timestamp, raw text data, type and whether the data was
 * loaded.
 */
using System;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public class SourceFile
    {
        /// <summary>
        /// Gives the file a new random key and the current UTC time, and marks its data as loaded.
        /// </summary>
        public static SourceFile CreateNew(string data, string type) =>
            new SourceFile(Guid.NewGuid(), DateTime.UtcNow, data, type, true);

        public SourceFile(Guid key, DateTime timestamp, string data, string type, bool isDataLoaded)
        {
            Key = key;
            Timestamp = timestamp;
            // Null data becomes an empty string, so Data is never null.
            Data = data ?? string.Empty;
            Type = type;
            IsDataLoaded = isDataLoaded;
        }

        public Guid Key { get; private set; }

        public DateTime Timestamp { get; private set; }

        public string Data { get; private set; }

        public string Type { get; private set; }

        public bool IsDataLoaded { get; private set; }
    }
}
