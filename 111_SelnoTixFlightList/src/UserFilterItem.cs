/*
 * Wraps a user for a filter list, exposing the user and account names read from User on each
 * access, plus a removability flag fixed at construction.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.FlightList { 
  public class UserFilterItem {

    public UserFilterItem(IUser user, bool canBeRemoved) {
      User = user;
      CanBeRemoved = canBeRemoved;
    }

    public string UserName {
      get {
        return User.UserName.UserName;
      }
    }

    public string AccountName {
      get {
        return User.CurrentAccount.Name;
      }
    }

    public bool CanBeRemoved {
      get; private set;
    }

    public IUser User {
      get; set;
    }
  }
}
