using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Aircraft.Ressources;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary> List of aircraft profiles.</summary>
    /// 
    /// <date>2017/09/11</date>
    /// <version>v0.1</version>
    public class EAircraftProfileList<T> : IEnumerable<T> where T : IEAircraftProfile
    {
        /// <summary>
        /// Profiles keep insertion order. The indexer is one-based, and AddProfile allows at most
        /// one default at add time.
        /// </summary>
        protected List<T> profileList = null;

        /// <summary> Default constructor.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        public EAircraftProfileList()
        {
            profileList = new List<T>();
        }

        /// <summary> Query if this object is contain profile.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        /// <param name="profile"> The profile.</param>
        /// <returns>true if contain, false if not.</returns>
        public bool Contains(T profile)
        {
            // True when any stored profile has the same Name as the argument, using case-sensitive
            // ordinal string.Equals. The outer query only counts the matches. A null Name on the
            // argument throws.
            if ((from List<T> c in
                              (from existingProfile in profileList
                               where profile.Name.Equals(existingProfile.Name)
                               select profileList)
                 select profileList).Count() > 0)
                return true;
            return false;
        }

        /// <summary> Query if 'name' is contain.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        /// <param name="name"> The name.</param>
        /// <returns> true if contain, false if not. </returns>
        public bool Contains(string name)
        {
            // Same name match as above. name must not be null.
            if ((from List<T> c in
                             (from existingProfile in profileList
                              where name.Equals(existingProfile.Name)
                              select profileList)
                 select profileList).Count() > 0)
                return true;
            return false;
        }

        /// <summary> Gets the default.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        /// <returns> The default.</returns>
        public T GetDefault()
        {
            // Returns the first default in list order and throws when there is none. Call
            // ContainsDefault first to avoid the exception.
            foreach (T eProfile in profileList)
            {
                if (eProfile.IsDefault)
                    return eProfile;
            }
            throw new ASAircraftConstraintException(SeverityLevel.Error, StringRessource.ERR_NO_DEFAULT_PROFILE, null, this);
        }

        public bool ContainsDefault()
        {
            foreach (T eProfile in profileList)
            {
                if (eProfile.IsDefault)
                    return true;
            }
            return false;
        }

        /// <summary> Adds a profile.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        ///
        /// <param name="profile"> The profile.</param>
        public void AddProfile(T profile)
        {
            // A second default is refused, but profiles with duplicate names are accepted.
            // IsDefault changed after adding is not checked here.
            if (ContainsDefault() && profile.IsDefault)
            {
                throw new ASAircraftConstraintException(SeverityLevel.Error, StringRessource.ERR_PROFILE_LIST_CONTAINS_DEFAULT,
                    new InvalidOperationException(), this);
            }
            profileList.Add(profile);
        }

        /// <summary>
        /// Together with IEnumerable&lt;T&gt;, this Add method lets collection initializer syntax
        /// fill the list.
        /// </summary>
        public void Add(T profile)
        {
            AddProfile(profile);
        }

        /// <summary> Indexer that Gets profile at the specified index.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        /// <param name="index"> One-based index of the profile.</param>
        /// <returns>The profile at the specified index.</returns>
        public T this[int index]
        {
            get
            {
                // One-based, so index 1 returns the first profile. Zero, negative values and
                // anything above Count throw an ASAircraftException wrapping KeyNotFoundException.
                if (profileList.Count >= index && index > 0)
                    return profileList[index - 1];

                string message = String.Format(StringRessource.ERR_PROFILE_DOES_NOT_EXISTS, index);
                throw new ASAircraftException(SeverityLevel.Error, message, new KeyNotFoundException(), this);
            }
        }

        /// <summary>Removes a profile from the profile list.</summary>
        /// 
        /// <date>2016/10/13</date>
        /// <version>v0.1</version>
        /// 
        /// <param name="profile">IEAircraftProfile to retrieve.</param>
        public void RemoveProfile(T profile)
        {
            // A profile that is not in the list is ignored without error.
            profileList.Remove(profile);
            return;
        }

        /// <summary> Gets the enumerator.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        /// <returns> The enumerator.</returns>
        public IEnumerator<T> GetEnumerator()
        {
            // The read-only wrapper stops callers from casting back to List<T>. Adding or removing
            // profiles while enumerating still throws InvalidOperationException.
            return profileList.AsReadOnly().GetEnumerator();
        }

        /// <summary> Gets the enumerator.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        /// <returns> The enumerator.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return profileList.AsReadOnly().GetEnumerator();
        }
    }
}
