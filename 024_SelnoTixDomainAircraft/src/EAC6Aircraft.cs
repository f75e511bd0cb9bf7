using System;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Represents an AC6 aircraft where all relevant <see cref="EAircraft"/> propertioes
    /// are given from the <see cref="AC6FileType"/> 
    /// </summary>
    public class EAC6Aircraft : EAircraft
    {

        #region local members
        private string fileName;
        /// <summary>
        /// The array is stored and returned by reference, so a caller's later changes to it show
        /// through. YAXLib writes it as one comma-separated list.
        /// </summary>
        private byte[] m_AC6Data;
        #endregion

        #region Properties
        /// <summary>
        /// AC6 Datafile containing all AC6 relevant properties from <see cref="AC6FileType"/>
        /// </summary>
        [YAXCollection(YAXCollectionSerializationTypes.Serially, SeparateBy = ", ")]
        public byte[] AC6Data
        {
            get
            {

                return m_AC6Data; 
            }
            set
            {

                m_AC6Data = value;
            }
        }
        /// <summary>
        /// FileName of the <see cref="AC6FileType"/>
        /// </summary>
        public String FileName
        {
            get
            {
                return fileName;
            }
            set
            {
                fileName = value;
                
            }
        }

        /// <summary>
        /// Nothing links this to FileName; each is set on its own.
        /// </summary>
        public string Directory 
        {
            get; set;
        }
        #endregion
    }
}
