/*
 * Event data carrying a file name and an error message, both set only by the constructor and
 * read-only to other code.
 */
using System;

namespace SelnoTix.Utility.ASIoUtility
{
    public class FileLockErrorArgs : EventArgs
    {
        public string FileName { get; private set; }
        public string Error { get; private set; }

        public FileLockErrorArgs(string fileName, string error)
        {
            FileName = fileName;
            Error = error;
        }
    }
}
