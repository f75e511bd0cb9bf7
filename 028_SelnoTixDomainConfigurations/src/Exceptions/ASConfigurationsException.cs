/*
 * Defines the configuration exception hierarchy on top of ASDomainException and fixes a severity
 * for each kind. The public ASConfigurationsException constructors use Major, ASSettingsException
 * uses Critical unless a level is given, and EApplicationException and EUserException take the
 * level from the caller. The database exceptions build their message from the database name and
 * keep the name, plus the connection string where relevant, as settable properties.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.Configurations.Exceptions
{
    public class ASConfigurationsException : ASDomainException
    {
        /// <summary>
        /// This is the only constructor that lets a subclass pass its own severity and a sender.
        /// Both public constructors fix Major and pass no sender.
        /// </summary>
        protected ASConfigurationsException(SeverityLevel severityLevel, string message, System.Exception innerException, object sender) : base(severityLevel, message, innerException, sender) { }
        public ASConfigurationsException(string msg) : base(SeverityLevel.Major, msg, null, null) { }
        public ASConfigurationsException(string msg, System.Exception innerException) : base(SeverityLevel.Major, msg, innerException, null) { }
    }

    public class ASLicenseException : ASConfigurationsException 
    {
        public ASLicenseException(string msg) : base(msg) { }
    }

    public class ASMalformedRegistryException : ASConfigurationsException
    {
        /// <summary>
        /// Calls the protected constructor directly but keeps the same Major severity as the base
        /// public constructors.
        /// </summary>
        public ASMalformedRegistryException(string msg) : base(SeverityLevel.Major, msg, null, null) { }
        public ASMalformedRegistryException(string msg, System.Exception innerException) : base(SeverityLevel.Major, msg, innerException, null) { }
    }

    public class ASSettingsException : ASConfigurationsException
    {
        /// <summary>
        /// Both message and inner exception are optional, so a parameterless throw gives a Critical
        /// exception with an empty message.
        /// </summary>
        public ASSettingsException(string errMsg = "", System.Exception ce = null) : base(SeverityLevel.Critical, errMsg, ce, null) { }
        public ASSettingsException(SeverityLevel level, string errMsg = "", System.Exception ce = null) : base(level, errMsg, ce, null) { }
    }

    public class ASMissingDatabaseException : ASSettingsException
    {
        /// <summary>
        /// For a name X the message reads "The database file X was not found", and X is also kept
        /// in DatabaseName.
        /// </summary>
        public ASMissingDatabaseException(string daatabaseName) : base(string.Format("The database file {0} was not found", daatabaseName)) { DatabaseName = daatabaseName; }

        public string DatabaseName { get; set; }
    }

    public class ASInvalidConnectionStringException : ASSettingsException
    {
        public ASInvalidConnectionStringException(string daatabaseName, string connectionString) : base(string.Format("The connection string for {0} is invalid", daatabaseName)) { DatabaseName = daatabaseName; ConnectionString = connectionString; }

        public string DatabaseName { get; set; }

        public string ConnectionString { get; set; }
    }

    public class EApplicationException : ASConfigurationsException
    {
        public EApplicationException(string message, SeverityLevel severityLevel = SeverityLevel.Major, System.Exception innerException = null, object sender = null)
        : base(severityLevel, message, innerException, sender)
        {
        }
    }

    public class EUserException : ASConfigurationsException
    {
        /// <summary>
        /// Creates a new instance of an EUserException
        /// </summary>
        public EUserException(SeverityLevel severityLevel, string message, System.Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
        }
    }


}
