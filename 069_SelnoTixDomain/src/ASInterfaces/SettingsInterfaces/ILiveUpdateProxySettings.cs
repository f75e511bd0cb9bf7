/*
 * Groups proxy options with a download folder and server addresses. Every value is a string, even
 * UseProxy and ProxyPort, and ProxyEncodedPassword alone has no setter.
 */
namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    public interface ILiveUpdateProxySettings
    {
        string UseProxy { get; set; }
        string ProxyPort { get; set; }
        string ProxyAddress { get; set; }
        string ProxyUser { get; set; }
        string ProxyPassword { get; set; }
        string ProxyEncodedPassword { get; }

        string DownloadRootFolder { get; set; }
        string ServerAddressNAV { get; set; }
        string ServerAddressMET { get; set; }
        string ServerAddressWX { get; set; }
        string NavItemListSource { get; set; }
    }
}
