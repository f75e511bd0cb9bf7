/*
 * Directory address that is valid only when its path is non-empty and holds none of the characters
 * from GetInvalidPathChars.
 */
using System;

namespace SelnoTix.Domain.ASLocation
{
	public class MPPSFlightCalculatorFLTFileAddress : MDirectoryAddress
	{
		public MPPSFlightCalculatorFLTFileAddress(string localDirPath)
			: base(localDirPath)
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
