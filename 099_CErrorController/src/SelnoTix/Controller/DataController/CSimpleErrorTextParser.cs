/*
 * Supplies CExceptionParser with a fixed table that maps exception type names to user-facing
 * texts, through one instance created when the class initializes. The base constructor calls
 * loadErrorTexts, so the table is built once. GetErrorText then looks up the exception's runtime
 * type name, without namespace, and falls back to a generic text for any name not listed.
 */
using SelnoTix.Utility.ASErrorHandling;
using System.Collections.Generic;

namespace SelnoTix.Controller.DataController
{
    /// <summary>
    /// Instance of the CExceptionParser intended to be used by GUI and webservices
    /// </summary>
    public class CSimpleErrorTextParser : CExceptionParser
    {
        /// <summary>
        /// Error texts in dictionary form
        /// </summary>
        protected override Dictionary<string, string> loadErrorTexts()
        {
            // Keys must equal Type.Name exactly under the default case-sensitive comparer. A
            // subclass of a listed exception gets the generic text, because the lookup uses the
            // runtime type's own name.
            return new Dictionary<string, string>()
            {
                { "AirportInvalidUserDataException", "Could not load userairports due to an invalid or malformed user airport file. All user airports have been ignored"},
                { "AirportUserAirportFileNotFoundException", "Could not find an user airport file. A new empty file has been created"},

                { "ASCrewInvalidCrewFileException", "Could not load crew data because the crew data file is malformed" },
            };
        }

        /// <summary>
        /// The constructor is private, so the static field below holds the only instance.
        /// </summary>
        private CSimpleErrorTextParser()
            : base()
        {
        }

        /// <summary>
        /// The base constructor runs loadErrorTexts before this class's constructor body. That
        /// works because the method builds a fresh dictionary without reading instance fields.
        /// </summary>
        private static CSimpleErrorTextParser instance = new CSimpleErrorTextParser();

        public static CSimpleErrorTextParser Instance
        {
            get
            {
                return instance;
            }
        }
    }
}
