/*
 * Extends the base login view model so that a successful login is also recorded on an optional
 * attached module, and then the base's after-login callback is raised.
 */
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using GalaSoft.MvvmLight.Command;


namespace SelnoTix.UIUtilities.LogIn
{
	public class ModuleLogInViewModel : LogInViewModel
	{
		private IUserDependentModule m_Module;

		public IUserDependentModule Module
		{
			get
			{
				return m_Module;
			}
			set
			{
				m_Module = value;
			}
		}

		public ModuleLogInViewModel()
		{
			InitializeAvailableUserNames();
			InitializeCommands();
		}

		/// <summary>
		/// The module is optional: when it is null the callback still runs. The module gets the
		/// user before its logged-in flag is set, and the callback runs only if one is assigned.
		/// </summary>
		protected override void PerformAfterSuccessfullLogIn(IUser user)
		{
			if (m_Module != null)
			{
				m_Module.AssociatedUser = user;
				m_Module.IsUserLoggedIn = true;
			}
			if (AfterSuccessfullLogIn != null)
			{
				AfterSuccessfullLogIn();
			}
		}
	}
}
