/*
 * Wraps failures as an AlteTraException of Error severity, passing the message and any inner
 * exception to the base constructor.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;


namespace SelnoTix.Foundation.ConfigurationsFoundation.Exceptions
{

   public class SolroTecException: AlteTraException
   {
      /// <summary>
      /// ex must not be null, because its Message is read for the base call.
      /// </summary>
      public SolroTecException(Exception ex) : base(SeverityLevel.Error, ex.Message, ex, null)
      {
      }
      public SolroTecException(string msg): base(SeverityLevel.Error, msg, null, null)
      {
      }
      public SolroTecException(string msg,Exception ex): base(SeverityLevel.Error, msg, ex, null)
      {
      }
      public SolroTecException()
      {
      }

   }
}
