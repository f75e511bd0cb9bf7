using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;

namespace SelnoTix.Domain.ManagerFactory
{
    /// <summary>
    /// Creates the managers a repository asks for. A program derives its factory from this one and
    /// writes a public Create method per manager (IMAircraftManager CreateAircraftManager(IManagersRepository owner));
    /// the most derived Create method whose result is the asked type builds the manager. A type the
    /// factory has no Create method for is built by the manager class that implements it, through its
    /// public static CreateManagerInstance(owner).
    /// </summary>
    public class MManagerFactory : IManagerFactory
    {
        #region Members
        /// <summary>
        /// The one factory of the program; the first Instance read (of this class or a derived one)
        /// sets it.
        /// </summary>
        protected static MManagerFactory s_Instance;

        /// <summary>
        /// The CreateManagerInstance found per manager type.
        /// </summary>
        private static readonly Dictionary<Type, MethodInfo> s_ManagerCreators = new Dictionary<Type, MethodInfo>();
        #endregion

        #region Public properties
        public static MManagerFactory Instance
        {
            get
            {
                if (s_Instance == null)
                {
                    s_Instance = new MManagerFactory();
                }
                return s_Instance;
            }
        }
        #endregion

        #region IManagerFactory
        /// <summary>
        /// Returns null when neither this factory nor a manager class can create the type for this owner.
        /// </summary>
        public virtual IManager CreateManager(Type entityType, IManagersRepository owner)
        {
            MethodInfo create = findCreateMethod(entityType, owner);
            if (create == null)
            {
                create = findManagerCreator(entityType);
                if (create == null || !create.GetParameters()[0].ParameterType.IsInstanceOfType(owner))
                {
                    return null;
                }
            }
            try
            {
                // Parameters after the owner are optional ones and take their defaults.
                return create.Invoke(create.IsStatic ? null : this, create.GetParameters().Select((p, i) => i == 0 ? owner : Type.Missing).ToArray()) as IManager;
            }
            catch (TargetInvocationException e)
            {
                // The Create method's own exception, not reflection's wrapper.
                ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                throw;
            }
        }
        #endregion

        #region Member methods
        /// <summary>
        /// The Create method of this factory, the most derived first, that takes the owner and gives
        /// the asked type.
        /// </summary>
        protected virtual MethodInfo findCreateMethod(Type entityType, IManagersRepository owner)
        {
            return GetType()
                .GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static | BindingFlags.FlattenHierarchy)
                .Where(m => m.Name.StartsWith("Create") && entityType.IsAssignableFrom(m.ReturnType) && takesOwner(m, owner))
                .OrderByDescending(m => depth(m.DeclaringType))
                .FirstOrDefault();
        }

        /// <summary>
        /// The public static CreateManagerInstance of a class that implements the asked type, looked up
        /// in the loaded assemblies and, failing that, in the assemblies they reference and then in the
        /// program's folder (a program's managers are its plug-ins, beside it).
        /// </summary>
        protected virtual MethodInfo findManagerCreator(Type entityType)
        {
            lock (s_ManagerCreators)
            {
                MethodInfo creator;
                if (!s_ManagerCreators.TryGetValue(entityType, out creator))
                {
                    creator = findManagerCreator(entityType, AppDomain.CurrentDomain.GetAssemblies())
                        ?? findManagerCreator(entityType, referencedAssemblies())
                        ?? findManagerCreator(entityType, programFolderAssemblies());
                    // A miss is not kept: an assembly loaded later may hold the manager.
                    if (creator != null)
                        s_ManagerCreators[entityType] = creator;
                }
                return creator;
            }
        }

        /// <summary>
        /// A class whose base or field types can't be loaded here (a WPF part under Mono) is no manager.
        /// </summary>
        private static bool isManagerClass(Type t, Type entityType)
        {
            try
            {
                return t.IsClass && !t.IsAbstract && entityType.IsAssignableFrom(t);
            }
            catch (TypeLoadException)
            {
                return false;
            }
            catch (System.IO.FileNotFoundException)
            {
                return false;
            }
        }

        private static MethodInfo findManagerCreator(Type entityType, IEnumerable<Assembly> assemblies)
        {
            foreach (Assembly assembly in assemblies.Where(a => !a.IsDynamic))
            {
                Type[] types;
                try
                {
                    types = assembly.GetExportedTypes();
                }
                catch (Exception)
                {
                    continue;
                }
                MethodInfo creator = types
                    .Where(t => isManagerClass(t, entityType))
                    .Select(t => creatorOf(t, typeof(IUserSpecificManagersRepository)) ?? creatorOf(t, typeof(IManagersRepository)))
                    .FirstOrDefault(m => m != null);
                if (creator != null)
                {
                    return creator;
                }
            }
            return null;
        }

        /// <summary>
        /// The class's CreateManagerInstance(owner), whose further parameters, if any, are optional.
        /// </summary>
        private static MethodInfo creatorOf(Type t, Type ownerType)
            => t.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.DeclaredOnly).FirstOrDefault(m => m.Name == "CreateManagerInstance"
                && m.GetParameters().Length > 0 && m.GetParameters()[0].ParameterType == ownerType && m.GetParameters().Skip(1).All(p => p.IsOptional));

        /// <summary>
        /// The assemblies the loaded ones reference, directly or further down, loaded now.
        /// </summary>
        private static IEnumerable<Assembly> referencedAssemblies()
        {
            var seen = new HashSet<string>(AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetName().Name));
            var pending = new Queue<Assembly>(AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic));
            while (pending.Count > 0)
            {
                foreach (AssemblyName name in pending.Dequeue().GetReferencedAssemblies())
                {
                    if (!seen.Add(name.Name))
                    {
                        continue;
                    }
                    Assembly loaded;
                    try
                    {
                        loaded = Assembly.Load(name);
                    }
                    catch (Exception)
                    {
                        continue;
                    }
                    pending.Enqueue(loaded);
                    yield return loaded;
                }
            }
        }

        /// <summary>
        /// The assemblies in the program's folder, loaded now.
        /// </summary>
        private static IEnumerable<Assembly> programFolderAssemblies()
        {
            foreach (string file in System.IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
            {
                Assembly loaded;
                try
                {
                    loaded = Assembly.LoadFrom(file);
                }
                catch (Exception)
                {
                    continue;
                }
                yield return loaded;
            }
        }

        private static bool takesOwner(MethodInfo method, IManagersRepository owner)
        {
            ParameterInfo[] parameters = method.GetParameters();
            return parameters.Length == 1 && typeof(IManagersRepository).IsAssignableFrom(parameters[0].ParameterType)
                && parameters[0].ParameterType.IsInstanceOfType(owner);
        }

        private static int depth(Type type)
        {
            int result = 0;
            for (Type t = type; t != null; t = t.BaseType)
            {
                result++;
            }
            return result;
        }
        #endregion
    }
}
