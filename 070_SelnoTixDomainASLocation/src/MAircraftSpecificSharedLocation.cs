/*
 * A shared corporate location that also carries a subfolder path. Equality and hashing use only
 * the exact type and that path, so instances with different accounts but the same subfolder are
 * equal.
 */
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MAircraftSpecificSharedLocation : MSharedCorporateLocation
    {
        string m_subFolder;

        public override int GetHashCode()
        {
            // Equal objects share both type and path, so XOR of the two hashes keeps their hash
            // codes equal.
            return GetType().GetHashCode() ^ m_subFolder.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            // This is an exact type test, so a derived type never equals this one.
            if (obj == null || obj.GetType() != typeof( MAircraftSpecificSharedLocation ) )
            {
                return false;
            }

            if ( ((MAircraftSpecificSharedLocation)obj).SubfolderPath == this.SubfolderPath )
            {
                return true;
            }

            return false;
        }

        public MAircraftSpecificSharedLocation( string subfolder, IAccount account )
            : base( account )
        {
            m_subFolder  = subfolder;
        }

        public string SubfolderPath
        {
            get { return m_subFolder; }
        }
       
    }
}
