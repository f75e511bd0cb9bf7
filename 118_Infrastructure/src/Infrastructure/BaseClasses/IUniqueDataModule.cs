/*
 * Exposes a Key that identifies a module's data, such as BaseUserDependentModule's account name.
 */
namespace Infrastructure.BaseClasses
{
    public interface IUniqueDataModule
    {
        string Key { get; }
    }
}
