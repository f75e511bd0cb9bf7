/*
 * Chooses the wizard configuration path at startup and keeps it in a static field.
 */
using System;
using System.Windows;

namespace PPS8Wizards
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        internal static string xmlConfigPath = "";

        private void Application_Startup(object sender, StartupEventArgs e)
        {
            // Needs exactly one argument ending in .xml; any other arguments fall back to the
            // default file.
            xmlConfigPath = ((e.Args.Length == 1) && (e.Args[0].EndsWith(".xml"))) ? e.Args[0] : "WizardConfiguration.xml";
        }
    }
}
