namespace SelnoTix.UIUtilities.ASOtherInfoSelector
{
    /// <summary>
    /// Adds no state of its own; only its type differs from the base item.
    /// </summary>
    public class ASOtherInfoBigItem : ASOtherInfoItem
    {
        /// <summary>
        /// Overrides Clone, so calls through an ASOtherInfoItem reference also build this type.
        /// </summary>
        public override ASOtherInfoItem Clone()
        {
            return new ASOtherInfoBigItem
            {
                ItemOrder = ItemOrder,
                Length = Length,
                Tooltip = Tooltip,
                ItemIndicator = ItemIndicator,
                IsSelected = IsSelected,
                ItemValue = ItemValue
            };
        }

        public override void ClearSelection()
        {
            ItemValue = "";
            IsSelected = false;
        }
    }
}
