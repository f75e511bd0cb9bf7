/*
 * Declares an empty configuration class with no members or settings.
 */
namespace ASRemoteLogging.Configuration
{
    public class ASRemoteLogConfiguration
    {
    }
}
