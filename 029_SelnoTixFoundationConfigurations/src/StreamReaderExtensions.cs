using System;
using System.IO;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
   public static class StreamReaderExtensions
   {
      public static String GetString(this StreamReader reader)
      {
         // skip whitespaces
         SkipWhere(reader, IsWhitespace);

         // new char separator
         char endchar = ',';

         // if double quote string begins string reading with endchar
         if (reader.Peek() == '"')
         {
            endchar = '"';
            reader.Read();
         }

         // Ending at a quote drops both quotes, so commas inside a quoted value stay in the
         // result.
         return ReadTo(reader, endchar);
      }
      /// <summary>
      /// Reads up to the end character or line end, then consumes one CRLF or a following comma
      /// plus spaces so the next call starts on the next value.
      /// </summary>
      static String ReadTo(this StreamReader reader, char until)
      {
         String result = "";
         while (!reader.EndOfStream)
         {
            int c = reader.Read();
            // A line break ends a value even inside quotes, so quoted values cannot span lines.
            if (c == until || IsEndOfLine(c)) break;
            result += ((char)c).ToString();

         }
         // skip \r first, stream could continue anW
         if (reader.Peek() == '\r')
            reader.Read();

         // skip \n next, stream could continue anW
         if (reader.Peek() == '\n')
            reader.Read();
         else
         // skip comma if it's only comma , not on any string, skip all whitespace as well
         if (until != ',' && reader.Peek() == ',')
         {
            // Only checked when no newline was eaten, so "a,b" splits into "a" and "b".
            reader.Read();
            SkipWhere(reader, IsWhitespace);
         }
         return result;
      }

      static void SkipWhere(this StreamReader reader, Func<int, bool> filter)
      {
         while (!reader.EndOfStream && filter(reader.Peek())) reader.Read();
      }

      static bool IsWhitespace(int c) => c == ' ' || c == '\t';
      static bool IsEndOfLine(int c) => c == '\r' || c == '\n';
   }
}
