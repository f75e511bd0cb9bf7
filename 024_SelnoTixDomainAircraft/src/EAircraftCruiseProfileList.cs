/*
 * Holds cruise profiles and builds an interpolated cruise profile for a requested index. The
 * two-argument overload filters the list to one concrete profile kind and takes the profiles with
 * the smallest and largest Index as the interpolation bounds. It clamps the request into that
 * range, wraps the three in an interpolated profile object, and returns null when the list has no
 * profile of that kind. The one-argument overload prefers cost-indexed profiles and falls back to
 * Mach-indexed ones.
 */
using SelnoTix.Domain.Aircraft.Entity.Profiles;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>Represents a list of cruise profiles.</summary>
    /// 
    /// <date>2017/09/11</date>
    /// <version>v0.2</version>
    public class EAircraftCruiseProfileList : EAircraftProfileList<IEAircraftCruiseProfile>
    {
         /// <summary> Default constructor.</summary>
         /// 
         /// <date>2017/09/11</date>
         /// <version>v0.2</version>
        public EAircraftCruiseProfileList() : base()
        {

        }

        /// <summary> Creates interpolated profile.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.2</version>
        ///
        /// <param name="index"> profile index.</param>
        /// 
        /// <returns> The new interpolated profile. </returns>
        public IEAircraftCruiseProfile CreateInterpolatedProfile(int index)
        {
            IEAircraftCruiseProfile profile = null;

            // Mach profiles are tried only when this returns null, which happens only when the
            // list holds no cost-indexed profile.
            profile = CreateInterpolatedProfile(index, IndexedCruiseProfileType.CostIndex);
            if(profile == null)
            {
                profile = CreateInterpolatedProfile(index, IndexedCruiseProfileType.Mach);
            }
            return profile;
        }

        /// <summary> Creates interpolated profile.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.2</version>
        ///
        /// <param name="index"> profile index.</param>
        /// <param name="type"> The kind of index used by the profiles.</param>
        /// 
        /// <returns> The new interpolated profile. </returns>
        public IEAircraftCruiseProfile CreateInterpolatedProfile(int index, IndexedCruiseProfileType type)
        {
            IEAircraftCruiseProfile profile = null;

            // These are deferred queries: each Count, OrderBy and First or Last call enumerates
            // the list again and keeps only the concrete profile type.
            var costIndexedProfiles = from c in this where c is EAircraftCostIndexedCruiseProfile select c;
            var machNumberIndexedProfiles = from c in this where c is EAircraftMachIndexedCruiseProfile select c;
            switch(type)
            {
                
                case IndexedCruiseProfileType.CostIndex:
                    if(costIndexedProfiles.Count() > 0)
                    { 
                        // The bounds are the extremes of all profiles of this kind, not the pair
                        // around the request: with indexes 10, 30 and 50 the span is always 10 to
                        // 50.
                        IEAircraftCruiseProfile low = costIndexedProfiles.OrderBy(c => c.Index).First();
                        IEAircraftCruiseProfile high = costIndexedProfiles.OrderBy(c => c.Index).Last();

                        // Clamping keeps the request inside the bounds, so 60 becomes 50 and 5
                        // becomes 10.
                        if (index < low.Index)
                            index = low.Index;
                        if (index > high.Index)
                            index = high.Index;

                        profile = new EInterpolatedCostIndexProfile(low, high, index);
                    }
                    break;
                // Every type other than CostIndex, Mach included, is served from the Mach-indexed
                // profiles.
                default:
                    if (machNumberIndexedProfiles.Count() > 0)
                    {
                        IEAircraftCruiseProfile low = machNumberIndexedProfiles.OrderBy(c => c.Index).First();
                        IEAircraftCruiseProfile high = machNumberIndexedProfiles.OrderBy(c => c.Index).Last();

                        if (index < low.Index)
                            index = low.Index;
                        if (index > high.Index)
                            index = high.Index;

                        profile = new EInterpolatedMachProfile(low, high, index);
                    }
                    break;
            }
            
            return profile;
        }
    }
}
