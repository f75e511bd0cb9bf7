/*
 * Keeps the unrecognised action name and an IgnoreUnknownAction flag read from its parameters. The
 * flag is only exposed through the property for callers to check; running the action writes a
 * completed log line that names the unrecognised action.
 */
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Placeholder for an action name the loader did not recognise. It only logs.
    /// </summary>
    public class FXmlActionUnknown : FXmlAction
    {
        private bool m_ignoreUnknownAction;
        private string m_originalAction;

        public FXmlActionUnknown(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction, string originalActionName)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            m_ignoreUnknownAction = GetParameterBool("IgnoreUnknownAction", false, false);
            m_originalAction = originalActionName;
        }

        #region Properties

        /// <summary>
        /// Not used inside this class; it is exposed for callers to decide how to treat the unknown
        /// action.
        /// </summary>
        public bool IgnoreUnknownAction
        {
            get
            {
                return m_ignoreUnknownAction;
            }
        }

        #endregion

        #region Overriden methods

        protected override void ExecuteAction()
        {
            logCompleted(string.Format("Unknown action '{0}' was ignored.", m_originalAction));
        }

        public override string Type => GetType().ToString();

        #endregion
    }
}
