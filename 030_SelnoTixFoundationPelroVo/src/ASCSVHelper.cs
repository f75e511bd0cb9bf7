/*
 * Maps delimited text files to and from objects of a type T through a CsvMapper that pairs column
 * indexes with property getters, setters and optional string converters, and supplies ready-made
 * converters for booleans, numbers, dates, times, weekday lists and string sets. readCsvFile reads
 * records with the LumenWorks CachedCsvReader, creates one T per row and sets mapped properties by
 * reflection in ascending index order. createCsvFile and appendToCsvFile write rows through
 * writeObjects, which pads unmapped positions so values line up with the header. A second group of
 * routines compares a CSV file against the first line of the file at cscPath: CheckForValidCSVData
 * classifies problems as auto- or manually repairable, and IntegrityRepairing copies a template
 * when the file is missing, pads short rows and drops empty lines, keeping a backup. Every member
 * is static and the class holds no state.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Data;
using System.Linq;
using System.Text;
using LumenWorks.Framework.IO.Csv;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Globalization;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.Foundation.PelroVo.Enums;


namespace SelnoTix.Foundation.PelroVo
{

    /// <summary>
    /// Only static members, so it is used without an instance; each converter property builds a new
    /// converter object on every access.
    /// </summary>
    public class ASCSVHelper
    {
        /// <summary>
        /// Returns a IMStringConverter that converts the 'n', 'no', 'false' to false and everything else as true
        /// </summary>
        public static IMStringConverter BooleanConverter
        {
            get
            {
                // Reading lowercases with the invariant culture, so 'N', 'No' and 'FALSE' give
                // false, while empty text, '0' or anything else gives true. Writing gives 'n' or
                // 'y', which reads back to the same value. The input must not be null; readCsvFile
                // passes an empty string in place of a null field.
                return new MGenericConverter<bool>(delegate(string str)
                {
                    string value = str.ToLower(CultureInfo.InvariantCulture);
                    return !(value == "n" || value == "no" || value == "false");
                }, delegate(bool b)
                {
                    return (b == false ? "n" : "y");
                });
            }
        }

        public static IMStringConverter NullableIntConverter()
        {
            // Empty or unparsable text such as 'abc' or '1.5' yields null rather than an error;
            // readCsvFile then leaves the property untouched unless the mapper's
            // AllowOverwriteWithNullValues is set. Parsing and writing both use the current
            // culture.
            return new MGenericConverter<int?>(delegate(string str)
            {
                if (String.IsNullOrEmpty(str))
                    return null;

                int result;
                if (int.TryParse(str, out result))
                    return result;
                else
                    return null;
            }, delegate(int? nullableInt)
            {
                // Null becomes an empty field, which reads back as null.
                return nullableInt.HasValue ? nullableInt.Value.ToString() : String.Empty;
            });
        }

        public static IMStringConverter NullableDoubleConverter()
        {
            // NumberStyles.Float accepts a sign, a decimal point and an exponent but no thousands
            // separator, so '1.5e3' gives 1500 while '1,000' gives null.
            return new MGenericConverter<double?>(delegate(string str)
            {
                if (String.IsNullOrEmpty(str))
                    return null;

                double result;
                // Input is parsed and output is written with the invariant culture, so the written
                // text parses back the same way under any culture.
                if (double.TryParse(str, NumberStyles.Float, CultureInfo.InvariantCulture, out result))
                    return result;
                else
                    return null;
            }, delegate(double? nullableDouble)
            {
                return nullableDouble.HasValue ? nullableDouble.Value.ToString(CultureInfo.InvariantCulture) : String.Empty;
            });
        }

        /// <summary>
        /// Returns a IMStringConverter that converts the 'n', 'no', 'false' to false and everything else to true.
        /// It also returns false when the string to be converted is empty
        /// </summary>
        public static IMStringConverter BooleanDefaultFalseConverter
        {
            get
            {
                // Differs from BooleanConverter only in treating empty text as false, so a blank
                // field reads as false here and as true there; writing is the same 'n' or 'y'.
                return new MGenericConverter<bool>(delegate(string str)
                {
                    string value = str.ToLower(CultureInfo.InvariantCulture);
                    return !(value == "" || value == "n" || value == "no" || value == "false");
                }, delegate(bool b)
                {
                    return (b == false ? "n" : "y");
                });
            }
        }

        /// <summary>
        /// Returns a IMStringConverter that converts the 'y', 'yes', 'true' to true and everything else to false.
        /// </summary>
        public static IMStringConverter BooleanConverterYes
        {
            get
            {
                // The opposite default: only 'y', 'yes' and 'true' in any case read as true, so
                // empty text, '1' or 'x' read as false.
                return new MGenericConverter<bool>(delegate(string str)
                {
                    string value = str.ToLower(CultureInfo.InvariantCulture);
                    return (value == "y" || value == "yes" || value == "true");
                }, delegate(bool b)
                {
                    return (b == true ? "y" : "n");
                });
            }
        }

        public static IMStringConverter CleanStringConverter()
        {
            return new MGenericConverter<string>(
                (str) =>
                {
                    // Every character outside U+0020 to U+007F is removed, including tabs and
                    // accented letters, so 'café' reads as 'caf'. Empty input gives null rather
                    // than an empty string; writing passes the value back unchanged.
                    if (String.IsNullOrEmpty(str))
                        return null;
                    else
                        return Regex.Replace(str, @"[^\u0020-\u007F]", string.Empty);
                },
                (str) => str);

        }

        public static IMStringConverter DateTimeConverter
        {
            get
            {
                // Reading accepts the lengths handled by ConvertStringToDateTime; writing always
                // emits twelve characters as yyyyMMddHHmm, which reads back through the
                // twelve-character branch. Seconds are not written, so a value with 30 seconds
                // reads back with 0.
                return new MGenericValueTypeConverter<DateTime>(delegate(string str)
                {
                    return ConvertStringToDateTime(str);
                }, delegate(DateTime dateTime)
                {
                    return dateTime.ToString("yyyyMMddHHmm");
                });
            }
        }

        public static IMStringConverter DateTimeEndOfDateConverter
        {
            get
            {
                return new MGenericValueTypeConverter<DateTime>(delegate(string str)
                {
                    DateTime dateTime = ConvertStringToDateTime(str);
                    // A value that is exactly midnight is moved to 23:59:59 of the same day, so an
                    // eight-character date covers the whole day. A twelve-character value with
                    // time 0000 is moved as well, and so is the default value returned for
                    // unsupported lengths.
                    if (dateTime == dateTime.Date)
                    {
                        dateTime = dateTime.AddHours(23).AddMinutes(59).AddSeconds(59);
                    }

                    return dateTime;
                }, delegate(DateTime dateTime)
                {
                    // Seconds are dropped, so 23:59:59 is written ending in 2359 and reads back as
                    // 23:59:00; that is not midnight, so it is not moved again.
                    return dateTime.ToString("yyyyMMddHHmm");
                });
            }
        }


        /// <summary>
        /// Chooses the format by length alone: 6 is yymmdd, 8 is yyyymmdd and 12 is yyyymmddhhmm,
        /// while shorter than 6, longer than 12 or any of 7, 9, 10 and 11 return default(DateTime)
        /// without an error. Within a chosen format, a part that does not parse throws
        /// PelroVoMappingException, and so does a value the DateTime constructor rejects, such as
        /// month 13, with the constructor's message appended. A null string throws on the Length
        /// access.
        /// </summary>
        private static DateTime ConvertStringToDateTime(string dateTimeString)
        {
            if (dateTimeString.Length > 12 || dateTimeString.Length < 6)
            {
                return default(DateTime);
            }

            if (dateTimeString.Length == 6)
            {
                // format: yymmdd
                int year, month, day;
                if (int.TryParse(dateTimeString.Substring(0, 2), out year) &&
                    int.TryParse(dateTimeString.Substring(2, 2), out month) &&
                    int.TryParse(dateTimeString.Substring(4, 2), out day))
                {
                    try
                    {
                        // Two-digit years are all placed in the 2000s, so year 99 becomes 2099,
                        // never 1999.
                        return new DateTime(2000 + year, month, day);
                    }
                    catch (Exception e)
                    {
                        // The DateTime constructor's ArgumentOutOfRangeException, for example day
                        // 31 in a 30-day month, is turned into this mapping exception.
                        throw new Exceptions.PelroVoMappingException(string.Format("Unable to format string: {0} to DateTime object! ('{1}')", dateTimeString, e.Message));
                    }
                }
                else
                {
                    throw new Exceptions.PelroVoMappingException(string.Format("Unable to format string: {0} to DateTime object!", dateTimeString));
                }
            }
            else if (dateTimeString.Length == 8)
            {
                // format: yyyymmdd
                int year, month, day;
                if (int.TryParse(dateTimeString.Substring(0, 4), out year) &&
                    int.TryParse(dateTimeString.Substring(4, 2), out month) &&
                    int.TryParse(dateTimeString.Substring(6, 2), out day))
                {
                    try
                    {
                        return new DateTime(year, month, day);
                    }
                    catch (Exception e)
                    {
                        throw new Exceptions.PelroVoMappingException(string.Format("Unable to format string: {0} to DateTime object!\n('{1}')", dateTimeString, e.Message));
                    }
                }
                else
                {
                    throw new Exceptions.PelroVoMappingException(string.Format("Unable to format string: {0} to DateTime object!", dateTimeString));
                }
            }
            else if (dateTimeString.Length == 12)
            {
                // format: yyyymmddhhmm
                int year, month, day, hour, minute;
                if (int.TryParse(dateTimeString.Substring(0, 4), out year) &&
                    int.TryParse(dateTimeString.Substring(4, 2), out month) &&
                    int.TryParse(dateTimeString.Substring(6, 2), out day) &&
                    int.TryParse(dateTimeString.Substring(8, 2), out hour) &&
                    int.TryParse(dateTimeString.Substring(10, 2), out minute))
                {
                    try
                    {
                        // No accepted format carries seconds, so they are always zero.
                        return new DateTime(year, month, day, hour, minute, 0);
                    }
                    catch (Exception e)
                    {
                        throw new Exceptions.PelroVoMappingException(string.Format("Unable to format string: {0} to DateTime object!\n('{1}')", dateTimeString, e.Message));
                    }
                }
                else
                {
                    throw new Exceptions.PelroVoMappingException(string.Format("Unable to format string: {0} to DateTime object!", dateTimeString));
                }
            }
            else
            {
                return default(DateTime);
            }
        }

        public static IMStringConverter MilitaryTimeConverter
        {
            get
            {
                // Three characters are read as hmm and four as hhmm; any other length, including
                // empty, gives a zero TimeSpan. '930' and '0930' both give 9:30. The TimeSpan
                // constructor carries minutes above 59 into hours rather than rejecting them, so
                // '0175' gives 2:15.
                return new MGenericValueTypeConverter<TimeSpan>(delegate(string str)
                {
                    if (str.Length > 4 || str.Length < 3)
                        return default(TimeSpan);

                    if (str.Length == 3)
                    {
                        int hours, mins;
                        if (int.TryParse(str.Substring(0, 1), out hours) &&
                            int.TryParse(str.Substring(1, 2), out mins))
                        {
                            return new TimeSpan(hours, mins, 0);
                        }
                        else
                        {
                            throw new Exceptions.PelroVoMappingException(string.Format("Unable to format string: {0} to TimeSpan object!", str));
                        }
                    }
                    else // length = 4
                    {
                        // format: hhmm
                        int hours, mins;
                        if (int.TryParse(str.Substring(0, 2), out hours) &&
                            int.TryParse(str.Substring(2, 2), out mins))
                        {
                            return new TimeSpan(hours, mins, 0);
                        }
                        else
                        {
                            throw new Exceptions.PelroVoMappingException(string.Format("Unable to format string: {0} to TimeSpan object!", str));
                        }
                    }
                }, delegate(TimeSpan timeSpan)
                {
                    // Hours are written without padding and minutes with two digits, so 9:05 gives
                    // '905', which reads back through the three-character branch, and 14:30 gives
                    // '1430'. Only the Hours and Minutes components are written, so days and
                    // seconds are not kept.
                    return timeSpan.Hours.ToString() + timeSpan.Minutes.ToString("00");
                });
            }
        }

        public static IMStringConverter WeekDaysConverter
        {
            get
            {
                return new MGenericConverter<List<DayOfWeek>>(delegate(string str)
                {
                    return ConvertWeekOfDayString(str);

                }, delegate(List<DayOfWeek> weekDayList)
                {
                    // Digits run from 1 for Monday to 7 for Sunday, separated by commas with none
                    // after the last, so [Monday, Friday] gives '1,5' and an empty list gives an
                    // empty string. A value outside the seven named days throws.
                    string returnString = "";
                    for (int i = 0; i < weekDayList.Count; i++)
                    {
                        DayOfWeek dow = weekDayList[i];
                        switch (dow)
                        {
                            case DayOfWeek.Monday:
                                returnString += "1";
                                break;
                            case DayOfWeek.Tuesday:
                                returnString += "2";
                                break;
                            case DayOfWeek.Wednesday:
                                returnString += "3";
                                break;
                            case DayOfWeek.Thursday:
                                returnString += "4";
                                break;
                            case DayOfWeek.Friday:
                                returnString += "5";
                                break;
                            case DayOfWeek.Saturday:
                                returnString += "6";
                                break;
                            case DayOfWeek.Sunday:
                                returnString += "7";
                                break;
                            default:
                                throw new Exception("Should not happen");
                        }
                        if (i != weekDayList.Count - 1)
                        {
                            returnString += ",";
                        }
                    }
                    return returnString;
                });
            }
        }

        /// <summary>
        /// Separators are tried in order: commas, then spaces, then one day per character, each
        /// fallback used only when the previous split gave a single part and the input is longer
        /// than one character. So '1,5', '1 5' and '15' all give Monday and Friday, and '3' gives
        /// Wednesday. Parts that are not integers are skipped, 0 is skipped, values above 7 or
        /// below 0 throw ASCSVInvalidDataException, and duplicates are kept in input order. Empty
        /// input gives an empty list; null throws on Split.
        /// </summary>
        public static List<DayOfWeek> ConvertWeekOfDayString(string str)
        {
            string[] subStrings = str.Split(',');
            if (subStrings.Count() <= 1 && str.Length > 1)
            {
                subStrings = str.Split(' ');
            }
            if (subStrings.Count() <= 1 && str.Length > 1)
            {
                char[] characters = str.ToCharArray();
                subStrings = characters.Select<char, string>((c) => c.ToString()).ToArray();
            }
            List<DayOfWeek> returnList = new List<DayOfWeek>();

            foreach (string subString in subStrings)
            {
                int weekDayInt;
                // int.TryParse allows surrounding white space, so '1, 5' still yields both days.
                if (int.TryParse(subString, out weekDayInt))
                {
                    if (weekDayInt == 0)
                    {
                        continue;
                    }
                    DayOfWeek weekDay;
                    switch (weekDayInt)
                    {
                        case 1:
                            weekDay = DayOfWeek.Monday;
                            break;
                        case 2:
                            weekDay = DayOfWeek.Tuesday;
                            break;
                        case 3:
                            weekDay = DayOfWeek.Wednesday;
                            break;
                        case 4:
                            weekDay = DayOfWeek.Thursday;
                            break;
                        case 5:
                            weekDay = DayOfWeek.Friday;
                            break;
                        case 6:
                            weekDay = DayOfWeek.Saturday;
                            break;
                        case 7:
                            weekDay = DayOfWeek.Sunday;
                            break;
                        default:
                            throw new ASCSVInvalidDataException("Invalid day of week definition");
                    }
                    returnList.Add(weekDay);
                }


            }
            return returnList;

        }

        /// <summary>
        /// Reading optionally upper-cases with the current culture, splits on the separator
        /// dropping empty parts and collapses duplicates, so 'ab cd  ab' with the defaults gives
        /// {'AB','CD'}. Null or empty input gives an empty set. Writing joins in the set's
        /// enumeration order, which need not match the input order.
        /// </summary>
        public static MGenericConverter<HashSet<string>> GetStringHashSetConverter(char separator = ' ', bool convertToUpperCase = true)
        {
            return new MGenericConverter<HashSet<string>>(delegate(string str)
            {
                if (String.IsNullOrEmpty(str))
                    return new HashSet<string>();

                if (convertToUpperCase)
                    str = str.ToUpper();
                string[] fieldContentArray = str.Split(new char[] { separator }, StringSplitOptions.RemoveEmptyEntries);

                return new HashSet<string>(fieldContentArray);

            }, delegate(HashSet<string> hashSet)
            {
                return string.Join(separator.ToString(), hashSet.ToArray());
            });
        }

        /// <summary>
        /// Public method to read a csv file and map it to defined generic type.
        /// </summary>
        /// <typeparam name="T">Mapping type.</typeparam>
        /// <param name="path">Path to csv data file.</param>
        /// <param name="mapper">Used CsvMapper of the generic type, will be used to map the header field to property setter methods.</param>
        /// <param name="delimiter">Used delimiter to separate the fields in the csv sheet (Default value = ';').</param>
        /// <returns>List of specified type containing data from the csv sheet.</returns>
        public static List<T> readCsvFile<T>(string path, CsvMapper<T> mapper, char delimiter = ';', bool errorTolerant = false, bool hasHeader = true) where T : class, new()
        {
            // Rows are collected in file order; every record yields one T, even when none of its
            // fields are set.
            List<T> objList = new List<T>();


            // The first row is taken as the header unless hasHeader is false. With errorTolerant
            // set, short rows yield null fields instead of throwing.
            using (CachedCsvReader csvReader = new CachedCsvReader(new StreamReader(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)), hasHeader, delimiter))
            {
                // A repeated header name gets its column index appended, so a second 'Name' at
                // index 3 becomes 'Name_3' and each column keeps a distinct name.
                csvReader.DuplicateHeaderEncountered += delegate(object s, DuplicateHeaderEventArgs e)
                {
                    e.HeaderName = string.Format("{0}_{1}", e.HeaderName, e.Index);
                };
                if (errorTolerant)
                {
                    csvReader.MissingFieldAction = MissingFieldAction.ReplaceByNull;
                }

                // This try covers reading only; the file is opened in the using expression above,
                // so errors from opening it propagate as thrown.
                try
                {
                    while (csvReader.ReadNextRecord())
                    {
                        try
                        {
                            T t = new T();

                            // Indexes come from the mapper for every row and are applied in
                            // ascending order. An index at or beyond the row's FieldCount is
                            // skipped, leaving that property at its constructor value.
                            foreach (int i in mapper.GetMappedIndexes().OrderBy(i => i))
                            {
                                try
                                {
                                    if (i < csvReader.FieldCount)
                                    {
                                        var field = csvReader[i];
                                        // With errorTolerant, missing fields come back as null;
                                        // they are passed on as empty strings so converters that
                                        // call string methods on their input keep working.
                                        if (field == null)
                                            field = "";
                                        MethodInfo setter = mapper.GetSetterMethod(i);
                                        if (mapper.shouldUseConverter(i))
                                        {
                                            object result = mapper.GetConverter(i).Convert(field);

                                            // A converter returning null, such as
                                            // NullableIntConverter on 'abc', leaves the property
                                            // at its current value unless
                                            // AllowOverwriteWithNullValues is set.
                                            if (result != null || mapper.AllowOverwriteWithNullValues)
                                            {
                                                setter.Invoke(t, new object[] { result });
                                            }
                                        }
                                        else
                                        {
                                            // Without a converter the raw string goes to the
                                            // setter, so the mapped property has to accept a
                                            // string.
                                            setter.Invoke(t, new object[] { field });
                                        }
                                    }
                                }
                                catch (ASCSVParsingException)
                                {
                                    // With errorTolerant, an ASCSVParsingException from one field
                                    // skips only that field; the row is still added.
                                    if (!errorTolerant)
                                    {
                                        throw;
                                    }
                                }
                                catch (TargetInvocationException trex)
                                {
                                    // Reflection wraps exceptions thrown inside a setter in
                                    // TargetInvocationException; the helper rethrows them as
                                    // PelroVoMappingException naming the property.
                                    throwTargetInvocationException(mapper, i, trex);
                                }
                            }

                            objList.Add(t);
                        }
                        catch (System.MissingMethodException e)
                        {
                            // Any MissingMethodException raised while building a row is reported
                            // as a missing constructor of T.
                            string message = String.Format(ErrorStrings.ERROR_MISSING_CONSTRUCTOR, typeof(T));
                            throw new Exceptions.PelroVoMappingException(e, message);
                        }
                    }
                }
                catch (ArgumentException argex)
                {
                    // An ArgumentException that escapes the per-field handlers, from the reader or
                    // from a converter, is reported as a malformed file.
                    throw new Exceptions.ASCSVMalformedFileException(argex);
                }
                catch (MissingFieldCsvException mfex)
                {
                    string message = "???";
                    // The message names the file only when path is non-empty.
                    if (!String.IsNullOrEmpty(path))
                    {
                        message = String.Format("Error about csv: {0}", path);
                    }
                    throw new Exceptions.ASCSVMalformedFileException(mfex, message);
                }
                catch (IOException e)
                {
                    string message = String.Format(ErrorStrings.ERROR_IO_EXCEPTION_occurred_DURING_READ, path);
                    throw new Exceptions.ASCSVFileAccessException(e, message);
                }
            }

            return objList;
        }

        /// <summary>
        /// Always throws; the property mapped at the index is looked up only to name it in the
        /// message, and the original exception is kept as the inner exception.
        /// </summary>
        private static void throwTargetInvocationException<T>(CsvMapper<T> mapper, int index, TargetInvocationException ex) where T : class, new()
        {
            PropertyInfo propertyInfo = mapper.GetProropertyInfo(index);
            string message = string.Format(ErrorStrings.ERR_EXCEPTION_THROW_FROM_MAPPED_PROPERTY, propertyInfo.Name);
            throw new PelroVoMappingException(ex, message);
        }

        public static void createCsvFile<T>(string path, CsvMapper<T> mapper, T obj, char delimiter = ';') where T : class, new()
        {
            // The single object goes through the list overload, so the file holds the header and
            // one row.
            createCsvFile(path, mapper, new List<T>() { obj }, delimiter);
        }

        public static void createCsvFile<T>(string path, CsvMapper<T> mapper, List<T> objList, char delimiter = ';') where T : class, new()
        {
            // Header positions run from 0 to the mapper's highest defined index, so unmapped
            // positions still get an empty header cell.
            int maxIndex = mapper.getMaxDefinedIndex();


            // FileMode.Create replaces any existing file at path.
            using (StreamWriter sw = new StreamWriter(new FileStream(path, FileMode.Create)))
            {
                //write csv header
                for (int i = 0; i <= maxIndex; i++)
                {
                    var header = mapper.getHeader(i);
                    //If header field is null, just add the delimiter char
                    if (header != null)
                    {
                        sw.Write(header);
                    }
                    // Each header cell, empty or not, is followed by the delimiter, so headers A,
                    // none and C at indexes 0 to 2 give 'A;;C;'. No line break is written here;
                    // writeObjects starts each row with one.
                    sw.Write(delimiter);
                }

                writeObjects(mapper, objList, delimiter, sw);
            }
        }

        public static void appendToCsvFile<T>(string path, CsvMapper<T> mapper, T obj, char delimiter = ';') where T : class, new()
        {
            appendToCsvFile(path, mapper, new List<T>() { obj }, delimiter);
        }

        public static void appendToCsvFile<T>(string path, CsvMapper<T> mapper, List<T> objList, char delimiter = ';') where T : class, new()
        {
            // The existing file must start with a header row, whose field count decides whether
            // the mapper fits.
            int columnCountInCSV = 0;
            // The column count is read with the given delimiter.
            using (CachedCsvReader reader = new CachedCsvReader(new StreamReader(new FileStream(path, FileMode.Open)), true, delimiter))
            {
                columnCountInCSV = reader.FieldCount;
            }

            // The mapper is accepted when its highest index is below the existing field count.
            // Data is then appended without checking the header names.
            if (mapper.getMaxDefinedIndex() >= columnCountInCSV)
            {
                // For a header of 5 fields, highest indexes 0 to 4 are accepted and 5 throws.
                throw new PelroVoMappingException(string.Format(ErrorStrings.ERR_TOO_MANY_MAPPED_FIELS_FOR_APPEND, mapper.getMaxDefinedIndex(), columnCountInCSV));
            }

            // Appending relies on writeObjects starting each row with a line break, so new rows
            // follow the last line written by createCsvFile, which ends without one.
            using (StreamWriter sw = new StreamWriter(path, true))
            {
                writeObjects(mapper, objList, delimiter, sw);
            }

        }

        /// <summary>
        /// Writes one line per object, reading each mapped property through its getter by
        /// reflection; null values give an empty field. With mapped indexes 0 and 2 and values x
        /// and z, it writes 'x;', one padding delimiter for index 1, then 'z;', giving 'x;;z;',
        /// which lines up with the header 'A;;C;'.
        /// </summary>
        private static void writeObjects<T>(CsvMapper<T> mapper, List<T> objList, char delimiter, StreamWriter writer) where T : class, new()
        {
            //write data objects
            foreach (T t in objList)
            {
                // Each row starts with a line break rather than ending with one, so the file has
                // no trailing line break.
                writer.WriteLine();

                int[] mappedIndexes = mapper.GetMappedIndexes().OrderBy(x => x).ToArray();
                // Values are written in ascending index order, and unmapped positions are padded
                // with empty fields, so columns line up with the header.
                int nextColumn = 0;
                for (int i = 0; i < mappedIndexes.Count(); i++)
                {
                    try
                    {
                        // nextColumn is one past the last index written; this loop writes one
                        // delimiter per skipped index.
                        for (; nextColumn < mappedIndexes[i]; nextColumn++)
                            writer.Write(delimiter);
                        nextColumn = mappedIndexes[i] + 1;
                        MethodInfo getter = mapper.GetGetterMethod(mappedIndexes[i]);
                        object result = getter.Invoke(t, null);

                        if (result != null)
                        {
                            // The converter's ConvertBack is used when the mapper marks the index
                            // for conversion; otherwise ToString is used, which follows the
                            // current culture for numbers and dates.
                            string resultString = mapper.shouldUseConverter(mappedIndexes[i]) ? mapper.GetConverter(mappedIndexes[i]).ConvertBack(result) : result.ToString();

                            // Every value is followed by the delimiter and written through the
                            // column's converter where it has one. Values containing the
                            // delimiter or a line break are quoted.
                            if (resultString != null && resultString.IndexOfAny(new[] { delimiter, '\r', '\n' }) >= 0)
                                resultString = "\"" + resultString.Replace("\"", "\"\"") + "\"";
                            // With ';' as delimiter, 'a;b' is written as "a;b" in quotes, and any
                            // quote inside such a value is doubled.
                            writer.Write(resultString + delimiter);
                        }
                        else
                        {
                            writer.Write(delimiter);
                        }
                    }
                    catch (TargetInvocationException trex)
                    {
                        // An exception from a getter surfaces as PelroVoMappingException naming
                        // the property at this index.
                        throwTargetInvocationException(mapper, mappedIndexes[i], trex);
                    }
                    catch (IOException e)
                    {
                        // An IOException while writing is reported with a fixed message that does
                        // not include the path.
                        string message = ErrorStrings.ERROR_IO_EXCEPTION_occurred_DURING_WRITE;
                        throw new Exceptions.ASCSVFileAccessException(e, message);
                    }
                }
            }

        }

        /// <summary>
        /// The mapper's header count becomes the required column count, and the first problem found
        /// by CheckForValidCSVData surfaces as its exception; the classification set by the check
        /// is not returned here.
        /// </summary>
        public static void IntegrityCheck<T>(string csvPath, string cscPath, string templatePath, CsvMapper<T> mapper) where T : class, new()
        {
            string[] headers = mapper.GetHeaders();
            CSVIntegrityEnum result = CSVIntegrityEnum.NoErrors;
            CheckForValidCSVData(csvPath, cscPath, headers.Length, out result);
        }

        /// <summary>
        /// Every exception becomes a returned result: success gives NoErrors with no message, and
        /// any failure gives a result carrying the exception's message.
        /// </summary>
        public static CSVIntegrityResult CheckForValidCSVData(string csvPath, string cscPath, int columnCount)
        {
            CSVIntegrityEnum result = CSVIntegrityEnum.NoErrors;
            try
            {
                CheckForValidCSVData(csvPath, cscPath, columnCount, out result);
                CSVIntegrityResult returnValue = new CSVIntegrityResult()
                {
                    Severity = CSVIntegrityEnum.NoErrors
                };

                return returnValue;
            }
            catch (Exception exc)
            {
                // checkResult is assigned before each throw, so the severity here is the one found
                // at the point of failure. Exceptions from other sources, such as a missing .csc
                // file, are reported as ErrorsManualRepairable.
                CSVIntegrityResult returnValue = new CSVIntegrityResult()
                {
                    Severity = result == CSVIntegrityEnum.NoErrors ? CSVIntegrityEnum.ErrorsManualRepairable : result,
                    Message = exc.Message
                };

                return returnValue;
            }            
        }

        /// <summary>
        /// Checks run in a fixed order and stop at the first failing step: the CSV file exists, the
        /// first line at cscPath is non-empty, the CSV header is non-empty, both headers have at
        /// least numberOfColumns fields, and the first data row has enough fields. Each of these
        /// failures is ErrorsAutoRepairable. Later rows are all scanned before anything is
        /// reported. A column count of zero skips every check.
        /// </summary>
        public static void CheckForValidCSVData(string csvPath, string cscPath, int numberOfColumns, out CSVIntegrityEnum checkResult)
        {
            checkResult = CSVIntegrityEnum.NoErrors;
            if (numberOfColumns == 0) return;

            if (!File.Exists(csvPath))
            {
                checkResult = CSVIntegrityEnum.ErrorsAutoRepairable;
                throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSV_FILE_MISSING, csvPath));
            }

            List<string> csvLines = new List<string>();
            string[] cscHeaderColumns;
            using (StreamReader cscSreamReader = new StreamReader(cscPath))
            {
                string cscLine = cscSreamReader.ReadLine();
                if (string.IsNullOrEmpty(cscLine))
                {
                    checkResult = CSVIntegrityEnum.ErrorsAutoRepairable;
                    throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSC_HEADER_MISSING, cscPath));
                }
                // Here the separator is always ';', whatever delimiter the read and write methods
                // were given.
                cscHeaderColumns = cscLine.Split(';');
            }

            using (StreamReader csvSreamReader = new StreamReader(csvPath))
            {
                // Header
                csvLines.Add(csvSreamReader.ReadLine());
                if (string.IsNullOrEmpty(csvLines[0]))
                {
                    checkResult = CSVIntegrityEnum.ErrorsAutoRepairable;
                    throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSV_HEADER_MISSING, csvPath));
                }
                if (cscHeaderColumns.Length < numberOfColumns)
                {
                    checkResult = CSVIntegrityEnum.ErrorsAutoRepairable;
                    throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSC_HEADER_MISSING, cscPath));
                }
                string[] csvHeaderColumn = csvLines[0].Split(new char[] { ';' });
                if (csvHeaderColumn.Length < numberOfColumns)
                {
                    checkResult = CSVIntegrityEnum.ErrorsAutoRepairable;
                    throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSV_HEADER_MISSING, csvPath));
                }

                // Second line
                string csvLine = csvSreamReader.ReadLine();
                // A file holding only a header passes this step.
                if (csvLine is string)
                {
                    string[] csvDataColumn = csvLine.Split(new char[] { ';' });
                    // An empty second line splits into one field, so it fails here whenever more
                    // than one column is required, unlike later empty lines, which are collected
                    // separately.
                    if (csvDataColumn.Length < numberOfColumns)
                    {
                        checkResult = CSVIntegrityEnum.ErrorsAutoRepairable;
                        throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSV_FIELD_MISSING, csvPath, 2));
                    }
                }

                // Other lines
                List<int> errorLines = new List<int>();
                List<int> emptyLines = new List<int>();
                int lineNumber = 2;
                while ((csvLine = csvSreamReader.ReadLine()) is string)
                {
                    lineNumber++;
                    if (string.IsNullOrEmpty(csvLine))
                    {
                        emptyLines.Add(lineNumber);
                        continue;
                    }

                    string[] csvDataColumn = csvLine.Split(new char[] { ';' });
                    // A row is short when it has too few fields or fewer characters than the
                    // column count; with 4 columns, ';;;' has 4 fields but only 3 characters and
                    // is listed.
                    if (csvDataColumn.Length < numberOfColumns || csvLine.Length < numberOfColumns)
                    {
                        errorLines.Add(lineNumber);
                    }
                }

                // Short rows are reported before empty ones and make the result
                // ErrorsManualRepairable; empty lines alone give ErrorsAutoRepairable. Line
                // numbers are joined as, for example, '3, 7'.
                if (errorLines.Any())
                {
                    string errorLinesString = string.Join(", ", errorLines);

                    checkResult = CSVIntegrityEnum.ErrorsManualRepairable;
                    throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSV_COLUMN_INCONSISTENT, csvPath, errorLinesString));
                }

                if (emptyLines.Any())
                {
                    string emptyLinesString = string.Join(", ", emptyLines);

                    checkResult = CSVIntegrityEnum.ErrorsAutoRepairable;
                    throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSV_FIELD_MISSING, csvPath, emptyLinesString));
                }
            }
        }

        /// <summary>
        /// Uses the mapper's header count as the column count; the log text from the repair step is
        /// not returned.
        /// </summary>
        public static void IntegrityRepairing<T>(string csvPath, string cscPath, string templatePath, CsvMapper<T> mapper) where T : class, new()
        {
            CreateFileIfNotExists(csvPath, templatePath);

            string[] headers = mapper.GetHeaders();
            CreateNonExistentColumnsAndRemoveEmptyLines(csvPath, cscPath, headers.Length);
        }

        public static string IntegrityRepairing(string csvPath, string cscPath, string templatePath, int numberOfColumns)
        {
            string logInformation = "";
            // The log mentions creation only when the CSV file was missing before this call.
            if (!File.Exists(csvPath))
            {
                logInformation = string.Format("  Create: {0}", csvPath);
                CreateFileIfNotExists(csvPath, templatePath);
            }

            string csvInformation = CreateNonExistentColumnsAndRemoveEmptyLines(csvPath, cscPath, numberOfColumns);
            // The create and modify entries are joined with a line break only when both are
            // non-empty.
            logInformation += string.Format("{0}{1}", (!string.IsNullOrEmpty(logInformation) && !string.IsNullOrEmpty(csvInformation) ? "\n" : ""), csvInformation);
            return logInformation;
        }

        /// <summary>
        /// Every failure, including a missing template, is wrapped in PelroVoException. The
        /// existing file is never overwritten.
        /// </summary>
        private static bool CreateFileIfNotExists(string fileName, string templateFileName)
        {
            try
            {
                if (File.Exists(fileName))
                {
                    return true;
                }

                if (!File.Exists(templateFileName))
                {
                    throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_TEMPLATE_FILE_MISSING, templateFileName, fileName));
                }

                File.Copy(templateFileName, fileName);
                return true;
            }
            catch (Exception exception)
            {
                // The missing-template exception thrown above is caught here as well and becomes
                // the inner exception of a new PelroVoException.
                throw new Exceptions.PelroVoException(exception);
            }
        }

        /// <summary>
        /// Reads the whole CSV file into memory, fixes it line by line and rewrites it only when
        /// something changed, returning a '  Modify: path' log entry in that case and an empty
        /// string otherwise. A missing CSV file, an empty csc header, an empty CSV header or a csc
        /// header with too few columns throws without any repair.
        /// </summary>
        private static string CreateNonExistentColumnsAndRemoveEmptyLines(string csvPath, string cscPath, int numberOfColumns)
        {
            string returnValue = "";
            if (numberOfColumns == 0) return returnValue;

            if (!File.Exists(csvPath))
            {
                throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSV_FILE_MISSING, csvPath));
            }

            List<string> csvLines = new List<string>();
            string[] cscHeaderColumns;
            using (StreamReader cscStreamReader = new StreamReader(cscPath))
            {
                string cscLine = cscStreamReader.ReadLine();
                if (string.IsNullOrEmpty(cscLine)) throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSC_HEADER_MISSING, cscPath));
                cscHeaderColumns = cscLine.Split(new char[] { ';' });
            }

            bool dataHasToBeFixed = false;

            using (StreamReader csvStreamReader = new StreamReader(csvPath))
            {
                // Header
                csvLines.Add(csvStreamReader.ReadLine());
                if (string.IsNullOrEmpty(csvLines[0]))
                {
                    throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSV_HEADER_MISSING, csvPath));
                }

                if (cscHeaderColumns.Length < numberOfColumns) throw new Exceptions.PelroVoException(string.Format(ErrorStrings.ERROR_CSC_HEADER_MISSING, cscPath));
                string[] csvHeaderColumn = csvLines[0].Split(new char[] { ';' });
                if (csvHeaderColumn.Length < numberOfColumns)
                {
                    // A header with too few fields is replaced entirely by the csc header, not
                    // padded, so csc columns A, B and C give the header 'A;B;C' whatever the old
                    // header held.
                    csvLines[0] = fixLine("", cscHeaderColumns, true);
                    dataHasToBeFixed = true;
                }

                // Other lines
                string csvLine;
                while ((csvLine = csvStreamReader.ReadLine()) is string)
                {
                    if (string.IsNullOrEmpty(csvLine))
                    {
                        // Empty lines are left out of csvLines and force a rewrite, which removes
                        // them.
                        dataHasToBeFixed = true;
                        continue;
                    }

                    string[] tmpCsvLine = csvLine.Split(new char[] { ';' });
                    // Rows with fewer than numberOfColumns fields are padded with ';' up to the
                    // csc column count, which may exceed numberOfColumns; 'x;y' with four csc
                    // columns becomes 'x;y;;'.
                    if (tmpCsvLine.Length < numberOfColumns)
                    {
                        csvLine = fixLine(csvLine, cscHeaderColumns, false);
                        dataHasToBeFixed = true;
                    }

                    // A row with fewer characters than csc columns also forces a rewrite, even
                    // with enough fields; ';;;' with four csc columns has three characters, so it
                    // sets the flag and is then dropped below.
                    if (!dataHasToBeFixed && csvLine.Length < cscHeaderColumns.Length)
                    {
                        dataHasToBeFixed = true;
                    }

                    // Only rows with content besides separators are kept; empty rows were skipped
                    // above, and a row of separators only (e.g. ";;;" with 4 columns) is dropped
                    // from the rewritten file.
                    if (!string.IsNullOrEmpty(csvLine) && csvLine.Trim(';').Length > 0)
                    {
                        csvLines.Add(csvLine);
                    }
                }
                csvStreamReader.Close();
            }

            // Nothing is written unless a change was found, so separator-only rows stay in place
            // when no other change triggers a rewrite.
            if (dataHasToBeFixed && csvLines.Count > 0)
            {
                returnValue += string.Format("{0}  Modify: {1}", (!string.IsNullOrEmpty(returnValue) ? "\n" : ""), csvPath);
                // The previous content is first copied to '<csvPath>.old', replacing any earlier
                // backup.
                File.Copy(csvPath, string.Format("{0}.{1}", csvPath, "old"), true);
                using (StreamWriter csvStreamWriter = new StreamWriter(csvPath, false))
                {
                    foreach (string line in csvLines)
                    {
                        // WriteLine ends every line, the last included, with a line break.
                        csvStreamWriter.WriteLine(line);
                    }
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Pads a line with ';' until it has as many fields as columnNames; a line that already has
        /// enough is returned unchanged. For a header, the missing names are filled in, so an empty
        /// line with names A, B and C gives 'A;B;C'. For data only separators are added, so 'x'
        /// with three names gives 'x;;'.
        /// </summary>
        private static string fixLine(string line, string[] columnNames, bool header = false)
        {
            string[] csvDataColumn = new string[0];
            if (!string.IsNullOrEmpty(line))
                csvDataColumn = line.Split(new char[] { ';' });
            if (csvDataColumn.Length >= columnNames.Length)
                return line;
            StringBuilder sb = new StringBuilder(line);
            for (int i = csvDataColumn.Length; i < columnNames.Length; i++)
            {
                // No separator goes before index 0, so a line built from empty text does not start
                // with ';'.
                if (i > 0)
                    sb.Append(';');
                if (header)
                    sb.Append(columnNames[i]);
            }
            return sb.ToString();
        }


    }
}
