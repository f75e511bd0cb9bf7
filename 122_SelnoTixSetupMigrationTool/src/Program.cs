using System;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// The console start of the migration tool: runs the migration file named on the command line
    /// (MigrationParms.xml beside the program if none) with the switches FMigrationArgs reads.
    /// </summary>
    public static class Program
    {
        public static void Main()
        {
            string[] args = Environment.GetCommandLineArgs();
            using (var handler = new FMigrationHandler(args[0], args))
                handler.RunMigration();
        }
    }
}
