/*
 * Application action arguments that carry one module.
 */
namespace SelnoTix.UIInfrastructure.Interfaces
{
    public class OpenModuleApplicationAction : ApplicationActionEventArgs
    {
        public IModule Module
        {
            get;
            set;
        }
    }
}
