/*
 * Coordinates edits to a company's stored route database across processes, keyed by the current
 * account's ICAO_ID. A shared lock file in the account's shared data directory lists one entry per
 * line: user name, editing process's manager id, program access type and lock state. SetLock,
 * OverrideLock, ReleaseLock and SetRoutesDatabaseLastModifiedState each read that file, adjust the
 * list and write it back in full. A CRC baseline of the route file, kept in memory per account,
 * lets the validity check detect changes saved since the baseline was taken. The static save
 * methods wrap repository writes in SetLock, an optional takeover prompt and a ReleaseLock in
 * finally, then record the last modifier and refresh the baseline.
 */
namespace SelnoTix.Domain.ASRoute
{
    #region Using Directives

    using SelnoTix.Utility.ASErrorHandling;

    using SelnoTix.Utilities.ASDesignPatterns;

    using SelnoTix.Domain.ASLocation;
    using SelnoTix.Domain.ASRoute.Mediator;
    using SelnoTix.Domain.ASRoute.Entity;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
    using SelnoTix.Legacy;

    using SelnoTix.Utility.ASIoUtility;

    using Microsoft.SqlServer.Types;

    using global::NavLookup;

    using ConfigurationUtilities;






    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.IO;
    using System.Windows.Forms;

    using ASConfiguration;

    using global::ASInterfaces.UserInterfaces;

    #endregion

    public class CompanyRoutesEditorManager
    {
        #region Private non-static fields

        /// <summary>
        /// Joined to the account's shared data directory path by both the lock-file reader and the
        /// writer.
        /// </summary>
        private const string _companyRoutesEditorLockFileName = "PPSRoute.lock";

        /// <summary>
        /// Set once by the singleton's constructor, so every user of this process shares one id; a
        /// Write entry carrying it counts as this process's own, whatever its user name.
        /// </summary>
        private static Guid _companyRoutesEditorManagerId;

        /// <summary>
        /// Lazy with default settings builds the instance on the first access to Instance and runs
        /// the constructor at most once.
        /// </summary>
        private static readonly Lazy<CompanyRoutesEditorManager> lazy = new Lazy<CompanyRoutesEditorManager>(() => new CompanyRoutesEditorManager());

        /// <summary>
        /// Created on the first GetCompanyRouteRepository call for an AccountId and reused
        /// afterwards.
        /// </summary>
        private Dictionary<long, MCompanyRouteRepository> _companyRouteRepositoryMap;

        /// <summary>
        /// Per-account state keyed by ICAO_ID: this process's lock state, the CRC baseline of the
        /// route file (null until taken) and whether locking is enabled.
        /// InitializeCompanyRouteLocation seeds the keys; the getters fall back to None, null and
        /// true when a key is missing.
        /// </summary>
        private Dictionary<string, CompanyRoutesEditorLockStates> _companyRoutesEditorLockStateList;
        private Dictionary<string, string> _companyRoutesDatabaseChecksumList;
        private Dictionary<string, bool> _companyRoutesEditorUseDatabaseLockList;

        /// <summary>
        /// {0} is the user name and {1} the access type of the Write entry that blocks this
        /// process; the save methods show it in a Yes/No prompt where Yes takes over.
        /// </summary>
        private const string _companyRoutesEditor_Msg_DataLocked =
            "User {0} ({1}) has locked the route database.\n"
            + "Do you wish to take over the session?";

        /// <summary>
        /// {0} is the user of the first LastModified entry in the lock file, or "??" when there is
        /// none.
        /// </summary>
        private const string _companyRoutesEditor_Msg_NotValidData =
            "Your changes is no longer valid as the Route database has been changed by user {0}.\n"
            + "\nPlease reopen the Edit Stored Route Editor or reload the database.";

        #endregion

        #region Public properties

        #region Instance

        public static CompanyRoutesEditorManager Instance
        {
            get { return lazy.Value; }
        }

        #endregion

        #endregion

        #region Private constructors and initializers

        /// <summary>
        /// Shared by every validator GetNavValidator builds; because the static ValidateRoute path
        /// never touches Instance, it can still be null there.
        /// </summary>
        static NavLookupService NavLookup;

        private CompanyRoutesEditorManager()
        {
            _companyRoutesEditorManagerId = Guid.NewGuid();

            _companyRoutesEditorLockStateList =
                new Dictionary<string, CompanyRoutesEditorLockStates>();
            _companyRoutesDatabaseChecksumList =
                new Dictionary<string, string>();
            _companyRoutesEditorUseDatabaseLockList =
                new Dictionary<string, bool>();
            _companyRouteRepositoryMap = new Dictionary<long, MCompanyRouteRepository>();

            // GetNavValidator replaces this lookup when its connection string does not match the
            // requested NAV cycle.
            NavLookup = new NavLookupService(DateTime.Now);
        }

        #endregion

        #region Public instance methods

        /// <summary>
        /// Gets the Company Route Repository of the current account.
        /// </summary>
        public MCompanyRouteRepository GetCompanyRouteRepository(IUser user)
        {
            // Seeds the per-account lock, checksum and locking-flag keys first, so later lock
            // calls find this account's entries.
            InitializeCompanyRouteLocation(user);

            var account = user.CurrentAccount;
            var accountId = account.AccountId;

            var defaultCompanyRouteLocation = MDefaultCompanyRouteLocation.CreateDefaultCompanyRouteLocation(user.CurrentAccount);

            // Only the first call per AccountId resolves the location and builds an adapter; later
            // calls return the cached repository.
            if(!_companyRouteRepositoryMap.ContainsKey(accountId))
            {
                var routeFoundationAdapter =
                MCompanyRouteAdapterFactory.GetAdapter(
                    CompanyRouteLocator.Instance.ResolveLocation(
                        defaultCompanyRouteLocation), user);

                _companyRouteRepositoryMap.Add(accountId, new MCompanyRouteRepository(routeFoundationAdapter));
            }

            return _companyRouteRepositoryMap[accountId];
        }

        /// <summary>
        /// Looks for a folder directly under the shared data path whose name equals the ICAO_ID
        /// (case-sensitive) and that maps back to a configured account; only then are keys added.
        /// Existing keys are left alone, so repeated calls never reset a lock state or baseline. If
        /// no folder matches, nothing is added and the getters' defaults apply, so locking counts
        /// as enabled.
        /// </summary>
        private void InitializeCompanyRouteLocation(IUser user)
        {
            var companyName = user.CurrentAccount.ICAO_ID;

            foreach (var item in Directory.GetDirectories(EApplication.GenericInstance.ApplicationSettings.SharedDataPath.Path))
            {
                var directoryInfo = new ASDirectory(item);

                var iCAO_ID = directoryInfo.DirectoryInfo.Name;

                if (String.IsNullOrEmpty(iCAO_ID) || iCAO_ID != companyName) continue;

                var account = PPS2CBSettings.GetAccountByICAOId(iCAO_ID);

                if(account == null) continue;

                if (!_companyRoutesEditorLockStateList.ContainsKey(iCAO_ID))
                    _companyRoutesEditorLockStateList.Add(
                        iCAO_ID, CompanyRoutesEditorLockStates.None);

                if (!_companyRoutesDatabaseChecksumList.ContainsKey(iCAO_ID))
                    _companyRoutesDatabaseChecksumList.Add(
                        iCAO_ID, null);

                // The locking flag comes from the account's configuration Features and is read
                // once per account for the life of the singleton.
                if (!_companyRoutesEditorUseDatabaseLockList.ContainsKey(iCAO_ID))
                    _companyRoutesEditorUseDatabaseLockList.Add(
                        iCAO_ID, ConfigurationHelper.GetConfiguration(account).Features.RouteDatabaseLockingBool);
            }
        }

        #region Edit Routes Operations

        /// <summary>
        /// Returns a fresh result without touching the file when locking is disabled. Otherwise it
        /// runs the checksum check first; if the route file changed since the baseline, it returns
        /// NotValidData and writes no entry. If the check passes, it stores the computed state,
        /// appends an entry for this process when absent, and reports a Read outcome as DataLocked
        /// naming the blocking user. A baseline is recorded only when none exists yet.
        /// </summary>
        public CompanyRoutesEditorManagerResult SetLock(
            IUser currentUser,
            CompanyRoutesEditorProgramAccessTypes accessType)
        {
            CompanyRoutesEditorManagerResult result = null;

            if (GetStoredRoutesEditorUseDatabaseLock(currentUser))
            {
                var lockStates =
                    ReadStoredRoutesEditorLocks(currentUser);

                if (RoutesDatabaseValid(
                    currentUser,
                    lockStates, 
                    GetStoredRoutesDatabaseChecksum(currentUser),
                    out result))
                {
                    CompanyRoutesEditorLock conflictingUser = null;

                    var lockState =
                        CalculatedStoredRoutesEditorLockState(
                            currentUser.UserName.ToString(),
                            _companyRoutesEditorManagerId,
                            accessType,
                            lockStates, out conflictingUser);

                    // Must be set before lockData is built, because lockData reads the state back.
                    SetStoredRoutesEditorLockState(currentUser, lockState);

                    var lockData =
                        new CompanyRoutesEditorLock()
                        {
                            UserName = currentUser.UserName.ToString(),
                            CompanyRoutesEditorManagerId =
					            _companyRoutesEditorManagerId,
                            ProgramAccessType = accessType,
                            LockState =
					            GetStoredRoutesEditorLockState(currentUser)
                        };

                    // List.Contains uses the entry type's Equals; the file is rewritten only when
                    // an entry is appended.
                    if (!lockStates.Contains(lockData))
                    {
                        lockStates.Add(lockData);

                        WriteStoredRoutesEditorLocks(
                            currentUser,
                            lockStates);
                    }

                    // conflictingUser is non-null here, because Read arises only when a Write
                    // entry with another manager id was found.
                    if (
                        GetStoredRoutesEditorLockState(currentUser)
                            == CompanyRoutesEditorLockStates.Read)
                    {
                        result.ResultType =
                            CompanyRoutesEditorManagerResultTypes.DataLocked;
                        result.ResultMesssage = string.Format(
                            _companyRoutesEditor_Msg_DataLocked,
                            conflictingUser.UserName,
                            conflictingUser.ProgramAccessType);
                    }

                    // Keeping an existing baseline means later checks still compare against the
                    // file as first seen, so changes made by others in between are caught.
                    if (GetStoredRoutesDatabaseChecksum(currentUser) == null)
                    {
                        SetRoutesDatabaseChecksum(currentUser);
                    }
                }
            }
            else
            {
                result = new CompanyRoutesEditorManagerResult();
            }

            return result;
        }

        /// <summary>
        /// After the same checksum check as SetLock, a Write request demotes every non-LastModified
        /// entry of the blocking user and process to Read. It then sets this process's state to
        /// newLockState. Existing entries for this user and process are updated in place; a new
        /// entry is appended only if none exist. The whole list is written back either way.
        /// </summary>
        public CompanyRoutesEditorManagerResult OverrideLock(
            IUser currentUser,
            CompanyRoutesEditorProgramAccessTypes accessType,
            CompanyRoutesEditorLockStates newLockState = CompanyRoutesEditorLockStates.Write)
        {
            CompanyRoutesEditorManagerResult result = null;

            if (GetStoredRoutesEditorUseDatabaseLock(currentUser))
            {
                var lockStates
                    = ReadStoredRoutesEditorLocks(currentUser);

                if (RoutesDatabaseValid(
                    currentUser,
                    lockStates,
                    GetStoredRoutesDatabaseChecksum(currentUser),
                    out result))
                {
                    CompanyRoutesEditorLock conflictingUser = null;

                    var lockState =
                        CalculatedStoredRoutesEditorLockState(
                            currentUser.UserName.ToString(),
                            _companyRoutesEditorManagerId,
                            accessType,
                            lockStates,
                            out conflictingUser);

                    SetStoredRoutesEditorLockState(
                        currentUser, lockState);

                    // Example: the file holds USER1 with another id as Write; that entry becomes
                    // Read and the loop below gives this process Write. If the blocking entry
                    // belongs to this user and process, it is demoted here and then restored
                    // below.
                    if (conflictingUser != null
                        && newLockState ==
                        CompanyRoutesEditorLockStates.Write)
                    {
                        foreach (var lockStateEntry in lockStates)
                        {
                            if (lockStateEntry.UserName.Equals(
                                conflictingUser.UserName.ToUpper())
                                && lockStateEntry.CompanyRoutesEditorManagerId
                                == conflictingUser.CompanyRoutesEditorManagerId
                                && lockStateEntry.LockState !=
                                CompanyRoutesEditorLockStates.LastModified)
                            {
                                lockStateEntry.LockState =
                                    CompanyRoutesEditorLockStates.Read;
                            }
                        }
                    }

                    SetStoredRoutesEditorLockState(
                        currentUser, newLockState);

                    // Stays true only when the loop below finds no entry for this user and
                    // process, which decides whether a new one is appended.
                    var mergeSucceeded = true;

                    foreach (var lockStateEntry in lockStates)
                    {
                        // Stored names are upper-cased on read, hence ToUpper here; LastModified
                        // entries are skipped so the last-modifier record survives.
                        if (lockStateEntry.UserName.Equals(
                            currentUser.UserName.ToString().ToUpper())
                            && lockStateEntry.CompanyRoutesEditorManagerId
                            == _companyRoutesEditorManagerId
                            && lockStateEntry.LockState !=
                            CompanyRoutesEditorLockStates.LastModified)
                        {
                            lockStateEntry.LockState =
                                GetStoredRoutesEditorLockState(currentUser);

                            mergeSucceeded = false;
                        }
                    }

                    if (mergeSucceeded)
                    {
                        var lockData =
                            new CompanyRoutesEditorLock()
                            {
                                UserName = currentUser.UserName.ToString(),
                                CompanyRoutesEditorManagerId =
                                    _companyRoutesEditorManagerId,
                                ProgramAccessType = accessType,
                                LockState =
                                    GetStoredRoutesEditorLockState(currentUser)
                            };

                        lockStates.Add(lockData);
                    }

                    WriteStoredRoutesEditorLocks(
                        currentUser, lockStates);
                }
            }
            else
            {
                result = new CompanyRoutesEditorManagerResult();
            }

            return result;
        }

        /// <summary>
        /// Removes this user's entries for this process and resets the in-memory state to None.
        /// Kept: other users in this process, all other processes, and every LastModified entry, so
        /// the last-modifier record outlives the release. With an empty or missing file nothing is
        /// written, but the state is still reset.
        /// </summary>
        public void ReleaseLock(IUser currentUser)
        {
            if (GetStoredRoutesEditorUseDatabaseLock(currentUser))
            {
                var lockStates =
                    ReadStoredRoutesEditorLocks(currentUser);

                if (lockStates.Count > 0)
                {
                    var newLockStates =
                        new List<CompanyRoutesEditorLock>();

                    foreach (var lockStateEntry in lockStates)
                    {
                        // && binds tighter than ||, so an entry is kept unless it has this user,
                        // this manager id and a state other than LastModified.
                        if (!lockStateEntry.UserName.Equals(
                            currentUser.UserName.ToString().ToUpper())
                            && lockStateEntry.CompanyRoutesEditorManagerId
                            == _companyRoutesEditorManagerId
                            || lockStateEntry.CompanyRoutesEditorManagerId
                            != _companyRoutesEditorManagerId
                            || lockStateEntry.LockState
                            == CompanyRoutesEditorLockStates.LastModified)
                        {
                            newLockStates.Add(lockStateEntry);
                        }
                    }

                    WriteStoredRoutesEditorLocks(
                        currentUser, newLockStates);
                }

                SetStoredRoutesEditorLockState(
                    currentUser, CompanyRoutesEditorLockStates.None);
            }
        }

        /// <summary>
        /// Drops all LastModified entries and appends one for the current user and this process, so
        /// after the write the file names exactly one last modifier. RoutesDatabaseValid quotes
        /// that user when the checksum no longer matches.
        /// </summary>
        public void SetRoutesDatabaseLastModifiedState(
            IUser currentUser,
            CompanyRoutesEditorProgramAccessTypes accessType)
        {
            if (GetStoredRoutesEditorUseDatabaseLock(currentUser))
            {
                var lockStates =
                    new List<CompanyRoutesEditorLock>();

                var currentLocks =
                    ReadStoredRoutesEditorLocks(currentUser);

                if (currentLocks.Count > 0)
                {
                    foreach (var lockStateEntry in currentLocks)
                    {
                        if (lockStateEntry.LockState
                            != CompanyRoutesEditorLockStates.LastModified)
                        {
                            lockStates.Add(lockStateEntry);
                        }
                    }
                }

                var lockData =
                    new CompanyRoutesEditorLock()
                    {
                        UserName = currentUser.UserName.ToString(),
                        CompanyRoutesEditorManagerId =
                            _companyRoutesEditorManagerId,
                        ProgramAccessType = accessType,
                        LockState = CompanyRoutesEditorLockStates.LastModified
                    };

                lockStates.Add(lockData);

                WriteStoredRoutesEditorLocks(
                    currentUser,
                    lockStates);
            }
        }

        /// <summary>
        /// Re-takes the baseline after this process's own saves, so they are not later reported as
        /// changes by others.
        /// </summary>
        public void SetRoutesDatabaseChecksum(IUser currentUser)
        {
            if (GetStoredRoutesEditorUseDatabaseLock(currentUser))
            {
                SetStoredRoutesDatabaseChecksum(
                    currentUser, CalculatedRoutesDatabaseChecksum(currentUser));
            }
        }

        #region CompanyRouteProvider Operations

        /// <summary>
        /// If SetLock reports anything but None, the user either takes over via OverrideLock or
        /// cancels; cancelling returns false without touching the repository. The variant is
        /// validated and any route with routeUniqueId is deleted before the new one is created; a
        /// failed check or delete throws. The last modifier is then written with PPS8 rather than
        /// accessType, and the baseline is refreshed. ReleaseLock runs on success, cancel and
        /// failure alike.
        /// </summary>
        public static bool SaveRoute(
	    	IUser currentUser,
	    	CompanyRoutesEditorProgramAccessTypes accessType,
            EFlightRoute route,
            string routeType,
            string routeVariant,
            string routeRemarks,
            string SIDIdent,
            string STARIdent,
            string routeUniqueId)
        {
	    	var saved = true;

            try
            {
                CompanyRoutesEditorManagerResult result = null;

                // Disallow other users from making changes. SetLock takes the baseline only when
                // none exists, so its validity check detects changes made by others since then.
                result = Instance.SetLock(currentUser, accessType);

                // result is never null: SetLock returns either a fresh result or the one
                // RoutesDatabaseValid filled.
                if (!result.ResultType.Equals(
                    CompanyRoutesEditorManagerResultTypes.None))
                {
                    // The prompt shows either the DataLocked or the NotValidData text; after Yes
                    // the save proceeds in both cases, since OverrideLock's result is not
                    // examined.
                    if (MessageBox.Show(
                        result.ResultMesssage,
                        "Save Route",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        // Override lock/take over session.
                        Instance.OverrideLock(
                            currentUser,
                            accessType,
                            CompanyRoutesEditorLockStates.Write);
                    }
                    else
                    {
                        saved = false;
                    }
                }

                // Save the route.
                if (saved)
                {
                    var repository =
                        Instance.GetCompanyRouteRepository(currentUser);

                    var adepIdent =
                        route.DepartureAirport.Airport.Identifier;

                    var destIdent =
                        route.DestinationAirport.Airport.Identifier;

                    // Checked before any delete, so an invalid variant leaves the stored route
                    // untouched.
                    if (repository.IsRouteVariantValid(routeVariant) == false)
                    {
                        throw new ApplicationException(
                            string.Format(
                                "(C10E353E-4FBD-4273-897A-B636BAEC9916) ID:{0}-{1} - Invalid route variant",
                                adepIdent,
                                destIdent));
                    }

                    // Delete exisiting route if it exists.
                    if (repository.DoesRouteExist(routeUniqueId) == true && repository.DeleteRoute(routeUniqueId) == false)
                    {
                        // Only an existing route whose delete returns false aborts; a route that
                        // does not exist yet is simply created.
                        throw new ApplicationException(
                            string.Format(
                                "(C10E353E-4FBD-4273-897A-B636BAEC9915) ID:{0}-{1} - Error replacing existing route",
                                adepIdent,
                                destIdent));
                    }

                    repository.CreateRoute(route, routeType, routeVariant, routeRemarks, SIDIdent, STARIdent);
                    Instance.SetRoutesDatabaseLastModifiedState(currentUser, CompanyRoutesEditorProgramAccessTypes.PPS8);
                    Instance.SetRoutesDatabaseChecksum(currentUser);
                }
            }
            catch (Exception e)
            {
                // Rethrows as a plain Exception carrying only the message, so the original type
                // and stack trace are lost; finally still releases the lock.
                throw new Exception(e.Message);
            }
            finally
            {
                Instance.ReleaseLock(currentUser);
            }

            return saved;
        }

        /// <summary>
        /// Same lock, prompt and release sequence as SaveRoute, but stores the whole collection via
        /// SaveAsDefaultRoutes and records the last modifier with the given accessType; a declined
        /// prompt skips the save.
        /// </summary>
        public static void SaveRoutes(
	    	IUser currentUser,
	    	CompanyRoutesEditorProgramAccessTypes accessType,
            IEnumerable<EFlightRoute> routes)
        {
            try
            {
                var save = true;
                CompanyRoutesEditorManagerResult result = null;

                // Disallow other users from making changes.
                result = Instance.SetLock(currentUser, accessType);

                if (!result.ResultType.Equals(
                    CompanyRoutesEditorManagerResultTypes.None))
                {
                    if (MessageBox.Show(
                        result.ResultMesssage,
                        "Save Routes",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        // Override lock/take over session.
                        Instance.OverrideLock(
                            currentUser,
                            accessType,
                            CompanyRoutesEditorLockStates.Write);
                    }
                    else
                    {
                        save = false;
                    }
                }

                // Save the routes
                if (save)
                {
                    Instance.GetCompanyRouteRepository(currentUser)
                        .SaveAsDefaultRoutes(routes);

                    Instance.SetRoutesDatabaseLastModifiedState(
                        currentUser, accessType);
                    Instance.SetRoutesDatabaseChecksum(currentUser);
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.Message);
            }
            finally
            {
                Instance.ReleaseLock(currentUser);
            }
        }

        /// <summary>
        /// Writes without taking the lock; afterwards, when locking is enabled, it records the last
        /// modifier and re-takes the baseline. Returns the id the repository assigns.
        /// </summary>
        public static string CreateRoute(
	    	IUser currentUser,
	    	CompanyRoutesEditorProgramAccessTypes accessType,
            ClsRouteListItem route)
        {
            var rUId =
                Instance.GetCompanyRouteRepository(currentUser).CreateRoute(route);

            if (Instance.GetStoredRoutesEditorUseDatabaseLock(currentUser))
            {
                Instance.SetRoutesDatabaseLastModifiedState(
                    currentUser, accessType);
                Instance.SetRoutesDatabaseChecksum(currentUser);
            }

            return rUId;
        }

        /// <summary>
        /// Same pattern as CreateRoute for an existing route.
        /// </summary>
        public static void UpdateRoute(
	    	IUser currentUser,
	    	CompanyRoutesEditorProgramAccessTypes accessType,
            ClsRouteListItem route)
        {
            Instance.GetCompanyRouteRepository(currentUser).UpdateRoute(route);

            if (Instance.GetStoredRoutesEditorUseDatabaseLock(currentUser))
            {
                Instance.SetRoutesDatabaseLastModifiedState(
                    currentUser, accessType);
                Instance.SetRoutesDatabaseChecksum(currentUser);
            }
        }

        /// <summary>
        /// Passes the whole list to the repository in one call, then does the same bookkeeping as
        /// CreateRoute.
        /// </summary>
        public static void SaveAllRoutes(
	    	IUser currentUser,
	    	CompanyRoutesEditorProgramAccessTypes accessType,
            List<ClsRouteListItem> routeList)
        {
            Instance.GetCompanyRouteRepository(currentUser).SaveAllRoutes(routeList);

            if (Instance.GetStoredRoutesEditorUseDatabaseLock(currentUser))
            {
                Instance.SetRoutesDatabaseLastModifiedState(currentUser, accessType);
                Instance.SetRoutesDatabaseChecksum(currentUser);
            }
        }

        /// <summary>
        /// Passes null for both the ATC route and flight-level overrides, so route.Route is checked
        /// at route.Flightlevel.
        /// </summary>
        public static void ValidateRoute(
            IUser currentUser,
	    	CompanyRoutesEditorProgramAccessTypes accessType,
            ClsRouteListItem route,
            INAVDataSet currentNAVCycle,
            bool onlySyntax = true)
        {
	    	ValidateRoute(
                currentUser, 
                accessType, 
                route, 
                currentNAVCycle,
                null,
                null,
                onlySyntax);
        }

        /// <summary>
        /// Joins SID, route body and STAR with single spaces; the body is atcRoute when non-null,
        /// else route.Route, and fl overrides route.Flightlevel. Example: SID "AAA1A", body "DCT
        /// BBB" and STAR "CCC2B" give "AAA1A DCT BBB CCC2B". The validation result becomes a state
        /// that is written back onto route.
        /// </summary>
        public static void ValidateRoute(
            IUser currentUser,
	    	CompanyRoutesEditorProgramAccessTypes accessType,
            ClsRouteListItem route,
            INAVDataSet currentNavCycle,
            string atcRoute,
            string fl,
            bool onlySyntax = true)
         {
            string flightLevel = route.Flightlevel;
            string strRoute = string.Empty;

            #region Prepare some strings
            if (!string.IsNullOrEmpty(route.SIDIdent))
                strRoute = route.SIDIdent + " ";

            // An empty but non-null atcRoute still replaces route.Route.
            if (atcRoute != null)
            {
                strRoute += atcRoute;
            }
            else
            {
                strRoute += route.Route;
            }
            
            if (!string.IsNullOrEmpty(route.STARIdent))
                strRoute = strRoute + " " + route.STARIdent;
            #endregion

            // One day after the cycle start, the same date GetNavValidator uses when it rebuilds
            // the lookup.
            DateTime flDate = currentNavCycle.ValidFrom.AddDays(+1);
            IUser user = currentUser;

            #region Validate cruise level
            if (fl != null)
                flightLevel = fl;
            #endregion

            #region Validate route
            var validator = GetNavValidator(user, currentNavCycle);

            var result = validator.ValidateRoute(flDate, user, flightLevel, route.Adep, route.Dest, strRoute, onlySyntax, currentNavCycle);
            #endregion

            var state = CompanyRouteValidationStateHandler.GetValidationState(route, result, currentNavCycle);
            CompanyRouteValidationStateHandler.UpdateRouteBasedOnValidationState(state, route, result, currentNavCycle);
        }

         /// <summary>
         /// Rebuilds the static lookup only when it is missing or its ConnString differs from this
         /// cycle's connection string, and refreshes user data only when the user id changes. Each
         /// call returns a new RouteValidator over the shared lookup.
         /// </summary>
         private static SelnoTix.Business.Logic.Aviation.Route.RouteValidator GetNavValidator(IUser user, INAVDataSet currentNavCycle)
         {
             string navConnectionString = EApplication.GenericInstance.ApplicationSettings.GetNAV2ConnectionString(currentNavCycle, null, true);

             if (NavLookup == null || NavLookup.ConnString != navConnectionString)
             {
                 NavLookup = new NavLookupService(currentNavCycle.ValidFrom.AddDays(+1));
             }

             if (user.Id != NavLookup.UserId)
             {
                 NavLookup.UpdateUserData(user);
             }

             var validator = new SelnoTix.Business.Logic.Aviation.Route.RouteValidator(NavLookup);

             return validator;

         }
        #endregion

        #endregion

        #endregion

        #region Private static methods

        /// <summary>
        /// Stops at the first Write entry in file order and makes it conflictingUser, even when it
        /// is this process's own. The result is Write when that entry carries
        /// storedRoutesEditorManagerId or when no Write entry exists, and Read otherwise. userName
        /// and accessType do not affect it. Example: [USER1, other id, Write] gives Read with
        /// USER1; an empty list gives Write and null.
        /// </summary>
        private static CompanyRoutesEditorLockStates
            CalculatedStoredRoutesEditorLockState(string userName,
            Guid storedRoutesEditorManagerId,
            CompanyRoutesEditorProgramAccessTypes accessType,
            List<CompanyRoutesEditorLock> lockStates,
            out CompanyRoutesEditorLock conflictingUser)
        {
            var result = CompanyRoutesEditorLockStates.Read;
            conflictingUser = null;

            if (lockStates.Count > 0)
            {
                foreach (var lockState in lockStates)
                {
                    if (lockState.LockState
                    == CompanyRoutesEditorLockStates.Write)
                    {
                        conflictingUser = lockState;

                        if (lockState.CompanyRoutesEditorManagerId
                            == storedRoutesEditorManagerId)
                        {
                            result = CompanyRoutesEditorLockStates.Write;
                        }

                        break;
                    }
                }
            }

            if (conflictingUser == null)
            {
                result = CompanyRoutesEditorLockStates.Write;
            }

            return result;
        }

        /// <summary>
        /// Any failure, including building the repository, yields null; a null value never equals a
        /// stored baseline, so the validity check then reports NotValidData.
        /// </summary>
        private static string
            CalculatedRoutesDatabaseChecksum(IUser user)
        {
            string result = null;

            try
            {
                result =
                    new ASFileName(
                        Instance.GetCompanyRouteRepository(user).CompanyRouteFileName).CalculateCRCCode();
            }
            catch (Exception)
            {
            }

            return result;
        }

        /// <summary>
        /// Returns true with a fresh result when there is no baseline yet or it still matches the
        /// current CRC. On a mismatch it sets NotValidData and names the first LastModified user,
        /// or "??". result is always assigned, which SetLock's callers rely on.
        /// </summary>
        private static bool RoutesDatabaseValid(
            IUser user,
            List<CompanyRoutesEditorLock> lockStates,
            string storedRoutesDatabaseChecksum,
            out CompanyRoutesEditorManagerResult result)
        {
            var valid = true;
            result = new CompanyRoutesEditorManagerResult();

            CompanyRoutesEditorLock lastModifiedUser = null;

            if (storedRoutesDatabaseChecksum != null)
            {
                if (
                    !storedRoutesDatabaseChecksum.Equals(
                        CalculatedRoutesDatabaseChecksum(user)))
                {
                    valid = false;

                    result.ResultType =
                        CompanyRoutesEditorManagerResultTypes.NotValidData;

                    if (lockStates.Count > 0)
                    {
                        foreach (var lockState in lockStates)
                        {
                            if (lockState.LockState
                                == CompanyRoutesEditorLockStates.LastModified)
                            {
                                lastModifiedUser = lockState;
                                break;
                            }
                        }
                    }

                    var lastModifiedUserName = "??";

                    if (lastModifiedUser != null)
                    {
                        lastModifiedUserName = lastModifiedUser.UserName;
                    }

                    result.ResultMesssage = string.Format(
                        _companyRoutesEditor_Msg_NotValidData,
                        lastModifiedUserName);
                }
            }

            return valid;
        }

        /// <summary>
        /// Returns an empty list when the directory or the file is missing. Each non-empty line
        /// must read user,guid,accessType,lockState; blank lines, such as the one written for an
        /// empty list, are skipped. User names are upper-cased here for later comparisons, and the
        /// access value CreateFlightRoute is mapped to PPS8. A short line, bad guid or unknown enum
        /// name fails the whole read.
        /// </summary>
        private static List<CompanyRoutesEditorLock>
            ReadStoredRoutesEditorLocks(IUser user)
        {
            var result = new List<CompanyRoutesEditorLock>();

            try
            {
                ASDirectory sharedDataDir = EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(user.CurrentAccount);

                if (sharedDataDir.Exists)
                {
                    var lockFileInfo =
                        new FileInfo(
                            sharedDataDir.Path +
                            "\\" + _companyRoutesEditorLockFileName);

                    if (lockFileInfo.Exists)
                    {
                        using (var lockFileSr =
                            new StreamReader(lockFileInfo.FullName))
                        {
                            while (!lockFileSr.EndOfStream)
                            {
                                var line = lockFileSr.ReadLine();

                                if (!string.IsNullOrEmpty(line))
                                {
                                    var lineItems = line.Split(',');
                                    var valueProgramAccessTypes = lineItems[2];

                                    if (!string.IsNullOrEmpty(valueProgramAccessTypes)
                                        && valueProgramAccessTypes.Equals("CreateFlightRoute"))
                                    {
                                        valueProgramAccessTypes = CompanyRoutesEditorProgramAccessTypes.PPS8.ToString();
                                    }

                                    var lockState =
                                        new CompanyRoutesEditorLock()
                                        {
                                            UserName = lineItems[0].ToUpper(),
                                            CompanyRoutesEditorManagerId
                                                = new Guid(lineItems[1]),
                                            ProgramAccessType
                                                = (CompanyRoutesEditorProgramAccessTypes)
                                                Enum.Parse(typeof(CompanyRoutesEditorProgramAccessTypes),
                                                valueProgramAccessTypes),
                                            LockState
                                                = (CompanyRoutesEditorLockStates)
                                                Enum.Parse(
                                                typeof(CompanyRoutesEditorLockStates),
                                                lineItems[3])
                                        };

                                    result.Add(lockState);
                                }
                            }
                            lockFileSr.Close();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.Message);
            }

            return result;
        }

        /// <summary>
        /// Overwrites the file with one line per entry in the reader's format, e.g.
        /// "USER1,&lt;guid&gt;,PPS8,Write", or one blank line for an empty or null list. Returns
        /// false without writing when the shared directory is missing; the shown callers ignore the
        /// result.
        /// </summary>
        private static bool WriteStoredRoutesEditorLocks(IUser user, List<CompanyRoutesEditorLock> lockStates)
        {
            var success = false;

            try
            {
                ASDirectory sharedDataDir = EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(user.CurrentAccount);

                if (sharedDataDir.Exists)
                {
                    var lockFileInfo =
                        new FileInfo(sharedDataDir.Path
                            + "\\" + _companyRoutesEditorLockFileName);

                    using (var lockFileSw =
                        new StreamWriter(lockFileInfo.FullName))
                    {
                        if (lockStates != null
                            && lockStates.Count > 0)
                        {
                            foreach (var lockState in lockStates)
                            {
                                lockFileSw.WriteLine(
                                            string.Format(
                                                "{0},{1},{2},{3}",
                                                lockState.UserName.ToUpper(),
                                                lockState.CompanyRoutesEditorManagerId,
                                                lockState.ProgramAccessType.ToString(),
                                                lockState.LockState.ToString()));
                            }

                            success = true;
                        }
                        else
                        {
                            lockFileSw.WriteLine(string.Empty);
                            success = true;
                        }

                        lockFileSw.Close();
                    }
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.Message);
            }

            return success;
        }

        #endregion

        #region Private instance methods

        #region Edit Routes Operations

        /// <summary>
        /// Any lookup failure, such as an account never seeded or a null account, is swallowed and
        /// None is returned.
        /// </summary>
        private CompanyRoutesEditorLockStates GetStoredRoutesEditorLockState(IUser user)
        {
            var lockState = CompanyRoutesEditorLockStates.None;

            try
            {
                lockState = _companyRoutesEditorLockStateList[user.CurrentAccount.ICAO_ID];
            }
            catch (Exception)
            {
            }

            return lockState;
        }

        /// <summary>
        /// The indexer adds the key when missing; failures are swallowed.
        /// </summary>
        private void SetStoredRoutesEditorLockState(IUser user, CompanyRoutesEditorLockStates lockState)
        {
            try
            {
                _companyRoutesEditorLockStateList[user.CurrentAccount.ICAO_ID] = lockState;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// A null result means no baseline, which the validity check treats as nothing to compare.
        /// </summary>
        private string GetStoredRoutesDatabaseChecksum(IUser user)
        {
            string checkSum = null;

            try
            {
                checkSum = _companyRoutesDatabaseChecksumList[user.CurrentAccount.ICAO_ID];
            }
            catch (Exception)
            {
            }

            return checkSum;
        }

        private void SetStoredRoutesDatabaseChecksum(IUser user, string checkSum)
        {
            try
            {
                _companyRoutesDatabaseChecksumList[user.CurrentAccount.ICAO_ID] = checkSum;
            }
            catch (Exception)
            {
            }
        }


        /// <summary>
        /// Defaults to true, so an unseeded account is treated as using the lock file.
        /// </summary>
        private bool GetStoredRoutesEditorUseDatabaseLock(IUser user)
        {
            var bLock = true;

            try
            {
                bLock = _companyRoutesEditorUseDatabaseLockList[user.CurrentAccount.ICAO_ID];
            }
            catch (Exception)
            {
            }

            return bLock;
        }

        #endregion

        #endregion
    }
}
