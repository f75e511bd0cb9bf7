/*
 * Base for directory addresses. It holds a path and hands it out only when isValid accepts it,
 * either through the throwing Path property or through getPath, which returns a bool.
 */
using System;

namespace SelnoTix.Domain.ASLocation
{
	public abstract class MDirectoryAddress : MAddress
	{
		protected string m_Path;

		protected MDirectoryAddress(string directoryPath)
		{
			m_Path = directoryPath;
		}

		/// <summary>
		/// Writes the path through ref only when it is valid; otherwise it returns false and leaves
		/// the caller's variable unchanged.
		/// </summary>
		protected bool getPath(ref string path)
		{
			if(isValid())
			{
				path = m_Path;
				return true;
			}
			return false;
		}

		public string Path
		{
            get
            {
                // An invalid path raises ASLocationException wrapping an ArgumentException instead
                // of returning a value.
                if(!isValid())
                {
                    throw new ASLocationException(new ArgumentException());
                }

                return m_Path;
            }
        }

		/// <summary>
		/// An empty path is invalid; the check reads Length, so the path must not be null.
		/// </summary>
		protected override bool isValid()
		{
			return (m_Path.Length > 0);
		}
	}
}
