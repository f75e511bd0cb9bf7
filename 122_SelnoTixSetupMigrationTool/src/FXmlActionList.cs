/*
 * Holds the ordered actions of a migration and builds them from XML nodes by reflection. Each
 * node's Type attribute is appended to the full name of FXmlAction to name the class. That class
 * is created with a handler, loader, node, default values and a flag marking default lists. A list
 * built from the defaults section can be passed to a later list, so each action there receives the
 * first default action of its own class. The list enumerates in XML order and combines the update
 * and termination flags of its actions.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Provides an XML format of an action list.
    /// </summary>
    public class FXmlActionList : IEnumerable<FXmlAction>
    {
        public System.Xml.XmlDocument document { get; set; }
        private List<FXmlAction> m_Actions = null;

        public FXmlActionList()
        {
            m_Actions = new List<FXmlAction>();
        }

        /// <summary>
        /// Initializes a new instance of the FXmlActionList class with overriding defaults.
        /// </summary>
        /// <param name="handler">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="xmlActions">XML nodes of actions.</param>
        /// <param name="defaults">Default actions with defaults for parameters.</param>
        public FXmlActionList(FMigrationHandler handler, FMigrationLoader loader, XmlNodeList xmlActions, FXmlActionList defaults)
        {
            initialize(handler, loader, xmlActions, defaults, false);
        }

        /// <summary>
        /// Initializes a new instance of the FXmlActionList class with defaults.
        /// </summary>
        /// <param name="handler">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="xmlActions">XML nodes of actions.</param>
        public FXmlActionList(FMigrationHandler handler, FMigrationLoader loader, XmlNodeList xmlActions)
        {
            // This form builds the defaults list itself: each action is flagged as a default
            // action and gets no default values.
            initialize(handler, loader, xmlActions, null, true);
        }

        private void initialize(FMigrationHandler handler, FMigrationLoader loader, XmlNodeList xmlActions, FXmlActionList defaults, bool isDefaultList)
        {
            m_Actions = new List<FXmlAction>();

            foreach (XmlNode xmlAction in xmlActions)
            {
                // For example, Type="DeleteFiles" gives
                // SelnoTix.Setup.MigrationTool.FXmlActionDeleteFiles.
                string type = typeof(FXmlAction).ToString() + xmlAction.Attributes["Type"].Value;

                FXmlAction default_values = null;
                // default_values stays null when the defaults list has no action of that class or
                // the class name does not resolve.
                if (defaults != null)
                    default_values = defaults.GetFirstAction(Type.GetType(type));

                AddAction(createAction(type, xmlAction, handler, loader, xmlActions, default_values, isDefaultList));
            }
        }

        private FXmlAction createAction(string className, XmlNode xmlNode, FMigrationHandler handler, FMigrationLoader loader, XmlNodeList xmlActions, FXmlAction defaults, bool isDefaultList)
        {
            // Without an assembly name, Type.GetType searches only the calling assembly and the
            // core library, so action classes must live in this assembly.
            Type type = Type.GetType(className);

            if (type == null)
            {
                var unknownAction = new FXmlActionUnknown(handler, loader, xmlNode, defaults, isDefaultList, className);
                // An unknown type throws unless the node itself allows it through
                // IgnoreUnknownAction, in which case the placeholder is kept in the list.
                if (!unknownAction.IgnoreUnknownAction)
                {
                    throw new Exception(string.Format("Action '{0}' is unknown. Check eventually spelling.", className));
                }
                return unknownAction;
            }
            else
            {
                // The class needs a public constructor taking exactly these five arguments in this
                // order, or Activator.CreateInstance throws.
                return (FXmlAction)Activator.CreateInstance(type, new object[] { handler, loader, xmlNode, defaults, isDefaultList });
            }
        }

        /// <summary>
        /// Matches the exact runtime type, not subclasses, and returns the first such action in
        /// list order, or null.
        /// </summary>
        public FXmlAction GetFirstAction(Type type)
        {
            for (int i = 0; i < m_Actions.Count; i++)
            {
                if (m_Actions[i].GetType() == type)
                {
                    return m_Actions[i];
                }
            }
            return null;
        }

        private void AddAction(FXmlAction action)
        {
            m_Actions.Add(action);
        }

        #region IEnumerable-Implementation
        public IEnumerator<FXmlAction> GetEnumerator()
        {
            return m_Actions.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_Actions.GetEnumerator();
        }
        #endregion

        /// <summary>
        /// Sets termination on error for all actions in this list.
        /// </summary>
        internal void SetTerminateOnError()
        {
            foreach (FXmlAction action in this)
            {
                action.SetTerminateOnError();
            }
        }

        /// <summary>
        /// True as soon as any action reports updates; an empty list gives false.
        /// </summary>
        public bool HasDoneUpdates
        {
            get
            {
                for (int i = 0; i < m_Actions.Count; i++)
                {
                    if (m_Actions[i].HasDoneUpdates)
                        return true;
                }
                return false;
            }
        }
    }
}
