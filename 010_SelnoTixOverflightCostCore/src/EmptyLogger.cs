/*
 * Logger that discards every message. It is exposed as one shared instance behind a private
 * constructor and used wherever no logger is supplied.
 */
namespace SelnoTix.OverflightCost.Core
{
    public class EmptyLogger : ICalculationLogger
    {
        private EmptyLogger()
        {

        }

        public void Error(string message)
        {
           
        }

        public void Info(string message)
        {

        }

        public void Warning(string message)
        {
        
        }

        public void Debug(string message)
        {
           
        }

        public static readonly EmptyLogger Instance = new EmptyLogger();
    }
}
