/*
 * Result types for a section lookup. A found section holds its normalized begin code and trimmed
 * body. A failure holds a message and an optional exception, and the not-found subtype builds its
 * message from the requested code.
 */
using System;
namespace SelnoTix.Utility.MainLog.Reader
{
   public abstract class SectionResponse
   {
      protected SectionResponse() { }
   }

   public class MainLogSection : SectionResponse
   {
      public MainLogSection(string beginCode, string content)
      {
         BeginCode = beginCode;
         Content = content;
      }

      public string BeginCode { get; }
      public string Content { get; }
   }

   public class SectionFailure : SectionResponse
   {
      public string Message { get; }
      public Exception? Exception { get; }

      internal SectionFailure(string message, Exception? exception = null)
      {
         Message = message;
         Exception = exception;
      }
   }

   public class SectionNotFound : SectionFailure
   {
      public SectionNotFound(string beginCode) : base($"Section not found: {beginCode}") { }
   }
}
