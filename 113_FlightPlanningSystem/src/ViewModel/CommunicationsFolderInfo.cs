/*
 * Pairs a user with a directory, with no checks on either.
 */
using ASInterfaces.UserInterfaces;
using System.IO;

namespace FlightPlanningSystem.ViewModel
{
    internal class CommunicationsFolderInfo
    {
        public IUser User { get; set; }
        public DirectoryInfo Folder { get; set; }
    }
}
