/*
 * Describes the outcome of a company routes editor operation as a result category plus a message
 * text.
 */
namespace SelnoTix.Domain.ASRoute
{
    public enum CompanyRoutesEditorManagerResultTypes
    {
        None = 0,
        Information = 1,
        Warning = 2,
        Error = 3,
        DataLocked = 4,
        NotValidData = 5
    }

    public class CompanyRoutesEditorManagerResult
    {
        public CompanyRoutesEditorManagerResultTypes ResultType;
        public string ResultMesssage;

        /// <summary>
        /// A new result reports None with an empty message, so both fields can be read before
        /// anything sets them.
        /// </summary>
        public CompanyRoutesEditorManagerResult()
        {
            ResultType = CompanyRoutesEditorManagerResultTypes.None;
            ResultMesssage = string.Empty;
        }
    }
}
