/*
 * Builds a CreateUserAccountPageViewModel from a CreateUserAccountPage element, adding four texts
 * beyond the shared header, step name and description. The two text box titles come from child
 * elements and the two validation messages from attributes. Each one falls back to a
 * DefaultStrings constant when it is absent.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.Interfaces;
using PPS8Wizards.ViewModel.WizardPages;
using System.Xml.Linq;

namespace PPS8Wizards.ViewModel.XmlConfiguration.PageCreators
{
    public class CreateUserAccountPageCreator : XmlWizardPageCreator
    {
        private readonly string _defaultUserNameTxtBoxName = DefaultStrings.CREATE_USERACCOUNT_PAGE_DEFAULT_USRNAME_TXTBOX_TITLE;
        private readonly string _defaultPasswordTxtBoxName = DefaultStrings.CREATE_USERACCOUNT_PAGE_DEFAULT_PSW_TEXTBOX_TITLE;
        private readonly string _defaultValidateMessage = DefaultStrings.CREATE_USERACCOUNT_PAGE_DEFAULT_VALIDATEMSG;
        private readonly string _defaultValidateErrorMessage = DefaultStrings.CREATE_USERACCOUNT_PAGE_DEFAULT_VALIDATEERRORMSG;

        public CreateUserAccountPageCreator(XElement element) : base(element)
        {

        }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            // The initializer runs after the view model's constructor. ?? only replaces a missing
            // node: writing <UserNameTextBoxName/> yields an empty string, which is kept, while
            // leaving the element out yields the default. Text box titles go in child elements,
            // validation messages in attributes.
            return new CreateUserAccountPageViewModel(this.Header, this.StepName, this.PageDescription)
            {
                UserNameTextBoxName = TryGetElementValue("UserNameTextBoxName") ?? _defaultUserNameTxtBoxName,
                PasswordTextBoxName = TryGetElementValue("PasswordTextBoxName") ?? _defaultPasswordTxtBoxName,
                ValidateMessage = TryGetAttributeValue("ValidateMessage") ?? _defaultValidateMessage,
                ValidateErrorMessage = TryGetAttributeValue("ValidateErrorMessage") ?? _defaultValidateErrorMessage
            };
        }

        public override string DefaultHeader
        {
            get
            {
                return DefaultStrings.CREATE_USERACCOUNT_PAGE_DEFAULT_HEADER;
            }
        }

        public override string DefaultStepName
        {
            get
            {
                return DefaultStrings.CREATE_USERACCOUNT_PAGE_DEFAULT_STEPNAME;
            }
        }

        public override string DefaultPageDescription
        {
            get
            {
                return DefaultStrings.CREATE_USERACCOUNT_PAGE_DEFAULT_DESCRIPTION;
            }
        }
    }
}
