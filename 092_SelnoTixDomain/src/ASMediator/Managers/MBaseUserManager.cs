/*
 * Extends the generic manager base with a user fixed at construction, and User returns that
 * object.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASMediator.Managers
{
    public abstract class MBaseUserManager<IdentifierType, DataType> : MBaseManager<IdentifierType, DataType>
        where IdentifierType : System.IEquatable<IdentifierType>
        where DataType       : Identifiable<IdentifierType>, System.IEquatable<DataType>
    {
        readonly IUser r_User;


		protected MBaseUserManager(IUser user)
			=> r_User = user;
		

		/// <summary>
		/// Virtual so a subclass can supply another user; the base returns exactly what the
		/// constructor stored, null included.
		/// </summary>
		public virtual IUser User
			=> r_User;
    }
}
