using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Utility.ASGeometry.Primitives.Collections
{
    /// <summary>
    /// This class collects polygons (rectangular tiles) of ASPositions.
    /// The intension of the collection is, use these structure within bounding boxes of other polygons and
    /// to make calculations between the polygon points more fast. So, be sure, that all ASPosition items of
    /// this tile structure are located in same area as the polygon.
    /// The aproach is:
    /// 1. Work with all points and arrange these points in the tile structure.
    /// 2. Compute the min and max tile index in the covering of the polygon
    /// 3. Compute the min max longitude and latitude of all polygon points within the tile.
    /// 4. Work only with points within this bounding box.
    ///
    /// Note:
    /// The origin of ASPosition is left bottom.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    [Serializable()]
    public class TileCollection<T> : Dictionary<long, Tile<T>>,
        IEnumerable<T> // Child of a Dictionary of Tile<T>, with an IEnumerable of T
        where T : ASPosition
    {
        /// <summary>
        /// This value is both the divisor used for tile keys and the size handed to every new
        /// Tile&lt;T&gt;.
        /// </summary>
        private long
            m_TileGranularity = 100; // Size of a tile in degrees [0.00001 ... 90]
        //Rounded to longitude or latitude

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="nDefaultTileGranularity"></param>
        public TileCollection(long nDefaultTileGranularity = 100)
        {
            // A granularity of zero makes the division in getTileIdx throw DivideByZeroException on the
            // first Add or Remove.
            m_TileGranularity = nDefaultTileGranularity;
        }

        /// <summary>
        /// Just provides the Position count
        /// </summary>
        public int PositionCount
        {
            get
            {
                // This walks every tile on each call, so the cost grows with the number of tiles.
                int Counter = 0;
                foreach (var Item in Values)
                {
                    Counter += Item.PositionCount;
                }

                return Counter;
            }
        }


        /// <summary>
        /// Calculates the index of a point.
        /// ASPosition needs to copy in the right tile.
        /// </summary>
        /// <param name="newItem">T : ASPosition - position item to add</param>
        /// <returns>bool: true on item added</returns>
        public bool Add(T newItem)
        {
            // The key comes only from the center X, truncated to a whole number and divided by
            // the granularity, rounding down; for example, X = 250.6 rounds to 251, and 251 / 100 = 2.
            return this
                .getTile(getTileIdx(
                    Convert.ToInt64(newItem.ComputeCenterPoint.Pos3D.Vector2D.X)))
                .Add(newItem);
        }

        /// <summary>
        /// Calculates the index of a point.
        /// ASPosition needs removed from right tile.
        /// </summary>
        /// <param name="existingItem">T: ASPosition - position item to remove</param>
        /// <returns>bool: true on item removed</returns>
        public bool Remove(
            T existingItem)
        {
            // The key is computed the same way as in Add, so an item must have the same center X
            // as when it was added, or a different tile is searched.
            long Key = getTileIdx(
                Convert.ToInt64(existingItem.ComputeCenterPoint.Pos3D.Vector2D.X));

            if (ContainsKey(Key))
            {
                return this[Key].Remove(existingItem);
            }

            return false;
        }

        /// <summary>
        /// Clears the entire tile structure.
        /// </summary>
        /// <returns>bool</returns>
        public bool Clear()
        {
            // This hides Dictionary.Clear only when called through a TileCollection reference, and
            // always returns true.
            base.Clear();
            return true;
        }

        /// <summary>
        /// Interface IEnumerable<T> implementation
        /// </summary>
        /// <returns>IEnumerator<T></returns>
        public new IEnumerator<T> GetEnumerator()
        {
            // The keyword new hides the dictionary's pair enumerator, so foreach on a
            // TileCollection<T> gives positions of type T, not key/value pairs.
            return new TileEnumerator<T>(this);
        }


        /// <summary>
        /// Returns the tile index of a value.
        /// e.g Longitude
        /// </summary>
        /// <param name="value">latitude or longitude for example</param>
        /// <returns>long: Index of the value</returns>
        protected long getTileIdx(long value)
        {
            // The division rounds down, so a negative X gives a negative key; for
            // example, -130 gives -2.
            return (value < 0 ? value - m_TileGranularity + 1 : value) / m_TileGranularity;
        }


        /// <summary>
        /// returns reference to a tile and creates it, if not exist.
        /// </summary>
        /// <param name="tileIdx"></param>
        /// <returns> Tile<T></returns>
        protected Tile<T> getTile(long tileIdx)
        {
            if (ContainsKey(tileIdx))
            {
                return base[tileIdx];
            }

            // The new tile is stored under its key before it is returned, so the caller's Add goes
            // into the tile held by the collection.
            Tile<T> NewTile = new Tile<T>(m_TileGranularity);
            base.Add(tileIdx, NewTile);
            return NewTile;
        }
    }
}
