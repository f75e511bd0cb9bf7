/*
 * Two records describing installed border data, whose values are fixed by the constructor. Their
 * private setters allow no change afterwards. Neither constructor checks its arguments, so null
 * names, paths or connection strings are stored exactly as given.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;

namespace SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data
{
    /// <summary>
    /// An installed border data set: name, validity, creation date and connection string.
    /// </summary>
    public class EBorderDataSet : IBorderDataSet
    {
        /// <summary>
        /// Each argument maps to one property, with created becoming CreateDate. ValidFrom is not
        /// checked to precede ValidTo.
        /// </summary>
        public EBorderDataSet(string name, DateTime validFrom, DateTime validTo, DateTime created, string legacyPath, string connectionString)
        {
            Name = name;
            ValidFrom = validFrom;
            ValidTo = validTo;
            CreateDate = created;
            LegacyPath = legacyPath;
            ConnectionString = connectionString;
        }

        public string Name { get; private set; }
        public DateTime ValidFrom { get; private set; }
        public DateTime ValidTo { get; private set; }
        public DateTime CreateDate { get; private set; }
        public string ConnectionString { get; private set; }
        public string LegacyPath { get; private set; }

        /// <summary>
        /// Returning the name alone means a list showing the object displays its name. A null name
        /// gives null.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>
    /// An installed border intersection data set: name, folder and connection string.
    /// </summary>
    public class EBorderIntersectionDataSet
    {
        public EBorderIntersectionDataSet(string name, string directory, string connectionString)
        {
            Name = name;
            Directory = directory;
            ConnectionString = connectionString;
        }

        public string Name { get; private set; }
        public string Directory { get; private set; }
        public string ConnectionString { get; private set; }
    }
}
