using System.Collections.Generic;

namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration
{
	/// <summary>
	/// Per-category switch plus output target. The category starts enabled only if a target was
	/// supplied. GetAppenderNames yields nothing while the category is disabled or has no target.
	/// </summary>
	public class ASLogCategoryConfiguration
	{
		private bool m_DoLog;

		private ASLogOutputTarget m_Target;

		public ASLogCategoryConfiguration(ASLogOutputTarget target = null)
		{
			this.m_DoLog = target != null ;
			this.m_Target = target;
		}

		/// <summary>
		/// Setting this to true with no target still gives an empty appender list.
		/// </summary>
		public bool IsEnabled { get { return m_DoLog; } set { this.m_DoLog = value; } }

		public IEnumerable<string> GetAppenderNames()
		{
			if (!m_DoLog || m_Target == null)
			{
				return new List<string>();
			}

			return m_Target.ExtractAppenderNames();
		}

		public ASLogOutputTarget Target { get { return m_Target; } set { m_Target = value; } }
	}
}
