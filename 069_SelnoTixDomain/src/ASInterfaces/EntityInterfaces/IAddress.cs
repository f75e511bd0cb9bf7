namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Where a location resolves to (a file, a folder, a service); adapters are built for it.
    /// </summary>
    public interface IAddress
    {
        bool IsValid { get; }
    }
}
