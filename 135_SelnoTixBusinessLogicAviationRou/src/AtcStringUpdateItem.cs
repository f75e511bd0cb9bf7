/*
 * Carries the result of ATCRouteStringHelper.GetUpdateAction: ResultingText starts as the original
 * text, and Action keeps its default until the helper sets it.
 */
namespace SelnoTix.Business.Logic.Aviation.Route
{
    public class AtcStringUpdateItem
    {
        private readonly string originalText;
        private readonly string itemContent;

        public AtcStringUpdateItem(string originalText, string itemContent)
        {
            this.originalText = originalText;
            this.ResultingText = originalText;
            this.itemContent = itemContent;
        }

        public AtcStringUpdateAction Action { get; set; }

        public string ResultingText { get; set; }
    }
}
