/*
 * Location identified by an IAddress rather than an account. It reports itself only as a user
 * location and counts as valid only while that address is non-null.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation.Location
{
    public class MSpecificLocation : MLocation
    {
        private IAddress m_Address;     // Address to the specific location (i.e. the database)

        /// <summary>
        /// Accepts null without complaint; such an instance can be built, but IsValid then returns
        /// false.
        /// </summary>
        public MSpecificLocation(IAddress specificLocationAddress)
        {
            m_Address = specificLocationAddress;
        }

        /// <summary>
        /// Address of the specific location (database)
        /// </summary>
        virtual public IAddress Address
        {
            // Virtual, so a subclass may supply a different address, while IsValid still checks
            // only the stored field.
            get { return m_Address; }
        }    

        public override bool IsGlobalLocation
        {
            get { return false; }
        }
        public override bool IsUserLocation
        {
            get { return true; }
        }
        public override bool IsSharedCorporateLocation
        {
            get { return false; }
        }
        public override bool IsDefaultLocation
        {
            get { return false; }
        }
        public override bool IsComplexLocation
        {
            get { return false; }
        }
        public override bool IsConfigurationLocation
        {
            get { return false; }
        }
        public override bool IsValid
        {
            get { return m_Address != null; }
        }
    }
}
