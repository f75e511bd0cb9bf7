/*
 * Result types for a single-value lookup. A found value holds its normalized @@-code and trimmed
 * content. A failure holds a message and an optional exception, and the not-found subtype can only
 * be created inside this assembly.
 */
using System;
namespace SelnoTix.Utility.MainLog.Reader
{
   public abstract class ValueResponse
   {
      protected ValueResponse() { }
   }

   public class MainLogValue : ValueResponse
   {
      public MainLogValue(string code, string content)
      {
         Code = code;
         Content = content;
      }

      public string Code { get; }
      public string Content { get; }
   }

   public class ValueFailure : ValueResponse
   {
      public string Message { get; }
      public Exception? Exception { get; }

      internal ValueFailure(string message, Exception? exception = null)
      {
         Message = message;
         Exception = exception;
      }
   }

   public class ValueNotFound : ValueFailure
   {
      /// <summary>
      /// GetValue passes only the caller's raw name, so the message is that name with no
      /// surrounding text.
      /// </summary>
      internal ValueNotFound(string message) : base(message) { }
   }
}
