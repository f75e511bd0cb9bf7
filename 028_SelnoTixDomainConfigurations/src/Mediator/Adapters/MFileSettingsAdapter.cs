using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity;

namespace SelnoTix.Domain.Configurations.Mediator.Adapters
{
    /// <summary>
    /// Class to read settings from a file
    /// </summary>
    public class MFileSettingsAdapter          
    {
    }
}
