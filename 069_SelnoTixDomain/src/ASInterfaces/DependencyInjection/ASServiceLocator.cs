/*
 * Holds a single static Unity container for the whole process. The static constructor creates it,
 * and the public setter lets callers replace it.
 */
using Unity;

namespace SelnoTix.Domain.ASInterfaces.DependencyInjection
{
    public class ASServiceLocator
    {
        public static UnityContainer Services { get; set; }

        static ASServiceLocator()
        {
            Services = new UnityContainer();
        }
    }
}
