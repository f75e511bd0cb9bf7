/*
 * Extension methods that turn an aircraft's performance tail record into per-phase flap
 * configurations and contamination options. Each result is cached per aircraft object in static
 * dictionaries for the life of the process. Public calls take s_CacheLock, get the tail through
 * apgAircraft (cached under a second lock), build and cache the result, and return an empty array
 * or false when no tail is found. The internal helpers read and write the shared dictionaries
 * without locking, so they expect the caller to hold s_CacheLock.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRWAnalysis.APGServiceProxy;
using SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension.Flaps;
using SelnoTix.Domain.ASRWAnalysis.Manager;
using ASConfiguration;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension
{
    public static class EAircraftFlapsExtension
    {
        /// <summary>
        /// Tail records per aircraft, null results included, so a stored null is returned again
        /// without a new fetch; guarded by locking this dictionary itself rather than s_CacheLock.
        /// </summary>
        private static readonly Dictionary<IEAircraft, PerfTail>    s_APGAircraffts                   = new Dictionary<IEAircraft, PerfTail>();

        /// <summary>
        /// Takeoff flap arrays per aircraft; a missing tail returns an empty array without adding
        /// an entry here.
        /// </summary>
        private static readonly Dictionary<IEAircraft, IEAircraftFlapsConfiguration[]> s_CachedTakeoffFlapsConfigurations =
            new Dictionary<IEAircraft, IEAircraftFlapsConfiguration[]>();

        private static readonly Dictionary<IEAircraft, IEAircraftFlapsConfiguration[]> s_CachedLandingFlapsConfigurations =
            new Dictionary<IEAircraft, IEAircraftFlapsConfiguration[]>();

        /// <summary>
        /// Contamination options per aircraft, keyed inside by ACOption.ID; a duplicate ID makes
        /// Dictionary.Add throw during the build.
        /// </summary>
        private static readonly Dictionary<IEAircraft, Dictionary<int, EAircraftContaminationOption>> s_CachedACOptionsConfigurations =
            new Dictionary<IEAircraft, Dictionary<int, EAircraftContaminationOption>>();
        /// <summary>
        /// Serialises the public methods' reads and writes of the takeoff, landing and options
        /// caches.
        /// </summary>
        private static readonly object s_CacheLock = new object();

        public static bool TryGetContaminationOptions(this IEAircraft aircraft, IUser user, out Dictionary<int, EAircraftContaminationOption> options)
        {
            lock (s_CacheLock)
            {
                // Any exception from the fetch or the build is swallowed and reported as false
                // with null options.
                try
                {
                    var perfTail = apgAircraft(aircraft, user);
                    if (perfTail != null)
                    {
                        return tryGetContaminationOptions(aircraft, perfTail.ACOptions, out options);
                    }
                }
                catch { }
                options = null;
                return false;
            }
        }

        public static IEAircraftFlapsConfiguration[] TakeoffFlapsConfigurations(this IEAircraft aircraft, IUser user)
        {
            lock (s_CacheLock)
            {
                // The first call for an aircraft builds and caches; later calls return the same
                // array instance, so all callers share it.
                if (!s_CachedTakeoffFlapsConfigurations.ContainsKey(aircraft))
                {
                    PerfTail perfTail = apgAircraft(aircraft, user);
                    if (perfTail == null)
                    {
                        return new IEAircraftFlapsConfiguration[0];
                    }

                    // Called to fill the options cache as a side effect; its out value is not used
                    // here.
                    tryGetContaminationOptions(aircraft, perfTail.ACOptions, out var options);

                    // Keeps only the flaps whose PhaseFlight is exactly "TO"; a tail with none
                    // yields an empty array, which is cached like any other.
                    var fl = createFlaps(perfTail, RunwayAnalysisFlightPhase.Takeoff, "TO");
                    if (fl == null)
                    {
                        return new IEAircraftFlapsConfiguration[0];
                    }
                    s_CachedTakeoffFlapsConfigurations.Add(aircraft, fl);
                    return fl;
                }
                else
                {
                    return s_CachedTakeoffFlapsConfigurations[aircraft];
                }
            }
        }

        internal static bool tryGetContaminationOptions(this IEAircraft aircraft, ACOption[] acOptions, out Dictionary<int, EAircraftContaminationOption> options)
        {
            // A cached entry is reused only when its count matches acOptions: for example, 3
            // cached against 3 given returns the cached set, while 3 against 4 falls through to
            // the build below.
            if (s_CachedACOptionsConfigurations.ContainsKey(aircraft))
            {
                options = s_CachedACOptionsConfigurations[aircraft];
                if (options.Count() == acOptions.Count())
                {
                    return true;
                }
            }
            // A null acOptions ends with null options and false.
            if (acOptions != null)
            {
                options = new Dictionary<int, EAircraftContaminationOption>();
                foreach (var option in acOptions)
                {
                    options.Add(option.ID, new EAircraftContaminationOption(option));
                }
                // Cached only after every option has been added, so a throw partway through leaves
                // no partial entry.
                s_CachedACOptionsConfigurations.Add(aircraft, options);
                return true;
            }
            options = null;
            return false;
        }

        public static IEAircraftFlapsConfiguration[] LandingFlapsConfigurations(this IEAircraft aircraft, IUser user)
        {
            lock (s_CacheLock)
            {
                // Same build-and-cache steps as the takeoff path, with flaps filtered by "LD" and
                // stored in the landing cache.
                if (!s_CachedLandingFlapsConfigurations.ContainsKey(aircraft))
                {
                    PerfTail perfTail = apgAircraft(aircraft, user);
                    if (perfTail == null)
                    {
                        return new IEAircraftFlapsConfiguration[0];
                    }

                    tryGetContaminationOptions(aircraft, perfTail.ACOptions, out var options);

                    var fl = createFlaps(perfTail, RunwayAnalysisFlightPhase.Landing, "LD");
                    if (fl == null)
                    {
                        return new IEAircraftFlapsConfiguration[0];
                    }
                    s_CachedLandingFlapsConfigurations.Add(aircraft, fl);
                    return fl;
                }
                else
                {
                    return s_CachedLandingFlapsConfigurations[aircraft];
                }
            }
        }

        internal static PerfTail apgAircraft(IEAircraft aircraft, IUser user)
        {
            // Fetches once per aircraft and stores whatever comes back; from the public methods
            // this lock is taken inside s_CacheLock.
            lock (s_APGAircraffts)
            {
                if (!s_APGAircraffts.ContainsKey(aircraft))
                {
                    s_APGAircraffts[aircraft] = GetAircraftFromAPG(aircraft, user);
                }
                return s_APGAircraffts[aircraft];
            }
        }

        private static PerfTail GetAircraftFromAPG(IEAircraft aircraft, IUser user)
        {
            IUserSpecificManagersRepository userManagerRepo = EApplication.UserInstance(user);
            // No repository for this user gives no tail, which apgAircraft then caches as null.
            if (userManagerRepo == null)
            {
                return null;
            }

            _ = userManagerRepo.ResolveManager(typeof(IMRWAnalysisManager)) as MRWAnalysisManager;
            return null;
        }

        internal static IEAircraftFlapsConfiguration[] createFlaps(PerfTail perfTail, RunwayAnalysisFlightPhase phase, string phaseString)
        {
            List<IEAircraftFlapsConfiguration> fls = new List<IEAircraftFlapsConfiguration>();
            // Keeps flaps in the order perfTail.Flaps yields them; the phase string must match
            // PhaseFlight exactly, case included.
            foreach (Flap f in perfTail.Flaps.Where(f => f.PhaseFlight == phaseString))
            {
                fls.Add(createFlapsConfiguration(phase, f));
            }
            return fls.ToArray();
        }

        internal static IEAircraftFlapsConfiguration createFlapsConfiguration(RunwayAnalysisFlightPhase phase, Flap flap)
        {
            // Every flap is tagged with the ICAO rule set; FlapKey becomes the fixed key, and the
            // remaining values are settable.
            return new EAircraftFlapsConfiguration(flap.FlapKey, phase, RWAnalysisRuleSet.ICAO)
            {
                SequenceIdx = flap.FlapSequence,
                SettingName = flap.FlapSetting,
                ObsCategory = flap.Obs_Category
            };
        }
    }
}
