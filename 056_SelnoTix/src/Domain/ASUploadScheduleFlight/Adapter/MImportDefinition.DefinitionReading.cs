using System;
using System.IO;
using System.Linq;

using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Adapter
{
    public partial class MImportDefinition
    {
        #region public functions
        /// <summary>
        /// This function returns the node value from import_definition settings.
        /// </summary>
        /// <param name="value"> Node value xml</param>
        /// <param name="defaultValue"> Default value</param>
        /// <returns> Node value inn the import_definition.xml if available else default value.</returns>
        public dynamic GetValue(dynamic value, dynamic defaultValue)
        {
            dynamic assignedValue = defaultValue;
            String  nodeValue = "";
            // Only Int32 and String defaults are converted. Any other default type is returned
            // unchanged and the node value is ignored.
            switch(defaultValue.GetType().FullName.ToUpper())
            {
                case "SYSTEM.INT32":
                    // A null or empty node keeps the default. A non-numeric string makes
                    // Convert.ToInt32 throw a FormatException, so the default does not absorb bad
                    // numbers.
                    nodeValue = (string)value;
                    if (!string.IsNullOrEmpty(nodeValue))
                        assignedValue = Convert.ToInt32(nodeValue);
                    break;
                case "SYSTEM.STRING":
                    nodeValue = (string)value;
                    if (!string.IsNullOrEmpty(nodeValue))
                        assignedValue = nodeValue;
                    break;
                default:
                    break;
            }
            return assignedValue;
        }

        /// <summary>
        /// This function will return dynamic object of requested parser type.
        /// </summary>
        /// <param name="definition"> Import Definition </param>
        /// <param name="parserType"> Parser Type </param>
        /// <returns> Parser Definition as Dynamic Type. </returns>
        public dynamic GetParser(dynamic definition, string parserType)
        {
            dynamic ret = null;

            if (PropertyExist(definition, "Parsers"))
            {
                for (int i = 0; i < definition.Parsers.Count; i++)
                {
                    // Only the stored type is upper-cased, so the caller must pass parserType
                    // already in upper case. For example, "csv" never matches a parser declared as
                    // "CSV".
                    string type = definition.Parsers[i].ParserType.ToUpper();
                    if (parserType.Equals(type))
                    {
                        ret = definition.Parsers[i];
                        // The first parser with a matching type wins, and later duplicates are
                        // ignored. If there is no "Parsers" node or no match, null is returned.
                        break;
                    }
                }
            }
            return ret;
        }
        #endregion

        #region private functions
        /// <summary>
        /// This function parses the ImportDefinition.xml.
        /// </summary>
        /// <param name="fileName"> Import Definition filename. </param>
        private void GetImportDefinition(string fileName)
        {
            String  strErrMsg = "";
            bool    bErrFlag  = false;
            try
            {
                FileInfo definition = new FileInfo(fileName);
                if (definition.Exists)
                {
                    root = MXmlToDynamic.Parse(fileName);
                    // A null parse result is sent through the catch block so that it is logged and
                    // reported the same way as a parse failure.
                    if (root == null) throw new Exception();
                }
                else
                {
                    strErrMsg = string.Format(" Upload failed. File {0} not found", fileName);
                    bErrFlag  = true;
                }
            }
            catch(Exception ex)
            {
                ASLog objLogger = ASLogManager.Instance.GetLogger(this.GetType());
                objLogger.CriticalError("Error in ImportDefinition", ex);
                strErrMsg = "Error in ImportDefinition. " + ex.Message;
                bErrFlag  = true;
            }

            // The missing-file case and the parse-error case both end in one exception, prefixed
            // with the method name, so callers see a single failure type.
            if (bErrFlag)
            {
                throw new Exception("MImportDefinition.GetImportDefinition: " + strErrMsg);
            }
        }
        #endregion
    }
}
