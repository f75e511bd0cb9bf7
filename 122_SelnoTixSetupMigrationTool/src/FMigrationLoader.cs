/*
 * Loads a migration XML file into parameters, default actions and the main action list.
 * LoadMigrationFile reads the MigrationActions, ActionDefaults and Parameters sections under the
 * root. It builds the parameters first, then the defaults, then the actions with the defaults
 * passed in. Errors at each stage are rethrown with the file name and the stage in the message.
 */
using System;
using System.Linq;
using System.Xml;
using SelnoTix.Utility.ASErrorHandling;
using System.IO;

namespace SelnoTix.Setup.MigrationTool
{
    public class FMigrationLoader
    {
        XmlDocument m_document;
        XmlNode m_actionXml;
        XmlNode m_actionDefaults;
        XmlNode m_parmsXml;
        FParameters m_parameters;
        FXmlActionList m_actions;
        FXmlActionList m_defaults;
        FMigrationHandler m_handler;

        public FMigrationLoader(FMigrationHandler handler)
        {
            m_handler = handler;
        }

        public void LoadMigrationFile(string migrationParmFile, bool terminateOnError)
        {
            // A missing file is reported with its own message before any attempt to parse it.
            if (!File.Exists(migrationParmFile))
            {
                throw new Exception(string.Format("Migrationfile '{0}' for MigrationTool is not found.", migrationParmFile));
            }
            try
            {
                m_document = new XmlDocument();
                m_document.Load(migrationParmFile);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Parameterfile '{0}' has wrong format and could not be loaded. Error: {1}", migrationParmFile, ex.Message));
            }

            // A plain name in SelectSingleNode matches only direct children of the root element. A
            // missing section gives null.
            m_actionXml = m_document.DocumentElement.SelectSingleNode("MigrationActions"); 
            m_actionDefaults = m_document.DocumentElement.SelectSingleNode("ActionDefaults");
            m_parmsXml = m_document.DocumentElement.SelectSingleNode("Parameters");
            // Parameters are built before the action lists, which receive this loader and can
            // reach Parameters through it.
            GetParameters();
            try
            {
                if (m_actionDefaults != null)
                {
                    XmlNodeList defaults = m_actionDefaults.SelectNodes("Action");
                    m_defaults = new FXmlActionList(m_handler, this, defaults);
                }
                else
                {
                    m_defaults = new FXmlActionList();
                }
            }
            catch (System.Reflection.TargetInvocationException ex)
            {
                throw new Exception(string.Format("Error while loading defaults from '{0}': {1}", migrationParmFile, ex.InnerException.Message));
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Error while loading defaults from '{0}': {1}", migrationParmFile, ex.Message));
            }
            try
            {
                // If MigrationActions is missing, m_actionXml is null. The resulting exception is
                // reported as an error while loading actions.
                XmlNodeList actions = m_actionXml.SelectNodes("Action");
                m_actions = new FXmlActionList(m_handler, this, actions, m_defaults);
                if (terminateOnError)
                {
                    m_actions.SetTerminateOnError();
                }
            }
            catch (System.Reflection.TargetInvocationException ex)
            {
                throw new Exception(string.Format("Error while loading actions from '{0}': {1}", migrationParmFile, ex.InnerException.Message));
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Error while loading actions from '{0}': {1}", migrationParmFile, ex.Message));
            }
        }

        public XmlNode Options
        {
            get
            {
                // The section is looked up again on every access. LoadMigrationFile must run
                // first, because m_document is null until then.
                return m_document.DocumentElement.SelectSingleNode("Options");
            }
        }

        private void HandleException(Exception error)
        {
            m_handler.Log.AddError(error.Message);
            throw error;
        }

        public FXmlActionList Actions
        {
            get
            {
                return m_actions;
            }
        }

        #region MigrationParameters
        public void GetParameters()
        {
            // A new FParameters is always created, so Parameters is non-null even when the file
            // has no Parameters section.
            m_parameters = new FParameters(m_handler);
            if (m_parmsXml == null)
                return;
            // Groups are read in this fixed order, and the entries within each group in document
            // order.
            ReadParmXml("ProgramCall", "CallParm", typeof(FCallParameter));
            ReadParmXml("Static", "StaticParm", typeof(FStaticParameter));
            ReadParmXml("Registry", "RegistryParm", typeof(FRegistryParameter));
            ReadParmXml("Conditional", "ConditionParm", typeof(FConditionalParameter));
        }

        private void ReadParmXml(string group, string type, Type parmType)
        {
            XmlNode paramList = m_parmsXml.SelectSingleNode(group);
            if (paramList != null)
            {
                foreach (XmlNode node in paramList.ChildNodes)
                {
                    // Child nodes with any other name, including comments, are skipped.
                    if (node.Name == type)
                        m_parameters.Add(parmType, node);
                }
            }
        }

        public FParameters Parameters 
        {
            get
            {
                return m_parameters;
            }
        }
        #endregion
    }
}
