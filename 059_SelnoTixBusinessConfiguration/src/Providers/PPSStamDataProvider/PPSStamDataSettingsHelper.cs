/*
 * Maps StamDataFplVerCodes members to display codes: the three members in CodeReplacements get
 * fixed strings, such as MinusPRFX becoming "-PRFX", and any other member falls back to its plain
 * enum name.
 */
using System.Collections.Generic;
using SelnoTix.Business.Configuration.Model;

namespace SelnoTix.Business.Configuration.Providers.PPSStamDataProvider
{
    public class PPSStamDataSettingsHelper
    {
        public readonly static Dictionary<string, string> CodeReplacements = new Dictionary<string, string>
        {
            { StamDataFplVerCodes.MinusPRFX.ToString(), "-PRFX" },
            { StamDataFplVerCodes.SecondALT.ToString(), "2ALT" },
            { StamDataFplVerCodes.TwoStandardALTs.ToString(), "2SALT" },
        };
        
        public static string GetCodeName(StamDataFplVerCodes code)
        {
            string codeName = code.ToString();

            if (CodeReplacements.ContainsKey(codeName))
                return CodeReplacements[codeName];
            else
                return codeName;
        }
    }
}
