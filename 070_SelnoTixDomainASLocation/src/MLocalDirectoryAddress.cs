/*
 * Local directory address with an optional user. It is valid when the path is non-empty and
 * contains no character from System.IO.Path.GetInvalidPathChars.
 */
using System;

using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
	public class MLocalDirectoryAddress : MDirectoryAddress
	{
		IUser m_User;

		public MLocalDirectoryAddress(string localDirPath, IUser user = null)
			: base(localDirPath)
		{
			m_User = user;
		}

		public IUser User
		{
			get { return m_User; }
		}

		protected override bool isValid()
		{
			if(!base.isValid())
			{
				return false;
			}

			char[] invalidPathChars = System.IO.Path.GetInvalidPathChars();
			// A path containing a NUL character, for example, fails here even though it passes the
			// length test.
			if(m_Path.IndexOfAny(invalidPathChars) >= 0)
			{
				return false;
			}

			return true;
		}
	}
}
