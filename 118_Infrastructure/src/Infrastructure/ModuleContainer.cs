/*
 * Exposes a static Unity container for modules, created once, plus a check for a named
 * registration.
 */
using Unity;

namespace Infrastructure
{
    public class ModuleContainer
    {
        static ModuleContainer()
        {
            Modules = new UnityContainer();
        }

        public static UnityContainer Modules { get; set; }

        public static bool IsRegistered<T>(string nameToCheck)
        {
            return Modules.IsRegistered<T>(nameToCheck);
        }
    }
}
