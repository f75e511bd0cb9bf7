// Stand-in for the LumenWorks CSV reader (LumenWorks.Framework.IO.Csv.CachedCsvReader), which NuGet does not serve
// here: only the members that SelnoTix.Foundation.PelroVo and 036 call. CsvHelper parses the text.
using System;
using System.Collections.Generic;
using System.IO;
using CsvHelper;

namespace LumenWorks.Framework.IO.Csv
{
    /// <summary>What the reader returns for a field that a short record lacks.</summary>
    public enum MissingFieldAction
    {
        ParseError,
        ReplaceByNull
    }

    /// <summary>Raised for a repeated header name; a handler may give it another name.</summary>
    public class DuplicateHeaderEventArgs : EventArgs
    {
        public DuplicateHeaderEventArgs(string headerName, int index)
        {
            HeaderName = headerName;
            Index = index;
        }

        public string HeaderName { get; set; }
        public int Index { get; }
    }

    /// <summary>Thrown for a field that the current record lacks, when MissingFieldAction is ParseError.</summary>
    public class MissingFieldCsvException : Exception
    {
        public MissingFieldCsvException(string message) : base(message) { }
    }

    /// <summary>Reads delimited records one by one; the first record is the header when hasHeaders is set.</summary>
    public class CachedCsvReader : IDisposable
    {
        private readonly CsvReader m_Reader;
        private readonly bool m_HasHeaders;
        private string[] m_Headers;
        private string[] m_Record;
        private long m_RecordNumber;

        public CachedCsvReader(TextReader reader, bool hasHeaders, char delimiter)
        {
            m_HasHeaders = hasHeaders;
            m_Reader = CsvReader.Create(reader, new CsvReaderOptions { Separator = delimiter, HasHeader = hasHeaders }, false);
        }

        public event EventHandler<DuplicateHeaderEventArgs> DuplicateHeaderEncountered;

        public MissingFieldAction MissingFieldAction { get; set; }

        /// <summary>Number of header fields (of the current record when the file has no header).</summary>
        public int FieldCount
        {
            get
            {
                if (m_HasHeaders) return ReadHeaders().Length;
                return m_Record != null ? m_Record.Length : 0;
            }
        }

        public bool ReadNextRecord()
        {
            if (m_HasHeaders) ReadHeaders();
            if (!m_Reader.Read())
            {
                m_Record = null;
                return false;
            }
            m_RecordNumber++;
            m_Record = new string[m_Reader.FieldCount];
            for (int i = 0; i < m_Record.Length; i++)
                m_Record[i] = m_Reader.GetString(i);
            return true;
        }

        public string this[int field]
        {
            get
            {
                if (m_Record == null) throw new InvalidOperationException("No current record.");
                if (field < 0 || field >= Math.Max(FieldCount, m_Record.Length)) throw new ArgumentOutOfRangeException("field");
                if (field < m_Record.Length) return m_Record[field];
                if (MissingFieldAction == MissingFieldAction.ReplaceByNull) return null;
                throw new MissingFieldCsvException(string.Format("Record {0} has no field {1}.", m_RecordNumber, field));
            }
        }

        /// <summary>The header names (none when the file has no header).</summary>
        public string[] GetFieldHeaders()
        {
            return m_HasHeaders ? ReadHeaders() : new string[0];
        }

        /// <summary>Index of the header field with this name, or -1 (the file has no header or no such field).</summary>
        public int GetFieldIndex(string header)
        {
            return m_HasHeaders ? Array.IndexOf(ReadHeaders(), header) : -1;
        }

        private string[] ReadHeaders()
        {
            if (m_Headers != null) return m_Headers;
            var headers = new List<string>(m_Reader.Headers);
            var seen = new HashSet<string>();
            for (int i = 0; i < headers.Count; i++)
            {
                // Empty names (e.g. after a trailing delimiter) name no column and are not compared.
                if (string.IsNullOrEmpty(headers[i])) continue;
                if (seen.Contains(headers[i]) && DuplicateHeaderEncountered != null)
                {
                    var args = new DuplicateHeaderEventArgs(headers[i], i);
                    DuplicateHeaderEncountered(this, args);
                    headers[i] = args.HeaderName;
                }
                if (!seen.Add(headers[i])) throw new ArgumentException(string.Format("The header '{0}' is repeated.", headers[i]));
            }
            return m_Headers = headers.ToArray();
        }

        public void Dispose()
        {
            m_Reader.Dispose();
        }
    }
}
