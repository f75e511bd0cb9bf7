/*
 * Describes an archived file: a Guid id, the PPS and archive names, the file name and extension, a
 * long size, and who saved it and when. It also keeps an access count. Its last five members, from
 * Name to the Key and Data string arrays, repeat those of IEArchiveFileSaveMeta.
 */
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface describing savable file information
    /// </summary>
    public interface IEArchiveFileMeta
    {
        Guid Id { get; set; }
        string PPSName { get; set; }
        string ArchiveName { get; set; }
        string FileName { get; set; }
        string FileExtension { get; set; }
        long FileSize { get; set; }
        string SavedByUser { get; set; }
        DateTime SavedTime { get; set; }
        int AccessCount { get; set; }
        string Name { get; set; }
        string Description { get; set; }
        string Path { get; set; }
        string[] Key { get; set; }
        string[] Data { get; set; }
    }
}
