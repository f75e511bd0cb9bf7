/*
 * Builds the exit page view model from its XML configuration element. Each of the four titles is
 * read from the child element of the same name, and the DefaultStrings value is used when that
 * lookup yields null. Two status entries, keyed "Ok" and "Error", are then added to
 * StatusMessages. Each entry is a dictionary with the keys Text, Msg and Msg2.
 */
using System.Collections.Generic;
using System.Xml.Linq;
using MVVMWizard;
using PPS8Wizards.ViewModel.WizardPages;

namespace PPS8Wizards.ViewModel.XmlConfiguration.PageCreators
{
    public class ExitUserAccountPageCreator : XmlWizardPageCreator
    {
        private readonly string _defaultBorderTitle = DefaultStrings.EXIT_USERACCOUNT_PAGE_DEFAULT_BORDER_TITLE;
        private readonly string _defaultUserNameTitle = DefaultStrings.EXIT_USERACCOUNT_PAGE_DEFAULT_USERNAME_TITLE;
        private readonly string _defaultICAOIdTitle = DefaultStrings.EXIT_USERACCOUNT_PAGE_DEFAULT_ICAOID_TITLE;
        private readonly string _defaultPPSNameTitle = DefaultStrings.EXIT_USERACCOUNT_PAGE_DEFAULT_PPSNAME_TITLE;

        public ExitUserAccountPageCreator(XElement element) : base(element) { }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            ExitUserAccountPageViewModel pageVM = new ExitUserAccountPageViewModel(Header, StepName, PageDescription)
            {
                BorderTitle = TryGetElementValue("BorderTitle") ?? _defaultBorderTitle,
                UserNameTitle = TryGetElementValue("UserNameTitle") ?? _defaultUserNameTitle,
                ICAOIdTitle = TryGetElementValue("ICAOIdTitle") ?? _defaultICAOIdTitle,
                PPSNameTitle = TryGetElementValue("PPSNameTitle") ?? _defaultPPSNameTitle,
            };

            // A missing status text falls back to "Success" here or to "Error" below. Missing
            // messages become empty strings rather than null, so all three keys hold a non-null
            // string.
            var okStatus = new Dictionary<string, string> {
                {"Text", TryGetElementValue("StatusOkText") ?? "Success" },
                {"Msg", TryGetElementValue("StatusOkMsg") ?? string.Empty },
                {"Msg2", TryGetElementValue("StatusOkMsg2") ?? string.Empty }
            };
            pageVM.StatusMessages.Add("Ok",okStatus);

            var errorStatus = new Dictionary<string, string> {
                {"Text", TryGetElementValue("StatusErrorText") ?? "Error" },
                {"Msg", TryGetElementValue("StatusErrorMsg") ?? string.Empty },
                {"Msg2", TryGetElementValue("StatusErrorMsg2") ?? string.Empty }
            };
            pageVM.StatusMessages.Add("Error",errorStatus);

            return pageVM;
        }

        /// <summary>
        /// These overrides supply the exit-page defaults for header, step name and description.
        /// </summary>
        public override string DefaultHeader { get { return DefaultStrings.EXIT_PAGE_DEFAULT_HEADER; } }

        public override string DefaultStepName { get { return DefaultStrings.EXIT_PAGE_DEFAULT_STEPNAME; } }

        public override string DefaultPageDescription { get { return DefaultStrings.EXIT_PAGE_DEFAULT_DESCRIPTION; } }
    }
}
