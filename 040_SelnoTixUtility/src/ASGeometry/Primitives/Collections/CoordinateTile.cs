using SelnoTix.Utility.ASGeometry.Shapes;
using System;
using System.Collections.Generic;

namespace SelnoTix.Utility.ASGeometry.Primitives.Collections
{
    /// <summary>
    /// Represents a collection of elements with one storage dimensions.
    /// </summary>
    /// <typeparam name="T">
    /// Type of elements to store.
    /// </typeparam>
    [Serializable]
    public class CoordinateTile<T> : List<T>, ITileItem<T> where T : ASPosition
    {
        /// <summary>
        /// Constructs an instance of type <see cref="CoordinateTile{T}"/>
        /// </summary>
        public CoordinateTile()
        { }

        /// <summary>
        /// Adds a new item if it exists
        /// </summary>
        public new void Add(T newItem)
        {
            // Null items are silently ignored, so a tile never holds null.
            if (newItem!=null)
                base.Add(newItem);
        }

        /// <summary>
        /// Removes the item if it exists
        /// </summary>
        public void Remove(T existingItem)
        {
            // Removing a missing or null item does nothing, and only the first equal occurrence is
            // removed.
            if (existingItem != null && base.Contains(existingItem))
                base.Remove(existingItem);
        }
    }
}
