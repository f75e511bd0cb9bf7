/*
 * Builds ASLog wrappers around remote loggers. CreateRemoteLog first checks that the requested
 * type is a class. It then gets an ASRemoteLog from ASRemoteLogManager.GetRemoteLog and wraps it
 * in a new ASLog.
 */
using log4net.Appender;
using log4net.Layout;
using System;
using System.Xml;
using ASRemoteLogging.Configuration;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.RemoteLogging.Log;
using log4net.Repository;
using log4net.Core;
using log4net.Plugin;
using log4net.Repository.Hierarchy;

namespace SelnoTix.Domain.RemoteLogging.Manager
{
    public class ASRemoteLogCreator
    {
        private readonly ASRemoteLogConfiguration m_Configuration;

        public ASRemoteLogCreator(ASRemoteLogConfiguration configuration = null)
        {
            m_Configuration = configuration;
        }

        public ASLog CreateRemoteLog(System.Type classType, string userName, string ppsName, string appName)
        {
            // Interfaces, structs and enums fail IsClass and are rejected with a plain Exception
            // that names the type. A null classType throws NullReferenceException here.
            if (!classType.IsClass)
                throw new Exception(string.Format("Illegal class type {0} specified for log creation.", classType.Name));

            log4net.ILog remoteLoger = ASRemoteLogManager.GetRemoteLog(classType, userName, ppsName, appName);

            return new ASLog(remoteLoger);
        }

        /// <summary>
        /// Returns a new empty XmlDocument whatever the type; because the method is virtual, a
        /// subclass can supply a different document.
        /// </summary>
        protected virtual XmlDocument createEmptyXMLConfiguration(Type type)
        {
            return new XmlDocument();
        }
    }
}
