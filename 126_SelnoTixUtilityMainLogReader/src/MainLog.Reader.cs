/*
 * Parses MainLog text into two tables keyed by @@-codes: bodies between @@START… and matching
 * @@END… markers, and single values ending at a line break or the next code. The Base64 factory
 * decodes the bytes as UTF-8 and rewrites line endings through AppendLine, then passes the text to
 * CreateFromText. CreateFromText scans the text once and rejects any text that yields no codes.
 * GetSection and GetValue normalize a requested name to the stored key form before reading the
 * tables.
 */
using SelnoTix.Utility.MainLog.Reader.Resources;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SelnoTix.Utility.MainLog.Reader
{
   public class MainLogReader
   {
      private readonly ILogger _logger;

      // Internal implementation only, do not expose in public API...
      internal readonly Dictionary<string, string> _values;
      /// <summary>
      /// Keys are codes exactly as they appear in the text; the first occurrence of a code is kept
      /// and later duplicates are ignored.
      /// </summary>
      internal readonly Dictionary<string, string> _sections;

      #region Constructors

      public static MainLogReader CreateFromText(string content, ILogger logger)
      {
         var mainLogReader = new MainLogReader(logger);
         mainLogReader.ScanText(content);

         // Empty or whitespace-only text, or text with no usable codes, leaves both tables empty
         // and is rejected here; the message embeds the whole text.
         if (!mainLogReader._values.Any() && !mainLogReader._sections.Any())
            throw new ArgumentException(string.Format(Texts.ErrorTextDoesNotLookLikeMainLog, content));

         return mainLogReader;
      }

      public static MainLogReader CreateMainLogReader(string base64FileContent, ILogger logger)
      {
         byte[] fileBytes;
         try
         {
            fileBytes = Convert.FromBase64String(base64FileContent);
         }
         catch
         {
            // Any decoding failure is replaced by this single ArgumentException, and the original
            // exception is not kept.
            throw new ArgumentException(Texts.ErrorMainLogDataMustBeBase64String);
         }

         string decodedText = DecodeFileContent(fileBytes);
         return CreateFromText(decodedText, logger);
      }
      #endregion Constructors

      internal static string DecodeFileContent(byte[] fileBytes)
      {
         byte[] ConvertToBom(byte[] input)
         {
            // Prepends the UTF-8 preamble EF BB BF when the input does not already start with it.
            return IsBom(input) ? input : UTF8Encoding.UTF8.GetPreamble().Concat(input).ToArray();
         }

         bool IsBom(IReadOnlyList<byte> input)
         {
            var expected = new UTF8Encoding(true).GetPreamble();
            // True only when every preamble byte exists at the same position in the input, so
            // input shorter than three bytes never matches.
            return !expected.Where((p, j) => j >= input.Count || p != input[j]).Any();
         }

         // Rebuilds the text line by line with AppendLine, so both "\r\n" and a lone "\n" become
         // Environment.NewLine, and a line break is always added after the last line.
         string ConvertToWin(string input)
         {
            int index = 0;
            int max = input.Length;
            StringBuilder sb = new StringBuilder();

            for (int i = 0; i < max; i++)
            {
               // If we discover a lone '\n' we add the previous line with '\n'
               if (input[i] == '\n')
               {
                  if (input[i - 1] == '\r')
                  {
                     // The length i - 1 - index drops the '\r' that comes before this '\n'.
                     var line = input.Substring(index, i - 1 - index);
                     sb.AppendLine(line);
                  }
                  else
                  {
                     var line = input.Substring(index, i - index);
                     sb.AppendLine(line);
                  }

                  index = i + 1;
               }

               // if we are at the end and discover no '\n' we add the last line
               if (i == max - 1)
               {
                  var line = input.Substring(index, max - index);
                  sb.AppendLine(line);
               }
            }

            return sb.ToString();
         }

         var bomEncodedBytes = ConvertToBom(fileBytes);
         var decodedText = UTF8Encoding.UTF8.GetString(bomEncodedBytes);
         return ConvertToWin(decodedText);
      }

      private MainLogReader(ILogger logger)
      {
         _logger = logger;
         _sections = new Dictionary<string, string>();
         _values = new Dictionary<string, string>();
      }

      /// <summary>
      /// Scans and indexes @@-codes and values in specified MainLog text
      /// </summary>
      /// <param name="text">MainLog text to scan</param>
      private void ScanText(string text)
      {
         if (string.IsNullOrWhiteSpace(text))
            return;

         int index = 0;
         while ((index = text.IndexOf("@@", index, StringComparison.InvariantCultureIgnoreCase)) >= 0)
         {
            // A code starts at its first '@' and runs on through letters, digits, '_' and more
            // '@'. For example, "@@NAME: X" yields "@@NAME".
            int codeEndIndex = FindEndOfCodeName(index);

            var code = text.Substring(index, codeEndIndex - index);

            // This StartsWith is case-sensitive, so only upper-case "@@START" opens a section.
            if (code.StartsWith("@@START"))
            {
               var endCodeName = GetEndCodeFromStartCode(code);
               // The search starts at the start code, so the body runs to the first matching end
               // marker. For example, "@@STARTX\r\nabc\r\n@@ENDX" gives "abc".
               var endIndex = text.IndexOf(endCodeName, index, StringComparison.InvariantCultureIgnoreCase);
               if (endIndex < 0)
               {
                  // A start code with no end marker is skipped and stored neither as a section nor
                  // as a value.
                  index = codeEndIndex;
                  continue;
               }
               var section = text.Substring(codeEndIndex, endIndex - codeEndIndex);
               // CR/LF are trimmed first, then spaces. So " \r\nabc" keeps its line break: only
               // the space goes.
               section = section.Trim("\r\n".ToCharArray()).Trim(' ');
               if (!_sections.ContainsKey(code))
                  _sections.Add(code, section);
               // Scanning resumes after the end marker, so codes inside a section body are not
               // indexed as values.
               index = endIndex + endCodeName.Length;
            }
            else
            {
               var lineEndIndex = text.IndexOf("\n", codeEndIndex, StringComparison.InvariantCultureIgnoreCase);
               var codeMarkerIndex = text.IndexOf("@@", codeEndIndex, StringComparison.InvariantCultureIgnoreCase);
               // A value ends at the next "@@" on the same line, or else at the line end. For
               // example, "@@A 1 @@B 2\n" yields A = "1" and B = "2".
               var endIndex = (codeMarkerIndex > 0 && (lineEndIndex < 0 || codeMarkerIndex < lineEndIndex)) ? codeMarkerIndex : lineEndIndex;

               // With no line end and no later marker, the value runs to the end of the text, and
               // the break below ends the scan.
               var content = endIndex > 0 ? text.Substring(codeEndIndex, endIndex - codeEndIndex) : text.Substring(codeEndIndex);
               content = content.Trim("\r\n".ToCharArray()).Trim(' ');
               if (!_values.ContainsKey(code))
                  _values.Add(code, content);
               if (endIndex < 0)
                  break;
               // Resuming at endIndex, not past it, lets the next search find the "@@" that ended
               // this value.
               index = endIndex;
            }
         }

         int FindEndOfCodeName(int startOfCodeIndex)
         {
            for (int j = startOfCodeIndex; j < text.Length; j++)
            {
               var c = text[j];
               if (c != '@' && !char.IsLetter(c) && !char.IsDigit(c) && c != '_')
                  return j;
            }

            // Reached when the text ends inside a code name, e.g. text ending in "@@END". The
            // message shows at most 20 characters from the code's start.
            throw new IndexOutOfRangeException(string.Format(Texts.ErrorCantFindCodeEnd, text.Substring(startOfCodeIndex, Math.Min(20, text.Length - startOfCodeIndex))));
         }

         string GetEndCodeFromStartCode(string codeName)
         {
            // Special case i MainLogs...
            if (codeName == "@@STARTALT1WAYPOINTS")
               return "@@ENDALTWAYPOINTS";
            else
               return codeName.Replace("@@START", "@@END");
         }

      }



      public SectionResponse GetSection(string sectionName)
      {
         // Accepts the name with or without the @@START prefix, in any case. For example, "route"
         // becomes "@@STARTROUTE".
         var s = sectionName;
         if (!s.StartsWith("@@START", StringComparison.InvariantCultureIgnoreCase))
            s = "@@START" + s;
         s = s.ToUpper();

         if (_sections.ContainsKey(s))
            return new MainLogSection(s, _sections[s]);
         else
            return new SectionNotFound(sectionName);
      }

      public ValueResponse GetValue(string valueName)
      {
         var v = valueName;
         if (!v.StartsWith("@@", StringComparison.InvariantCultureIgnoreCase))
            v = "@@" + v;
         v = v.ToUpper();

         if (_values.ContainsKey(v))
            return new MainLogValue(v, _values[v]);
         else
            return new ValueNotFound(valueName);
      }
   }
}
