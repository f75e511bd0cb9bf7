/*
 * Holds an ordered list of locations and presents it as one complex location. Each entry must be
 * non-null, not a default location and valid, and a list is accepted only when every entry passes.
 * The list constructor throws on a bad list, while Add and SetLocatorSequence return false and
 * keep the current list. Kind flags read through ILocation come partly from explicit members
 * computed from the entries and partly from the fixed public overrides.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Xml.Serialization;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASLocation
{
    public class MSequencedLocation : MLocation, ISequencedLocation
    {
        /// <summary>
        /// A null list passed to the list constructor or to SetLocatorSequence makes
        /// validateSequence throw before assignment, so this field is set after construction.
        /// </summary>
        private List<ILocation> m_Sequence;

        /// <summary>
        /// Create an empty MLocationsSequence Object
        /// </summary>
        public MSequencedLocation()
            : base()
        {
            m_Sequence = new List<ILocation>();
        }

        /// <summary>
        /// Create a MLocationSequence from the given List.
        /// </summary>
        public MSequencedLocation( List<ILocation> locationSequence )
            : base()
        {
            if (validateSequence(locationSequence))
            {
                // The caller's list is stored by reference, so later changes the caller makes to
                // it show here.
                m_Sequence = locationSequence;
            }else
            { 
                throw new ASLocationException( new ArgumentException());
            }
        }

        /// <summary>
        /// Add an additional Locator to the Sequence of Locators
        /// </summary>
        /// <returns> returns true if this Locator is added sucessfully</returns>
        public virtual bool Add(MLocation additionalLocation)
        {
            // For example, a null entry, a default location or an entry whose IsValid is false
            // makes this return false.
            if (!validateLocation(additionalLocation))
            {
                return false;
            }

            m_Sequence.Add( additionalLocation );
            return true;
        }

        /// <summary>
        /// overwrites the Sequence of locations with this new sequence 
        /// </summary>
        public virtual bool SetLocatorSequence( List<ILocation> locationSequence )
        {
            if (!validateSequence(locationSequence))
            {  return false;} 

            m_Sequence = locationSequence;
            return true;
        }

        public IEnumerator<ILocation> GetEnumerator()
        { return m_Sequence.GetEnumerator(); }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() 
        { return GetEnumerator(); }

        /// <summary>
        /// Through ILocation, IsDefaultLocation, IsComplexLocation and IsValid resolve to the
        /// explicit members below instead of these.
        /// </summary>
        public override bool IsDefaultLocation
        { get { return false; } }

        public override bool IsGlobalLocation
        { get { return false; } }

        public override bool IsUserLocation
        { get { return false; } }

        public override bool IsSharedCorporateLocation
        { get { return false; } }

        public override bool IsComplexLocation
        { get { return true; } }

        public override bool IsConfigurationLocation
        { get { return false; } }

        public override bool IsValid
        {
            get 
            {
                // Entries are re-checked on every read, so an entry that became invalid after
                // being added makes this false.
                return validateSequence( m_Sequence );
            }
        }

        public IList<ILocation> Sequence { get { return m_Sequence; } }

        // Helper Function
        public bool validateSequence(IList<ILocation> sequence)
        {
            foreach (ILocation location in sequence)
            {
                if ( !validateLocation(location) )
                {
                    return false;
                }
            }

            return true;
        }

        // Helper Function
        public bool validateLocation(ILocation location)
        {
            if (location == null || location.IsDefaultLocation || !location.IsValid)
            {
                return false;
            }

            return true;
        }

        #region ILocation Member


        /// <summary>
        /// Validated entries are never default, so a sequence filled through the checks gives true
        /// here only when its list is empty.
        /// </summary>
        bool ILocation.IsDefaultLocation
        {
            get {
                if (this.m_Sequence == null) { return false; 
                }

                foreach (ILocation location in m_Sequence)
                {
                    if (!(location.IsDefaultLocation))
                        return false;
                }

                return true;
            }
        }

        bool ILocation.IsComplexLocation
        {
            get 
            {
                if (this.m_Sequence == null) { return false; }
                // For example, two entries give true, one entry gives its own IsComplexLocation,
                // and an empty list gives false.
                if (this.m_Sequence.Count > 1) { return true; }
                
                return (this.m_Sequence.FirstOrDefault() != null && this.m_Sequence.FirstOrDefault().IsComplexLocation);
            }
        }

        /// <summary>
        /// Through ILocation, valid means every entry is valid. An
        /// empty sequence yields true.
        /// </summary>
        bool ILocation.IsValid
        {
            get {
                if (this.m_Sequence == null) { return false; }

                foreach (ILocation location in m_Sequence)
                {
                    // Unlike the public IsValid, this does not reject default entries.
                    if (!(location.IsValid))
                        return false;
                }

                return true;
            }
        }

        #endregion

        #region IEnumerable<ILocation> Member

        /// <summary>
        /// Both enumerator routes end at the list's enumerator, which throws if the list changes
        /// during enumeration.
        /// </summary>
        IEnumerator<ILocation> IEnumerable<ILocation>.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

    }

}
