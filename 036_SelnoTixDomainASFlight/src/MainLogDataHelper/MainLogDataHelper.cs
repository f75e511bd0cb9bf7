/*
 * Edits main-log text by finding marker codes and splicing new text in their place, then returns
 * the changed string. Three kinds of marker are handled: star codes overwritten by fixed-width
 * values, single at-at codes rewritten as a whole "code value" line, and at-at sections bounded by
 * a begin code and an end code. Every search ignores case and counts a hit only when
 * IsMatchTheEndOfWord sees a space, a newline or '*' right after it. A missing at-at code or
 * section is inserted before the last "<\MAINLOG>" marker, and each operation reports what it
 * found through MainLogDataHelperWorkLog entries.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.MainLogDataHelper
{
    public class MainLogDataHelper : IMainLogDataHelper
    {
        /// <summary>
        /// Replace mode: a value longer than the star code overwrites the text after the code
        /// instead of pushing that text to the right.
        /// </summary>
        public string ReplaceStarCodeWithValue(string logData, string starCode, string value, int valueLength, bool alignRight, out MainLogDataHelperWorkLog workLog)
        {
            return AddOrReplaceStarCodeWithValue(false, logData, starCode, value, valueLength, alignRight, out workLog);
        }

        /// <summary>
        /// Adds or replaces the specified starCode (e.g. '**OEI**' and '**NUD**') in the flightLog with the specified string value
        /// </summary>
        /// <param name="add"> If true the starcode value is possible written to a location that already has data, and additional
        /// padding is computed. If false, the starcode value will replace the exact amount of data indicated in the star code and
        /// will align the value based on the align parameter. </param>
        /// <param name="starCode">Star code, including any padding to indicate the value location and size</param>
        /// <param name="value">Value to insert</param>
        /// <param name="alignRight">True if the value should be right aligned, false value should be left aligned</param>
        public string AddOrReplaceStarCodeWithValue(bool add, string logData, string starCode, string value, int valueLength, bool alignRight, out MainLogDataHelperWorkLog workLog)
        {
            // The width is settled once before the loop, so every occurrence gets the same text; a
            // valueLength of 0 leaves the value unchanged.
            var finalizedValue = SetFixedLengthOfString(value, valueLength, alignRight);

            var finalData = string.Copy(logData);
            var occurrences = 0;

            // The count starts at zero here and is set once the scan has finished.
            workLog = new MainLogDataHelperWorkLog()
            {
                CodeName = starCode,
                CodeOccurrencesInSource = occurrences,
                RawCodeValue = value,
                FinalizedCodeValue = finalizedValue
            };

            int searchIndex = 0;
            while ((searchIndex = finalData.IndexOf(starCode, searchIndex, StringComparison.InvariantCultureIgnoreCase)) >= 0)
            {
                // A match only counts if a space, a newline or '*' follows it, so a code that is a
                // prefix of a longer code is skipped.
                if (IsMatchTheEndOfWord(finalData, searchIndex + starCode.Length))
                {
                    occurrences++;

                    // This always equals starCode.Length, the span that the code itself occupies
                    // in the text.
                    var replaceLength = searchIndex + starCode.Length - searchIndex;

                    // Example: code "**OEI**" (7 chars) and a finalized value of 9 chars in
                    // replace mode: 9 characters are removed from the match, so the code and the
                    // two characters after it give way to the value, including the space that made
                    // it a match, and the line keeps its length. In add mode only the 7 code
                    // characters go and the rest of the line shifts right by 2. A value shorter
                    // than the code shifts the following text left.
                    if(finalizedValue.Length > replaceLength && !add)
                    {
                        // Math.Min keeps the removal from running past the end of the text when
                        // the match sits near the end.
                        replaceLength = Math.Min(finalizedValue.Length, finalData.Length - searchIndex);
                    }

                    finalData = finalData.Remove(searchIndex, replaceLength);
                    finalData = finalData.Insert(searchIndex, finalizedValue);
                }

                // The next search starts one character after the match position, which is inside
                // the value that was just inserted.
                searchIndex++;
            }

            workLog.CodeOccurrencesInSource = occurrences;

            return finalData;
        }

        /// <summary>
        /// Each valid occurrence is rewritten from the code to the end of its line. When there is
        /// none, the pair is appended before the "&lt;\MAINLOG&gt;" marker.
        /// </summary>
        public string AddOrReplaceSingleAtAtCodeValue(string logData, string atAtCode, string value, out MainLogDataHelperWorkLog workLog)
        {
            var finalData = string.Copy(logData);

            // Each matched line becomes exactly "code value" followed by Environment.NewLine. The
            // casing of the code in the text is replaced by the casing of atAtCode.
            var codeValuePair = atAtCode + " " + value + Environment.NewLine;
            var occurrences = 0;

            workLog = new MainLogDataHelperWorkLog()
            {
                CodeName = atAtCode,
                RawCodeValue = value,
                CodeOccurrencesInSource = occurrences
            };

            int searchIndex = 0;
            while ((searchIndex = finalData.IndexOf(atAtCode, searchIndex, StringComparison.InvariantCultureIgnoreCase)) >= 0)
            {
                // The word-end check runs on finalData, the same text the indices come from.
                if (IsMatchTheEndOfWord(finalData, searchIndex + atAtCode.Length))
                {
                    occurrences++;

                    // If there is no '\n' after the match, the rest of the text is replaced.
                    var lineEndIndex = finalData.IndexOf("\n", searchIndex, StringComparison.CurrentCultureIgnoreCase);
                    // Example: in "@@FOO old\nrest" with code "@@FOO", the '\n' is at index 9, so
                    // the 10 characters "@@FOO old\n" are replaced and "rest" stays on the
                    // following line.
                    var replaceLength = (lineEndIndex >= 0 ? lineEndIndex + 1 : finalData.Length) - searchIndex;
                    var replacedValue = finalData.Substring(searchIndex, replaceLength);

                    finalData = finalData.Remove(searchIndex, replaceLength);
                    finalData = finalData.Insert(searchIndex, codeValuePair);

                    // Only text beyond the code itself counts as an overwritten value, so a line
                    // holding just the code leaves no remark. In the example above, the untrimmed
                    // remainder " old\n" is appended, and remarks from several lines pile up in
                    // one string.
                    if (replacedValue.Trim().Length > atAtCode.Length)
                    {
                        workLog.RemarkType = EMainLogDataHelperRemarkType.ValuesOverwritten;
                        var replacedValueAtAtCode = replacedValue.Substring(atAtCode.Length, replacedValue.Length - atAtCode.Length);
                        workLog.Remark += "replaced value:" + replacedValueAtAtCode; 
                    }
                }

                // Starting one past the match keeps the freshly inserted code from being matched
                // again at the same spot.
                searchIndex++;
            }

            workLog.CodeOccurrencesInSource = occurrences;

            // FoundMultipleOccurrences replaces any ValuesOverwritten remark set inside the loop,
            // but every occurrence has still been rewritten.
            if (occurrences > 1)
            {
                workLog.RemarkType = EMainLogDataHelperRemarkType.FoundMultipleOccurrences;
            }
            else if(occurrences == 0)
            {
                // The text must contain the marker; otherwise LastIndexOf yields -1 and
                // string.Insert throws ArgumentOutOfRangeException.
                var lastIndexOfMainlog = GetLastIndexOfMainlog(finalData);
                finalData = finalData.Insert(lastIndexOfMainlog, codeValuePair);
                workLog.RemarkType = EMainLogDataHelperRemarkType.CodeNotFound;
            }

            return finalData;
        }

        /// <summary>
        /// Expects to find one start code and one end code and extracts the data between to be passed back
        /// as a string array section.
        /// Return string array is expected to have the form:
        /// {
        ///     [0] = beginCode,
        ///     [1] = information between beginCode and endCode,
        ///     [2] = endCode
        /// }
        /// </summary>
        /// <param name="beginCode">Starting code for this section; example: "@@STARTDETAILSOFEDTO"</param>
        /// <param name="endCode">Ending code for this section; example: "ENDDETAILSOFEDTO@@"</param>
        /// <param name="workLogs">logging of important occurrences</param>
        public string[] GetAtAtCodeSectionContent(ref string text, string beginCode, string endCode, out List<MainLogDataHelperWorkLog> workLogs)
        {
            // Only the case with exactly one of each code fills result[1]; every other case leaves
            // it null. The text is changed only when one code is present and the other is absent.
            workLogs = new List<MainLogDataHelperWorkLog>();

            var result = new string[3];
            result[0] = beginCode;
            result[2] = endCode;

            var beginCodeOccurrences = OccurrencesInString(text, beginCode);
            var endCodeOccurrences = OccurrencesInString(text, endCode);

            // Every branch adds one entry per code, begin first and end second.
            // AddOrReplaceAtAtCodeSection decides from these remark types whether a section
            // exists.
            if(beginCodeOccurrences == 1 && endCodeOccurrences == 1)
            {
                // The begin code must come before the end code. If the end code comes first, the
                // computed length is negative and Substring throws ArgumentOutOfRangeException.
                var beginCodeIndex = GetIndexForInsertingCodes(text, beginCode) + beginCode.Length;
                var endCodeIndex = GetIndexForInsertingCodes(text, endCode);

                result[1] = text.Substring(beginCodeIndex, endCodeIndex - beginCodeIndex);
                result[1] = result[1].Trim();

                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = beginCode,
                    CodeOccurrencesInSource = beginCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.ExistingValueFound
                });

                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = endCode,
                    CodeOccurrencesInSource = endCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.ExistingValueFound
                });
            }
            else if (beginCodeOccurrences == 0 && endCodeOccurrences == 0)
            {
                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = beginCode,
                    CodeOccurrencesInSource = beginCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.CodeNotFound
                });

                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = endCode,
                    CodeOccurrencesInSource = endCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.CodeNotFound
                });
            }
            else if (beginCodeOccurrences == 0 && endCodeOccurrences > 0)
            {
                // An end code with no begin code is stripped from the text. Matching follows the
                // same rule as the counting.
                text = RemoveCodeOccurrences(text, endCode);

                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = beginCode,
                    CodeOccurrencesInSource = beginCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.CodeNotFound
                });

                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = endCode,
                    CodeOccurrencesInSource = endCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.OrphanRemoved
                });
            }
            else if (beginCodeOccurrences > 0 && endCodeOccurrences == 0)
            {
                // Every valid occurrence of the begin code is removed, with the same word-end rule
                // used by the count.
                text = RemoveCodeOccurrences(text, beginCode);

                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = beginCode,
                    CodeOccurrencesInSource = beginCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.OrphanRemoved
                });

                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = endCode,
                    CodeOccurrencesInSource = endCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.CodeNotFound
                });
            }
            else
            {
                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = beginCode,
                    CodeOccurrencesInSource = beginCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.FoundMultipleOccurrences
                });

                workLogs.Add(new MainLogDataHelperWorkLog()
                {
                    CodeName = endCode,
                    CodeOccurrencesInSource = endCodeOccurrences,
                    RemarkType = EMainLogDataHelperRemarkType.FoundMultipleOccurrences
                });
            }

            return result;
        }

        /// <summary>
        /// Counts the codes the same way as GetAtAtCodeSectionContent, but also cuts one
        /// well-formed section, codes included, out of the text. The work logs carry only names and
        /// counts, with no remark type.
        /// </summary>
        public string[] ExtractAtAtCodeSectionContent(ref string text, string beginCode, string endCode, out List<MainLogDataHelperWorkLog> workLogs)
        {
            workLogs = new List<MainLogDataHelperWorkLog>();

            var result = new string[3];
            result[0] = beginCode;
            result[2] = endCode;

            var beginCodeOccurrences = OccurrencesInString(text, beginCode);
            var endCodeOccurrences = OccurrencesInString(text, endCode);

            workLogs.Add(new MainLogDataHelperWorkLog()
            {
                CodeName = beginCode,
                CodeOccurrencesInSource = beginCodeOccurrences,
            });

            workLogs.Add(new MainLogDataHelperWorkLog()
            {
                CodeName = endCode,
                CodeOccurrencesInSource = endCodeOccurrences,
            });

            if (beginCodeOccurrences == 1 && endCodeOccurrences == 1)
            {
                var beginCodeIndex = GetIndexForInsertingCodes(text, beginCode) + beginCode.Length;
                // Example: for "@@B a E@@ rest" with codes "@@B" and "E@@", the body starts at 3,
                // the end code at 6 and its end at 9; result[1] becomes "a" and the text becomes "
                // rest".
                var beginCodeFullIndex = beginCodeIndex - beginCode.Length;
                var endCodeIndex = GetIndexForInsertingCodes(text, endCode);
                var endCodeFullIndex = endCodeIndex + endCode.Length;

                result[1] = text.Substring(beginCodeIndex, endCodeIndex - beginCodeIndex);
                result[1] = result[1].Trim();

                text = text.Remove(beginCodeFullIndex, endCodeFullIndex - beginCodeFullIndex);
            }
            else if (beginCodeOccurrences == 0 && endCodeOccurrences > 0)
            {
                text = RemoveCodeOccurrences(text, endCode);
            }
            else if (beginCodeOccurrences > 0 && endCodeOccurrences == 0)
            {
                text = RemoveCodeOccurrences(text, beginCode);
            }

            return result;
        }

        /// <summary>
        /// GetAtAtCodeSectionContent is called for its side effects: it strips orphan codes from
        /// the text, and its work logs show whether a section is already present.
        /// </summary>
        public string AddOrReplaceAtAtCodeSection(string text, string[] content, out List<MainLogDataHelperWorkLog> workLogs)
        {
            workLogs = new List<MainLogDataHelperWorkLog>();

            var sectionAsString = SectionArrayToString(content);

            GetAtAtCodeSectionContent(ref text, content.First(), content.Last(), out workLogs);

            // A missing or half-present section counts as absent. Any orphan code is gone by now,
            // and the whole new section is appended before the marker.
            if (!DoesSectionExist(workLogs))
            {
                var lastIndexOfMainlog = GetLastIndexOfMainlog(text);
                text = text.Insert(lastIndexOfMainlog, sectionAsString + Environment.NewLine);
                return text;
            }

            // When there are several sections, the span from the first valid begin code to the end
            // of the first valid end code is replaced, and later sections are kept.
            var index = GetIndexForInsertingCodes(text, content.First());
            var endingIndex = GetIndexForInsertingCodes(text, content.Last()) + content.Last().Length;
            text = text.Remove(index, endingIndex - index);
            text = text.Insert(index, sectionAsString);

            return text;
        }

        public string SectionArrayToString(string[] content)
        {
            return string.Join(Environment.NewLine, content) ?? "";
        }

        /// <summary>
        /// Returns the start of the first occurrence followed by a space, a newline or '*'. A blank
        /// code, or no such occurrence, falls back to the index of the last "&lt;\MAINLOG&gt;"
        /// marker, which is -1 when that marker is absent.
        /// </summary>
        public int GetIndexForInsertingCodes(string source, string valueToMatch)
        {
            if (!string.IsNullOrWhiteSpace(valueToMatch))
            {
                int searchIndex = 0;
                while ((searchIndex = source.IndexOf(valueToMatch, searchIndex, StringComparison.InvariantCultureIgnoreCase)) >= 0)
                {
                    if (IsMatchTheEndOfWord(source, searchIndex + valueToMatch.Length))
                    {
                        return searchIndex;
                    }

                    searchIndex++;
                }
            }

            return GetLastIndexOfMainlog(source);
        }

        private int GetLastIndexOfMainlog(string source)
        {
            return source.LastIndexOf("<\\MAINLOG>", StringComparison.InvariantCultureIgnoreCase);
        }

        /// <summary>
        /// Example: "AB" with fixedLength 5 gives "   AB" when right-aligned and "AB   " when
        /// left-aligned, while "ABCDEFG" gives "ABCDE" either way.
        /// </summary>
        public string SetFixedLengthOfString(string value, int fixedLength, bool alignRight)
        {
            var result = value;

            if (fixedLength == 0)
            {
                return result;
            }

            if (result.Length > fixedLength)
            {
                result = result.Substring(0, fixedLength);
            }
            else if (result.Length < fixedLength)
            {
                if (alignRight)
                {
                    result = result.PadLeft(fixedLength);
                }
                else
                {
                    result = result.PadRight(fixedLength);
                }
            }

            return result;
        }

        /// <summary>
        /// Returns the longer of the two lengths, so a value is never cut short to fit its star
        /// code. "**OEI**" (7) with "12" gives 7, and with "123456789" gives 9.
        /// </summary>
        public int GetExpectedFixedLengthOfStarCodeValueString(string starCode, string rawValue)
        {
            if (starCode.Length <= rawValue.Length)
            {
                return rawValue.Length;
            }
            else
            {
                return starCode.Length;
            }
        }

        /// <summary>
        /// Returns true as soon as any entry has a remark other than CodeNotFound or OrphanRemoved,
        /// which from GetAtAtCodeSectionContent means ExistingValueFound or
        /// FoundMultipleOccurrences; an empty list gives false.
        /// </summary>
        private bool DoesSectionExist(List<MainLogDataHelperWorkLog> workLogs)
        {
            var indicatesNoSectionExsists = new List<EMainLogDataHelperRemarkType>
            {
                EMainLogDataHelperRemarkType.CodeNotFound, 
                EMainLogDataHelperRemarkType.OrphanRemoved
            };

            foreach(var workLog in workLogs)
            {
                if (!indicatesNoSectionExsists.Contains(workLog.RemarkType))
                {
                    return true;
                }
            }

            return false;
        }

        private int OccurrencesInString(string source, string valueToCount)
        {
            // the valueToCount needs to be perceived at the end of a word, otherwise
            // it could be a "child" of a parents search term
            var occurrences = 0;
            int searchIndex = 0;
            while ((searchIndex = source.IndexOf(valueToCount, searchIndex, StringComparison.InvariantCultureIgnoreCase)) >= 0)
            {
                if(IsMatchTheEndOfWord(source, searchIndex + valueToCount.Length))
                {
                    occurrences++;
                }

                searchIndex++;
            }

            return occurrences;
        }

        private string RemoveCodeOccurrences(string source, string code)
        {
            var result = source;
            int searchIndex = 0;
            // After a removal the index is not advanced, because the text that slid into that
            // position has not been checked yet. Example: "E@@ E@@ x" becomes " E@@ x" and then "
            // x"; the spaces around each code remain.
            while ((searchIndex = result.IndexOf(code, searchIndex, StringComparison.InvariantCultureIgnoreCase)) >= 0)
            {
                if (IsMatchTheEndOfWord(result, searchIndex + code.Length))
                {
                    result = result.Remove(searchIndex, code.Length);
                }
                else
                {
                    searchIndex++;
                }
            }

            return result;
        }

        /// <summary>
        /// A code that ends flush with the end of the text reads an empty string here, so it is not
        /// counted as a word end.
        /// </summary>
        private bool IsMatchTheEndOfWord(string source, int startingIndex)
        {
            // Up to 4 characters after startingIndex are read; fewer near the end of the text.
            var str = source.Substring(startingIndex, Math.Min(4, source.Length - startingIndex));

            if (str.StartsWith(" ", StringComparison.InvariantCultureIgnoreCase))
            {
                return true;
            }

            // Environment.NewLine is compared as a whole string, so where it is "\r\n", a code
            // followed only by "\n" does not count.
            if (str.StartsWith(Environment.NewLine, StringComparison.InvariantCultureIgnoreCase))
            {
                return true;
            }

            if (str.StartsWith("*"))
            {
                return true;
            }

            return false;
        }

        public string AddOrAppendWorkLogSection(string text, List<MainLogDataHelperWorkLog> inputWorkLogs, out List<MainLogDataHelperWorkLog> workLogSectionWorkLogs)
        {
            //Extrace section from source, to build the new section
            var section = ExtractAtAtCodeSectionContent(ref text, "@@STARTWORKLOG", "@@ENDWORKLOG", out workLogSectionWorkLogs);
            // section[1] is null unless the section was present exactly once, and a null body
            // counts as empty.
            var isCurrentSectionEmpty = string.IsNullOrWhiteSpace(section[1]);

            var newSection = MainLogDataSectionBuilder.GenerateWorkLogsSection(inputWorkLogs, isCurrentSectionEmpty);
            //Add section to source
            if (!string.IsNullOrWhiteSpace(section[1]))
            {
                // The code treats element 1 of the builder's array as the body: the old entries
                // come first, then a line break, then the new ones.
                var newContext = section[1] + Environment.NewLine + newSection[1];
                newSection[1] = newContext;
            }

            // A single existing section was removed just above, so this call normally inserts the
            // combined section before the marker; when there are several sections, it replaces the
            // first. This call's work logs replace those from the extraction.
            var sourceWithInsertedSection = AddOrReplaceAtAtCodeSection(text, newSection, out workLogSectionWorkLogs);

            return sourceWithInsertedSection;
        }

        /// <summary>
        /// Writes the current main-log content to a file in MainLogPath named by
        /// TextResources.MainLogAfterPPS8EditsFilename, replacing any existing file of that name,
        /// and returns the full path.
        /// </summary>
        public string SaveCopyOfMainLog(IFlightLog logToSave)
        {
            var pathFileName = Path.Combine(logToSave.MainLogPath.FullName, TextResources.MainLogAfterPPS8EditsFilename);
            File.WriteAllText(pathFileName, logToSave.MainLogContent.MainlogFileContent);
            return pathFileName;
        }

        /// <summary>
        /// This method and the two after it share one shape: a builder produces the code, body and
        /// code array, and AddOrReplaceAtAtCodeSection swaps it in or appends it before the marker.
        /// </summary>
        public string AddOrReplaceSignatureSection(string logText, string text, out List<MainLogDataHelperWorkLog> workLogSectionWorkLogs)
        {
            var section = MainLogDataSectionBuilder.GenerateSignatureSection(text);

            var sourceWithInsertedSection = AddOrReplaceAtAtCodeSection(logText, section, out workLogSectionWorkLogs);

            return sourceWithInsertedSection;
        }

        public string AddOrReplaceAdequateLimitsSection(string logText, string distance, string time, out List<MainLogDataHelperWorkLog> workLogSectionWorkLogs)
        {
            var section = MainLogDataSectionBuilder.GenerateAdequateLimitsSection(distance, time);

            var sourceWithInsertedSection = AddOrReplaceAtAtCodeSection(logText, section, out workLogSectionWorkLogs);

            return sourceWithInsertedSection;
        }

        public string AddOrReplaceAdequateMapSection(string logText, IEnumerable<IAirport> adequateAirportList, out List<MainLogDataHelperWorkLog> workLogSectionWorkLogs)
        {
            var section = MainLogDataSectionBuilder.GenerateAdequateMapSection(adequateAirportList);

            var sourceWithInsertedSection = AddOrReplaceAtAtCodeSection(logText, section, out workLogSectionWorkLogs);

            return sourceWithInsertedSection;
        }
    }
}
