using System;
using System.IO;
using System.Reflection;
using System.Reflection.Emit;

namespace SelnoTix.Tests.MelneVoVersion
{
    /// <summary>
    /// Test host: the test runner's domain has no entry program, so this writes a tiny program whose
    /// version resource names ProductVersion, starts it in a fresh domain and gives that domain an
    /// app.config, as a started PPS8 program would have.
    /// </summary>
    public static class HostDomain
    {
        public const string ProductVersion = "8.4.2";

        public static AppDomain Start(string performanceReport = null)
        {
            var dir = Path.Combine(Path.GetTempPath(), "pps8host-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            var program = AppDomain.CurrentDomain.DefineDynamicAssembly(new AssemblyName("PPS8Host"), AssemblyBuilderAccess.Save, dir);
            program.DefineVersionInfoResource("PPS8", ProductVersion, "", "", "");
            var type = program.DefineDynamicModule("PPS8Host", "PPS8Host.exe").DefineType("Program");
            var main = type.DefineMethod("Main", MethodAttributes.Static | MethodAttributes.Public, typeof(void), Type.EmptyTypes);
            main.GetILGenerator().Emit(OpCodes.Ret);
            type.CreateType();
            program.SetEntryPoint(main);
            program.Save("PPS8Host.exe");

            var config = Path.Combine(dir, "PPS8Host.exe.config");
            File.WriteAllText(config, "<configuration><appSettings>" +
                (performanceReport == null ? "" : "<add key=\"PerformanceReport\" value=\"" + performanceReport + "\" />") +
                "</appSettings></configuration>");
            var domain = AppDomain.CreateDomain("PPS8Host", null,
                new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(HostDomain).Assembly.Location), ConfigurationFile = config });
            domain.ExecuteAssembly(Path.Combine(dir, "PPS8Host.exe"));
            return domain;
        }
    }
}
