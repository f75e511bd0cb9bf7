/*
 * Address of a registry path under the RegistryRoot resource; Path and getPath hand it out only
 * while it is non-empty.
 */
using System;

namespace SelnoTix.Domain.ASLocation
{
	public class MRegistryAddress : MAddress
	{
		protected string m_Path;

		public MRegistryAddress()
		{
			m_Path = Properties.Resources.RegistryRoot;
		}

		public MRegistryAddress(string registryPath)
		{
			// For registryPath "Settings", the result is the root, then "//", then "Settings"; the
			// two slashes mean this form is never empty and always passes isValid.
			m_Path = String.Format(@"{0}//{1}", Properties.Resources.RegistryRoot, registryPath);
		}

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
                if(!isValid())
                {
                    throw new ASLocationException(new ArgumentException());
                }

                return m_Path;
            }
		}

		protected override bool isValid()
		{
			return (m_Path.Length > 0);
		}
	}
}
