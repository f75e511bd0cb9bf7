using Microsoft.VisualBasic.CompilerServices;

namespace SelnoTix.Foundation.Legacy.UserAirports.My
{
    /// <summary>
    /// The project's My module: My.Computer (file system access) for CSVFile.
    /// </summary>
    [StandardModule]
    internal static class MyProject
    {
        private static MyComputer s_Computer;

        internal static MyComputer Computer
        {
            get { return s_Computer ?? (s_Computer = new MyComputer()); }
        }
    }
}
