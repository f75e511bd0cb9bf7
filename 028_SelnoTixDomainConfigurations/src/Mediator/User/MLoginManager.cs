/*
 * Keeps one lazily created instance whose LoggedInUsers dictionary maps IUser to IUser. The
 * instance is created under a static lock, so concurrent first calls receive the same object.
 */
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Configurations.Mediator.User
{
    public class MLoginManager
    {
        static MLoginManager m_Instance;
        static object s_LockObject = new object();

        MLoginManager()
        {
            LoggedInUsers = new Dictionary<IUser, IUser>();
        }

        public Dictionary<IUser, IUser> LoggedInUsers { get; private set; }

        public static MLoginManager Instance()
        {
            lock (s_LockObject)
            {
                return m_Instance ?? (m_Instance = new MLoginManager());
            }
        }
    }
}
