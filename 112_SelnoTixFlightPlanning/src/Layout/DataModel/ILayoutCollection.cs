namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    /// <summary>
    /// Simple layout collection handling.
    /// </summary>
    public interface ILayoutCollection
    {
        /// <summary>
        /// Gets the amount of layouts in the collection.
        /// </summary>
        int LayoutCount { get; }

        /// <summary>
        /// Set active layout to a fallback, based on the given application render size.
        /// </summary>
        /// <param name="renderedWidth">The rendered application's Width</param>
        /// <param name="renderedHeight">The rendered application's Height</param>
        void SetFallbackLayoutByScreenSize(double renderedWidth, double renderedHeight);

        /// <summary>
        /// Returns the layout that is currently set as the active one or if none populated, the default one.
        /// </summary>
        /// <returns></returns>
        ILayout GetActiveLayoutOrDefault();

        /// <summary>
        /// Adds a layout to the collection if not already in it, otherwise updates the layout.
        /// </summary>
        /// <param name="layout">The layout to add or update.</param>
        /// <returns>true if added or updated otherwise false.</returns>
        bool AddOrUpdateLayout(ILayout layout);

        /// <summary>
        /// Removes a layout from the collection if found.
        /// </summary>
        /// <param name="layoutName">The uniqueue name of the layout to remove.</param>
        /// <returns>true if removed otherwise false.</returns>
        bool RemoveLayout(string layoutName);

        /// <summary>
        /// Returns an array of all the layouts in the collection.
        /// </summary>
        /// <returns></returns>
        ILayout[] GetAllLayouts();

        /// <summary>
        /// Finds and returns a specific layout item by name.
        /// </summary>
        /// <param name="layoutName">The uniqueue name of the wanted layout.</param>
        /// <returns>the whole layout objct if found, otherwise null.</returns>
        ILayout GetLayoutByName(string layoutName);
    }
}
