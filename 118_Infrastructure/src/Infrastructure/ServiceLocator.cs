/*
 * Exposes a static Unity container for services, created on first use of the class.
 */
using Unity;

namespace Infrastructure
{
    public static class ServiceLocator
    {
        static ServiceLocator()
        {
            Services = new UnityContainer();
        }

        public static UnityContainer Services { get; set; }
    }
}
