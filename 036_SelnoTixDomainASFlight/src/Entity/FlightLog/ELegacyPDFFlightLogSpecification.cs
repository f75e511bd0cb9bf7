/*
 * Supplies the PDF flight log text by reading the "PDF" entry from the main log content of the
 * wrapped file content object.
 */
using System.Linq;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;


namespace SelnoTix.Domain.ASFlight.Entity.FlightLog
{
    public class ELegacyPDFFlightLogSpecification : IEPDFFlightLogSpecification
    {
        private IEFlightLogFileContent m_FileContent;

        public ELegacyPDFFlightLogSpecification(IEFlightLogFileContent fileContent)
        {
            m_FileContent = fileContent;
        }

        #region IEPDFFlightLogSpecification Implementation
        public string PPSText
        {
            get
            {
                // A new parser is created on every read, so the result follows the current
                // MainlogFileContent of the shared content object.
                MMainLogStringParser parser = new MMainLogStringParser(m_FileContent.MainlogFileContent);
                return parser.GetValueFromMainlog("PDF", ResponseType.Any);
            }
        }
        #endregion
    }
}
