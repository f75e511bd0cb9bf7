/*
 * Declares the file-lock operations: the Await methods take a timeout in milliseconds and return a
 * FileLockResult, while the WaitForFileLock methods read an XDocument or write an XDocument or
 * plain text.
 */
using System.Xml.Linq;

namespace SelnoTix.Utility.ASIoUtility.FileLockHelper
{
    public interface IFileLockHelper
    {
        FileLockResult AwaitFileReadUnlocked(string filePath, int timeoutMilliseconds);
        FileLockResult AwaitFileWriteUnlocked(string filePath, int timeoutMilliseconds);
        XDocument WaitForFileLockAndRead(string filePath);
        bool WaitForFileLockAndWrite(string filePath, XDocument document);
        bool WaitForFileLockAndWrite(string filePath, string textToWrite);
    }
}
