/*
 * Holds two map address strings and a DefaultShowFIRMap flag, all settable.
 */
namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    public interface IMapUrlSettings
    {
        string MapUIrl { get; set; }
        string FIRMapUrl { get; set; }
        bool DefaultShowFIRMap { get; set; }
    }
}
