/*
 * Base for named migration parameters whose value is computed on first request and then cached.
 * GetValue refuses re-entry and can take a named mutex or an exclusive file lock through the
 * migration handler around the subclass's ResolveValue, then releases the locks named for
 * unlocking. The XML constructor reads the name and the optional lock attributes. The name/value
 * constructor marks the value as already resolved, so ResolveValue is never called for such a
 * parameter.
 */
using System;
using System.Xml;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Setup.MigrationTool.Threading;

namespace SelnoTix.Setup.MigrationTool
{
    public abstract class FParameter
    {
        private string m_name;
        private string m_value;
        private bool m_valueResolved;
        /// <summary>
        /// Set only while ResolveValue runs; a nested GetValue on the same parameter during that
        /// time means its value refers back to itself.
        /// </summary>
        private bool m_isResolving;

        protected abstract string ResolveValue(FParameters allValues);
        #region Variables not standard
        private string m_mutexLock = "";
        private string m_mutexUnlock = "";
        private string m_fileLock = "";
        private string m_fileUnlock = "";

        private FMigrationHandler m_handler;
        private XmlNode m_xmlNode;
        #endregion

        public FParameter(FMigrationHandler handler, XmlNode parameter) 
        {

            m_handler = handler;
            m_xmlNode = parameter;
            m_name = GetXMLValue("Name");
            if (parameter.Attributes["MutexLock"] != null) m_mutexLock = parameter.Attributes["MutexLock"].Value;
            if (parameter.Attributes["MutexUnlock"] != null) m_mutexUnlock = parameter.Attributes["MutexUnlock"].Value;
            if (parameter.Attributes["FileLock"] != null) m_fileLock = parameter.Attributes["FileLock"].Value;
            if (parameter.Attributes["FileUnlock"] != null) m_fileUnlock = parameter.Attributes["FileUnlock"].Value;
        }

        /// <summary>
        /// No handler or XML node is kept, so GetXMLValue must not be called on a parameter built
        /// this way.
        /// </summary>
        public FParameter(string name, string value)
        {
            m_name = name;
            m_value = value;
            m_valueResolved = true;
        }


        #region Public methods

        public string GetValue(FParameters allValues)
        {
            if (m_isResolving)
            {
                throw new Exception(String.Format("Parameter {0} has recursive reference.", m_name));
            }
            if (!m_valueResolved)
            {
                try
                {
                    m_isResolving = true;
                    if (m_mutexLock != "") m_handler.Lock(new FMutexLock(m_mutexLock));
                    if (m_fileLock != "") m_handler.Lock(new ASFileLock(m_fileLock, ASFileLock.LockType.Exclusive));

                    m_value = ResolveValue(allValues);
                    m_valueResolved = true;
                }
                finally
                {
                    // Runs whether ResolveValue succeeded or threw; after a throw m_valueResolved
                    // stays false, so the next GetValue tries again. Unlocks use their own
                    // attributes, which are read separately from the lock ones.
                    m_isResolving = false;
                    if (m_mutexUnlock != "") m_handler.Unlock(m_mutexUnlock);
                    if (m_fileUnlock != "") m_handler.Unlock(m_fileUnlock);
                }
            }
            return m_value;
        }

        public void SetValue(string value)
        {
            m_value = value;
        }

        public string Name
        {
            get
            {
                return m_name;
            }
        }
               

        /// <summary>
        /// Reads an attribute of the parameter's XML node; with allowNull a missing attribute
        /// yields null instead of an exception.
        /// </summary>
        protected string GetXMLValue(string name, bool allowNull = false)
        {

            if (m_xmlNode.Attributes[name] != null)
            {
                return m_xmlNode.Attributes[name].Value;
            }
            else
            {
                if (allowNull)
                {
                    return null;
                }
                else
                {
                    throw new Exception(String.Format("Value for property '{0}' of parameter not found.", name));
                }
            }
        }

        #endregion Public methods
    }
}
