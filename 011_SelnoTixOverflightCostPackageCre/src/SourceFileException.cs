/*
 * Provides the exceptions for source file handling: a missing file, a file type the given
 * processor cannot handle, and insufficient data set data. The constructor is private, so each
 * instance comes from a static factory that builds its message.
 */
using System;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    /// <summary>
    /// Exception class used by source file service.
    /// </summary>
    public class SourceFileException : ApplicationException
    {
        /// <summary>
        /// Ctor
        /// </summary>
        private SourceFileException(string message, Exception innerException = null) : base(message, innerException)
        {
        }

        public static SourceFileException NotFound(Guid key)
        {
            return new SourceFileException($"No source file found with the key '{key}'");
        }

        public static SourceFileException InvalidSourceType(Guid key, string type, Type processorType)
        {
            // FullName is read, so processorType must not be null.
            return new SourceFileException($"Unable to process source file '{key}' of type '{type}' using the processor '{processorType.FullName}'");
        }

        public static SourceFileException InvalidData(Guid dataSetId)
        {
            // Identifies the data set by id, not a source file key.
            return new SourceFileException($"The dataset {dataSetId} is not sufficient");
        }
    }
}
