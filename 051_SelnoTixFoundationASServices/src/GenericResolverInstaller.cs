using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.Xml;

namespace SelnoTix.Foundation.WCFExtensions
{
    /// <summary>
    /// Lets a WCF endpoint send and receive any data contract class of the loaded assemblies
    /// (e.g. a subclass of a declared parameter type) without [KnownType] lists: each such type is
    /// written under its full name and the name of its assembly, and found again by them.
    /// </summary>
    public class GenericResolver : DataContractResolver
    {
        private const string NamespacePrefix = "http://selnotix/genericresolver/";
        private static readonly ConcurrentDictionary<string, Type> s_Types = new ConcurrentDictionary<string, Type>();

        public override bool TryResolveType(Type type, Type declaredType, DataContractResolver knownTypeResolver, out XmlDictionaryString typeName, out XmlDictionaryString typeNamespace)
        {
            if (knownTypeResolver.TryResolveType(type, declaredType, null, out typeName, out typeNamespace))
                return true;

            var dictionary = new XmlDictionary();
            typeName = dictionary.Add(type.FullName);
            typeNamespace = dictionary.Add(NamespacePrefix + type.Assembly.GetName().Name);
            return true;
        }

        public override Type ResolveName(string typeName, string typeNamespace, Type declaredType, DataContractResolver knownTypeResolver)
        {
            if (!typeNamespace.StartsWith(NamespacePrefix))
                return knownTypeResolver.ResolveName(typeName, typeNamespace, declaredType, null);

            string assemblyName = typeNamespace.Substring(NamespacePrefix.Length);
            return s_Types.GetOrAdd(assemblyName + "|" + typeName, key =>
                AppDomain.CurrentDomain.GetAssemblies()
                         .Where(a => a.GetName().Name == assemblyName)
                         .Select(a => a.GetType(typeName))
                         .FirstOrDefault(t => t != null));
        }
    }

    public static class GenericResolverInstaller
    {
        public static void AddGenericResolver<TChannel>(ClientBase<TChannel> client) where TChannel : class
        {
            AddGenericResolver(client.Endpoint);
        }

        public static void AddGenericResolver(ServiceHost host)
        {
            foreach (ServiceEndpoint endpoint in host.Description.Endpoints)
                AddGenericResolver(endpoint);
        }

        private static void AddGenericResolver(ServiceEndpoint endpoint)
        {
            foreach (OperationDescription operation in endpoint.Contract.Operations)
            {
                var behavior = operation.Behaviors.Find<DataContractSerializerOperationBehavior>();
                if (behavior == null)
                {
                    behavior = new DataContractSerializerOperationBehavior(operation);
                    operation.Behaviors.Add(behavior);
                }
                behavior.DataContractResolver = new GenericResolver();
            }
        }
    }
}
