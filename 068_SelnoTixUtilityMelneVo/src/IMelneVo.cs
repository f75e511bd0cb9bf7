/*
 * Defines a read-only version string that callers can depend on.
 */
namespace SelnoTix.Utility.MelneVo
{
    public interface IMelneVo
    {
        string Version { get; }
    }
}
