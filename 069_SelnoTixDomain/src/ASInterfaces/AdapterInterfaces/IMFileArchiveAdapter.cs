/*
 * Stores files in an archive under a Guid. A file can be saved from bytes, a stream or a path,
 * then read back, described, deleted, or searched by a time range, its content and up to five
 * keys.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Collections.Generic;
using System.IO;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMFileArchiveAdapter
    {
        Exception Error { get; }

        /// <summary>
        /// Returns a nullable Guid, so callers must handle a null result; the Error property
        /// exposes an exception.
        /// </summary>
        Guid? SaveFile(string name, string extension, byte[] fileData, DateTime fileTimeStamp, IEArchiveFileSaveMeta meta = null);

        Guid? SaveFile(string name, string extension, Stream fileData, DateTime fileTimeStamp, IEArchiveFileSaveMeta meta = null);

        Guid? SaveFile(string filePath, IEArchiveFileSaveMeta meta = null);

        byte[] GetFile(Guid id);

        IEArchiveFileMeta GetFileMeta(Guid id);

        bool DeleteFile(Guid id);

        IEnumerable<IEArchiveFileMeta> SearchFiles(DateTime? from = null, DateTime? to = null, string fileContent = null, string key1 = null, string key2 = null, string key3 = null, string key4 = null, string key5 = null);
    }
}
