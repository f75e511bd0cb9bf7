using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Controller.DataController;

namespace SelnoTix.Controller.DataController
{
    /// <summary>
    /// The parser part of CErrorController
    /// </summary>
    public abstract class CExceptionParser
    {
        /// <summary>
        /// Error texts in dictionary form. Exception type | Error text
        /// </summary>
        private Dictionary<string, string> errorTexts;

        /// <summary>
        /// Loads error texts into errorstexts member
        /// Implemented to return a new dictionary depending on who uses it.
        /// GUI and webservices will us the simple parser.
        /// UTI will use the data based parser.
        /// </summary>
        /// <returns>a dictionary with exception type(from ASError hierarchy) as key and error text as value</returns>
        protected abstract Dictionary<string, string> loadErrorTexts();

        /// <summary>
        /// Constructor
        /// </summary>
        protected CExceptionParser()
        {
            // The abstract loader runs inside the base constructor, before a derived constructor
            // body. An override must not rely on fields the derived class sets up.
            errorTexts = loadErrorTexts();
        }

        /// <summary>
        /// Parses exception and set errortext
        /// </summary>
        /// <param name="ex">the exception to parse to a error text</param>
        public string GetErrorText(ASException ex)
        {
            // Lookup is by the exception's short type name, with no namespace and no base types,
            // so a subclass needs its own entry.
            String exceptionName = ex.GetType().Name;
            //get attached errormessage
            if (errorTexts.ContainsKey(exceptionName) == true)
            {
                return errorTexts[exceptionName];
            }
            //No error text found for the exception name
            return "An unkown error has occurred";
        }
    }
}
