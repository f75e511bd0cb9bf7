using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.ApplicationInterface;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ManagerRepository;
using System;

namespace ASConfiguration
{
    /// <summary>
    /// The running application. Every program starts it first with its manager factory; from then on
    /// the one generic managers repository (application settings, licences, generic managers) and the
    /// per-user repositories are reached through here.
    /// </summary>
    public class EApplication : IASApplication
    {
        #region Members
        private static EApplication s_Instance;
        private static readonly object s_Lock = new object();

        private readonly IManagerFactory r_ManagerFactory;
        private readonly MGenericManagersRepository r_GenericRepository;
        #endregion

        #region Constructor
        private EApplication(IManagerFactory factory)
        {
            r_ManagerFactory = factory;
            r_GenericRepository = new MGenericManagersRepository(factory);
        }
        #endregion

        #region Start
        /// <summary>
        /// Starts the application with the factory that creates its managers. Started again with the
        /// same factory, the running application and its managers stay; another factory starts anew.
        /// </summary>
        public static void StartApplication(IManagerFactory factory)
        {
            if (factory == null)
            {
                throw new ArgumentNullException(nameof(factory));
            }
            lock (s_Lock)
            {
                if (s_Instance == null || s_Instance.r_ManagerFactory != factory)
                {
                    s_Instance = new EApplication(factory);
                }
            }
        }
        #endregion

        #region Static access
        /// <summary>
        /// The started application; null before StartApplication.
        /// </summary>
        public static EApplication Instance
        {
            get { return s_Instance; }
        }

        /// <summary>
        /// The generic managers repository; null before StartApplication.
        /// </summary>
        public static IGenericManagersRepository GenericInstance
        {
            get { return s_Instance?.GenericManagerRepository; }
        }

        /// <summary>
        /// The managers repository of the given user.
        /// </summary>
        public static IUserSpecificManagersRepository UserInstance(IUser user)
        {
            if (s_Instance == null)
            {
                throw new InvalidOperationException("The application is not started. Invoke 'StartApplication' at startup.");
            }
            return s_Instance.GenericManagerRepository.UserInstance(user);
        }

        /// <summary>
        /// The managers repository of the current user of the application settings; null before
        /// StartApplication or while no user is current.
        /// </summary>
        public static IUserSpecificManagersRepository DefaultUserInstance
        {
            get { return s_Instance?.DefaultUserSpecificManagerRepository; }
        }
        #endregion

        #region IASApplication
        public IGenericManagersRepository GenericManagerRepository
        {
            get { return r_GenericRepository; }
        }

        public IUserSpecificManagersRepository DefaultUserSpecificManagerRepository
        {
            get
            {
                IUser currentUser = r_GenericRepository.ApplicationSettings.CurrentUser;
                return currentUser == null ? null : r_GenericRepository.UserInstance(currentUser);
            }
        }
        #endregion
    }
}
