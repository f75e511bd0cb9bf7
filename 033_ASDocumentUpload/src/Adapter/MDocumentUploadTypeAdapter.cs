/*
 * Holds a fixed in-memory list of seven upload types, built once in the constructor, and returns
 * it either whole or looked up by identifier.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using ASDocumentUpload.Entity;
using System.Collections.Generic;

namespace ASDocumentUpload.Adapter
{
    public class MDocumentUploadTypeAdapter : IMDocumentUploadTypeAdapter
	{
        List<IEDocumentUploadType> m_Types;

        public MDocumentUploadTypeAdapter()
        {
            //Fill with data
            m_Types = new List<IEDocumentUploadType>();
            // GetAllData returns the types in the order they are added here, which differs from
            // the order in the server adapter's list.
            m_Types.Add(new EDocumentUploadTypeFlight());
            m_Types.Add(new EDocumentUploadTypeAllFlights());
            m_Types.Add(new EDocumentUploadTypeFlightNumber());
            m_Types.Add(new EDocumentUploadTypeTailNumber());
            m_Types.Add(new EDocumentUploadTypeAcftType());
            m_Types.Add(new EDocumentUploadTypeAirport());
            m_Types.Add(new EDocumentUploadTypeCompany());
        }

        public IEnumerable<IEDocumentUploadType> GetAllData()
        {
            return m_Types;
        }

        /// <summary>
        /// Compares each type's GetIdentifier result with the given value using Equals, returning
        /// the first match in list order or null when none matches.
        /// </summary>
        public IEDocumentUploadType GetData(string identifier)
        {
            foreach(IEDocumentUploadType type in m_Types)
            {
                if (type.GetIdentifier().Equals(identifier))
                    return type;
            }
            return null;
        }
    }
}
