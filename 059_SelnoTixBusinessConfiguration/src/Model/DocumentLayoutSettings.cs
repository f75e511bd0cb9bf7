/*
 * Holds a load sheet layout version as text, defaulting to "0".
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class DocumentLayoutSettings
    {
        public string LoadSheetLayoutVersion { get; set; } = "0";
    }
}
