/*
 * Pairs a StamDataFplVerCodes code with an untyped value for the IPPSSetting contract. Unlike the
 * printer setting, CodeName comes from PPSStamDataSettingsHelper.GetCodeName rather than the
 * enum's text. Name and description are looked up from the code on every read, so they follow any
 * change to Code.
 */
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Configuration.Providers;
using SelnoTix.Domain.Configurations;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    public class PPSSetting : IPPSSetting
    {
        public PPSSetting(StamDataFplVerCodes code, object value)
        {
            Code = code;
            Value = value;
        }

        public string CodeName
        {
            get { return SelnoTix.Business.Configuration.Providers.PPSStamDataProvider.PPSStamDataSettingsHelper.GetCodeName(Code); }
        }
        public StamDataFplVerCodes Code { get; set; }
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
        /// Held as object; nothing here checks that its type suits Code.
        /// </summary>
        public object Value { get; set; }
    }
}
