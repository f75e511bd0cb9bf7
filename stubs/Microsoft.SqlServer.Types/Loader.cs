// Stand-in for the loader that the Microsoft.SqlServer.Types package adds to a program (here in the
// program's SqlServerTypesIntegration namespace): it loads the package's native spatial libraries
// from the program folder. This stand-in is managed code only, so there is nothing to load.
namespace SqlServerTypesIntegration.SqlServerTypes
{
    public static class Loader
    {
        public static void LoadNativeAssemblies(string rootApplicationPath)
        {
        }
    }
}
