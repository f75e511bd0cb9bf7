/*
 * Local directory address with no user attached, so User is null. Its isValid runs the
 * MLocalDirectoryAddress checks and also tests the path against GetInvalidPathChars.
 */
using System;

namespace SelnoTix.Domain.ASLocation
{
	public class MPPSProgramAddress : MLocalDirectoryAddress
	{
		public MPPSProgramAddress(string localDirPath)
			:base(localDirPath)
		{
		}

		protected override bool isValid()
		{
			if(!base.isValid())
			{
				return false;
			}

			char[] invalidPathChars = System.IO.Path.GetInvalidPathChars();
			if(m_Path.IndexOfAny(invalidPathChars) >= 0)
			{
				return false;
			}

			return true;
		}
	}
}
