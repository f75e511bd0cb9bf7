/*
 * Maps CSV rows to and from objects through a CsvMapper that links column indexes to property
 * getters, setters, optional converters and headers. GetData reads a file with a header line using
 * LumenWorks' CachedCsvReader, builds one T per record and fills its mapped columns in ascending
 * index order. PutData recreates the file with a header line followed by one line per object.
 * appendToCsvFile first checks that the existing header has enough fields, then adds lines. Both
 * writers share writeObjects, which pads unmapped columns with empty fields so each value lands at
 * its mapped index; reader and reflection errors are rethrown as the module's own exception types.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using LumenWorks.Framework.IO.Csv;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using System.Globalization;

namespace SelnoTix.Foundation.PelroVo{

    public class ASCSVAdapterBase<T> where T : class, new()
    {
        /// <summary>
        /// The single source of column layout for reading, writing and the append width check.
        /// </summary>
        private CsvMapper<T> _mapper;
        /// <summary>
        /// Separates fields on read and write, and a written value containing it gets quoted.
        /// </summary>
        private char _delimiter;
        private String _path;
        /// <summary>
        /// When true, missing trailing fields read as empty strings, and converter parse failures
        /// are logged and skipped, leaving that property unset.
        /// </summary>
        public bool ErrorTolerant { get; set; }

        public ASCSVAdapterBase(CsvMapper<T> mapper, String path, char delimiter = ';')
        {
            _mapper = mapper;
            _delimiter = delimiter;
            _path = path;
        }

        /// <summary>
        /// Wraps the object in a one-item list so both overloads share one path.
        /// </summary>
        public void appendToCsvFile<S>(S obj)
        {
            appendToCsvFile<S>(new List<S> { obj });
        }

        /// <summary>
        /// The mapper's getters are invoked by reflection on each S, so S is not tied to T.
        /// </summary>
        public void appendToCsvFile<S>(List<S> objList)
        {
            int csvFieldsCount;
            // The reader is opened only to count the header's fields, and it is disposed before
            // the writer opens the same path.
            using (var csvReader = new CachedCsvReader(new StreamReader(new FileStream(_path, FileMode.Open)), true, _delimiter))
            {
                // A repeated header is renamed with its index, so a second "Name" at index 3
                // becomes "Name_3" and the reader does not reject the file.
                csvReader.DuplicateHeaderEncountered += (object s, DuplicateHeaderEventArgs e) => e.HeaderName = $"{e.HeaderName}_{e.Index}";
                csvFieldsCount = csvReader.FieldCount;
            }

            // A mapped index at or past the file's field count would write columns the existing
            // header does not have, so the append is refused before the file is touched.
            if (_mapper.getMaxDefinedIndex() >= csvFieldsCount)
            {
                throw new PelroVoMappingException(string.Format(ErrorStrings.ERR_TOO_MANY_MAPPED_FIELS_FOR_APPEND, _mapper.getMaxDefinedIndex(), csvFieldsCount));
            }

            // Opening with append true keeps the existing rows and writes after them.
            using (StreamWriter writer = new StreamWriter(_path, true))
            {
                this.writeObjects<S>(objList, writer);
            }

        }

        /// <summary>
        /// Reads data of Type T from the internal path value
        /// </summary>
        /// <returns>A list of type T</returns>
        public virtual IEnumerable<T> GetData()
        {
            String errorString;
            List<T> returnList = new List<T>();
            // FileShare.Read lets other readers open the file while it is being read.
            using (var csvReader = new CachedCsvReader(new StreamReader(new FileStream(_path, FileMode.Open, FileAccess.Read, FileShare.Read)), true, _delimiter))
            {
                csvReader.DuplicateHeaderEncountered += (object s, DuplicateHeaderEventArgs e) => e.HeaderName = $"{e.HeaderName}_{e.Index}";  // If the csv-file contains two headers with the same name, this renames the duplicate
                if (ErrorTolerant)
                {
                    // Short records then yield null for absent fields instead of throwing, and the
                    // loop turns that null into "".
                    csvReader.MissingFieldAction = MissingFieldAction.ReplaceByNull;
                }

                try
                {
                    while (csvReader.ReadNextRecord())
                    {
                        try
                        {
                            // A new instance is made per record, so unmapped or skipped properties
                            // keep their constructor defaults.
                            T mappedObjectType = new T();

                            foreach (int i in _mapper.GetMappedIndexes().OrderBy(i => i))
                            {
                                try
                                {
                                    String csvString = csvReader[i];
                                    if (csvString == null)
                                    {
                                        csvString = "";
                                    }

                                    MethodInfo setter = _mapper.GetSetterMethod(i);

                                    // SimpleType parsing
                                    if (!_mapper.shouldUseConverter(i))
                                    {
                                        // With no converter the raw string is passed to the
                                        // setter, so the property must accept a string.
                                        setter.Invoke(mappedObjectType, new object[] { csvString });
                                        continue;
                                    }

                                    // ASCSVTypeConverter would have thrown ASCSVParsingException if value could not have been parsed
                                    object parsedValue = _mapper.GetConverter(i).Convert(csvString);

                                    // A null conversion result is skipped unless the mapper allows
                                    // null overwrites, leaving the default value in place.
                                    if (parsedValue != null || _mapper.AllowOverwriteWithNullValues)
                                    {
                                        setter.Invoke(mappedObjectType, new object[] { parsedValue });
                                    }                                    
                                }
                                catch (ASCSVParsingException e)
                                {
                                    ASLog log = ASLogManager.Instance.GetLogger(typeof(ASCSVAdapterBase<T>));
                                    log.Warning("ASCSVParsingException", e);

                                    // In tolerant mode the failed column is left unset and the
                                    // record is still added to the result.
                                    if (!ErrorTolerant)
                                    {
                                        throw;
                                    }
                                }
                                catch (TargetInvocationException e) // This exception also wraps ASCSVParsingException
                                {
                                    // Because reflection wraps anything the setter throws,
                                    // ErrorTolerant has no effect here, and the whole read stops
                                    // with an error naming the property.
                                    throwTargetInvocationException<T>(i, e);
                                }
                            }
                            returnList.Add(mappedObjectType);
                        }
                        catch (MissingMethodException e)
                        {
                            // This catch reports the error as a missing parameterless constructor
                            // on T.
                            errorString = string.Format(ErrorStrings.ERROR_MISSING_CONSTRUCTOR, typeof(T));
                            throw new PelroVoMappingException(e, errorString);
                        }
                    }
                }
                catch (ArgumentException e)
                {
                    // Argument errors raised while reading are reported as a malformed file.
                    throw new ASCSVMalformedFileException(e);
                }
                catch (MissingFieldCsvException e)
                {
                    throw new ASCSVMalformedFileException(e);
                }
                catch (IOException e)
                {
                    // The message includes the path that failed.
                    errorString = string.Format(ErrorStrings.ERROR_IO_EXCEPTION_occurred_DURING_READ, _path);
                    throw new ASCSVFileAccessException(e, errorString);
                }
            }

            return returnList;
        }

        /// <summary>
        /// Writes data to file in the path value
        /// </summary>
        /// <param name="data">Any IEnumerable<T> collection</param>
        public void PutData(IEnumerable<T> data)
        {
            // This is the highest index, not a count, which is why WriteHeaders loops up to it
            // inclusively.
            int numberOfColumns = _mapper.getMaxDefinedIndex();

            // FileMode.Create truncates an existing file, so earlier rows are lost.
            using (StreamWriter writer = new StreamWriter(new FileStream(_path, FileMode.Create)))
            {
                WriteHeaders(numberOfColumns, writer);
                this.writeObjects<T>(data, writer);
            }
        }

        /// <summary>
        /// Looks up the property mapped at the index to name it in the message and keeps the
        /// reflection exception as the inner cause.
        /// </summary>
        private void throwTargetInvocationException<S>(int index, TargetInvocationException ex)
        {
            PropertyInfo info = _mapper.GetProropertyInfo(index);
            string errorMessage = string.Format(ErrorStrings.ERR_EXCEPTION_THROW_FROM_MAPPED_PROPERTY, info.Name);
            throw new PelroVoMappingException(ex, errorMessage);
        }

        protected virtual void WriteHeaders(int numberOfColumns, StreamWriter writer)
        {
            // With a maximum index of 2 and headers only at 0 and 2, this writes "A;;C;", so
            // unmapped columns get empty headers and the line ends with a delimiter.
            for (int i = 0; i <= numberOfColumns; i++)
            {
                String header = _mapper.getHeader(i);
                if (header != null)
                {
                    writer.Write(header);
                }
                writer.Write(_delimiter);
            }
        }

        private void writeObjects<S>(IEnumerable<S> objList, StreamWriter writer)
        {
            foreach (S obj in objList)
            {
                // The line break comes before each row, so the header line stays unterminated
                // until the first row is written and the file ends without a newline.
                writer.WriteLine();
                int[] mappedIndexes = _mapper.GetMappedIndexes().OrderBy(x => x).ToArray();
                int column = 0;
                for (int i = 0; i < mappedIndexes.Count(); i++)
                {
                    // This fills the gap before the next mapped index: with mapped {0,2}, column
                    // is 1 when index 2 comes up, so one extra delimiter gives "v0;;v2;".
                    for (; column < mappedIndexes[i]; column++)
                    {
                        writer.Write(_delimiter);
                    }
                    column++;
                    try
                    {
                        MethodInfo method = _mapper.GetGetterMethod(mappedIndexes[i]);
                        object value = method.Invoke(obj, null);

                        // A null value becomes an empty field, and the delimiter still keeps the
                        // column count aligned.
                        if (value == null)
                        {
                            writer.Write(_delimiter);
                            continue;
                        }
                        string valueString = "";
                        if (value is double)
                        {
                            // Doubles are rounded to two decimals with a dot separator whatever
                            // the current culture, so 1234.567 becomes "1234.57".
                            valueString = ((double)value).ToString("F2", CultureInfo.InvariantCulture);
                        } 
                        else
                        {
                            valueString = value.ToString();
                        }
                        // Values containing the delimiter or a line break are wrapped in quotes
                        // with embedded quotes doubled, so a;"b" becomes "a;""b""".
                        if (valueString.IndexOfAny(new[] { _delimiter, '\r', '\n' }) >= 0)
                        {
                            valueString = "\"" + valueString.Replace("\"", "\"\"") + "\"";
                        }
                        writer.Write($"{valueString}{_delimiter}");
                    }
                    catch (TargetInvocationException e)
                    {
                        throwTargetInvocationException<S>(mappedIndexes[i], e);
                    }
                    catch (IOException e)
                    {
                        // Write failures are rethrown as the module's file access exception.
                        throw new ASCSVFileAccessException(e, ErrorStrings.ERROR_IO_EXCEPTION_occurred_DURING_WRITE);
                    }
                }
            }
        }
    }
}
