/*
 * Gives each ready-made document a string identity that the upload screens can list and compare. A
 * local document uses its file path as its display name and as its id. A server document uses its
 * one description string as its name, its id and its Guid. Equality, GetIdentifier and ToString
 * all read these abstract properties, so each subclass decides them through a single field.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using SelnoTix.NavigationDatabase.Interfaces;

namespace ASDocumentUpload.Entity
{
    public abstract class EAutoDocument : IEAutoDocument
    {
        public abstract String Name { get; }
        public abstract String Id { get; }

        public string GetIdentifier()
        {
            return Id;
        }

        /// <summary>
        /// Compares only the Id strings, ordinal and case-sensitive. A local and a server document
        /// with the same string therefore count as equal.
        /// </summary>
        public bool Equals(IEAutoDocument other)
        {
            return Id.Equals(other.Id);
        }

        public override string ToString()
        {
            return Name;
        }
    }

    public class ELocalAutoDocument : EAutoDocument
    {
        private readonly String m_FilePath;

        public ELocalAutoDocument(String filePath)
        {
            m_FilePath = filePath;
        }

        public override String Name
        {
            get
            {
                return m_FilePath;
            }
        }

        public override String Id
        {
            get
            {
                return Name;
            }
        }

    }

    public class EServerAutoDocument : EAutoDocument
    {
        private readonly String m_Description;

        public EServerAutoDocument(String description)
        {
            m_Description = description;
        }

        public override String Name
        {
            get
            {
                return m_Description;
            }
        }

        public String Guid
        {
            get
            {
                return m_Description;
            }
        }

        public override String Id
        {
            get
            {
                return m_Description;
            }
        }

    }
}
