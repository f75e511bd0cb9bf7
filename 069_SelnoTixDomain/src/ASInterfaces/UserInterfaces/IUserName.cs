/*
 * A user name with a settable account prefix and name part and a read-only full UserName, which
 * notifies listeners when a property changes.
 */
using System.ComponentModel;

namespace ASInterfaces.UserInterfaces
{
    public interface IUserName : INotifyPropertyChanged
    {
        string AccountPrefix { get; set; }
        string NamePart { get; set; }
        string UserName { get; }
        bool IsValid { get; }
    }
}
