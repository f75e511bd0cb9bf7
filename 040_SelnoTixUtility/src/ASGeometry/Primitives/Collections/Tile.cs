using SelnoTix.Utility.ASGeometry.Shapes;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Utility.ASGeometry.Primitives.Collections
{
    /// <summary>
    ///Represents a collection of sorted tiles of items.  
    ///Consumers subscribe to limit granularity search scope    
    /// </summary>
    /// <typeparam name="T">
    ///Type of items in tile collection.  
    ///Items have at least a two-dimension storage axis and third transient axis.  
    ///Items can be removed from any axis segment.  
    ///Items can be added to the appropriate 2D axis predefined grid.    
    ///Items can be search in a bounded 2D space and fourth transient axis.
    ///</typeparam>
    [Serializable]
    public class Tile<T> : SortedList<long, CoordinateTile<T>>, ITileItem<T> where T : ASPosition
    {
        /// <summary>
        /// Default tile size
        /// </summary>
        private long m_TileGranularity = 100;

        /// <summary>
        /// Constructs an instance of type <see cref="Tile{T}"/>
        /// </summary>
        /// <param name="nDefaultTileGraunlarity">(Defaulted parameter nDefaultTileGraunlarity=100)  
        /// Determines the scope of items to include int the search.  
        /// </param>
        public Tile(long nDefaultTileGraunlarity = 100) {
            m_TileGranularity = nDefaultTileGraunlarity;
        }

        /// <summary>
        /// Returns the number of elements in the tile.
        /// </summary>
        public int PositionCount {
            get {
                //Get the count of elements in the collection
                int asCount = 0;
                // The total is recomputed over every tile on each read, so the cost grows with the
                // number of tiles.
                foreach (CoordinateTile<T> coordTile in base.Values) {
                    asCount += coordTile.Count;
                }
                //Outbound
                return asCount;
            }
        }

        /// <summary>
        /// Adds a new item to the existing collection.  
        /// Note: The value is inexactly assigned to the nearest coordinate grid value.
        /// </summary>
        /// <param name="newItem">
        /// Item to add.
        /// </param>
        /// <returns>
        /// Returns <see cref="bool"/> type indicating whether the item was added successfully.
        /// </returns>
        public bool Add(T newItem) {
            // Only the Y of the centre point is used, and it is rounded to the nearest integer,
            // with ties going to the even value. With granularity 100, Y = 250.5 rounds to 250,
            // which maps to key 50.
            Int64 tileIdx = getTileIdx(Convert.ToInt64(newItem.ComputeCenterPoint.Pos3D.Vector2D.Y));
            CoordinateTile<T> coordinateTile = getTile(tileIdx);
            // The result is always true, even when the item was null and so was skipped by
            // CoordinateTile.Add.
            coordinateTile.Add(newItem);
            return true;
        }

        /// <summary>
        /// Removes an existing item in the collection.  
        /// Note: The value is inexactly removed based on the nearest coordinate grid value.
        /// </summary>
        /// <param name="existingItem">
        /// Existing item to remove.
        /// </param>
        /// <returns>
        /// Returns <see cref="bool"/> type, indicating whether or not the item was removed.
        /// </returns>
        public bool Remove(T existingItem) {
            // The key is derived exactly as in Add, so an item whose Y has changed since it was
            // added is looked for under a different key.
            Int64 tileIdx = getTileIdx(Convert.ToInt64(existingItem.ComputeCenterPoint.Pos3D.Vector2D.Y));
            if (ContainsKey(tileIdx)) {
                int countBefore = base[tileIdx].Count;
                base[tileIdx].Remove(existingItem);
                // This returns true only when the item was found and removed from the key's tile.
                return base[tileIdx].Count < countBefore;
            }
            return false;
        }

        /// <summary>
        /// Calculates the tileIdx based on the input value, m_TileGranularity, and a division.
        /// <see cref="getTile(long)"/>
        /// </summary>
        /// <param name="value">
        /// Value used to calculate the m_TileGranularity and return 
        /// the index value key pointing to the sorted tiles collection.
        /// </param>
        /// <returns>
        /// Returns a value type <see cref="long"/> representing the TileIdx
        /// </returns>
        protected Int64 getTileIdx(Int64 value) {
            // The division rounds down, so a negative Y gives a negative key.
            // With granularity 100, Y = -130 gives -2, while 130 gives 1. A granularity of zero
            // throws DivideByZeroException.
            return (value < 0 ? value - m_TileGranularity + 1 : value) / m_TileGranularity;
        }

        /// <summary>
        /// Gets a <see cref="CoordinateTile{T}">CoordinateTile</see> object instance to either add or remove the item
        /// </summary>
        /// <param name="tileIdx">
        /// The Indexed position of the T type object 
        /// <see cref="getTileIdx(Int64)">getTileIdx method</see>
        /// </param>
        /// <returns>
        /// A type <see cref="CoordinateTile{T}"/> to insert the item as a two dimensional coordinate
        /// </returns>
        protected CoordinateTile<T> getTile(Int64 tileIdx) {
            CoordinateTile<T> newCoordinateTile;
            if (ContainsKey(tileIdx))
                return base[tileIdx];
            else {
                //Create and insert a new coordinate tile
                newCoordinateTile = new CoordinateTile<T>();
                // This is SortedList.Add(key, value), not the item overload Add(T), and the key is
                // known to be absent here.
                Add(tileIdx, newCoordinateTile);
            }
            return newCoordinateTile;
        }

    }
}
