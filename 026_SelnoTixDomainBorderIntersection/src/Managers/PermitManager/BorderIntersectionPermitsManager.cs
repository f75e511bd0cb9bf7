/*
 * Gives a user access to border-crossing permits and to a fixed list of STS values. The
 * constructor resolves the permit directory for the user's current account and loads the STS list
 * from an XML file. A CSV adapter for that directory is created on first access to permits, and
 * the manager subscribes to it, so file reloads reach DataChanged subscribers here. Permit lookup
 * for a flight runs a new BorderIntersectionPermitMatcher over the full cached permit list on each
 * call.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.BorderIntersection;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Utility.ASIoUtility;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;


namespace SelnoTix.Domain.BorderIntersection.Managers.PermitManager
{
    /// <summary>
    /// Per-user manager that owns its own CSV adapter.
    /// </summary>
    public sealed class BorderIntersectionPermitsManager : MBaseUserManager<string, BorderIntersectionPermit>
    {
        /// <summary>
        /// Both locks are static, so they are shared by every manager instance, and adapter
        /// creation is serialized across all users.
        /// </summary>
        private static readonly object adapterLock = new object();
        private static readonly object ctorLock = new object();

        /// <summary>
        /// Volatile so the double-checked creation in CSVAdapter publishes a fully built
        /// adapter to other threads.
        /// </summary>
        private volatile BorderIntersectionPermitsCSVAdapter adapter;
        /// <summary>
        /// Resolved once in the constructor, and it must be a directory address because CSVAdapter
        /// casts it to one.
        /// </summary>
        private readonly IAddress address;

        public event EventHandler DataChanged;

        /// <summary>
        /// Holds the text of each "add" element in the STS XML file.
        /// </summary>
        private readonly List<string> stsList = new List<string>();

        public BorderIntersectionPermitsManager(IUser user, string stsFileName = "stsList.xml")
            : base(user)
        {
            address = new MBorderIntersectionPermitsLocator().ResolveLocation(MBorderIntersectionPermitsDefaultLocation.Create(user.CurrentAccount));
            if (stsList.Count == 0)
            {
                lock (ctorLock)
                {
                    if (stsList.Count > 0) return;
                    // The file lives in the program-data directory for permit configuration. If it
                    // is absent, the list stays empty and no error is raised.
                    var path = Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramDataDir(ASInterfaces.SettingsInterfaces.PPSDataType.ASPermitConfig).Path, stsFileName);
                    var doc = new XmlDocument();
                    if (File.Exists(path))
                    {
                        doc.Load(path);
                        XmlNodeList nodes = doc.SelectNodes("//add");
                        // Every "add" element anywhere in the document adds its inner text,
                        // duplicates included.
                        if (nodes != null) foreach (XmlNode node in nodes) stsList.Add(node.InnerText);
                    }
                }
            }
        }

        private void OnDataChanged(EventArgs e)
        {
            DataChanged?.Invoke(this, e);
        }

        /// <summary>
        /// Passes the adapter's reload notice on to this manager's own subscribers, keeping the
        /// same event arguments.
        /// </summary>
        private void csvAdapter_DataChanged(object sender, EventArgs e)
        {
            OnDataChanged(e);
        }

        /// <summary>
        /// The adapter is built from this manager's resolved address and user on first use.
        /// </summary>
        private BorderIntersectionPermitsCSVAdapter CSVAdapter
        {
            get
            {
                // The first check skips the lock once the adapter exists, and the check inside the
                // lock stops two threads from both creating one.
                if (adapter == null)
                {
                    lock (adapterLock)
                    {
                        if (adapter == null)
                        {
                            // The adapter constructor throws if permit.csv is missing, so this
                            // error appears on the first permit request and not when the manager
                            // is constructed.
                            adapter = new BorderIntersectionPermitsCSVAdapter(((MDirectoryAddress)address).Path, User);
                            // This manager's handler is subscribed, so it raises DataChanged on reload.
                            adapter.DataChanged += csvAdapter_DataChanged;
                        }
                    }
                }
                return adapter;
            }
        }

        public IEnumerable<IBorderIntersectionPermit> GetPermitsFor(IEFlightSpecification flightSpec)
        {
            var matcher = new BorderIntersectionPermitMatcher(GetAllPermits());
            // A specification that is not an EFlightSpecification reaches the matcher as null.
            return matcher.GetPermits(flightSpec as EFlightSpecification);
        }

        public IEnumerable<string> GetStaticSTSList()
        {
            // Returns the stored list itself, not a copy.
            return this.stsList;
        }

        /// <summary>
        /// Reads the CSV file on the first call and after each reload, and otherwise returns the
        /// cached list.
        /// </summary>
        public IEnumerable<IBorderIntersectionPermit> GetAllPermits() => CSVAdapter.GetPermits();

        protected override ASMediator.MGenericCompositeRepository<string, BorderIntersectionPermit> GetCompositeRepoType() => throw new NotImplementedException();
        protected override ASMediator.MGenericRepository<string, BorderIntersectionPermit> instantiateRepository(ASInterfaces.AdapterInterfaces.IMGenericAdapter<string, BorderIntersectionPermit> adp) => throw new NotImplementedException();
        protected override ASInterfaces.AdapterInterfaces.IMAdapterFactory<string, BorderIntersectionPermit> getAdapterFacotry() => throw new NotImplementedException();
        protected override IMLocator GetLocator() => throw new NotImplementedException();
    }
}
