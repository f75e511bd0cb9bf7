/*
 * Pairs a printer setting code with an untyped value for the IPPSSetting contract. CodeName is the
 * enum member's text, while the name and description are looked up from the code through
 * PPSStamDataSettingCodesAndNames on every read. Changing Code therefore changes all three at
 * once.
 */
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.Configurations;
using SelnoTix.Domain.Configurations.Adapters;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    public class PPSPrinterSetting : IPPSSetting
    {
        public PPSPrinterSetting(PPSPrinterSettingsCodes code, object value)
        {
            Code = code;
            Value = value;
        }

        public string CodeName
        {
            get { return Code.ToString(); }
        }
        public PPSPrinterSettingsCodes Code { get; set; }
        public string Name
        {
            get
            {
                return
                    PPSStamDataSettingCodesAndNames.GetSettingName(Code);
            }
        }
        public string Description
        {
            get
            {
                return
                    PPSStamDataSettingCodesAndNames.GetSettingDescription(Code);
            }
        }

        /// <summary>
        /// Stored as object with no check against the type that the code's setting would need.
        /// </summary>
        public object Value { get; set; }

    }
}
