namespace SelnoTix.UIUtilities.ASOtherInfoSelector
{
    /// <summary>
    /// Adds no state of its own; only its type differs from the base item.
    /// </summary>
    public class ASOtherInfoBigItem : ASOtherInfoItem
    {
        /// <summary>
        /// Hides rather than overrides Clone, so calls through an ASOtherInfoItem reference build a
        /// plain ASOtherInfoItem, not this type.
        /// </summary>
        public new ASOtherInfoBigItem Clone()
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
