/*
 * Directory address for a result file path; valid when the path is non-empty and free of the
 * characters GetInvalidPathChars lists.
 */
using System;

namespace SelnoTix.Domain.ASLocation
{
	public class MPPSFlightCalculatorResultFileAddress : MDirectoryAddress
	{
		public MPPSFlightCalculatorResultFileAddress(string localDirPath)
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
