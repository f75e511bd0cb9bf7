/*
 * Two exception types that carry only a message; the settings manager raises UploadException for
 * every failure.
 */
using System;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Exceptions
{
    public class UploadException : Exception
    {
        public UploadException(string message) : base(message)
        {
        }
    }

    public class UploadNotValidDataException : Exception
    {
        public UploadNotValidDataException(string message) : base(message)
        {
        }
    }
}
